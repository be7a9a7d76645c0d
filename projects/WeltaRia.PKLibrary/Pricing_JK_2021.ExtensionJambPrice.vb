' Prices the extension jamb for one window by classifying the unit and then running a long cascade
' of product rules. It climbs to the top window, finds the window's sub-mull group and that
' group's windowsets, and reads unit answers from the top window. Jamb answers come from the
' wrapping of the common's first window, and per-foot sizes come from
' CSSharedFunctions.CustomValue. A single working jamb depth, dBrickMold, is derived once and keys
' every range test and table lookup. Non-vinyl and vinyl units take separate branches; Forgent and
' modern-trim steps then adjust the result, and only a positive price is returned.
Imports WeltaRia
Imports WeltaRia.Common
Imports WeltaRia.ProductConstants
Imports WeltaRia.Data
Imports WeltaRia.Language
Imports System.Windows.Forms
Imports WeltaRia.Interface
Imports WeltaRia.WindowClassLibrary
Imports WeltaRia.Constants
Imports WeltaRia.VSA
Imports TormeVex
Imports System.Math
Imports WeltaRia.PKLibrary.SharedLibrary

Partial Public Class Pricing_JK_2021
    Inherits WeltaRia.VSAPKLibrary


#Region " Individual Function Declarations "

#Region " Misc "

#Region "Extension Jambs"
    'Begin Extension Jamb Price
    Private Function ExtensionJambPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        'Setup Return Variable
        Dim iPrice As Single
        ' Every DataAccess.LookupDimAttr and LookupPricingDim call below passes this same variable
        ' by reference, so it holds the code of whichever lookup ran last, not of any particular
        ' one.
        Dim rc As Data.PricingReturnCodes
        ' This stays 0 unless the top window's windowset has a "Number of Panels Wide" layout
        ' question. The door blocks compare it only with 3 and 4, so 0 falls into the
        ' ordinary-door case.
        Dim dTotalNumberOfPanelsWide As Single

        'declaring variables
        Dim answer As Boolean
        Dim bEXTJMBREQ As Boolean
        Dim bIsBay As Boolean
        Dim bIsCasementAwningTransom As Boolean
        Dim bIsCasementBay As Boolean
        Dim bIsCasementBow As Boolean
        Dim bISCASEMENT As Boolean
        Dim bIsClassic As Boolean
        Dim bIsClippedCorner As Boolean
        Dim bIsComponentParts As Boolean
        Dim bIsCornerOnLeftSide As Boolean
        Dim bIsCornerOnRightSide As Boolean
        Dim bIsCornerSection As Boolean
        Dim bIsCustomSizeUnit As Boolean
        Dim bIsDHProduct As Boolean
        Dim bIsDHSHExactMatchAsDH As Boolean
        Dim bDHStudioSameSizeAsDH As Boolean
        Dim bIsDHSWExactMatchAsDH As Boolean
        Dim bIsDoubleClippedCorner As Boolean
        Dim bIsDoubleHung As Boolean
        Dim bIsDoubleHungBay As Boolean
        Dim bIsDoubleSingleHungStudio As Boolean
        Dim bIsDoubleSingleHungTransom As Boolean
        Dim bIsDoubleSlider As Boolean
        Dim bIsDoubleSliding As Boolean
        Dim bIsEllipse As Boolean
        Dim bisExteriorDoor As Boolean
        Dim bIsFoldingDoorOrWindow As Boolean
        Dim bIsForgent As Boolean
        Dim bIsFSCSlidingDoor As Boolean
        Dim bIsFSCSlidingDoorTransom As Boolean
        Dim bIsFullCircleOval As Boolean
        Dim bIsGAVPSlidingDoor As Boolean
        Dim bIsGeometric As Boolean
        Dim bIsHalfRound As Boolean
        Dim bIsHalfRoundLegs As Boolean
        Dim bIsHalfRoundNoLegs As Boolean
        Dim bIsHeritage As Boolean
        Dim bIsInswingCasement As Boolean
        Dim bIsInswingFrenchCasement As Boolean
        Dim bIsInteriorDoor As Boolean
        Dim bIsIsoscelesTriangle As Boolean
        Dim bIsLiftandSlide As Boolean
        Dim bSMGContainsMullflag As Boolean
        Dim bIsMultiSlide As Boolean
        Dim bIsMultiWideTiltTurn As Boolean
        Dim bIsNewKDoorPanels As Boolean
        Dim bIsOctagon As Boolean
        Dim bIsOneWide As Boolean
        Dim bIsOversized As Boolean
        Dim bIsPentoid As Boolean
        Dim bIsPivotDoor As Boolean
        Dim bIsQuadSliding As Boolean
        Dim bIsQuarterEyebrow As Boolean
        Dim bIsQuarterEyebrowLegs As Boolean
        Dim bIsQuarterEyebrowNoLegs As Boolean
        Dim bIsQuarterRound As Boolean
        Dim bIsQtrCircleLegs As Boolean
        Dim bIsQtrCircleNoLegs As Boolean
        Dim bIsRadiusHead As Boolean
        Dim bIsRectangle As Boolean
        Dim bIsRemodHeight As Boolean
        Dim bIsRemodWidth As Boolean
        Dim bIsRightTriangle As Boolean
        Dim bIsSegmentNoLegs As Boolean
        Dim bIsSegmentWithLegs As Boolean
        Dim bIsSingleHung As Boolean
        Dim bIsSingleHungBay As Boolean
        Dim bIsSingleSlideWindow As Boolean
        Dim bIsSingleHungTransom As Boolean
        Dim bIsSingleSliding As Boolean
        Dim bIsSlidingDoor As Boolean
        Dim bIsSlidingDoorTransom As Boolean
        Dim bIsSwingingDoorTransom As Boolean
        Dim bIsTiltTurn As Boolean
        Dim bIsTransomProduct As Boolean
        Dim bIsTrapezoid As Boolean
        Dim bIsTripleSliding As Boolean
        Dim bIsTwoWide As Boolean
        Dim bIsUltra As Boolean
        Dim bISVINYL As Boolean
        Dim bIsVistaLuxe As Boolean
        Dim bIsVistaLuxeDirectSet As Boolean
        Dim bIsVivante As Boolean
        ' Set from CC_UnitUses2Extension further down. For exterior doors, swinging-door transoms
        ' and pivot doors, a true value takes 2 off the working jamb depth before any lookup.
        Dim bUnitUses2Extension As Boolean
        ' These two flags choose between per-window and multi-wide overall box or rough-opening
        ' sizes. The casement and geometric blocks read the casement one, and the DH and
        ' direct-set blocks read the Xjmb one.
        Dim bIsMultiWideCasementPricing As Boolean
        Dim bIsMultiWideXjmbPricing As Boolean
        Dim bIsDHExactMatch As Boolean
        Dim bIsStandardRoundTop As Boolean
        Dim bIsBowBay As Boolean
        Dim bIsStandardRoundTopFrame As Boolean
        Dim bHasGeometric As Boolean
        Dim bHasRadiusHead As Boolean
        Dim bHasStandardRoundTop As Boolean

        'Declaring integers
        Dim iPriceBookID As Integer

        'Declaring objects
        Dim dimCallHeight As Dimension
        Dim dimCallWidth As Dimension
        Dim steDimension As Dimension
        Dim dimCenterFrame As Dimension
        Dim wintemp As Window
        Dim wMember As Window
        Dim SMG As MullHelpers.SubMullGroup
        Dim WSs As List(Of Windowset)
        Dim WS As Windowset

        'Declaring singles
        Dim dCalculateBoxSizePerFt As Single
        Dim dRate As Single
        Dim dRate2 As Single
        ' Used only by the vinyl branch. Outside bays and bows it is the working depth minus the
        ' Jamb Base depth; for bays and bows it is the working depth plus 1.25. It keys the
        ' species rate tables.
        Dim dAdjustedJambDepth As Single
        Dim dROHeight As Single
        ' Parsed from the Jamb Base answer. It is compared with nothing directly and is only
        ' subtracted from the working depth to get the vinyl adjusted depth.
        Dim dBrickMoldLook As Single
        Dim dJambBuildUp As Single
        ' Working jamb depth. It starts from the Jamb Depth answer, may be replaced by the Forgent
        ' other depth or the largest corner depth, and is reduced for stucco casing and door
        ' panels. The Ultra tilt-turn rule can snap it down to a tier. Every later range test and
        ' LookupPricingDim key uses whatever value it holds at that moment.
        Dim dBrickMold As Single
        Dim dJambDepth2 As Single
        Dim dJambDepth3 As Single
        Dim dExtensionJamb As Single
        Dim dSMGMullBoxHeight As Single
        Dim dSMGMullBoxWidth As Single
        Dim dCasementDirectSet As Single
        Dim dNextLargestBSHeight As Single
        Dim dCalculateNextLargestBSPerFt As Single
        Dim dCalculateNextLargestBoxSizePerFt3Sides As Single
        Dim dNextLargestBSWidth As Single
        Dim dNextLargestOverallBSHeight As Single
        Dim dNextLargestOverallBoxSizePerFt As Single
        Dim dNextLargestOverallBSWidth As Single
        Dim dCalculateNextLargestROPerFtDH As Single
        Dim dNextLargestROPerFtMDH As Single
        Dim dSMGOverallBoxSizePerFt As Single
        Dim dSMGOverallBSHeight As Single
        Dim dSMGOverallBSWidth As Single
        Dim dOverallMultiWideBoxSizePerFt As Single
        Dim dSMGOverallROHeight As Single
        Dim dSMGOverallRoughOpeningPerFt3Sides As Single
        Dim dSMGOverallRoughOpeningPerFt4Sides As Single
        Dim dSMGOverallRoughOpeningPerFt As Single
        Dim dSMGOverallROWidth As Single
        ' Running price. Each matching block below assigns it, so when several non-vinyl blocks
        ' match, the last one wins. Only the tilt-turn wood charge and the Glastra finish add onto
        ' an earlier value instead of replacing it.
        Dim dExtJmbPrice As Single = 0
        dRate = 0
        dRate2 = 0
        Dim dRightExtensionMultiplier As Single
        Dim dRoughOpeningPerFt4Sides As Single
        Dim dROPerFtMDH As Single
        Dim dRoughOpeningHeight As Single
        Dim dRoughOpeningWidth As Single
        Dim dEJPrice As Single
        Dim dNumberOfSash As Single
        Dim dSingleBoxPerFtSL As Single
        Dim dAddOnPrice As Single

        'Declaring strings
        Dim sSizeDesc As String
        Dim sRoughOpening As String
        Dim sSize As String
        Dim sNosSplit As String
        Dim sCallHeight As String
        Dim sCallWidth As String
        Dim sCasingStops As String
        Dim sCenterPicture As String
        Dim sClad As String
        Dim sComponentPartType As String
        Dim sAngleOfDeflection As String
        Dim sExtensionJambSpecies As String
        Dim sExtCasing As String
        Dim sFrameType As String
        Dim sExtJambHinging As String
        Dim sHopener As String
        Dim sInstPrep As String
        Dim sJambBase As String
        Dim sJambBuildUp As String
        Dim sJambDepth As String
        Dim sJambDepth2 As String
        Dim sJambDepth3 As String
        Dim sJambRange As String
        Dim sPKAtomMaterial As String
        Dim sDoorProductLine As String
        Dim sModel As String
        Dim sModernTrimEXTJMB As String
        Dim sNominalSize As String
        Dim sOperator As String
        Dim sBrickMoldOtherDepth As String
        Dim sPanelThickness As String
        Dim sGroupingDefault As String
        Dim sScale As String
        Dim sSashMaterial As String
        Dim sPrimeCharacter As String
        Dim sSeriesDesc As String
        Dim sSpliceWoodParts As String
        ' Both flags start "N" and are set to "Y" by the bay and bow grouping section.
        ' sCasementSidejamb3Times later picks which perimeter a walk-out casement bow is priced
        ' on.
        Dim sSidejamb3Times As String
        Dim sCasementSidejamb3Times As String
        Dim sNosInTransomFrame As String
        Dim sShapeCode As String
        Dim sWhichPiece As String
        ' Frame width plus height, each padded by 0.5, computed straight from the window and not
        ' from a custom value. The Glastra finish charge multiplies it by a finish rate.
        Dim dCasementBoxSizeNormExt As Single
        ' Holds the unrounded running length times rate in the vinyl rectangle path, before it is
        ' rounded into the price.
        Dim dJambTotal As Single = 0
        dEJPrice = 0
        dAddOnPrice = 0
        dExtensionJamb = 0

        'Grouping variables
        Dim CenterFrameWidth As Single
        Dim IndividualFrameWidth As Single
        Dim OverallFrameHeight As Single
        Dim GroupingObjectFullFrame As String
        Dim GroupingObject As String
        Dim GroupingObjectFullFrameHeight As String

        'Pricing variables
        Dim dNominalSizeRate As Single
        Dim dSlidingRate As Single
        Dim dDHRate As Single
        Dim dMagnumRate As Single
        Dim dTiltTurnRate As Single
        Dim dTiltTurnMetalRate As Single
        Dim dDoorPerimeterPerFt As Single
        Dim dSMGOverallUDWidth As Single
        Dim dMultiSlideRate As Single
        Dim dMultiSlidePerFt As Single
        Dim dMultiSlideDepth As Single
        Dim dDiscount As Single
        Dim sTwinSashNominalSize As String
        Dim dCustomSpeciesAddOn As Single
        Dim sExtensionJambFinish As String
        Dim dRunningLengthPerFt As Single
        Dim dSpeciesMultiplier As Single
        Dim dSpeciesMultiplier2 As Single
        Dim dSpeciesMultiplier3 As Single
        Dim dSpeciesMultiplier4 As Single
        Dim dMullRunningLengthPerFt As Single
        Dim dRadiusWidthPerFt As Single
        Dim sStraightPieces As String
        Dim sRadiusPieces As String

        'Finish variables
        Dim dFinishMultiplier As Single
        Dim dCustomFinishMultiplier As Single
        Dim dRadiusFinishMultiplier As Single
        Dim dRadiusBaseCharge As Single
        Dim dCustomRadiusFinishMultiplier As Single
        Dim dCustomRadiusBaseCharge As Single
        Dim dNonRadiusFinishMultiplier As Single
        Dim dNonRadiusCustomFinishMultiplier As Single
        Dim dVeneerFinishMultiplier As Single
        Dim dStainFinishMultiplier As Single
        Dim dStainCustomFinishMultiplier As Single
        Dim dVeneerRadiusFinishMultiplier As Single
        Dim dVeneerRadiusBaseCharge As Single
        Dim dStainRadiusFinishMultiplier As Single
        Dim dStainRadiusBaseCharge As Single
        Dim dStainCustomRadiusFinishMultiplier As Single
        Dim dStainCustomRadiusBaseCharge As Single
        Dim dDefaultFinishMultiplier As Single
        Dim dForgentFinishRate As Single

        'Forgent variables
        Dim sForgentB As String
        Dim sForgentA As String
        Dim dForgentPerimeter As Single
        Dim dForgentRadiusLengthPerFt As Single
        Dim dForgentRadiusPrice As Single
        Dim dForgentStraightLengthPerFt As Single
        Dim dForgentStraightPrice As Single

        'get highest window in smg
        wintemp = oWindow

        ' Walks up the ParentWindow chain to the outermost window. Unit-level answers such as
        ' component part type, sash material, splice wood parts, clad profile and panel thickness
        ' are read from that top window, and so are the pivot check, panels wide and the 1676
        ' lookups, rather than from oWindow.
        While Not wintemp.ParentWindow Is Nothing
            wintemp = CType(wintemp.ParentWindow, WeltaRia.Window)
        End While

        ' The price book comes from the window's library object. Every pricing lookup below passes
        ' it, so all rates in one call come from the same book.
        iPriceBookID = GetPriceBookID(oWindow.LibraryObject)
        ' "Yes" is the fixed row key for the generic dimension and attribute tables. Only specific
        ' lookups key by nominal size, call width, series, size description, shape code or product
        ' line instead.
        sScale = "Yes"

        ' These three flags are needed before the group test below, because they decide whether a
        ' non-first group member is skipped.
        bIsCasementBow = CC_IsCasementBow(oWindow)

        bIsBay = CC_IsBay(oWindow)

        bISVINYL = CC_IsVinyl(oWindow)

        'getting mull group
        SMG = MullHelpers.GetSMGFromWindow(oWindow)

        'check to see if this is a part of a submullgroup
        If Not SMG Is Nothing AndAlso SMG.WIDs.Count > 0 Then
            'make sure this really is a part of a submullgroup
            If Not oWindow Is SMG.WIDs(0) Then
                'we only want to price the first window in an SMG so if this is a part of a submullgroup but is not the first window, return 0;
                If bIsCasementBow Or bIsBay Or bISVINYL Then
                    ' Returns 0 only when the window is in a non-empty group, is not the group's
                    ' first window, and is a casement bow, bay or vinyl unit. Other non-first
                    ' members fall through and are priced on their own.
                    Return 0
                End If
            End If
        Else
            ' Reached when the window has no sub-mull group or the group is empty. The caller gets
            ' the fixed value 999998 instead of a price, before any jamb question is read.
            Return 999998
        End If

        'Get collection of windowsets that this SMG exists in
        WSs = New List(Of Windowset)
        ' Builds the list of distinct parent windowsets of the group's windows. The inner loop
        ' compares by reference, so each windowset is added once, in the order its first member
        ' appears. The vinyl radius and mull paths later read shapes from this list.
        For Each WID As AWindow In SMG.WIDs
            Dim bAdd As Boolean = True

            For Each WSExisting As AWindowset In WSs
                If WSExisting Is WID.ParentWindowset Then
                    bAdd = False
                    Exit For
                End If
            Next
            If bAdd Then
                ' Only reached when no earlier entry is the same object, which keeps the list free
                ' of duplicates.
                WSs.Add(CType(WID.ParentWindowset, Windowset))
            End If
        Next

        'see if an extension jamb price is required
        bEXTJMBREQ = CC_ExtJambPriceRequired(oWindow)

        ' iPrice is a Single that is never assigned, so it holds VB's default of 0. A unit that
        ' needs no extension jamb is priced at 0 here, after the group checks above have already
        ' run.
        If bEXTJMBREQ = False Then Return iPrice

        bISCASEMENT = CC_IsCasementProduct(oWindow)

        bIsCasementAwningTransom = CC_IsCasementAwningTransom(oWindow)

        bIsCasementBay = CC_IsCasementBay(oWindow)

        bIsInswingCasement = CC_IsInswingCasement(oWindow)
        bIsInswingFrenchCasement = CC_IsInswingFrenchCasement(oWindow)

        'Typical Uses
        bIsDHProduct = CC_IsDHProduct(oWindow)
        bIsTransomProduct = CC_IsTransom(oWindow)
        bIsDoubleHung = CC_IsDoubleHung(oWindow)
        bIsSingleHung = CC_IsSingleHung(oWindow)
        bIsDoubleSlider = CC_IsDoubleSlider(oWindow)
        bIsDoubleSingleHungTransom = CC_IsDoubleSingleHungTransom(oWindow)
        bIsDoubleSingleHungStudio = CC_IsDoubleSingleHungStudio(oWindow)
        bIsSingleHungTransom = CC_IsSingleHungTransom(oWindow)
        bIsSingleSlideWindow = CC_IsSingleHungTransom(oWindow)
        bIsDoubleHungBay = CC_IsDoubleHungBay(oWindow)
        bIsSingleHungBay = CC_IsSingleHungBay(oWindow)

        bIsGAVPSlidingDoor = CC_IsGAVPSlidingDoor(oWindow)
        bIsSlidingDoorTransom = CC_IsSlidingDoorTransom(oWindow)
        bIsSlidingDoor = CC_IsSlidingDoor(oWindow)
        bisExteriorDoor = CC_IsExteriorDoor(oWindow)
        bIsPivotDoor = False
        ' Pivot status is judged on the top window, and VistaLuxe AL pivots are excluded. This
        ' flag pulls a unit into the exterior-door and folding blocks and into the door depth
        ' reductions.
        If CC_IsPivotDoor(wintemp) And Not CC_IsVistaLuxeAL(wintemp) Then
            bIsPivotDoor = True
        End If
        bIsFoldingDoorOrWindow = CC_IsFoldingDoorOrWindow(oWindow)
        bIsMultiSlide = CC_IsMultiSlide(oWindow)
        bIsSwingingDoorTransom = CC_IsSwingingDoorTransom(oWindow)
        bIsTiltTurn = CC_IsTiltTurn(oWindow)
        bIsInteriorDoor = CC_IsInteriorDoor(oWindow)
        bIsLiftandSlide = CC_IsLiftandSlide(oWindow)
        bIsUltra = CC_IsUltra(oWindow)
        bIsClassic = CC_IsClassic(oWindow)
        bIsHeritage = CC_IsHeritage(oWindow)
        bIsRectangle = CC_IsRectangle(oWindow)
        bIsHalfRound = CC_IsHalfRound(oWindow)
        bIsEllipse = CC_IsEllipse(oWindow)
        bIsQuarterRound = CC_IsQuarterRound(oWindow)
        bIsOctagon = CC_IsOctagon(oWindow)
        bIsFullCircleOval = CC_IsFullCircleOval(oWindow)
        bIsGeometric = CC_IsGeometric(oWindow)
        bIsOversized = CC_IsOversized(oWindow)
        bDHStudioSameSizeAsDH = CC_IsDHStudioSameSizeAsDH(oWindow)
        bIsDHSWExactMatchAsDH = CC_IsDHSWidthExactMatchAsDH(oWindow)
        bIsDHSHExactMatchAsDH = CC_IsDHSHeightExactMatchAsDH(oWindow)
        bSMGContainsMullflag = CC_SMGContainsMullflag(oWindow)
        bIsRadiusHead = CC_IsRadiusHead(oWindow)
        bIsOneWide = CC_IsOneWide(oWindow)
        bIsTwoWide = CC_IsTwoWide(oWindow)
        bIsRemodWidth = CC_IsRemodWidth(oWindow)
        bIsRemodHeight = CC_IsRemodHeight(oWindow)
        bIsCustomSizeUnit = CC_IsCustomSizeUnit(oWindow)
        bIsVistaLuxeDirectSet = CC_IsVistaLuxeDirectSet(oWindow)
        bIsVistaLuxe = CC_IsVistaLuxe(oWindow)
        bIsCornerOnLeftSide = CC_IsCornerOnLeftSide(oWindow)
        bIsCornerOnRightSide = CC_IsCornerOnRightSide(oWindow)
        bIsMultiWideCasementPricing = CC_MultiWideCasementPricing(oWindow)
        bIsMultiWideXjmbPricing = CC_MultiWideXjmbPricing(oWindow)
        bIsMultiWideTiltTurn = CC_IsMultiWideTiltTurn(oWindow)
        bIsCornerSection = CC_IsCornerSection(oWindow)
        bIsNewKDoorPanels = CC_IsNewKDoorPanels(oWindow)
        bIsComponentParts = CC_IsComponentParts(oWindow)
        bIsSingleSliding = CC_IsSingleSliding(oWindow)
        bIsDoubleSliding = CC_IsDoubleSliding(oWindow)
        bIsTripleSliding = CC_IsTripleSliding(oWindow)
        bIsQuadSliding = CC_IsQuadSliding(oWindow)
        bIsVivante = CC_IsVivante(oWindow)
        bIsForgent = CC_IsForgent(oWindow)
        bIsFSCSlidingDoor = CC_IsFSCSlidingDoor(oWindow)
        bIsFSCSlidingDoorTransom = CC_IsFSCSlidingDoorTransom(oWindow)
        bIsSegmentWithLegs = CC_IsSegmentWithLegs(oWindow)
        bIsSegmentNoLegs = CC_IsSegmentNoLegs(oWindow)
        bIsQuarterEyebrow = CC_IsQuarterEyebrow(oWindow)
        bIsQuarterEyebrowLegs = CC_IsQuarterEyebrowLegs(oWindow)
        bIsQuarterEyebrowNoLegs = CC_IsQuarterEyebrowNoLegs(oWindow)
        bIsHalfRoundLegs = CC_IsHalfRoundLegs(oWindow)
        bIsHalfRoundNoLegs = CC_IsHalfRoundNoLegs(oWindow)
        bIsQtrCircleLegs = CC_IsQuarterRound(oWindow)
        bIsQtrCircleNoLegs = CC_IsQuarterRound(oWindow)
        bIsPentoid = CC_IsPentoid(oWindow)
        bIsTrapezoid = CC_IsTrapezoid(oWindow)
        bIsRightTriangle = CC_IsRightTriangle(oWindow)
        bIsIsoscelesTriangle = CC_IsIsoscelesTriangle(oWindow)
        bIsClippedCorner = CC_IsClippedCorner(oWindow)
        bIsDoubleClippedCorner = CC_IsDoubleClippedCorner(oWindow)

        'Component Part Type
        sComponentPartType = GetQuestionCurrentBackEndValue(wintemp, "Unit", "Component Part Type")

        'Sash Material
        sSashMaterial = GetQuestionCurrentBackEndValue(wintemp, "Unit", "Sash Material")

        'Internal Use When Necessary, Splice Wood Parts
        sSpliceWoodParts = GetQuestionCurrentBackEndValue(wintemp, "Internal Use", "When Necessary, Splice Wood Parts", False)

        'Clad Profile
        sClad = GetQuestionCurrentBackEndValue(wintemp, "Unit", "Clad Profile")

        'Initializations
        bIsDHExactMatch = False
        ' Two-space placeholders never equal any value tested below. A range, call size or series
        ' description that no branch sets therefore makes the later comparisons false, and it is
        ' still passed as a non-empty lookup key.
        sJambRange = "  "
        sCallWidth = "  "
        sCallHeight = "  "
        dNumberOfSash = 1
        dAdjustedJambDepth = 0
        sSeriesDesc = "  "
        sSize = "  "
        sRoughOpening = "  "
        sAngleOfDeflection = "  "
        sNosSplit = "  "
        sSidejamb3Times = "N"
        sCasementSidejamb3Times = "N"
        sGroupingDefault = "Y"
        sPrimeCharacter = "  "
        sDoorProductLine = "  "

        'Initial Calculations
        'calculate next largest overall BS per foot
        dCalculateNextLargestBSPerFt = CSSharedFunctions.CustomValue("CalculateNextLargestBSPerFt", oCommon, oWindow)
        ' All per-foot and overall sizes are fetched up front by name for this window. Some are
        ' overwritten in place later: the inswing casement box size, the casement bay four-side
        ' rough opening, the walk-out bow box size and the Windquest rough-opening width and
        ' height. Every later block then sees the overwritten value.
        dNextLargestOverallBoxSizePerFt = CSSharedFunctions.CustomValue("CalculateNextLargestOverallBSPerFt", oCommon, oWindow)
        dCalculateBoxSizePerFt = CSSharedFunctions.CustomValue("CalculateBoxSizePerFt", oCommon, oWindow)
        dSMGOverallBoxSizePerFt = CSSharedFunctions.CustomValue("CalculateSMGOverallBoxSizePerFt", oCommon, oWindow)
        dOverallMultiWideBoxSizePerFt = CSSharedFunctions.CustomValue("CalculateOverallMultiWideBoxSizePerFt", oCommon, oWindow)
        'calculate overall RO per foot
        dSMGOverallRoughOpeningPerFt = CSSharedFunctions.CustomValue("CalculateOverallROPerFtDH", oCommon, oWindow)
        'calculate the next largest RO per Foot
        dCalculateNextLargestROPerFtDH = CSSharedFunctions.CustomValue("CalculateNextLargestROPerFtDH2", oCommon, oWindow)
        dROPerFtMDH = CSSharedFunctions.CustomValue("CalculateROPerFtMDH", oCommon, oWindow)
        dNextLargestROPerFtMDH = CSSharedFunctions.CustomValue("CalculateNextLargestROPerFtMDH", oCommon, oWindow)
        dRoughOpeningPerFt4Sides = CSSharedFunctions.CustomValue("CalculateRoughOpeningPerFt4Sides", oCommon, oWindow)
        dSMGOverallRoughOpeningPerFt4Sides = CSSharedFunctions.CustomValue("CalculateSMGOverallRoughOpeningPerFt4Sides", oCommon, oWindow)
        dSMGOverallRoughOpeningPerFt3Sides = CSSharedFunctions.CustomValue("CalculateSMGOverallRoughOpeningPerFt3Sides", oCommon, oWindow)
        dSingleBoxPerFtSL = CSSharedFunctions.CustomValue("CalculateSingleBoxPerFtSL", oCommon, oWindow)
        dCalculateNextLargestBoxSizePerFt3Sides = CSSharedFunctions.CustomValue("CalculateNextLargestBoxSizePerFt3Sides", oCommon, oWindow)
        dSMGOverallROWidth = CSSharedFunctions.CustomValue("GetSMGOverallROWidth", oCommon, oWindow)
        dSMGOverallROHeight = CSSharedFunctions.CustomValue("GetSMGOverallROHeight", oCommon, oWindow)
        'calculate total rough opening width
        dRoughOpeningWidth = CSSharedFunctions.CustomValue("GetRoughOpeningWidth", oCommon, oWindow)
        'calculate total rough opening height
        dRoughOpeningHeight = CSSharedFunctions.CustomValue("GetRoughOpeningHeight", oCommon, oWindow)
        'calculate the next largest BS width
        dNextLargestBSWidth = CSSharedFunctions.CustomValue("GetNextLargestBSWidth", oCommon, oWindow)
        'calculating the next largest BS Height
        dNextLargestBSHeight = CSSharedFunctions.CustomValue("GetNextLargestBSHeight", oCommon, oWindow)
        dNextLargestOverallBSWidth = CSSharedFunctions.CustomValue("GetNextLargestOverallBSWidth", oCommon, oWindow)
        dNextLargestOverallBSHeight = CSSharedFunctions.CustomValue("GetNextLargestOverallBSHeight", oCommon, oWindow)
        dSMGOverallBSWidth = CSSharedFunctions.CustomValue("GetSMGOverallBSWidth", oCommon, oWindow)
        dSMGOverallBSHeight = CSSharedFunctions.CustomValue("GetSMGOverallBSHeight", oCommon, oWindow)
        dSMGMullBoxWidth = CSSharedFunctions.CustomValue("CalculateSMGMullBoxWidth", oCommon, oWindow)
        dSMGMullBoxHeight = CSSharedFunctions.CustomValue("CalculateSMGMullBoxHeight", oCommon, oWindow)

        'This needs to stay at the top... very important for Casement
        dCasementBoxSizeNormExt = 0
        ' Width and height each padded by half a unit, for example 30 wide by 48 high gives 30.5 +
        ' 48.5 = 79. It is taken from the window itself, so it does not depend on the custom
        ' values above.
        dCasementBoxSizeNormExt = oWindow.Width + 0.5 + oWindow.Height + 0.5

        'Casement Direct Set
        dCasementDirectSet = 0
        ' Adds the group's mull box height, padded by 0.5, to itself. A box height of 40 gives
        ' 40.5 + 40.5 = 81.
        dCasementDirectSet = dSMGMullBoxHeight + 0.5 + dSMGMullBoxHeight + 0.5

        'If Prod = Heritage then set SL to = Wood, if prod = classic set = to classic
        If oWindow.SeriesName.ToString.Contains("Heritage") Then
            ' Series matching is by substring and the first match wins: a name containing
            ' "Heritage" maps to "Wood", then "Classic", then "Ultra". Any other series leaves the
            ' two-space placeholder, which later serves as the series key for bay and bow lookups.
            sSeriesDesc = "Wood"
        ElseIf oWindow.SeriesName.ToString.Contains("Classic") Then
            sSeriesDesc = "Classic"
        ElseIf oWindow.SeriesName.ToString.Contains("Ultra") Then
            sSeriesDesc = "Ultra"
        End If

        'BAY PRICING
        If bIsBay Then
            ' The bay's angle of deflection is read as text from the parent windowset. It is
            ' appended to the size description, for example "Classic-90", and the grouping rules
            ' below test it against "90".
            steDimension = oWindow.Dimensions("Angle of Deflection") 'Angle of deflection is part of the jamb unit
            sAngleOfDeflection = oWindow.ParentWindowset.Dimensions("Angle Of Deflection").CurrentAnswer.ToString
        End If

        sSizeDesc = ""
        ' For bays, a wood series with a clad profile is looked up under "Classic". sSizeDesc
        ' starts as the series description, so unclad wood stays "Wood".
        sSizeDesc = sSeriesDesc
        dROHeight = oWindow.Height
        If bIsDoubleHungBay Or bIsSingleHungBay Then
            If sSeriesDesc = "Wood" And sClad = "Yes" Then
                sSizeDesc = "Classic"
            End If
            sSize = sSizeDesc & "-" & sAngleOfDeflection
            ' The returned description is compared later with "Non-Oversized" and "Oversized". It
            ' decides whether the DH or casement bay gets a fixed table price or a per-foot price.
            ' The height used is the window's own height, not the group's.
            sRoughOpening = DataAccess.LookupDimAttr(sSize, "10", dSMGOverallBSWidth, dROHeight, rc)
        End If
        If bIsCasementBay Then
            If sSeriesDesc = "Wood" And sClad = "Yes" Then
                sSizeDesc = "Classic"
            End If
            sSize = sSizeDesc & "-" & sAngleOfDeflection
            sRoughOpening = DataAccess.LookupDimAttr(sSize, "8", dSMGOverallBSWidth, dROHeight, rc)
        End If
        If bIsCasementBow Then
            ' Casement bows look up their oversize description by series alone, with no angle. The
            ' result gates the fixed-price and per-foot branches of the bow block.
            sNosSplit = DataAccess.LookupDimAttr(sSeriesDesc, "9", dSMGOverallBSWidth, dROHeight, rc)
        End If

        If bIsDHSWExactMatchAsDH Or bIsDHSHExactMatchAsDH Then
            ' Either an exact width match or an exact height match to a DH counts as an exact
            ' match. The DH block's gating condition uses this flag.
            bIsDHExactMatch = True
        End If
        dRightExtensionMultiplier = 1
        If Not oWindow.ParentWindowset Is Nothing AndAlso Not oWindow.ParentWindowset.LayoutQuestions("Number Wide") Is Nothing Then
            ' The number of units wide on the windowset defaults to 1 when there is no such
            ' question. It multiplies sliding and transom prices, sets the walk-out bow width, and
            ' chooses the fiberglass door product line.
            dRightExtensionMultiplier = oWindow.ParentWindowset.LayoutQuestions("Number Wide").CurrentFloatValue
        End If
        If Not wintemp.ParentWindowset Is Nothing AndAlso Not wintemp.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
            dTotalNumberOfPanelsWide = wintemp.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
        End If

        'Pricing is based on the wrapping, not the model.
        sJambBase = GetQuestionCurrentBackEndValue(CType(oWindow.ParentCommon.Windows(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Jamb Base", False)

        ' Jamb answers come from the wrapping of the common's first window, so every window in the
        ' common is priced on the same jamb depth, base, build-up, casing and trim choices. Only
        ' the head-and-seat-board answer further down uses oWindow's own wrapping.
        sJambDepth = GetQuestionCurrentBackEndValue(CType(oWindow.ParentCommon.Windows(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Jamb Depth")

        sJambBuildUp = GetQuestionCurrentBackEndValue(CType(oWindow.ParentCommon.Windows(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Jamb Build-up")

        sExtCasing = GetQuestionCurrentBackEndValue(CType(oWindow.ParentCommon.Windows(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Exterior Casing/Accessories")

        sJambDepth2 = GetQuestionCurrentBackEndValue(CType(oWindow.ParentCommon.Windows(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Jamb Depth 2")

        sJambDepth3 = GetQuestionCurrentBackEndValue(CType(oWindow.ParentCommon.Windows(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Jamb Depth 3")

        sBrickMoldOtherDepth = GetQuestionCurrentBackEndValue(CType(oWindow.ParentCommon.Windows(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Other Jamb Depth")

        sCasingStops = GetQuestionCurrentBackEndValue(CType(oWindow.ParentCommon.Windows(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Casing Stops")

        sInstPrep = GetQuestionCurrentBackEndValue(CType(oWindow.ParentCommon.Windows(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Installation Prep")

        'Modern trim extension jamb
        sModernTrimEXTJMB = GetQuestionCurrentBackEndValue(CType(oWindow.ParentCommon.Windows(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Modern Trim Extension Jamb")


        dBrickMold = 0
        If sJambDepth <> "" Then
            ' The depth is parsed only when answered. An unanswered depth leaves 0, which fails
            ' every positive range test below, so most blocks then leave the price at 0.
            dBrickMold = Frac2Num(sJambDepth)
        End If

        sPKAtomMaterial = ""

        If bIsForgent Then
            If sJambDepth = "Other" AndAlso sJambDepth <> "" Then
                ' For Forgent units whose depth answer is "Other", the working depth comes from
                ' the Other Jamb Depth answer instead.
                dBrickMold = Frac2Num(sBrickMoldOtherDepth)
            End If
            If dBrickMold <= 4.5625 Then
                ' Forgent material code: 4.5625 or less gives "A" and anything larger gives "B".
                ' The code keys the wood extension-jamb rates in the Forgent lookups.
                sPKAtomMaterial = "A"
            ElseIf dBrickMold > 4.5625 Then
                sPKAtomMaterial = "B"
            End If
        End If

        dJambDepth2 = 0
        If sJambDepth2 <> "" Then
            dJambDepth2 = Frac2Num(sJambDepth2)
        End If

        dJambDepth3 = 0
        If sJambDepth3 <> "" Then
            dJambDepth3 = Frac2Num(sJambDepth3)
        End If

        'For corners take the biggest jamb as base
        If bIsCornerOnLeftSide Or bIsCornerOnRightSide Then
            ' For corner units the working depth becomes the largest of the three depths. With
            ' 4.5625, 6.5625 and 5, the first test picks 6.5625 and the second leaves it. With
            ' 4.5625, 5 and 6, the first test fails and the second picks 6. Equal second and third
            ' depths still end at that value through the second test.
            If dJambDepth2 > dBrickMold And dJambDepth2 > dJambDepth3 Then
                dBrickMold = dJambDepth2
            End If
            If dJambDepth3 > dBrickMold Then
                dBrickMold = dJambDepth3
            End If
        End If

        dBrickMoldLook = 0
        If sJambBase <> "" Then
            ' Jamb Base is parsed the same way and defaults to 0 when unanswered. In that case the
            ' vinyl adjusted depth equals the full working depth.
            dBrickMoldLook = Frac2Num(sJambBase)
        End If

        dJambBuildUp = 0
        If sJambBuildUp <> "" Then
            dJambBuildUp = Frac2Num(sJambBuildUp)
        End If

        If sExtCasing = "Stucco Casing (B8329)" Then
            ' Stucco casing takes 1.25 off the working depth before any range test, so 6.5625
            ' prices as 5.3125.
            dBrickMold = dBrickMold - 1.25
        End If

        sPanelThickness = GetQuestionCurrentBackEndValue(wintemp, "Unit", "Panel Thickness")

        bUnitUses2Extension = CC_UnitUses2Extension(oWindow)
        ' Door reductions stack: 2 for a unit using the 2-unit extension, plus 0.5 for a 2 1/4"
        ' panel or 1 for a 2 3/4" panel. For example, 6.5625 with a 2 3/4" panel and no 2-unit
        ' extension becomes 5.5625.
        If bisExteriorDoor Or bIsSwingingDoorTransom Or bIsPivotDoor Then
            If bUnitUses2Extension Then
                dBrickMold -= 2
            End If
            If sPanelThickness = "2 1/4""" Then
                dBrickMold = dBrickMold - 0.5
            End If
            If sPanelThickness = "2 3/4""" Then
                dBrickMold -= 1
            End If
        End If

        sNominalSize = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Nominal Size", False)

        sModel = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model")

        sOperator = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation")

        sExtJambHinging = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging")

        'needed for twin sash pricing
        sNosInTransomFrame = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Number of Sash in Transom Frame")

        ' This is the only jamb answer read from oWindow's own wrapping. "Walk Out" and "No Head
        ' Board, No Seat Board" change the bay and bow formulas below.
        sHopener = GetQuestionCurrentBackEndValue(CType(oWindow.ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Head and Seat Board")

        'Is Center Picture? Yes/No
        sCenterPicture = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Center Picture")

        'Which piece
        sWhichPiece = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Which Piece")

        'Frame Type
        sFrameType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Type")

        'Extension Jamb Species
        sExtensionJambSpecies = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Extension Jamb Species")

        sShapeCode = " "
        ' The display names of the call sizes are used only when both are answered. Otherwise both
        ' keep the two-space placeholder, which matches no "3-0"-style size and no "Custom".
        dimCallWidth = oWindow.Dimensions("Call Width")
        dimCallHeight = oWindow.Dimensions("Call Height")
        If Not dimCallWidth.CurrentAnswer Is Nothing AndAlso Not dimCallHeight.CurrentAnswer Is Nothing Then
            sCallWidth = oWindow.Dimensions("Call Width").CurrentAnswer.DisplayName
            sCallHeight = oWindow.Dimensions("Call Height").CurrentAnswer.DisplayName
        End If

        'Decide whether to use SDOOR OR DDOOR JAMB Unit
        If sSashMaterial = "Fiberglass" Then
            If dRightExtensionMultiplier = 2 Then
                sDoorProductLine = "DDOOR"
            ElseIf dRightExtensionMultiplier = 1 And sExtJambHinging = "SDLT" Then
                sDoorProductLine = "SDLT"
            Else
                sDoorProductLine = "SDOOR"
            End If
        End If

        answer = False
        ' True only for modern-trim crank-out or push-out units outside direct-set frames whose
        ' working depth is exactly 4.5625. The casement ranges 2.625–4.5 and 4.625–24 exclude
        ' 4.5625, so this flag is what lets that depth through. The modern-trim step at the end
        ' then charges only the increase.
        If sModernTrimEXTJMB = "Yes" And (sModel.Contains("Crank Out") Or sModel.Contains("Push Out")) And Not sFrameType.Contains("Direct Set") And dBrickMold = 4.5625 Then
            answer = True
        End If

        'Jamb grouping
        If bIsBay Or bIsCasementBow Then

            ' Bay and bow grouping starts with every flag at "N" and every width at 0. A missing
            ' center picture therefore leaves CenterFrameWidth at 0, which matches none of the
            ' center widths tested below.
            GroupingObject = "N"
            GroupingObjectFullFrame = "N"
            GroupingObjectFullFrameHeight = "N"
            IndividualFrameWidth = 0
            CenterFrameWidth = 0
            OverallFrameHeight = 0
            If bIsCasementBow Then
                ' Bows read "Individual Frame Width" and bays read "Flanker Frame Width" from the
                ' parent windowset.
                IndividualFrameWidth = oWindow.ParentWindowset.Dimensions("Individual Frame Width").Value
            Else
                IndividualFrameWidth = oWindow.ParentWindowset.Dimensions("Flanker Frame Width").Value
            End If
            If sCenterPicture = "Yes" Then
                dimCenterFrame = oWindow.ParentWindowset.Dimensions("Center Frame Width")
                CenterFrameWidth = dimCenterFrame.Value
            End If
            OverallFrameHeight = oWindow.Height
            ' Vinyl casement bay. Flanker widths of 17.5 or 23.5 group at non-90 angles, but only
            ' 17.5 groups at 90.
            If bISVINYL And bIsCasementBay Then
                If sAngleOfDeflection <> "90" Then
                    If IndividualFrameWidth = 17.5 Or IndividualFrameWidth = 23.5 Then
                        GroupingObject = "Y"
                    End If
                ElseIf sAngleOfDeflection = "90" AndAlso IndividualFrameWidth = 17.5 Then
                    GroupingObject = "Y"
                End If
                'Jamb grouping for full frame
                If (sCenterPicture = "Yes" And bISVINYL = True And bIsCasementBay) AndAlso (CenterFrameWidth = 47.5 Or CenterFrameWidth = 71.5) Then
                    GroupingObjectFullFrame = "Y"
                End If
                ' Vinyl casement heights group for call heights 3-0 through 5-0 in half-foot
                ' steps. Non-vinyl casements below also accept 5-6 and 6-0.
                If sCallHeight = "3-0" Or sCallHeight = "3-6" Or sCallHeight = "4-0" Or sCallHeight = "4-6" Or sCallHeight = "5-0" Then
                    GroupingObjectFullFrameHeight = "Y"
                End If
                ' Without a center picture, flanker and height grouping are enough. With one, the
                ' center frame must also be 47.5 or 71.5.
                If Not (sCenterPicture = "Yes") And GroupingObject = "Y" And GroupingObjectFullFrameHeight = "Y" Then
                    sSidejamb3Times = "Y"
                ElseIf sCenterPicture = "Yes" And GroupingObject = "Y" And GroupingObjectFullFrame = "Y" And GroupingObjectFullFrameHeight = "Y" Then
                    sSidejamb3Times = "Y"
                End If
            ElseIf bISVINYL And bIsCasementBow Then
                ' Vinyl casement bows group on individual widths of 17.5 or 23.5 plus the same 3-0
                ' to 5-0 heights. They set the casement flag that the walk-out bow formula reads.
                If IndividualFrameWidth = 17.5 Or IndividualFrameWidth = 23.5 Then
                    GroupingObject = "Y"
                End If
                If sCallHeight = "3-0" Or sCallHeight = "3-6" Or sCallHeight = "4-0" Or sCallHeight = "4-6" Or sCallHeight = "5-0" Then
                    GroupingObjectFullFrameHeight = "Y"
                End If
                If GroupingObject = "Y" And GroupingObjectFullFrameHeight = "Y" Then
                    sCasementSidejamb3Times = "Y"
                End If
            ElseIf bISVINYL And (bIsDoubleHungBay Or bIsSingleHungBay) Then
                ' Vinyl DH and SH bays need all three to group: a flanker of 17.5 or 23.5, a
                ' center frame of 47.5 or 59.5, and a call height of 4-6 or 5-0. There is no
                ' separate no-center-picture case.
                If IndividualFrameWidth = 17.5 Or IndividualFrameWidth = 23.5 Then
                    GroupingObject = "Y"
                End If
                If CenterFrameWidth = 47.5 Or CenterFrameWidth = 59.5 Then
                    GroupingObjectFullFrame = "Y"
                End If
                If sCallHeight = "4-6" Or sCallHeight = "5-0" Then
                    GroupingObjectFullFrameHeight = "Y"
                End If
                If GroupingObject = "Y" And GroupingObjectFullFrame = "Y" And GroupingObjectFullFrameHeight = "Y" Then
                    sSidejamb3Times = "Y"
                End If
            ElseIf Not bISVINYL And bIsCasementBow Then
                'This sector is for all non-vinyl casement bows
                If sCallWidth = "1-8 (N-Series)" Or sCallWidth = "2-0 (W-Series)" Then
                    ' Non-vinyl bows group on call width text rather than frame width, either "1-8
                    ' (N-Series)" or "2-0 (W-Series)", with heights 3-0 to 6-0.
                    GroupingObject = "Y"
                End If
                If sCallHeight = "3-0" Or sCallHeight = "3-6" Or sCallHeight = "4-0" Or sCallHeight = "4-6" Or sCallHeight = "5-0" Or sCallHeight = "5-6" Or sCallHeight = "6-0" Then
                    GroupingObjectFullFrameHeight = "Y"
                End If
                If GroupingObject = "Y" And GroupingObjectFullFrameHeight = "Y" Then
                    sCasementSidejamb3Times = "Y"
                End If
            ElseIf Not bISVINYL And bIsCasementBay Then
                'These are for all non-vinyl casement bay
                If sAngleOfDeflection <> "90" Then
                    'This section is for all Angle of Deflections that are non-90 degrees
                    If sCallWidth = "2-0 (W-Series)" Then
                        ' Non-vinyl casement bays: non-90 angles group only on the W-series 2-0
                        ' width, and 90-degree bays only on the S-series 1-4 width. Center
                        ' pictures must be 48 or 72 wide.
                        GroupingObject = "Y"
                    End If
                ElseIf sAngleOfDeflection = "90" AndAlso sCallWidth = "1-4 (S-Series)" Then
                    GroupingObject = "Y"
                End If
                If sCenterPicture = "Yes" AndAlso (CenterFrameWidth = 48 Or CenterFrameWidth = 72) Then
                    GroupingObjectFullFrame = "Y"
                End If
                If sCallHeight = "3-0" Or sCallHeight = "3-6" Or sCallHeight = "4-0" Or sCallHeight = "4-6" Or sCallHeight = "5-0" Or sCallHeight = "5-6" Or sCallHeight = "6-0" Then
                    GroupingObjectFullFrameHeight = "Y"
                End If
                If Not (sCenterPicture = "Yes") And GroupingObject = "Y" And GroupingObjectFullFrameHeight = "Y" Then
                    sSidejamb3Times = "Y"
                ElseIf sCenterPicture = "Yes" And GroupingObject = "Y" And GroupingObjectFullFrame = "Y" And GroupingObjectFullFrameHeight = "Y" Then
                    sSidejamb3Times = "Y"
                End If
            ElseIf Not bISVINYL And (bIsDoubleHungBay Or bIsSingleHungBay) Then
                'These are for all non-vinyl DH/SH bays
                If IndividualFrameWidth = 21.5 Or IndividualFrameWidth = 25.5 Then
                    ' Non-vinyl DH and SH bays group on actual frame sizes: flankers 21.5 or 25.5,
                    ' centers 53.5 or 61.5, and overall heights 52.4375 or 56.4375.
                    GroupingObject = "Y"
                End If
                If sCenterPicture = "Yes" AndAlso (CenterFrameWidth = 53.5 Or CenterFrameWidth = 61.5) Then
                    GroupingObjectFullFrame = "Y"
                End If
                If OverallFrameHeight = 52.4375 Or OverallFrameHeight = 56.4375 Then
                    GroupingObjectFullFrameHeight = "Y"
                End If
                ' One combination qualifies on its own, without the other flags: a 25.5 flanker, a
                ' 61.5 center and a 64.4375 height with a center picture.
                If sCenterPicture = "Yes" And (IndividualFrameWidth = 25.5 And CenterFrameWidth = 61.5 And OverallFrameHeight = 64.4375) Then
                    sSidejamb3Times = "Y"
                ElseIf sCenterPicture = "Yes" And GroupingObject = "Y" And GroupingObjectFullFrame = "Y" And GroupingObjectFullFrameHeight = "Y" Then
                    sSidejamb3Times = "Y"
                End If
            End If
        End If

        'Non-vinyl pricing
        If Not bISVINYL And Not bIsVivante Then
            ' Non-vinyl branch, which also excludes Vivante. The blocks below are separate If
            ' statements and not an ElseIf chain, so a unit can match several of them. Each later
            ' match replaces dExtJmbPrice, and the tilt-turn depth snap changes dBrickMold for
            ' every block after it.
            bIsStandardRoundTop = CC_IsStandardRoundTop(oWindow)

            'Casements
            If bISCASEMENT And Not bIsCasementBay And Not bIsCasementBow And Not bIsInswingCasement And Not bIsInswingFrenchCasement Or bIsVistaLuxeDirectSet Then
                ' Entry needs a casement that is not a bay, bow, inswing or inswing French
                ' casement. Because And binds tighter than Or, a VistaLuxe direct set enters
                ' regardless of those flags. Inside, rectangles are priced unless they are a
                ' casement awning transom in a direct-set frame.
                If bIsRectangle And Not (bIsCasementAwningTransom = True And sFrameType.Contains("Direct Set")) Then
                    If Not bIsOversized Then
                        ' Read as (2.625 to 4.5) or (4.625 to 24) or the modern-trim flag. A depth
                        ' of 4.5625 therefore qualifies only when the flag is set, and one above
                        ' 24 never does.
                        If dBrickMold >= 2.625 And dBrickMold <= 4.5 Or dBrickMold >= 4.625 And dBrickMold <= 24 Or answer Then
                            dRate = DataAccess.LookupPricingDim(sScale, "5", dBrickMold, 0, rc, iPriceBookID)
                            If bIsMultiWideCasementPricing Then
                                ' Price is the per-foot box size times the table "5" rate for the
                                ' depth: the multi-wide overall size when multi-wide casement
                                ' pricing applies, otherwise the next largest box size. Both are
                                ' rounded up with a 0.05 step.
                                dExtJmbPrice = dOverallMultiWideBoxSizePerFt * dRate
                                dExtJmbPrice = MathHelpers.Round(dExtJmbPrice, 0.05, GeneralMath.RoundDirection.Up)
                            ElseIf Not bIsMultiWideCasementPricing Then
                                dExtJmbPrice = dCalculateNextLargestBSPerFt * dRate
                                dExtJmbPrice = MathHelpers.Round(dExtJmbPrice, 0.05, GeneralMath.RoundDirection.Up)
                            End If
                        End If
                    ElseIf bIsOversized And dBrickMold >= 5.25 Then
                        ' Oversized rectangles need at least 5.25 of depth. They use table "9" and
                        ' the plain box size per foot, not the next largest size.
                        dRate = DataAccess.LookupPricingDim(sScale, "9", dBrickMold, 0, rc, iPriceBookID)
                        If bIsMultiWideCasementPricing Then
                            dExtJmbPrice = dOverallMultiWideBoxSizePerFt * dRate
                        ElseIf Not bIsMultiWideCasementPricing Then
                            dExtJmbPrice = dCalculateBoxSizePerFt * dRate
                        End If
                        dExtJmbPrice = MathHelpers.Round(dExtJmbPrice, 0.05, GeneralMath.RoundDirection.Up)
                    End If
                ElseIf Not bIsRectangle And Not bIsStandardRoundTop And Not bIsCasementAwningTransom And dBrickMold >= 5.25 Then
                    ' Non-rectangular, non-standard round tops take a flat base charge from the
                    ' radius base-charge row plus the box perimeter times the table "7" rate.
                    ' Non-oversized units round up to whole units and oversized ones to 0.05.
                    dRate = DataAccess.LookupPricingAttr("Ext Jambs - Radius Base Charge Non-Vinyl 2017", "0", sScale, "", iPriceBookID)
                    dRate2 = DataAccess.LookupPricingDim(sScale, "7", dBrickMold, 0, rc, iPriceBookID)
                    If bIsMultiWideCasementPricing Then
                        dExtJmbPrice = dRate + dOverallMultiWideBoxSizePerFt * dRate2
                    ElseIf Not bIsMultiWideCasementPricing Then
                        dExtJmbPrice = dRate + dCalculateBoxSizePerFt * dRate2
                    End If
                    If Not bIsOversized Then
                        dExtJmbPrice = MathHelpers.Round(dExtJmbPrice, 1, GeneralMath.RoundDirection.Up)
                    End If
                    If bIsOversized Then
                        dExtJmbPrice = MathHelpers.Round(dExtJmbPrice, 0.05, GeneralMath.RoundDirection.Up)
                    End If
                End If
            End If

            'Inswing casements
            If bIsInswingCasement Or bIsInswingFrenchCasement Then
                ' Inswing casements price only from 4.75 of depth. Non-oversized rectangles stop
                ' at 7, while oversized ones have no upper limit.
                If bIsRectangle Then
                    If Not bIsOversized Then
                        If dBrickMold >= 4.75 And dBrickMold <= 7 Then
                            dRate = DataAccess.LookupPricingDim(sScale, "25", dBrickMold, 0, rc, iPriceBookID)
                            If bIsInswingCasement Then
                                ' Plain inswing casements recompute their perimeter as twice the
                                ' next largest width less 0.5 plus the height, in feet. For
                                ' example, 30.5 by 60 gives (30 + 60) × 2 / 12 = 15. Inswing
                                ' French casements keep the custom value.
                                dNextLargestOverallBoxSizePerFt = (dNextLargestBSWidth - 0.5 + dNextLargestBSHeight) * 2 / 12
                                dNextLargestOverallBoxSizePerFt = MathHelpers.Round(dNextLargestOverallBoxSizePerFt, 0.01, GeneralMath.RoundDirection.Nearest)
                            End If
                            dExtJmbPrice = dNextLargestOverallBoxSizePerFt * dRate
                            dExtJmbPrice = MathHelpers.Round(dExtJmbPrice, 1, GeneralMath.RoundDirection.Up)
                        End If
                    ElseIf bIsOversized And dBrickMold >= 4.75 Then
                        dRate = DataAccess.LookupPricingDim(sScale, "25", dBrickMold, 0, rc, iPriceBookID)
                        ' Oversized inswing rectangles are priced on the group's overall box size
                        ' per foot and rounded up to whole units.
                        dExtJmbPrice = dSMGOverallBoxSizePerFt * dRate
                        dExtJmbPrice = MathHelpers.Round(dExtJmbPrice, 1, GeneralMath.RoundDirection.Up)
                    End If
                ElseIf Not bIsRectangle And Not bIsStandardRoundTop And Not bIsCasementAwningTransom And dBrickMold >= 5.25 Then
                    ' Radius inswing units follow the same base-charge-plus-table "7" formula as
                    ' other radius casements, but always on the group's overall box size.
                    dRate = DataAccess.LookupPricingAttr("Ext Jambs - Radius Base Charge Non-Vinyl 2017", "0", sScale, "", iPriceBookID)
                    dRate2 = DataAccess.LookupPricingDim(sScale, "7", dBrickMold, 0, rc, iPriceBookID)
                    dExtJmbPrice = dRate + dSMGOverallBoxSizePerFt * dRate2
                    If Not bIsOversized Then
                        dExtJmbPrice = MathHelpers.Round(dExtJmbPrice, 1, GeneralMath.RoundDirection.Up)
                    End If
                    If bIsOversized Then
                        dExtJmbPrice = MathHelpers.Round(dExtJmbPrice, 0.05, GeneralMath.RoundDirection.Up)
                    End If
                End If
            End If

            'Casement bay
            If bIsCasementBay Then
                If dBrickMold >= 5.25 And dBrickMold <= 7.5625 And sRoughOpening = "Non-Oversized" And Not (sHopener = "Walk Out") Then
                    ' Non-oversized bays 5.25 to 7.5625 deep without a walk-out board get a fixed
                    ' price from table "19". It is keyed by the series-and-angle description and
                    ' looked up by overall box width and window height.
                    dExtJmbPrice = DataAccess.LookupPricingDim(sSize, "19", dSMGOverallBSWidth, dROHeight, rc, iPriceBookID)
                ElseIf (dBrickMold > 7.5625 And sRoughOpening = "Non-Oversized" Or sRoughOpening = "Oversized") And Not (sHopener = "Walk Out") Then
                    ' The four-side rough opening is recomputed here in place. For example, an
                    ' overall rough-opening width of 100 and height of 60 gives (103.25 + 59.5) ×
                    ' 2 / 12 = 27.125. The tilt-turn block later reads this variable, and so does
                    ' the casement bow block when a unit is both a casement bay and a casement
                    ' bow.
                    dSMGOverallRoughOpeningPerFt4Sides = (dSMGOverallROWidth + 3.25 + dRoughOpeningHeight - 0.5) * 2 / 12
                    dRate = DataAccess.LookupPricingDim(sScale, "20", dBrickMold, 0, rc, iPriceBookID)
                    dExtJmbPrice = dSMGOverallRoughOpeningPerFt4Sides * dRate
                    dExtJmbPrice = MathHelpers.Round(dExtJmbPrice, 0.05, GeneralMath.RoundDirection.Up)
                ElseIf dBrickMold > 4.5625 And dBrickMold <= 24 And sHopener = "Walk Out" Then
                    ' Walk-out bays price from just above 4.5625 up to 24, using table "9" times
                    ' the group's overall box size. The rough-opening result plays no part here.
                    dRate = DataAccess.LookupPricingDim(sScale, "9", dBrickMold, 0, rc, iPriceBookID)
                    dExtJmbPrice = dSMGOverallBoxSizePerFt * dRate
                    dExtJmbPrice = MathHelpers.Round(dExtJmbPrice, 0.05, GeneralMath.RoundDirection.Up)
                End If
                If sHopener = "No Head Board, No Seat Board" Then
                    ' Without head or seat boards, whichever price the bay branch produced is
                    ' halved, for example 120 becomes 60. An unmatched branch leaves 0, which
                    ' stays 0.
                    dExtJmbPrice /= 2
                End If
            End If

            'Casement bow
            If bIsCasementBow Then
                If dBrickMold >= 5.25 And dBrickMold <= 7.5625 And sNosSplit = "Non-Oversized" And Not (sHopener = "Walk Out") Then
                    dExtJmbPrice = DataAccess.LookupPricingDim(sSeriesDesc, "22", dSMGOverallBSWidth, dROHeight, rc, iPriceBookID)
                ElseIf (dBrickMold > 7.5625 And sNosSplit = "Non-Oversized" Or sNosSplit = "Oversized") And Not (sHopener = "Walk Out") Then
                    ' Non-walk-out oversized bows, or bows deeper than 7.5625, use table "20" over
                    ' the four-side rough opening. That value is the custom one unless the
                    ' casement bay block above has already rewritten it.
                    dRate = DataAccess.LookupPricingDim(sScale, "20", dBrickMold, 0, rc, iPriceBookID)
                    dExtJmbPrice = dSMGOverallRoughOpeningPerFt4Sides * dRate
                    dExtJmbPrice = MathHelpers.Round(dExtJmbPrice, 0.05, GeneralMath.RoundDirection.Up)
                ElseIf dBrickMold >= 5.25 And dBrickMold <= 24 And sHopener = "Walk Out" Then
                    dRate = DataAccess.LookupPricingDim(sScale, "9", dBrickMold, 0, rc, iPriceBookID)
                    If sCasementSidejamb3Times = "N" Then
                        ' Walk-out bows: ungrouped units use the next largest width times the
                        ' number wide, plus the height. Grouped units use the overall box sizes.
                        ' For example, a width of 24, three wide and a height of 48 give (72 + 48)
                        ' × 2 / 12 = 20. This overwrites dCalculateBoxSizePerFt for every later
                        ' block.
                        dCalculateBoxSizePerFt = (dNextLargestBSWidth * dRightExtensionMultiplier + dNextLargestBSHeight) * 2 / 12
                    ElseIf sCasementSidejamb3Times = "Y" Then
                        dCalculateBoxSizePerFt = (dSMGOverallBSWidth + dSMGOverallBSHeight) * 2 / 12
                    End If
                    dExtJmbPrice = dCalculateBoxSizePerFt * dRate
                    dExtJmbPrice = MathHelpers.Round(dExtJmbPrice, 0.05, GeneralMath.RoundDirection.Up)
                End If
                If sHopener = "No Head Board, No Seat Board" Then
                    dExtJmbPrice /= 2
                End If
            End If

            'Double hung products
            If bIsDHProduct And Not bIsBay And Not (sModel = "Magnum") And Not (sModel = "Old World Classic") And Not (sModel = "Majesta") Then
                ' Standard DH products, excluding bays and the Magnum, Old World Classic and
                ' Majesta models. All three rates are fetched up front for the working depth and
                ' then shared by the branches below.
                dDHRate = DataAccess.LookupPricingDim(sScale, "5", dBrickMold, 0, rc, iPriceBookID)
                dNominalSizeRate = DataAccess.LookupPricingDim(sNominalSize, "10", dBrickMold, 0, rc, iPriceBookID)
                dSlidingRate = DataAccess.LookupPricingDim(sScale, "12", dBrickMold, 0, rc, iPriceBookID)
                If bIsRectangle Then
                    If Not bIsOversized Then
                        ' The first range, 4.5625 to 7.5625, skips transom, slider and sliding
                        ' units. A studio that is an exact DH match is let back in, because And
                        ' binds tighter than Or.
                        If dBrickMold >= 4.5625 And dBrickMold <= 7.5625 And (Not (bIsBay Or bIsDoubleSingleHungTransom Or bIsDoubleSlider Or bIsSingleSliding Or bIsDoubleSliding) Or (bIsDHSHExactMatchAsDH Or bIsDHExactMatch) And bIsDoubleSingleHungStudio) Then
                            ' Multi-wide extension-jamb pricing, or a single-wide custom-size
                            ' unit, uses the next largest rough opening. Any other case uses the
                            ' group's overall rough opening. Both are rounded up with a 0.1 step.
                            If bIsMultiWideXjmbPricing Or dRightExtensionMultiplier = 1 And bIsCustomSizeUnit Then
                                dExtJmbPrice = dCalculateNextLargestROPerFtDH * dDHRate
                                dExtJmbPrice = MathHelpers.Round(dExtJmbPrice, 0.1, GeneralMath.RoundDirection.Up)
                            ElseIf Not bIsMultiWideXjmbPricing Then
                                dExtJmbPrice = dSMGOverallRoughOpeningPerFt * dDHRate
                                dExtJmbPrice = MathHelpers.Round(dExtJmbPrice, 0.1, GeneralMath.RoundDirection.Up)
                            End If
                        ElseIf (bIsDoubleSlider Or bIsSingleSliding Or bIsDoubleSliding) And (dBrickMold > 4.5625 And dBrickMold <= 7.5625) Then
                            dRate = DataAccess.LookupPricingDim(sNominalSize, "10", dBrickMold, 0, rc, iPriceBookID)
                            ' Double sliders just above 4.5625 and up to 7.5625 take the
                            ' nominal-size table "10" rate as a flat price. Single and double
                            ' sliding units replace it with box size times the sliding rate times
                            ' the number wide.
                            dExtJmbPrice = dNominalSizeRate
                            If bIsSingleSliding Or bIsDoubleSliding Then
                                dExtJmbPrice = dCalculateBoxSizePerFt * dSlidingRate * dRightExtensionMultiplier
                                dExtJmbPrice = MathHelpers.Round(dExtJmbPrice, 0.05, GeneralMath.RoundDirection.Up)
                            End If
                        ElseIf bIsDoubleSingleHungTransom And (dBrickMold > 4.5625 And dBrickMold <= 7.5625) Then
                            dExtJmbPrice = dSMGOverallRoughOpeningPerFt * dDHRate
                            dExtJmbPrice = MathHelpers.Round(dExtJmbPrice, 0.1, GeneralMath.RoundDirection.Up)
                        ElseIf dBrickMold >= 7.5625 And dBrickMold <= 10 And Not bIsDoubleSingleHungTransom And Not bIsDoubleSlider And Not bIsSingleSliding And Not bIsDoubleSliding Then
                            dExtJmbPrice = dSMGOverallRoughOpeningPerFt * dDHRate
                            dExtJmbPrice = MathHelpers.Round(dExtJmbPrice, 0.1, GeneralMath.RoundDirection.Up)
                        ElseIf dBrickMold >= 7.5625 And dBrickMold <= 24 And (bIsDoubleSlider Or bIsSingleSliding Or bIsDoubleSliding) Then
                            dExtJmbPrice = dSingleBoxPerFtSL * dDHRate
                            dExtJmbPrice = MathHelpers.Round(dExtJmbPrice, 0.1, GeneralMath.RoundDirection.Up)
                        ElseIf dBrickMold >= 7.5625 And dBrickMold <= 10 And bIsDoubleSingleHungTransom Then
                            dExtJmbPrice = dSMGOverallRoughOpeningPerFt * dDHRate
                            ' Double and single hung transoms round first and then multiply by the
                            ' number wide. For example, 12.34 becomes 12.4 and, two wide, 24.8.
                            dExtJmbPrice = MathHelpers.Round(dExtJmbPrice, 0.1, GeneralMath.RoundDirection.Up) * dRightExtensionMultiplier
                        ElseIf dBrickMold >= 10.0625 And dBrickMold <= 24 And Not bIsDoubleSingleHungTransom And Not bIsDoubleSlider And Not bIsSingleSliding And Not bIsDoubleSliding Then
                            dExtJmbPrice = dCalculateNextLargestROPerFtDH * dDHRate
                            dExtJmbPrice = MathHelpers.Round(dExtJmbPrice, 0.1, GeneralMath.RoundDirection.Up)
                        ElseIf dBrickMold >= 10.0625 And dBrickMold <= 24 And bIsDoubleSingleHungTransom Then
                            dExtJmbPrice = dCalculateNextLargestROPerFtDH * dDHRate
                            dExtJmbPrice = MathHelpers.Round(dExtJmbPrice, 0.1, GeneralMath.RoundDirection.Up) * dRightExtensionMultiplier
                        End If
                    ElseIf bIsOversized And dBrickMold >= 5.25 Then
                        ' Oversized DH rectangles from 5.25 use the sliding rate over the box size
                        ' times the number wide, whatever the DH subtype.
                        dExtJmbPrice = dCalculateBoxSizePerFt * dSlidingRate * dRightExtensionMultiplier
                        dExtJmbPrice = MathHelpers.Round(dExtJmbPrice, 0.05, GeneralMath.RoundDirection.Up)
                    End If
                ElseIf Not bIsRectangle And Not bIsStandardRoundTop And Not bIsDoubleSingleHungTransom And dBrickMold >= 5.25 Then
                    ' Non-rectangular DH units that are not standard round tops or transoms take
                    ' the radius base charge plus table "7" over the group's overall box size.
                    dRate = DataAccess.LookupPricingAttr("Ext Jambs - Radius Base Charge Non-Vinyl 2017", "0", sScale, "", iPriceBookID)
                    dRate2 = DataAccess.LookupPricingDim(sScale, "7", dBrickMold, 0, rc, iPriceBookID)
                    dExtJmbPrice = dRate + dSMGOverallBoxSizePerFt * dRate2
                    If Not bIsOversized Then
                        dExtJmbPrice = MathHelpers.Round(dExtJmbPrice, 1, GeneralMath.RoundDirection.Up)
                    End If
                    If bIsOversized Then
                        dExtJmbPrice = MathHelpers.Round(dExtJmbPrice, 0.05, GeneralMath.RoundDirection.Up)
                    End If
                End If
            End If

            'Double hung and single hung bays
            If bIsDoubleHungBay Or bIsSingleHungBay Then
                If dBrickMold >= 5.25 And dBrickMold <= 7.5625 And sRoughOpening = "Non-Oversized" And Not (sHopener = "Walk Out") Then
                    ' Non-oversized DH and SH bays 5.25 to 7.5625 deep without a walk-out board
                    ' get a fixed price from table "23". It is keyed by the size description and
                    ' looked up by overall box width and window height.
                    dExtJmbPrice = DataAccess.LookupPricingDim(sSize, "23", dSMGOverallBSWidth, dROHeight, rc, iPriceBookID)
                ElseIf (dBrickMold > 7.5625 And sRoughOpening = "Non-Oversized" Or sRoughOpening = "Oversized") And Not (sHopener = "Walk Out") And Not bIsMultiWideXjmbPricing Then
                    dRate = DataAccess.LookupPricingDim(sScale, "20", dBrickMold, 0, rc, iPriceBookID)
                    ' Deeper or oversized bays, when multi-wide pricing is off, use the group's
                    ' mull box perimeter in feet. For example, 100 by 60 gives 320 / 12 ≈ 26.67
                    ' feet times the table "20" rate.
                    dExtJmbPrice = (dSMGMullBoxWidth + dSMGMullBoxHeight) * 2 / 12 * dRate
                    dExtJmbPrice = MathHelpers.Round(dExtJmbPrice, 0.05, GeneralMath.RoundDirection.Up)
                ElseIf dBrickMold >= 5.25 And dBrickMold <= 24 And sHopener = "Walk Out" Then
                    dRate = DataAccess.LookupPricingDim(sScale, "9", dBrickMold, 0, rc, iPriceBookID)
                    dExtJmbPrice = dSMGOverallBoxSizePerFt * dRate
                    dExtJmbPrice = MathHelpers.Round(dExtJmbPrice, 0.1, GeneralMath.RoundDirection.Up)
                End If
                If sHopener = "No Head Board, No Seat Board" Then
                    dExtJmbPrice /= 2
                End If
            End If

            'Magnum, Old World Classic and Majesta
            If bIsDHProduct And (sModel = "Magnum" Or sModel = "Old World Classic" Or sModel = "Majesta") Then
                ' Magnum, Old World Classic and Majesta DH models share table "13". Rectangles are
                ' priced only past 5.5625 of depth for Magnum and past 6.5625 for the other two;
                ' shallower units stay at whatever earlier blocks set.
                dMagnumRate = DataAccess.LookupPricingDim(sScale, "13", dBrickMold, 0, rc, iPriceBookID)
                If bIsRectangle Then
                    ' The Magnum rectangle price uses the next largest Magnum DH rough opening per
                    ' foot.
                    If dBrickMold > 5.5625 And sModel = "Magnum" Or dBrickMold > 6.5625 And Not (sModel = "Magnum") Then
                        dExtJmbPrice = dNextLargestROPerFtMDH * dMagnumRate
                        dExtJmbPrice = MathHelpers.Round(dExtJmbPrice, 0.1, GeneralMath.RoundDirection.Up)
                    End If
                ElseIf Not bIsRectangle Then
                    ' Non-rectangular Magnum-family units take the radius base charge plus the
                    ' table "7" rate over the box size, rounded up with a 0.1 step.
                    dRate = DataAccess.LookupPricingAttr("Ext Jambs - Radius Base Charge Non-Vinyl 2017", "0", sScale, "", iPriceBookID)
                    dRate2 = DataAccess.LookupPricingDim(sScale, "7", dBrickMold, 0, rc, iPriceBookID)
                    dExtJmbPrice = dRate + dCalculateBoxSizePerFt * dRate2
                    dExtJmbPrice = MathHelpers.Round(dExtJmbPrice, 0.1, GeneralMath.RoundDirection.Up)
                End If
            End If

            'Tilt turn
            If bIsTiltTurn Then
                ' Tilt-turn rates are fetched before any depth snap. The table "14" rate therefore
                ' reflects the unsnapped depth, while every lookup after the snap sees the new
                ' value.
                dTiltTurnMetalRate = DataAccess.LookupPricingAttr(sScale, "618", "-", "-", iPriceBookID)
                dTiltTurnRate = DataAccess.LookupPricingDim(sScale, "14", dBrickMold, 0, rc, iPriceBookID)
                ' Only for Ultra with this exact build-up: the working depth drops to the tier
                ' below it. For example, 9 becomes 7.6875 and 12 becomes 10, and a depth above 24
                ' is left as it is. The change persists into every later block, including the
                ' door, direct-set and modern-trim steps.
                If bIsUltra And sJambBuildUp = "6 9/16"" Metal w/ Wood to the Interior" Then
                    If dBrickMold <= 7.6875 Then
                        dBrickMold = 4.6875
                    ElseIf dBrickMold <= 10 Then
                        dBrickMold = 7.6875
                    ElseIf dBrickMold <= 15 Then
                        dBrickMold = 10
                    ElseIf dBrickMold <= 20 Then
                        dBrickMold = 15
                    ElseIf dBrickMold <= 24 Then
                        dBrickMold = 20
                    End If
                End If
                ' Matched by substring, so the "w/ Wood to the Interior" build-up also qualifies.
                ' This price is metal rate times box perimeter, or times the four-side rough
                ' opening for multi-wide tilt-turns, rounded to the nearest 0.01.
                If bIsUltra And sJambBuildUp.Contains("6 9/16"" Metal") Then
                    If bIsMultiWideTiltTurn Then
                        dExtJmbPrice = MathHelpers.Round(dSMGOverallRoughOpeningPerFt4Sides * dTiltTurnMetalRate, 0.01, GeneralMath.RoundDirection.Nearest)
                    Else
                        dExtJmbPrice = MathHelpers.Round(dCalculateBoxSizePerFt * dTiltTurnMetalRate, 0.01, GeneralMath.RoundDirection.Nearest)
                    End If
                End If
                ' Rectangles only. Heritage qualifies when the depth differs from the base or is
                ' exactly 4.5625. Ultra qualifies above 4.5625 unless the build-up is exactly one
                ' of the two plain metal strings. Because of +=, an Ultra with the "Metal w/ Wood"
                ' build-up gets this wood charge on top of the metal price.
                If bIsRectangle AndAlso (bIsHeritage And (Not (sJambDepth = sJambBase) Or dBrickMold = 4.5625) Or bIsUltra And dBrickMold > 4.5625 And Not (sJambBuildUp = "4 9/16"" Metal" Or sJambBuildUp = "6 9/16"" Metal")) Then
                    If bIsMultiWideTiltTurn Then
                        dExtJmbPrice += dSMGOverallRoughOpeningPerFt4Sides * dTiltTurnRate
                        dExtJmbPrice = MathHelpers.Round(dExtJmbPrice, 0.1, GeneralMath.RoundDirection.Up)
                    Else
                        dExtJmbPrice += dCalculateBoxSizePerFt * dTiltTurnRate
                        dExtJmbPrice = MathHelpers.Round(dExtJmbPrice, 0.1, GeneralMath.RoundDirection.Up)
                    End If
                End If
            End If

            'Exterior and pivot doors
            If (bisExteriorDoor Or bIsPivotDoor) And (Not (dTotalNumberOfPanelsWide = 3) Or dTotalNumberOfPanelsWide = 3 And (bIsRemodWidth And bIsRemodHeight)) And Not (dTotalNumberOfPanelsWide = 4) And Not (sNominalSize = "Oversized") Then
                ' Ordinary doors only: not three panels wide unless both remodel width and height
                ' apply, never four panels wide, and not nominally oversized. Those cases go to
                ' the folding and multi-panel block instead.
                If bIsRectangle Then
                    ' Ultra or VistaLuxe inswing doors whose depth differs from the base use table
                    ' "147", keyed by nominal size and a two-tier range. A depth above 7.5 leaves
                    ' the placeholder range.
                    If (bIsUltra Or bIsVistaLuxe) And sOperator = "Inswing" And Not (sJambDepth = sJambBase) And Not (bSMGContainsMullflag And sExtJambHinging = "SDLT") Then
                        If dBrickMold <= 5.5625 Then
                            sJambRange = "5-9/16"
                        ElseIf dBrickMold > 5.5625 And dBrickMold <= 7.5 Then
                            sJambRange = "7"
                        End If
                        dExtJmbPrice = DataAccess.LookupPricingAttr(sNominalSize, "147", sJambRange, "-", iPriceBookID)
                    ElseIf (bIsUltra Or bIsVistaLuxe) And sOperator = "Inswing" And Not (sJambDepth = sJambBase) And (bSMGContainsMullflag And sExtJambHinging = "SDLT") Then
                        If dBrickMold <= 5.5625 Then
                            sJambRange = "5-9/16"
                        ElseIf dBrickMold > 5.5625 And dBrickMold <= 7.5 Then
                            sJambRange = "7"
                        End If
                        If sCallWidth = "Custom" Then
                            ' A custom call width is replaced by the first three characters of the
                            ' nominal size, trimmed on the right, so a nominal size starting "3-0
                            ' " gives "3-0". The mulled SDLT table "489" is keyed by call width.
                            sCallWidth = RTrim(Left(sNominalSize, 3))
                        End If
                        dExtJmbPrice = DataAccess.LookupPricingAttr(sCallWidth, "489", sJambRange, "-", iPriceBookID)
                        ' Tall mulled SDLT inswing doors, over 86.71875 high, pay 1.5 times the
                        ' table price.
                        If oWindow.Height > 86.71875 Then
                            dExtJmbPrice = dExtJmbPrice * 1.5
                        End If
                    ElseIf bIsClassic And sOperator = "Inswing" And Not (sJambDepth = sJambBase) Then
                        ' Classic inswing uses its own ranges, 4.75 to 5.1875 and 5.25 to 7, in
                        ' table "156". Depths outside both ranges keep the placeholder range key.
                        If dBrickMold >= 4.75 And dBrickMold <= 5.1875 Then
                            sJambRange = "5-3/16"
                        ElseIf dBrickMold >= 5.25 And dBrickMold <= 7 Then
                            sJambRange = "7"
                        End If
                        dExtJmbPrice = DataAccess.LookupPricingAttr(sNominalSize, "156", sJambRange, "-", iPriceBookID)
                    ElseIf (bIsUltra Or bIsVistaLuxe) And sOperator = "Outswing" Or bIsClassic And sOperator = "Outswing" Or bIsHeritage And Not (sExtJambHinging = "SDLT") Then
                        ' Every Ultra, VistaLuxe or Classic outswing door, and Heritage doors
                        ' without SDLT hinging, use table "148" with six depth tiers. Because this
                        ' branch comes first, the next branch is reached only by Heritage doors
                        ' with SDLT hinging.
                        If dBrickMold >= 4.75 And dBrickMold <= 5.1875 Then
                            sJambRange = "5-3/16"
                        ElseIf dBrickMold > 5.1875 And dBrickMold <= 7 Then
                            sJambRange = "7"
                        ElseIf dBrickMold > 7 And dBrickMold <= 10 Then
                            sJambRange = "10"
                        ElseIf dBrickMold > 10 And dBrickMold <= 15 Then
                            sJambRange = "12"
                        ElseIf dBrickMold > 15 And dBrickMold <= 20 Then
                            sJambRange = "20"
                        ElseIf dBrickMold > 20 Then
                            sJambRange = "24"
                        End If
                        dExtJmbPrice = DataAccess.LookupPricingAttr(sNominalSize, "148", sJambRange, "-", iPriceBookID)
                    ElseIf (bIsUltra Or bIsVistaLuxe) And sOperator = "Outswing" Or bIsClassic And sOperator = "Outswing" Or bIsHeritage And sExtJambHinging = "SDLT" Then
                        ' The same six tiers, keyed by call width in table "490". Outswing doors
                        ' over 86.59375 high and inswing doors over 86.71875 pay 1.5 times, but
                        ' only with SDLT hinging in a mulled group.
                        If dBrickMold >= 4.75 And dBrickMold <= 5.1875 Then
                            sJambRange = "5-3/16"
                        ElseIf dBrickMold > 5.1875 And dBrickMold <= 7 Then
                            sJambRange = "7"
                        ElseIf dBrickMold > 7 And dBrickMold <= 10 Then
                            sJambRange = "10"
                        ElseIf dBrickMold > 10 And dBrickMold <= 15 Then
                            sJambRange = "12"
                        ElseIf dBrickMold > 15 And dBrickMold <= 20 Then
                            sJambRange = "20"
                        ElseIf dBrickMold > 20 Then
                            sJambRange = "24"
                        End If
                        If sCallWidth = "Custom" Then
                            sCallWidth = RTrim(Left(sNominalSize, 3))
                        End If
                        dExtJmbPrice = DataAccess.LookupPricingAttr(sCallWidth, "490", sJambRange, "-", iPriceBookID)
                        If sExtJambHinging = "SDLT" And bSMGContainsMullflag And (sOperator = "Outswing" And oWindow.Height > 86.59375 Or sOperator = "Inswing" And oWindow.Height > 86.71875) Then
                            dExtJmbPrice = dExtJmbPrice * 1.5
                        End If
                    End If
                ElseIf Not bIsRectangle Then
                    ' Non-rectangular doors use the radius base charge plus table "7" over the
                    ' next largest three-side box size. Three sides because there is no sill
                    ' piece.
                    dRate = DataAccess.LookupPricingAttr("Ext Jambs - Radius Base Charge Non-Vinyl 2017", "0", sScale, "", iPriceBookID)
                    dRate2 = DataAccess.LookupPricingDim(sScale, "7", dBrickMold, 0, rc, iPriceBookID)
                    dExtJmbPrice = dRate + dCalculateNextLargestBoxSizePerFt3Sides * dRate2
                    dExtJmbPrice = MathHelpers.Round(dExtJmbPrice, 0.05, GeneralMath.RoundDirection.Up)
                End If
            End If

            'Folding, pivot and multi-panel doors
            If bIsFoldingDoorOrWindow Or bIsPivotDoor Or bisExteriorDoor And Not (sSashMaterial = "Fiberglass" And dBrickMold <= 10) And (dTotalNumberOfPanelsWide = 3 Or dTotalNumberOfPanelsWide = 4 Or sNominalSize = "Oversized") And Not (dTotalNumberOfPanelsWide = 3 And (bIsRemodWidth And bIsRemodHeight)) Then
                ' Entered by every folding unit and every pivot door, since And binds tighter than
                ' Or. An exterior door enters only when it is three or four panels wide or
                ' oversized, not a three-wide remodel, and not a fiberglass door at 10 or less. A
                ' pivot door can match both door blocks, and this later one wins.
                dDoorPerimeterPerFt = 0
                If sOperator = "Inswing" Then
                    ' Inswing counts all four sides and outswing leaves out one width. For a 36 by
                    ' 80 door: inswing (72 + 160) / 12 ≈ 19.33 and outswing (36 + 160) / 12 ≈
                    ' 16.33 feet. Other operators leave 0, and the price is then 0.
                    dDoorPerimeterPerFt = (oWindow.Width * 2 + oWindow.Height * 2) / 12
                    dDoorPerimeterPerFt = MathHelpers.Round(dDoorPerimeterPerFt, 0.01, GeneralMath.RoundDirection.Up)
                ElseIf sOperator = "Outswing" Then
                    dDoorPerimeterPerFt = (oWindow.Width + oWindow.Height * 2) / 12
                    dDoorPerimeterPerFt = MathHelpers.Round(dDoorPerimeterPerFt, 0.01, GeneralMath.RoundDirection.Up)
                End If
                If bIsRectangle Then
                    If dBrickMold >= 4.75 And dBrickMold <= 5.1875 Then
                        sJambRange = "5-3/16"
                    ElseIf dBrickMold > 5.1875 And dBrickMold <= 7 Then
                        sJambRange = "7"
                    ElseIf dBrickMold > 7 And dBrickMold <= 10 Then
                        sJambRange = "10"
                    ElseIf dBrickMold > 10 And dBrickMold <= 15 Then
                        sJambRange = "12"
                    ElseIf dBrickMold > 15 And dBrickMold <= 20 Then
                        sJambRange = "20"
                    ElseIf dBrickMold > 20 Then
                        sJambRange = "24"
                    End If
                    ' The price is the door perimeter times the table "58" rate for the working
                    ' depth.
                    dExtJmbPrice = dDoorPerimeterPerFt * DataAccess.LookupPricingDim(sScale, "58", dBrickMold, 0, rc, iPriceBookID)
                    dExtJmbPrice = MathHelpers.Round(dExtJmbPrice, 0.05, GeneralMath.RoundDirection.Up)
                ElseIf Not bIsRectangle Then
                    dRate = DataAccess.LookupPricingAttr("Ext Jambs - Radius Base Charge Non-Vinyl 2017", "0", sScale, "", iPriceBookID)
                    dRate2 = DataAccess.LookupPricingDim(sScale, "7", dBrickMold, 0, rc, iPriceBookID)
                    dExtJmbPrice = dRate + dCalculateNextLargestBoxSizePerFt3Sides * dRate2
                    dExtJmbPrice = MathHelpers.Round(dExtJmbPrice, 0.05, GeneralMath.RoundDirection.Up)
                End If
            End If

            'Multi-slide
            If bIsMultiSlide And dJambBuildUp > 0 Then
                ' The overall width is fetched for the top window, not oWindow. The perimeter is
                ' that width plus two window heights, in feet.
                dSMGOverallUDWidth = CSSharedFunctions.CustomValue("GetSMGOverallUDWidth", oCommon, wintemp)
                dMultiSlidePerFt = MathHelpers.Round((dSMGOverallUDWidth + oWindow.Height * 2) / 12, 0.05, GeneralMath.RoundDirection.Up)
                dMultiSlideDepth = 0
                ' The build-up picks a depth tier, for example 2 gives 7.5625. A build-up over
                ' 19.4375 leaves the tier at 0, and the entry test already excludes a build-up of
                ' 0.
                If dJambBuildUp <= 0.625 Then
                    dMultiSlideDepth = 5.1875
                ElseIf dJambBuildUp <= 3 Then
                    dMultiSlideDepth = 7.5625
                ElseIf dJambBuildUp <= 5.4375 Then
                    dMultiSlideDepth = 10
                ElseIf dJambBuildUp <= 10.4375 Then
                    dMultiSlideDepth = 15
                ElseIf dJambBuildUp <= 15.4375 Then
                    dMultiSlideDepth = 20
                ElseIf dJambBuildUp <= 19.4375 Then
                    dMultiSlideDepth = 24
                End If
                ' The table "18" rate for that tier times the perimeter gives the multi-slide
                ' price.
                dMultiSlideRate = DataAccess.LookupPricingDim(sScale, "18", dMultiSlideDepth, 0, rc, iPriceBookID)
                dExtJmbPrice = MathHelpers.Round(dMultiSlidePerFt * dMultiSlideRate, 0.05, GeneralMath.RoundDirection.Up)
            End If

            'Fiberglass exterior doors
            If bisExteriorDoor And sSashMaterial = "Fiberglass" Then
                ' Fiberglass corner sections deeper than 4.5625 get the fixed "Jambs" price. A 6-8
                ' or 8-0 call height on non-new-K panels then replaces it with the product-line
                ' table price.
                If bIsCornerSection And dBrickMold > 4.5625 Then
                    dExtJmbPrice = DataAccess.LookupPricingAttr("Jambs", "636", "-", "-", iPriceBookID)
                End If
                If Not bIsNewKDoorPanels Then
                    If sCallHeight = "6-8" And (dBrickMold >= 4.625 And dBrickMold <= 24) Then
                        ' The product line chosen earlier, "SDOOR", "DDOOR" or "SDLT", keys table
                        ' "52" for 6-8 doors and table "53" for 8-0 doors, over depths 4.625 to
                        ' 24.
                        dExtJmbPrice = DataAccess.LookupPricingDim(sDoorProductLine, "52", dBrickMold, 0, rc, iPriceBookID)
                    ElseIf sCallHeight = "8-0" And (dBrickMold >= 4.625 And dBrickMold <= 24) Then
                        dExtJmbPrice = DataAccess.LookupPricingDim(sDoorProductLine, "53", dBrickMold, 0, rc, iPriceBookID)
                    End If
                End If
            End If
            ' For every non-vinyl corner section deeper than 4.5625, this fixed price replaces
            ' anything set above, including the fiberglass table price.
            If bIsCornerSection And dBrickMold > 4.5625 Then
                dExtJmbPrice = DataAccess.LookupPricingAttr("Jambs", "636", "-", "-", iPriceBookID)
            End If

            'Steel exterior doors
            If bisExteriorDoor And sSashMaterial.Contains("Steel") Then
                dDiscount = 0
                ' The discount is read from the top window's own pricing lookup. The steel jamb
                ' list price is then divided by it, so a discount below 1 raises the price.
                dDiscount = wintemp.LookupPricingAttr("Discount", "635", "-", "-", iPriceBookID)
                dExtJmbPrice = DataAccess.LookupPricingAttr("Steel Jambs", "637", "-", "-", iPriceBookID)
                dExtJmbPrice = MathHelpers.Round(dExtJmbPrice / dDiscount, 0.05, GeneralMath.RoundDirection.Up)
            End If

            'Swinging door transoms
            If bIsSwingingDoorTransom And Not (sNominalSize = "Oversized") Then
                If bIsRectangle Then
                    ' Ultra inswing transoms use "Range1" only at exactly 5.5625. All other
                    ' transoms use "Range1" from 4.1875 to 5.1875 or above 7.5625, and "Range2"
                    ' otherwise.
                    If bIsUltra And sOperator = "Inswing" And dBrickMold = 5.5625 Then
                        sJambRange = "Range1"
                    ElseIf bIsUltra And sOperator = "Inswing" Then
                        sJambRange = "Range2"
                    ElseIf dBrickMold >= 4.1875 And dBrickMold <= 5.1875 Or dBrickMold > 7.5625 Then
                        sJambRange = "Range1"
                    Else
                        sJambRange = "Range2"
                    End If
                    If sNosInTransomFrame <> "2 Sash in 1 Frame" Then
                        ' Single-sash frames look up table "162" by their own nominal size.
                        ' Twin-sash frames first translate the nominal size through attribute
                        ' "182" on the top window.
                        dExtJmbPrice = DataAccess.LookupPricingAttr(sNominalSize, "162", sJambRange, "-", iPriceBookID)
                    ElseIf sNosInTransomFrame = "2 Sash in 1 Frame" Then
                        sTwinSashNominalSize = CommonConstants.PK_LookupAttribute(wintemp, "182", sNominalSize, "-", "-")
                        dExtJmbPrice = DataAccess.LookupPricingAttr(sTwinSashNominalSize, "162", sJambRange, "-", iPriceBookID)
                    End If
                    ' Deeper transoms multiply the base price by 4, 8, 12 or 16 by depth tier,
                    ' then by the sash count. For example, 20 at depth 12 becomes 160, and with
                    ' three sash 480.
                    If dBrickMold >= 7.5625 And dBrickMold <= 10 Then
                        dExtJmbPrice *= 4
                    ElseIf dBrickMold > 10 And dBrickMold <= 15 Then
                        dExtJmbPrice *= 8
                    ElseIf dBrickMold > 15 And dBrickMold <= 20 Then
                        dExtJmbPrice *= 12
                    ElseIf dBrickMold > 20 Then
                        dExtJmbPrice *= 16
                    End If
                    If sNosInTransomFrame = "2 Sash in 1 Frame" Then
                        dNumberOfSash = 2
                    ElseIf sNosInTransomFrame = "3 Sash in 1 Frame" Then
                        dNumberOfSash = 3
                    ElseIf sNosInTransomFrame = "4 Sash in 1 Frame" Then
                        dNumberOfSash = 4
                    Else
                        dNumberOfSash = 1
                    End If
                    dExtJmbPrice *= dNumberOfSash
                End If
            End If

            'GAVP sliding doors
            If bIsGAVPSlidingDoor AndAlso ((bIsClassic Or sClad = "Yes") And dBrickMold >= 4.75 Or (bIsUltra Or bIsVistaLuxe) And dBrickMold >= 4.75 Or bIsHeritage And sClad = "No" And (dBrickMold >= 4.75 And Not (dBrickMold = 5))) Then
                ' Qualifies at 4.75 or more for Classic, clad, Ultra or VistaLuxe, and for unclad
                ' Heritage except at exactly 5. Non-oversized doors use table "5" and oversized
                ' ones table "18", both over the next largest three-side box size.
                If sNominalSize <> "Oversized" Then
                    dRate = DataAccess.LookupPricingDim(sScale, "5", dBrickMold, 0, rc, iPriceBookID)
                    dExtJmbPrice = dCalculateNextLargestBoxSizePerFt3Sides * dRate
                    dExtJmbPrice = MathHelpers.Round(dExtJmbPrice, 0.1, GeneralMath.RoundDirection.Up)
                ElseIf sNominalSize = "Oversized" Then
                    dRate = DataAccess.LookupPricingDim(sScale, "18", dBrickMold, 0, rc, iPriceBookID)
                    dExtJmbPrice = dCalculateNextLargestBoxSizePerFt3Sides * dRate
                    dExtJmbPrice = MathHelpers.Round(dExtJmbPrice, 0.1, GeneralMath.RoundDirection.Up)
                End If
            End If

            'Oversized transoms
            If (bIsSwingingDoorTransom Or bIsSlidingDoorTransom = True) AndAlso (bIsRectangle And Not (bIsSwingingDoorTransom And Not (sNominalSize = "Oversized"))) AndAlso (bIsOversized And dBrickMold >= 5.25) Then
                ' Sliding-door transoms enter whenever they are oversized rectangles 5.25 or
                ' deeper. Swinging-door transoms need a nominal size of "Oversized" as well, so
                ' they don't overlap the transom block above.
                dRate = DataAccess.LookupPricingDim(sScale, "9", dBrickMold, 0, rc, iPriceBookID)
                dExtJmbPrice = dCalculateBoxSizePerFt * dRate
                dExtJmbPrice = MathHelpers.Round(dExtJmbPrice, 0.1, GeneralMath.RoundDirection.Up)
            End If

            'Direct sets
            If bIsRectangle And sFrameType.Contains("Direct Set") AndAlso (sFrameType = "OGEE Direct Set" And dBrickMold > 2.75 Or sModel = "Match Crank Out Profile" And sFrameType = "Beveled Direct Set" And dBrickMold > 2.75 Or (sModel = "Match EP Crank Out Profile" Or sModel = "Match EP Push Out Profile" Or sModel = "Match XL Crank Out Profile") And sFrameType = "Beveled Direct Set" And dBrickMold > 3.25 Or sFrameType = "Direct Set" And dBrickMold >= 5.25) Then
                ' Depth thresholds follow the frame: OGEE, or Match Crank Out with a beveled
                ' frame, prices above 2.75. Match EP and XL beveled models price above 3.25, and a
                ' plain "Direct Set" frame at 5.25 or more.
                dRate = DataAccess.LookupPricingDim(sScale, "55", dBrickMold, 0, rc, iPriceBookID)
                If bIsMultiWideXjmbPricing Then
                    dExtJmbPrice = dOverallMultiWideBoxSizePerFt * dRate
                    dExtJmbPrice = MathHelpers.Round(dExtJmbPrice, 0.05, GeneralMath.RoundDirection.Up)
                ElseIf Not bIsMultiWideXjmbPricing Then
                    dExtJmbPrice = dCalculateBoxSizePerFt * dRate
                    dExtJmbPrice = MathHelpers.Round(dExtJmbPrice, 0.05, GeneralMath.RoundDirection.Up)
                End If
            End If

            'Radius units
            If Not bIsRectangle And (Not bIsStandardRoundTop And bIsDHProduct And Not bIsDoubleSingleHungTransom Or bIsStandardRoundTop And dBrickMold > 10) Then
                ' Non-rectangles that are either non-standard-round-top DH units (not transoms) or
                ' standard round tops deeper than 10. DH non-studio units use the overall rough
                ' opening and round to whole units.
                dRate = DataAccess.LookupPricingAttr("Ext Jambs - Radius Base Charge Non-Vinyl 2017", "0", sScale, "", iPriceBookID)
                dRate2 = DataAccess.LookupPricingDim(sScale, "7", dBrickMold, 0, rc, iPriceBookID)
                If Not bIsDoubleSingleHungStudio And Not bIsDoubleSingleHungTransom And bIsDHProduct Then
                    dExtJmbPrice = dRate + dSMGOverallRoughOpeningPerFt * dRate2
                    dExtJmbPrice = MathHelpers.Round(dExtJmbPrice, 1, GeneralMath.RoundDirection.Up)
                Else
                    ' Reaching this Else means the DH test failed, so the repeated test below is
                    ' also false and the 0.05 rounding is the one taken.
                    dExtJmbPrice = dRate + dSMGOverallBoxSizePerFt * dRate2
                    If Not bIsDoubleSingleHungStudio And Not bIsDoubleSingleHungTransom And bIsDHProduct Then
                        dExtJmbPrice = MathHelpers.Round(dExtJmbPrice, 1, GeneralMath.RoundDirection.Up)
                    Else
                        dExtJmbPrice = MathHelpers.Round(dExtJmbPrice, 0.05, GeneralMath.RoundDirection.Up)
                    End If
                End If
            End If

            'Standard round tops
            If bIsStandardRoundTop And Not (dBrickMold > 10) And Not bIsFullCircleOval Then
                ' Standard round tops up to 10 deep use a depth range key. Below 5.25 the
                ' placeholder key remains.
                If dBrickMold >= 5.25 And dBrickMold <= 7.5625 Then
                    sJambRange = "5-1/4"
                ElseIf dBrickMold > 7.5625 And dBrickMold <= 10 Then
                    sJambRange = "7-5/8"
                End If
                ' Half rounds and ellipses use different tables for swinging-door transoms.
                ' Quarter rounds always use "143". All of them are keyed by call width.
                If bIsHalfRound Then
                    If Not bIsSwingingDoorTransom Then
                        dExtJmbPrice = DataAccess.LookupPricingAttr(sCallWidth, "123", sJambRange, "-", iPriceBookID)
                    Else
                        dExtJmbPrice = DataAccess.LookupPricingAttr(sCallWidth, "132", sJambRange, "-", iPriceBookID)
                    End If
                ElseIf bIsEllipse Then
                    If Not bIsSwingingDoorTransom Then
                        dExtJmbPrice = DataAccess.LookupPricingAttr(sCallWidth, "133", sJambRange, "-", iPriceBookID)
                    Else
                        dExtJmbPrice = DataAccess.LookupPricingAttr(sCallWidth, "136", sJambRange, "-", iPriceBookID)
                    End If
                ElseIf bIsQuarterRound Then
                    dExtJmbPrice = DataAccess.LookupPricingAttr(sCallWidth, "143", sJambRange, "-", iPriceBookID)
                End If
            End If

            'Octagon and geometric
            If (bIsOctagon Or bIsGeometric) AndAlso ((sFrameType = "OGEE Direct Set" Or sModel = "Match Crank Out Profile" And sFrameType = "Beveled Direct Set") And dBrickMold > 2.75 And bIsUltra Or (Not (sFrameType = "OGEE Direct Set") Or sFrameType = "Beveled Direct Set") And dBrickMold >= 5.25 Or (sModel = "Match EP Crank Out Profile" Or sModel = "Match XL Crank Out Profile") And sFrameType = "Beveled Direct Set" And dBrickMold > 3.25 And bIsUltra) Then
                ' Octagons use table "16". Geometrics use table "15", over the box size or, for
                ' multi-wide casement pricing, the overall multi-wide size.
                If bIsOctagon Then
                    dRate = DataAccess.LookupPricingDim(sScale, "16", dBrickMold, 0, rc, iPriceBookID)
                    dExtJmbPrice = dRate * dCalculateBoxSizePerFt
                    dExtJmbPrice = MathHelpers.Round(dExtJmbPrice, 0.1, GeneralMath.RoundDirection.Up)
                ElseIf bIsGeometric Then
                    dRate = DataAccess.LookupPricingDim(sScale, "15", dBrickMold, 0, rc, iPriceBookID)
                    If Not bIsMultiWideCasementPricing Then
                        dExtJmbPrice = dRate * dCalculateBoxSizePerFt
                        dExtJmbPrice = MathHelpers.Round(dExtJmbPrice, 0.1, GeneralMath.RoundDirection.Up)
                    ElseIf bIsMultiWideCasementPricing Then
                        dExtJmbPrice = dRate * dOverallMultiWideBoxSizePerFt
                        dExtJmbPrice = MathHelpers.Round(dExtJmbPrice, 0.1, GeneralMath.RoundDirection.Up)
                    End If
                End If
            End If

            'Radius transoms
            If Not bIsRectangle And Not bIsGeometric And bIsTransomProduct And (Not bIsStandardRoundTop Or bIsFullCircleOval) And Not (sFrameType = "OGEE Direct Set") And Not (sFrameType = "Beveled Direct Set") And dBrickMold >= 5.25 Then
                ' Radius transoms outside direct-set frames need 5.25 and use table "7" on (width
                ' + height) × 2 / 12, plus the base charge. The direct-set branch below accepts
                ' 2.75 and uses table "56".
                dRate = DataAccess.LookupPricingAttr("Ext Jambs - Radius Base Charge Non-Vinyl 2017", "0", sScale, "", iPriceBookID)
                dRate2 = DataAccess.LookupPricingDim(sScale, "7", dBrickMold, 0, rc, iPriceBookID)
                dExtJmbPrice = dRate + (oWindow.Width + oWindow.Height) * 2 / 12 * dRate2
                ' Rounding to whole units happens only for non-oversized casements; all other
                ' units round up with a 0.05 step. Both branches share this rule.
                If bISCASEMENT And Not bIsOversized Then
                    If Not bIsOversized Then
                        dExtJmbPrice = MathHelpers.Round(dExtJmbPrice, 1, GeneralMath.RoundDirection.Up)
                    End If
                Else
                    dExtJmbPrice = MathHelpers.Round(dExtJmbPrice, 0.05, GeneralMath.RoundDirection.Up)
                End If
            ElseIf Not bIsRectangle And Not bIsGeometric And bIsTransomProduct And (Not bIsStandardRoundTop Or bIsFullCircleOval) And (sFrameType = "OGEE Direct Set" Or sFrameType = "Beveled Direct Set") And dBrickMold >= 2.75 Then
                dRate = DataAccess.LookupPricingAttr("Ext Jambs - Radius Base Charge Non-Vinyl 2017", "0", sScale, "", iPriceBookID)
                dRate2 = DataAccess.LookupPricingDim(sScale, "56", dBrickMold, 0, rc, iPriceBookID)
                dExtJmbPrice = dRate + (oWindow.Width + oWindow.Height) * 2 / 12 * dRate2
                If bISCASEMENT And Not bIsOversized Then
                    If Not bIsOversized Then
                        dExtJmbPrice = MathHelpers.Round(dExtJmbPrice, 1, GeneralMath.RoundDirection.Up)
                    End If
                Else
                    dExtJmbPrice = MathHelpers.Round(dExtJmbPrice, 0.05, GeneralMath.RoundDirection.Up)
                End If
            End If
        End If

        'Vinyl pricing
        If bISVINYL Then
            ' Vinyl branch, split by whether the group contains a mull flag. Ungrouped units price
            ' on running length, and mulled groups on the padded mull box perimeter.
            If Not bSMGContainsMullflag Then
                dRunningLengthPerFt = 0
                ' The later match wins, so a series name containing both Latitude and Windquest
                ' ends as "Windquest". The result keys table "24" for veneer, laminate and primed
                ' species.
                If oWindow.SeriesName.ToString.Contains("Latitude") Then
                    sPrimeCharacter = "Latitude"
                End If
                If oWindow.SeriesName.ToString.Contains("Forgent") Then
                    sPrimeCharacter = "Forgent"
                End If
                If oWindow.SeriesName.ToString.Contains("Windquest") Or oWindow.SeriesName.ToString.Contains("Teutonic") Then
                    sPrimeCharacter = "Windquest"
                End If
                ' FSC sliding doors that are not 6 9/16" deep are keyed as "Other" in the
                ' jamb-depth lookups of table "1683".
                If (bIsFSCSlidingDoor Or bIsFSCSlidingDoorTransom) And Not (sJambDepth = "6 9/16""") Then
                    sJambDepth = "Other"
                End If
                ' Latitude sliding doors and every exterior door use the three-side rough opening.
                If bIsSlidingDoor And (sPrimeCharacter = "Latitude" Or sPrimeCharacter = "Teutonic") Or bisExteriorDoor Then
                    dRunningLengthPerFt = dSMGOverallRoughOpeningPerFt3Sides
                ElseIf bIsSlidingDoor And sPrimeCharacter = "Windquest" Then
                    ' Windquest sliding doors round the rough-opening width and height up to whole
                    ' units before summing one width and two heights. For example, 72 and 81 give
                    ' 234 / 12 = 19.5 before the final rounding. The rounded width and height
                    ' persist into the which-piece lengths below.
                    dSMGOverallROWidth = MathHelpers.Round(dSMGOverallROWidth, 1, GeneralMath.RoundDirection.Up)
                    dSMGOverallROHeight = MathHelpers.Round(dSMGOverallROHeight, 1, GeneralMath.RoundDirection.Up)
                    dRunningLengthPerFt = (dSMGOverallROWidth + dSMGOverallROHeight * 2) / 12
                    dRunningLengthPerFt = MathHelpers.Round(dRunningLengthPerFt, 1, GeneralMath.RoundDirection.Nearest)
                Else
                    dRunningLengthPerFt = dSMGOverallRoughOpeningPerFt4Sides
                End If
                If Not bIsBay And Not bIsCasementBow Then
                    ' Outside bays and bows the rate depth is the working depth less the base. For
                    ' example, 6.5625 − 4.5625 = 2.
                    dAdjustedJambDepth = dBrickMold - dBrickMoldLook
                Else
                    dAdjustedJambDepth = dBrickMold + 1.25
                End If
                If Not bIsBay And Not bIsCasementBow Then
                    ' Rectangles and geometrics that are not doors, door transoms or pivots go
                    ' here, as do exterior doors from a Teutonic series.
                    If (bIsRectangle Or bIsGeometric) And (Not bisExteriorDoor And Not bIsSwingingDoorTransom And Not bIsPivotDoor) Or oWindow.SeriesName.ToString.Contains("Teutonic") And bisExteriorDoor Then
                        dRunningLengthPerFt = MathHelpers.Round(dRunningLengthPerFt, 0.01, GeneralMath.RoundDirection.Nearest)
                        ' Species picks the rate. Veneer, laminate or primed uses the series
                        ' table, oak uses "57", plain pine uses "73", and Forgent or FSC pine uses
                        ' the "1683" row for the depth. Any other species uses "73" times its
                        ' "553" species multiplier.
                        If sExtensionJambSpecies = "Pine Veneer" Or sExtensionJambSpecies = "Oak Veneer" Or sExtensionJambSpecies.Contains("Laminate") Or sExtensionJambSpecies = "Primed/Paintable" Then
                            dRate = DataAccess.LookupPricingDim(sPrimeCharacter, "24", dAdjustedJambDepth, 0, rc, iPriceBookID)
                        ElseIf sExtensionJambSpecies = "Oak" Then
                            dRate = DataAccess.LookupPricingDim(sScale, "57", dAdjustedJambDepth, 0, rc, iPriceBookID)
                        ElseIf sExtensionJambSpecies = "Pine" And (bIsForgent And sComponentPartType = "Extension Jambs") Then
                            dRate = DataAccess.LookupPricingAttr(sJambDepth, "1683", "Extension Jamb", "-", iPriceBookID)
                        ElseIf sExtensionJambSpecies = "Pine" And Not (bIsForgent Or bIsFSCSlidingDoor Or bIsFSCSlidingDoorTransom) Then
                            dRate = DataAccess.LookupPricingDim(sScale, "73", dAdjustedJambDepth, 0, rc, iPriceBookID)
                        ElseIf sExtensionJambSpecies = "Pine" And (bIsForgent Or bIsFSCSlidingDoor Or bIsFSCSlidingDoorTransom Or (bIsFSCSlidingDoor Or bIsFSCSlidingDoorTransom) And sComponentPartType = "Extension Jambs") Then
                            dRate = DataAccess.LookupPricingAttr(sJambDepth, "1683", sModel, "-", iPriceBookID)
                        Else
                            dRate = DataAccess.LookupPricingDim(sScale, "73", dAdjustedJambDepth, 0, rc, iPriceBookID)
                            dSpeciesMultiplier = DataAccess.LookupPricingAttr(sExtensionJambSpecies, "553", "-", "-", iPriceBookID)
                            dRate *= dSpeciesMultiplier
                        End If
                        ' A single-piece order shortens the run: head or sill uses the width only,
                        ' and left or right uses the height only. An empty answer or "Complete
                        ' Set" keeps the full run.
                        If Not (sWhichPiece = "Complete Set") And Not (sWhichPiece = "") Then
                            If sWhichPiece = "Head" Or sWhichPiece = "Sill" Then
                                dRunningLengthPerFt = dSMGOverallROWidth / 12
                            ElseIf sWhichPiece = "Left" Or sWhichPiece = "Right" Then
                                dRunningLengthPerFt = dSMGOverallROHeight / 12
                            End If
                        End If
                        dJambTotal = dRunningLengthPerFt * dRate
                        dExtJmbPrice = MathHelpers.Round(dJambTotal, 0.05, GeneralMath.RoundDirection.Up)
                    ElseIf bIsRectangle And (bisExteriorDoor Or bIsSwingingDoorTransom Or bIsPivotDoor) And dBrickMold = 6.5625 Then
                        ' Vinyl rectangular doors exactly 6.5625 deep take a flat nominal-size
                        ' price. Non-SDLT doors use "208", SDLT doors "209", and swinging-door
                        ' transoms "210".
                        If Not (sExtJambHinging = "SDLT") And Not bIsSwingingDoorTransom Then
                            dExtJmbPrice = DataAccess.LookupPricingAttr(sNominalSize, "208", "-", "-", iPriceBookID)
                        ElseIf sExtJambHinging = "SDLT" Then
                            dExtJmbPrice = DataAccess.LookupPricingAttr(sNominalSize, "209", "-", "-", iPriceBookID)
                        ElseIf bIsSwingingDoorTransom Then
                            dExtJmbPrice = DataAccess.LookupPricingAttr(sNominalSize, "210", "-", "-", iPriceBookID)
                        End If
                    ElseIf Not bIsRectangle And Not bIsGeometric And Not bIsForgent Then
                        ' The code comes from the last windowset in the list that matches a known
                        ' shape. Shapes not listed leave the previous code, initially a single
                        ' space. Here isosceles and plain triangles map to "K2" and right
                        ' triangles to "L".
                        For Each WS In WSs
                            If WS.Shape = WindowTypes.HalfRound Then
                                sShapeCode = "A"
                            ElseIf WS.Shape = WindowTypes.HalfRoundLegs Then
                                sShapeCode = "A2"
                            ElseIf WS.Shape = WindowTypes.Eyebrow Then
                                sShapeCode = "B"
                            ElseIf WS.Shape = WindowTypes.QuarterRound Then
                                sShapeCode = "C"
                            ElseIf WS.Shape = WindowTypes.QuarterRoundLegs Or WS.Shape = WindowTypes.QuarterEyebrow Then
                                sShapeCode = "C2"
                            ElseIf WS.Shape = WindowTypes.EyebrowLegs Then
                                sShapeCode = "D"
                            ElseIf WS.Shape = WindowTypes.Pentagon Then
                                sShapeCode = "E"
                            ElseIf WS.Shape = WindowTypes.Octagon Then
                                sShapeCode = "G"
                            ElseIf WS.Shape = WindowTypes.Circle Or WS.Shape = WindowTypes.Oval Then
                                sShapeCode = "H"
                            ElseIf WS.Shape = WindowTypes.Ellipse Then
                                sShapeCode = "I"
                            ElseIf WS.Shape = WindowTypes.EllipseLegs Then
                                sShapeCode = "I2"
                            ElseIf WS.Shape = WindowTypes.SegmentLegs Then
                                sShapeCode = "J"
                            ElseIf WS.Shape = WindowTypes.Segment Then
                                sShapeCode = "J2"
                            ElseIf WS.Shape = WindowTypes.Trapezoid Then
                                sShapeCode = "K"
                            ElseIf WS.Shape = WindowTypes.IsoscelesTriangle Or WS.Shape = WindowTypes.Triangle Then
                                sShapeCode = "K2"
                            ElseIf WS.Shape = WindowTypes.RightTriangle Then
                                sShapeCode = "L"
                            ElseIf WS.Shape = WindowTypes.Rectangle Then
                                sShapeCode = "M"
                            End If
                        Next
                        If Not (sWhichPiece = "Complete Set") And Not (sWhichPiece = "") AndAlso sWhichPiece = "Radius Piece Only" Then
                            If sShapeCode = "A" Or sShapeCode = "A2" Or sShapeCode = "H" Or sShapeCode = "I" Or sShapeCode = "I2" Or sShapeCode = "J" Then
                                ' For a radius piece alone, half rounds, ovals, ellipses and
                                ' legged segments count one width and two heights. Quarter rounds
                                ' count one width and one height, and plain segments the width
                                ' only.
                                dRunningLengthPerFt = (dSMGOverallROWidth + dSMGOverallROHeight * 2) / 12
                            ElseIf sShapeCode = "B" Or sShapeCode = "D" Then
                                ' Eyebrows keep the full running length.
                            ElseIf sShapeCode = "C" Or sShapeCode = "C2" Then
                                dRunningLengthPerFt = (dSMGOverallROWidth + dSMGOverallROHeight) / 12
                            ElseIf sShapeCode = "J2" Then
                                dRunningLengthPerFt = dSMGOverallROWidth / 12
                            End If
                        End If
                        If sExtensionJambSpecies = "Pine Veneer" Or sExtensionJambSpecies = "Oak Veneer" Or sExtensionJambSpecies.Contains("Laminate") Or sExtensionJambSpecies = "Primed/Paintable" Then
                            ' Four specific swinging-door transom sizes take a flat table "211"
                            ' price by nominal size.
                            If bIsSwingingDoorTransom And (sCallWidth = "5-0" And sCallHeight = "29 3/4""" Or sCallWidth = "6-0" And sCallHeight = "35 3/4""" Or sCallWidth = "5-0" And sCallHeight = "13 1/2""" Or sCallWidth = "6-0" And sCallHeight = "13 1/2""") Then
                                dExtJmbPrice = DataAccess.LookupPricingAttr(sNominalSize, "211", "-", "-", iPriceBookID)
                            Else
                                dRate = DataAccess.LookupPricingAttr(sShapeCode, "207", "-", "-", iPriceBookID)
                                ' Other veneer-type radius units take the shape base charge plus
                                ' running length times table "29". Single-hung types use table
                                ' "30" unless the series is Windquest.
                                If Not bIsSingleHung And Not bIsSingleSlideWindow And Not bIsSingleHungTransom Or sPrimeCharacter = "Windquest" Then
                                    dRate2 = DataAccess.LookupPricingDim(sScale, "29", dBrickMold, 0, rc, iPriceBookID)
                                Else
                                    dRate2 = DataAccess.LookupPricingDim(sScale, "30", dBrickMold, 0, rc, iPriceBookID)
                                End If
                                dExtJmbPrice = dRate + dRate2 * dRunningLengthPerFt
                                dExtJmbPrice = MathHelpers.Round(dExtJmbPrice, 0.01, GeneralMath.RoundDirection.Nearest)
                            End If
                        Else
                            ' Solid species use the same shape base charge with the species rate.
                            ' The result is rounded to the nearest 0.01 rather than up.
                            dRate = DataAccess.LookupPricingAttr(sShapeCode, "207", "-", "-", iPriceBookID)
                            If sExtensionJambSpecies = "Oak" Then
                                dRate2 = DataAccess.LookupPricingDim(sScale, "57", dAdjustedJambDepth, 0, rc, iPriceBookID)
                            ElseIf sExtensionJambSpecies = "Pine" Then
                                dRate2 = DataAccess.LookupPricingDim(sScale, "73", dAdjustedJambDepth, 0, rc, iPriceBookID)
                            Else
                                dRate2 = DataAccess.LookupPricingDim(sScale, "73", dAdjustedJambDepth, 0, rc, iPriceBookID)
                                dSpeciesMultiplier2 = DataAccess.LookupPricingAttr(sExtensionJambSpecies, "553", "-", "-", iPriceBookID)
                                dRate2 *= dSpeciesMultiplier2
                            End If
                            dExtJmbPrice = dRate + dRate2 * dRunningLengthPerFt
                            dExtJmbPrice = MathHelpers.Round(dExtJmbPrice, 0.01, GeneralMath.RoundDirection.Nearest)
                        End If
                    End If
                ElseIf bIsBay = True Or bIsCasementBow = True Then
                    ' Vinyl bays and bows deeper than 4.5625 and up to 7.5625 get a flat table
                    ' "26" price by depth.
                    If dBrickMold > 4.5625 And dBrickMold <= 7.5625 Then
                        dExtJmbPrice = DataAccess.LookupPricingDim(sScale, "26", dBrickMold, 0, rc, iPriceBookID)
                    End If
                End If
            ElseIf bSMGContainsMullflag Then
                bHasStandardRoundTop = False
                sStraightPieces = "  "
                sRadiusPieces = "  "
                ' This starting value is always replaced by one of the two perimeter formulas
                ' below, before it is used.
                dMullRunningLengthPerFt = 999999
                dAdjustedJambDepth = dBrickMold - dBrickMoldLook
                If oWindow.SeriesName.ToString.Contains("Latitude") Then
                    sPrimeCharacter = "Latitude"
                End If
                If oWindow.SeriesName.ToString.Contains("Windquest") Or oWindow.SeriesName.ToString.Contains("Teutonic") Then
                    sPrimeCharacter = "Windquest"
                End If
                If (bIsFSCSlidingDoor Or bIsFSCSlidingDoorTransom) And Not (sJambDepth = "6 9/16""") Then
                    sJambDepth = "Other"
                End If
                dRadiusWidthPerFt = 0
                bHasRadiusHead = False
                bHasGeometric = False
                ' Scans every window in the group. Any standard round top drops the radius base
                ' charge, any radius head switches Forgent pricing to radius wood, and any
                ' geometric switches it to straight wood.
                For Each wMember In SMG.WIDs
                    If CC_IsStandardRoundTop(wMember) Then
                        bHasStandardRoundTop = True
                    End If
                    If CC_IsRadiusHead(wMember) Then
                        bHasRadiusHead = True
                        dRadiusWidthPerFt = dRadiusWidthPerFt + (wMember.Width + 0.5) / 12
                    End If
                    If CC_IsGeometric(wMember) Then
                        bHasGeometric = True
                    End If
                Next
                ' Each padded mull box side counts, 0.5 on each. Non-doors count two widths and
                ' two heights, doors one width and two heights. For example, 60 by 48 gives 218 /
                ' 12 ≈ 18.17 feet.
                If Not bIsSlidingDoor And Not bisExteriorDoor Then
                    dMullRunningLengthPerFt = (dSMGMullBoxWidth + 0.5 + (dSMGMullBoxHeight + 0.5)) * 2 / 12
                Else
                    dMullRunningLengthPerFt = (dSMGMullBoxWidth + 0.5 + (dSMGMullBoxHeight + 0.5) * 2) / 12
                End If
                ' Same scan as the ungrouped path, with one difference: here right triangles map
                ' to "K2" and isosceles and plain triangles to "L".
                For Each WS In WSs
                    If WS.Shape = WindowTypes.HalfRound Then
                        sShapeCode = "A"
                    ElseIf WS.Shape = WindowTypes.HalfRoundLegs Then
                        sShapeCode = "A2"
                    ElseIf WS.Shape = WindowTypes.Eyebrow Then
                        sShapeCode = "B"
                    ElseIf WS.Shape = WindowTypes.QuarterRound Then
                        sShapeCode = "C"
                    ElseIf WS.Shape = WindowTypes.QuarterRoundLegs Or WS.Shape = WindowTypes.QuarterEyebrow Then
                        sShapeCode = "C2"
                    ElseIf WS.Shape = WindowTypes.EyebrowLegs Then
                        sShapeCode = "D"
                    ElseIf WS.Shape = WindowTypes.Pentagon Then
                        sShapeCode = "E"
                    ElseIf WS.Shape = WindowTypes.Octagon Then
                        sShapeCode = "G"
                    ElseIf WS.Shape = WindowTypes.Circle Or WS.Shape = WindowTypes.Oval Then
                        sShapeCode = "H"
                    ElseIf WS.Shape = WindowTypes.Ellipse Then
                        sShapeCode = "I"
                    ElseIf WS.Shape = WindowTypes.EllipseLegs Then
                        sShapeCode = "I2"
                    ElseIf WS.Shape = WindowTypes.SegmentLegs Then
                        sShapeCode = "J"
                    ElseIf WS.Shape = WindowTypes.Segment Then
                        sShapeCode = "J2"
                    ElseIf WS.Shape = WindowTypes.Trapezoid Then
                        sShapeCode = "K"
                    ElseIf WS.Shape = WindowTypes.RightTriangle Then
                        sShapeCode = "K2"
                    ElseIf WS.Shape = WindowTypes.IsoscelesTriangle Or WS.Shape = WindowTypes.Triangle Then
                        sShapeCode = "L"
                    ElseIf WS.Shape = WindowTypes.Rectangle Then
                        sShapeCode = "M"
                    End If
                Next
                If Not (sWhichPiece = "Complete Set") And Not (sWhichPiece = "") AndAlso sWhichPiece = "Radius Piece Only" Then
                    If sShapeCode = "A" Or sShapeCode = "A2" Or sShapeCode = "H" Or sShapeCode = "I" Or sShapeCode = "I2" Or sShapeCode = "J" Then
                        dMullRunningLengthPerFt = (dSMGMullBoxWidth + 0.5 + (dSMGMullBoxHeight + 0.5) * 2) / 12
                    ElseIf sShapeCode = "B" Or sShapeCode = "D" Then
                        ' Eyebrows keep the full running length.
                    ElseIf sShapeCode = "C" Or sShapeCode = "C2" Then
                        dMullRunningLengthPerFt = (dSMGMullBoxWidth + 0.5 + (dSMGMullBoxHeight + 0.5)) / 12
                    ElseIf sShapeCode = "J2" Then
                        dMullRunningLengthPerFt = dSMGMullBoxWidth / 12
                    End If
                End If
                ' Rectangles, pentagons, octagons, trapezoids and triangles are straight pieces.
                ' Every other code, including the single-space default, is priced as radius
                ' pieces.
                If sShapeCode = "M" Or sShapeCode = "E" Or sShapeCode = "G" Or sShapeCode = "K" Or sShapeCode = "K2" Or sShapeCode = "L" Then
                    sStraightPieces = "Y"
                Else
                    sRadiusPieces = "Y"
                End If
                If sStraightPieces = "Y" Then
                    If sExtensionJambSpecies = "Pine Veneer" Or sExtensionJambSpecies = "Oak Veneer" Or sExtensionJambSpecies.Contains("Laminate") Or sExtensionJambSpecies = "Primed/Paintable" Then
                        dRate = DataAccess.LookupPricingDim(sPrimeCharacter, "24", dAdjustedJambDepth, 0, rc, iPriceBookID)
                    ElseIf sExtensionJambSpecies = "Oak" Then
                        dRate = DataAccess.LookupPricingDim(sScale, "57", dAdjustedJambDepth, 0, rc, iPriceBookID)
                    ElseIf sExtensionJambSpecies = "Pine" And Not (bIsForgent Or bIsFSCSlidingDoor Or bIsFSCSlidingDoorTransom) Then
                        dRate = DataAccess.LookupPricingDim(sScale, "73", dAdjustedJambDepth, 0, rc, iPriceBookID)
                    ElseIf sExtensionJambSpecies = "Pine" And (bIsForgent Or bIsFSCSlidingDoor Or bIsFSCSlidingDoorTransom) Then
                        dRate = DataAccess.LookupPricingAttr(sJambDepth, "1683", sModel, "-", iPriceBookID)
                    Else
                        dRate = DataAccess.LookupPricingDim(sScale, "73", dAdjustedJambDepth, 0, rc, iPriceBookID)
                        dSpeciesMultiplier3 = DataAccess.LookupPricingAttr(sExtensionJambSpecies, "553", "-", "-", iPriceBookID)
                        dRate *= dSpeciesMultiplier3
                    End If
                    ' Straight pieces are the species rate times the mull running length, rounded
                    ' up to whole units.
                    dExtJmbPrice = MathHelpers.Round(dRate * dMullRunningLengthPerFt, 1, GeneralMath.RoundDirection.Up)
                ElseIf sRadiusPieces = "Y" Then
                    ' Radius pieces add the shape base charge unless the group holds a standard
                    ' round top, in which case only the length charge applies.
                    If Not bHasStandardRoundTop Then
                        dRate = DataAccess.LookupPricingAttr(sShapeCode, "207", "-", "-", iPriceBookID)
                    Else
                        dRate = 0
                    End If
                    If sExtensionJambSpecies = "Pine Veneer" Or sExtensionJambSpecies = "Oak Veneer" Or sExtensionJambSpecies.Contains("Laminate") Or sExtensionJambSpecies = "Primed/Paintable" Then
                        If Not bIsSingleHung And Not bIsSingleSlideWindow And Not bIsSingleHungTransom Or sPrimeCharacter = "Windquest" Then
                            dRate2 = DataAccess.LookupPricingDim(sScale, "29", dBrickMold, 0, rc, iPriceBookID)
                        Else
                            dRate2 = DataAccess.LookupPricingDim(sScale, "30", dBrickMold, 0, rc, iPriceBookID)
                        End If
                    ElseIf sExtensionJambSpecies = "Oak" Then
                        dRate2 = DataAccess.LookupPricingDim(sScale, "57", dAdjustedJambDepth, 0, rc, iPriceBookID)
                    ElseIf sExtensionJambSpecies = "Pine" Then
                        dRate2 = DataAccess.LookupPricingDim(sScale, "73", dAdjustedJambDepth, 0, rc, iPriceBookID)
                    Else
                        dRate2 = DataAccess.LookupPricingDim(sScale, "73", dAdjustedJambDepth, 0, rc, iPriceBookID)
                        dSpeciesMultiplier4 = DataAccess.LookupPricingAttr(sExtensionJambSpecies, "553", "-", "-", iPriceBookID)
                        dRate2 *= dSpeciesMultiplier4
                    End If
                    ' The length charge is rounded to the nearest 0.01 before the base charge is
                    ' added and the sum is rounded up with a 0.05 step.
                    dRate2 *= dMullRunningLengthPerFt
                    dRate2 = MathHelpers.Round(dRate2, 0.01, GeneralMath.RoundDirection.Nearest)
                    dExtJmbPrice = dRate + dRate2
                    dExtJmbPrice = MathHelpers.Round(dExtJmbPrice, 0.05, GeneralMath.RoundDirection.Up)
                End If
                ' Forgent groups replace the price above. The running length is recomputed, which
                ' discards any radius-piece shortening, and then cut to the head or sill width or
                ' the side height when component parts are ordered by piece.
                If bIsForgent And bSMGContainsMullflag Then
                    If Not bIsSlidingDoor And Not bisExteriorDoor Then
                        dMullRunningLengthPerFt = (dSMGMullBoxWidth + 0.5 + (dSMGMullBoxHeight + 0.5)) * 2 / 12
                    Else
                        dMullRunningLengthPerFt = (dSMGMullBoxWidth + 0.5 + (dSMGMullBoxHeight + 0.5) * 2) / 12
                    End If
                    If sComponentPartType = "Extension Jambs" And Not (sWhichPiece = "Complete Set") Then
                        If sWhichPiece = "Head" Or sWhichPiece = "Sill" Then
                            dMullRunningLengthPerFt = (dSMGMullBoxWidth + 0.5) / 12
                        Else
                            dMullRunningLengthPerFt = (dSMGMullBoxHeight + 0.5) / 12
                        End If
                    End If
                    ' "No" rounds the length up to whole units and then uses the table "73"
                    ' rip-charge formula. "Yes" uses scrap factor times the radius or straight
                    ' wood rate. Any other answer takes the rip-charge formula without rounding.
                    If sSpliceWoodParts = "No" Then
                        dMullRunningLengthPerFt = MathHelpers.Round(dMullRunningLengthPerFt, 1, GeneralMath.RoundDirection.Up)
                    End If
                    If sSpliceWoodParts = "Yes" Then
                        If bHasRadiusHead Then
                            dExtJmbPrice = dMullRunningLengthPerFt * wintemp.LookupPricingAttr("ScrapFactor", "1676", "-", "-", iPriceBookID) * wintemp.LookupPricingAttr("RadWoodExtJmb", "1676", sPKAtomMaterial, "-", iPriceBookID)
                        ElseIf bHasGeometric Then
                            dExtJmbPrice = dMullRunningLengthPerFt * wintemp.LookupPricingAttr("ScrapFactor", "1676", "-", "-", iPriceBookID) * wintemp.LookupPricingAttr("StrgtWoodExtJmb", "1676", sPKAtomMaterial, "-", iPriceBookID)
                        Else
                            dExtJmbPrice = dMullRunningLengthPerFt * wintemp.LookupPricingAttr(sJambDepth, "1683", sModel, "-", iPriceBookID)
                        End If
                    Else
                        dRate = DataAccess.LookupPricingDim(sScale, "73", dAdjustedJambDepth, 0, rc, iPriceBookID)
                        ' The rip formula multiplies the depth rate by the "275" multiplier and
                        ' then adds the rip charge per foot.
                        dRate = dRate * DataAccess.LookupPricingAttr(sScale, "275", "Multiplier", "-", iPriceBookID) + DataAccess.LookupPricingAttr(sScale, "275", "Rip Charge", "-", iPriceBookID)
                        dExtJmbPrice = dMullRunningLengthPerFt * dRate
                    End If
                    dExtJmbPrice = MathHelpers.Round(dExtJmbPrice, 1, GeneralMath.RoundDirection.Up)
                End If
            End If

            'Extension jamb finish
            sExtensionJambFinish = GetQuestionCurrentBackEndValue(wintemp, "Species-Finish-Color", "Extension Jamb Finish")
            bIsBowBay = CC_IsBowBay(wintemp)
            bIsStandardRoundTopFrame = CC_IsStandardRoundTop(wintemp)
            dCustomSpeciesAddOn = CSSharedFunctions.CustomValue("ReturnCustomSpeciesAddonPrice", oCommon, oWindow)
            ' The finish applies only in the vinyl branch, and not for unfinished or blank
            ' finishes, bow-bays, Forgent units or Complementary Forgent - Glastra.
            If Not (sExtensionJambFinish = "Unfinished" Or sExtensionJambFinish = "") And Not bIsBowBay And Not (bIsForgent Or sModel = "Complementary Forgent - Glastra") Then
                ' Each branch down to the custom non-radius one requires a finish other than
                ' "Primed", and together those branches cover every such finish. The branches
                ' after them are reached only by "Primed".
                If Not (sExtensionJambFinish = "Primed") And Not bIsRadiusHead And Not (sExtensionJambSpecies = "Custom") Then
                    dFinishMultiplier = DataAccess.LookupPricingAttr(sScale, "403", "-", "-", iPriceBookID)
                    dExtJmbPrice = MathHelpers.Round(dExtJmbPrice * dFinishMultiplier, 0.05, GeneralMath.RoundDirection.Up)
                ElseIf Not (sExtensionJambFinish = "Primed") And Not bIsRadiusHead And sExtensionJambSpecies = "Custom" Then
                    dCustomFinishMultiplier = DataAccess.LookupPricingAttr(sScale, "403", "-", "-", iPriceBookID)
                    dExtJmbPrice = MathHelpers.Round(dExtJmbPrice * dCustomFinishMultiplier, 0.05, GeneralMath.RoundDirection.Up)
                ElseIf bIsRadiusHead And (Not bIsStandardRoundTopFrame Or (oWindow.Shape = WindowTypes.Eyebrow Or oWindow.Shape = WindowTypes.EyebrowLegs)) And Not (sExtensionJambFinish = "Primed") And Not (sExtensionJambSpecies = "Custom") Then
                    ' Radius heads take the shape base charge out, multiply only the rest, and add
                    ' it back. For example, 150 with a base of 50 and a multiplier of 1.2 gives
                    ' 100 × 1.2 + 50 = 170.
                    dRadiusBaseCharge = DataAccess.LookupPricingAttr(sShapeCode, "207", "-", "-", iPriceBookID)
                    dRadiusFinishMultiplier = DataAccess.LookupPricingAttr(sScale, "403", "-", "-", iPriceBookID)
                    dExtJmbPrice -= dRadiusBaseCharge
                    dExtJmbPrice = MathHelpers.Round(dExtJmbPrice * dRadiusFinishMultiplier, 0.05, GeneralMath.RoundDirection.Up)
                    dExtJmbPrice += dRadiusBaseCharge
                ElseIf bIsRadiusHead And (Not bIsStandardRoundTopFrame Or (oWindow.Shape = WindowTypes.Eyebrow Or oWindow.Shape = WindowTypes.EyebrowLegs)) And Not (sExtensionJambFinish = "Primed") And sExtensionJambSpecies = "Custom" Then
                    dCustomRadiusBaseCharge = DataAccess.LookupPricingAttr(sShapeCode, "207", "-", "-", iPriceBookID)
                    dCustomRadiusFinishMultiplier = DataAccess.LookupPricingAttr(sScale, "403", "-", "-", iPriceBookID)
                    dExtJmbPrice -= dCustomRadiusBaseCharge
                    dExtJmbPrice = MathHelpers.Round(dExtJmbPrice * dCustomRadiusFinishMultiplier, 0.05, GeneralMath.RoundDirection.Up)
                    dExtJmbPrice += dCustomRadiusBaseCharge
                ElseIf Not (sExtensionJambFinish = "Primed") And Not (sExtensionJambSpecies = "Custom") Then
                    dNonRadiusFinishMultiplier = DataAccess.LookupPricingAttr(sScale, "403", "-", "-", iPriceBookID)
                    dExtJmbPrice = MathHelpers.Round(dExtJmbPrice * dNonRadiusFinishMultiplier, 0.05, GeneralMath.RoundDirection.Up)
                ElseIf Not (sExtensionJambFinish = "Primed") And sExtensionJambSpecies = "Custom" Then
                    dNonRadiusCustomFinishMultiplier = DataAccess.LookupPricingAttr(sScale, "403", "-", "-", iPriceBookID)
                    dExtJmbPrice = MathHelpers.Round(dExtJmbPrice * dNonRadiusCustomFinishMultiplier, 0.05, GeneralMath.RoundDirection.Up)
                ElseIf Not bIsRadiusHead And (sExtensionJambSpecies = "Pine Veneer" Or sExtensionJambSpecies = "Oak Veneer") Then
                    ' Primed veneer on non-radius units uses multiplier "404". Other primed
                    ' species use "403". Primed radius heads that are standard round-top frames,
                    ' other than eyebrows, fall to the final "404" branch.
                    dVeneerFinishMultiplier = DataAccess.LookupPricingAttr(sScale, "404", "-", "-", iPriceBookID)
                    dExtJmbPrice = MathHelpers.Round(dExtJmbPrice * dVeneerFinishMultiplier, 0.05, GeneralMath.RoundDirection.Up)
                ElseIf Not bIsRadiusHead And Not (sExtensionJambSpecies = "Custom") Then
                    dStainFinishMultiplier = DataAccess.LookupPricingAttr(sScale, "403", "-", "-", iPriceBookID)
                    dExtJmbPrice = MathHelpers.Round(dExtJmbPrice * dStainFinishMultiplier, 0.05, GeneralMath.RoundDirection.Up)
                ElseIf Not bIsRadiusHead And sExtensionJambSpecies = "Custom" Then
                    dStainCustomFinishMultiplier = DataAccess.LookupPricingAttr(sScale, "403", "-", "-", iPriceBookID)
                    dExtJmbPrice = MathHelpers.Round(dExtJmbPrice * dStainCustomFinishMultiplier, 0.05, GeneralMath.RoundDirection.Up)
                ElseIf bIsRadiusHead And (Not bIsStandardRoundTopFrame Or (oWindow.Shape = WindowTypes.Eyebrow Or oWindow.Shape = WindowTypes.EyebrowLegs)) And (sExtensionJambSpecies = "Pine Veneer" Or sExtensionJambSpecies = "Oak Veneer") Then
                    dVeneerRadiusBaseCharge = DataAccess.LookupPricingAttr(sShapeCode, "207", "-", "-", iPriceBookID)
                    dVeneerRadiusFinishMultiplier = DataAccess.LookupPricingAttr(sScale, "404", "-", "-", iPriceBookID)
                    dExtJmbPrice -= dVeneerRadiusBaseCharge
                    dExtJmbPrice = MathHelpers.Round(dExtJmbPrice * dVeneerRadiusFinishMultiplier, 0.05, GeneralMath.RoundDirection.Up)
                    dExtJmbPrice += dVeneerRadiusBaseCharge
                ElseIf bIsRadiusHead And (Not bIsStandardRoundTopFrame Or (oWindow.Shape = WindowTypes.Eyebrow Or oWindow.Shape = WindowTypes.EyebrowLegs)) And Not (sExtensionJambSpecies = "Custom") Then
                    dStainRadiusBaseCharge = DataAccess.LookupPricingAttr(sShapeCode, "207", "-", "-", iPriceBookID)
                    dStainRadiusFinishMultiplier = DataAccess.LookupPricingAttr(sScale, "403", "-", "-", iPriceBookID)
                    dExtJmbPrice -= dStainRadiusBaseCharge
                    dExtJmbPrice = MathHelpers.Round(dExtJmbPrice * dStainRadiusFinishMultiplier, 0.05, GeneralMath.RoundDirection.Up)
                    dExtJmbPrice += dStainRadiusBaseCharge
                ElseIf bIsRadiusHead And (Not bIsStandardRoundTopFrame Or (oWindow.Shape = WindowTypes.Eyebrow Or oWindow.Shape = WindowTypes.EyebrowLegs)) And sExtensionJambSpecies = "Custom" Then
                    dStainCustomRadiusBaseCharge = DataAccess.LookupPricingAttr(sShapeCode, "207", "-", "-", iPriceBookID)
                    dStainCustomRadiusFinishMultiplier = DataAccess.LookupPricingAttr(sScale, "403", "-", "-", iPriceBookID)
                    dExtJmbPrice -= dStainCustomRadiusBaseCharge
                    dExtJmbPrice = MathHelpers.Round(dExtJmbPrice * dStainCustomRadiusFinishMultiplier, 0.05, GeneralMath.RoundDirection.Up)
                    dExtJmbPrice += dStainCustomRadiusBaseCharge
                Else
                    dDefaultFinishMultiplier = DataAccess.LookupPricingAttr(sScale, "404", "-", "-", iPriceBookID)
                    dExtJmbPrice = MathHelpers.Round(dExtJmbPrice * dDefaultFinishMultiplier, 0.05, GeneralMath.RoundDirection.Up)
                End If
            ElseIf sModel = "Complementary Forgent - Glastra" And (sExtensionJambFinish = "Double Coat Clear" Or sExtensionJambFinish = "Stain with Double Coat Sealer" Or sExtensionJambFinish = "Interior Paint") Then
                ' Glastra finishes add a frame-only rate over the padded width-plus-height size,
                ' rounded up, on top of the jamb price.
                dForgentFinishRate = oWindow.LookupPricingAttr(sExtensionJambFinish, "1680", "Frame Only", "-", iPriceBookID)
                dExtJmbPrice = dExtJmbPrice + MathHelpers.Round(dCasementBoxSizeNormExt * dForgentFinishRate, 0.05, GeneralMath.RoundDirection.Up)
            End If
        End If

        'Forgent units not in a mull group
        If bIsForgent And Not bSMGContainsMullflag Then
            ' Ungrouped Forgent units overwrite any earlier price, vinyl or not. Non-rectangles
            ' qualify above 2.5 without a fin removal and above 4.125 with one.
            sForgentA = " "
            sForgentB = " "
            If Not bIsRectangle And (Not sInstPrep.Contains("Remove Fin") And (dBrickMold > 2.5 Or dBrickMold > 3) Or sInstPrep.Contains("Remove Fin") And dBrickMold > 4.125) Then
                dForgentRadiusPrice = 0
                dForgentStraightPrice = 0
                dForgentRadiusLengthPerFt = 0
                dForgentStraightLengthPerFt = 0
                dForgentPerimeter = 0
                ' Radius wood runs one padded width, and straight wood runs the width plus two
                ' heights, both padded by 0.5. For example, 36 by 24 gives 36.5 / 12 ≈ 3.04 and
                ' 85.5 / 12 = 7.125 feet. Geometrics count both sides twice, (36.5 + 24.5) × 2 /
                ' 12 ≈ 10.17.
                dForgentRadiusLengthPerFt = (oWindow.Width + 0.5) / 12
                dForgentPerimeter = oWindow.Width + 0.5 + (oWindow.Height + 0.5) * 2
                dForgentStraightLengthPerFt = (oWindow.Width + 0.5 + (oWindow.Height + 0.5) + (oWindow.Height + 0.5)) / 12
                If bIsGeometric Then
                    dForgentStraightLengthPerFt = (oWindow.Width + 0.5 + (oWindow.Height + 0.5)) * 2 / 12
                End If
                If bIsSegmentWithLegs Or bIsSegmentNoLegs Or bIsQuarterEyebrowLegs Or bIsQuarterEyebrowNoLegs Or bIsHalfRoundLegs Or bIsHalfRoundNoLegs Or bIsQtrCircleLegs Or bIsQtrCircleNoLegs Then
                    ' Only segment, eyebrow, half-round and quarter-circle shapes add the radius
                    ' wood charge. Both charges use the top window's scrap factor and the material
                    ' code "A" or "B".
                    dForgentRadiusPrice = dForgentRadiusLengthPerFt * wintemp.LookupPricingAttr("ScrapFactor", "1676", "-", "-", iPriceBookID) * wintemp.LookupPricingAttr("RadWoodExtJmb", "1676", sPKAtomMaterial, "-", iPriceBookID)
                End If
                dForgentStraightPrice = dForgentStraightLengthPerFt * wintemp.LookupPricingAttr("ScrapFactor", "1676", "-", "-", iPriceBookID) * wintemp.LookupPricingAttr("StrgtWoodExtJmb", "1676", sPKAtomMaterial, "-", iPriceBookID)
                If bIsOctagon Or bIsTrapezoid Or bIsRightTriangle Or bIsPentoid Or bIsClippedCorner Or bIsDoubleClippedCorner Then
                    dForgentStraightPrice = dForgentStraightLengthPerFt * wintemp.LookupPricingAttr("ScrapFactor", "1676", "-", "-", iPriceBookID) * wintemp.LookupPricingAttr("StrgtWoodExtJmb", "1676", sPKAtomMaterial, "-", iPriceBookID)
                End If
                ' The price is the sum of the radius and straight charges, rounded up to whole
                ' units.
                dExtJmbPrice = dForgentRadiusPrice + dForgentStraightPrice
                dExtJmbPrice = MathHelpers.Round(dExtJmbPrice, 1, GeneralMath.RoundDirection.Up)
            End If
        End If

        'Modern trim extension jamb
        If sModernTrimEXTJMB = "Yes" Then
            If answer Then
                ' When the earlier modern-trim flag is set, only the increase, price × (multiplier
                ' − 1), is charged. Otherwise the whole price is multiplied. For example, 100 with
                ' a multiplier of 1.3 gives 30 or 130.
                dExtJmbPrice = dExtJmbPrice * DataAccess.LookupPricingAttr(sScale, "51", "-", "-", iPriceBookID) - dExtJmbPrice
            Else
                dExtJmbPrice *= DataAccess.LookupPricingAttr(sScale, "51", "-", "-", iPriceBookID)
            End If
            dExtJmbPrice = MathHelpers.Round(dExtJmbPrice, 0.05, GeneralMath.RoundDirection.Up)
        End If

        ' Only a positive price is returned. A zero or negative result falls through to iPrice,
        ' which is 0.
        If dExtJmbPrice > 0 Then Return dExtJmbPrice

        Return iPrice
    End Function
    'End ExtensionJambPrice

#End Region

#End Region

#End Region

End Class
