' Computes one part of the divided-lite (grille) price for a glass sub-unit and returns it as a
' Single chosen by a text key. It climbs from the glass to the top-level unit and reads the
' grille, glass, species, finish and unit answers along with dozens of product flags. From these
' it derives lite counts, grid sizes, bar footage, lite areas, sash-size flags and door-size
' codes. Those values feed a first PDL, TDL, GIA and wood grille pass aimed at rectangular glass
' and standard layouts. A second PDL, TDL and wood grille pass follows for shaped glass and
' special patterns, and then the second-bar and wire-brushed charges. Every rate comes from a
' DataAccess lookup under one price book ID, and later blocks can overwrite or add to totals set
' earlier, so block order is part of the result. All state is local, so each call recomputes
' everything and hands back one figure.
Option Strict Off
Option Explicit On

Imports WeltaRia
Imports WeltaRia.Data

Partial Public Class Pricing_JK_2021
    Inherits WeltaRia.VSAPKLibrary

#Region "Lite Pricing"
    ''' <summary>
    ''' oGlass is the glass sub-unit being priced, and strReturn names the single total to hand
    ''' back, such as "TDL Price" or "Dowel Price". The whole calculation runs on every call, so a
    ''' caller that wants several totals pays for every lookup once per key. A grille application of
    ''' "None", or a key not listed in the closing Select Case, reaches End Function without a
    ''' Return, and Visual Basic then returns the Single default of 0.
    ''' </summary>
    Private Function LitePricing(ByVal oCommon As VSACommon, ByVal oGlass As Window, ByVal strReturn As String) As Single

        Dim iReturnCode As WeltaRia.Data.PricingReturnCodes
        ' The two sub-unit flags gate the method: when both are False it returns 0 before any
        ' answer is read.
        Dim bSubUnitIncluded As Boolean
        Dim bSubUnitIncludedGrille As Boolean
        Dim bIsComponentPartsPDLKit As Boolean
        Dim iPriceBookID As Integer
        Dim bIsCustomSize As Boolean
        Dim bIsCustomHeight As Boolean
        Dim bIsRectangle As Boolean
        Dim bIsGeometric As Boolean
        Dim bIsRadiusHead As Boolean
        Dim bIsWindow As Boolean
        Dim bIsDoor As Boolean
        Dim bIsExteriorDoor As Boolean
        Dim bIsPivotDoor As Boolean
        Dim bIsFoldingDoorOrWindow As Boolean
        Dim bIsSlidingDoor As Boolean
        Dim bIsFSCSlidingDoor As Boolean
        Dim bIsFSCSlidingDoorTransom As Boolean
        Dim bIsCasementProduct As Boolean
        Dim bIsFrenchCasement As Boolean
        Dim bIsInswingFrenchCasement As Boolean
        Dim bIsDHProduct As Boolean
        Dim bIsDoubleHung As Boolean
        Dim bIsSashKit As Boolean
        Dim bIsSingleHung As Boolean
        Dim bIsDoubleSlider As Boolean
        Dim bIsSingleSlider As Boolean
        Dim bIsTripleSlider As Boolean
        Dim bIsPictureSlider As Boolean
        Dim bIsTiltTurn As Boolean
        Dim bIsTransom As Boolean
        Dim bIsCasementTransomPicture As Boolean
        Dim bIsDoubleSingleHungTransom As Boolean
        Dim bIsDoubleSingleHungStudio As Boolean
        Dim bIsSwingingDoorTransom As Boolean
        Dim bIsSlidingDoorTransom As Boolean
        Dim bIsRemodHeight As Boolean
        Dim bIsVinyl As Boolean
        Dim bIsUltra As Boolean
        Dim bIsVL As Boolean
        ' Starts from CC_Is138Thick and is forced True below for certain triple-glazed units. It
        ' is read by the two PDL triple-glazed surcharges, and both of those also require
        ' bIsTripleGlazed.
        Dim bl1838Thick As Boolean
        Dim bIsForgent As Boolean
        Dim bIsBasement As Boolean
        Dim bIsKDoorSmooth As Boolean
        Dim bIsMajestaProduct As Boolean
        Dim bIsDirectSet As Boolean
        Dim bIsCustomStileRailDoor As Boolean
        Dim bIsVLDirectSet As Boolean
        Dim bIsVLCADirectSet As Boolean
        Dim bIsTripleGlazed As Boolean
        Dim bIsNoChargeMillPDLSpacersAuthorized As Boolean
        Dim bIs4500 As Boolean
        Dim bIsVivante As Boolean
        Dim bIsOld2011PricingUser As Boolean
        Dim bIsNewKDoorPanels As Boolean
        Dim bIsStandAloneComponentPartsGlass As Boolean
        Dim bIsLooseGlass As Boolean
        Dim bIsSingleSliding As Boolean
        Dim bIsDoubleSliding As Boolean
        Dim bIsTripleSliding As Boolean
        Dim bIsQuadSliding As Boolean
        Dim bPurchasedGrille As Boolean
        ' These size flags are derived from the sash-kit width and height lists further down. For
        ' units that are not sash kits, the 999 sentinel sizes match no list, so the flags stay
        ' False.
        Dim bWindow8Feet As Boolean
        Dim bWindow7Feet As Boolean
        Dim bWindow8Feet6Inch As Boolean
        Dim bWindow7Feet6Inch As Boolean
        Dim bWindow11Feet6Inch As Boolean
        Dim bTraditional As Boolean
        Dim bMagnum As Boolean
        ' Set when a hung or sash-kit sash is oversized by the size rules below. It is one of the
        ' conditions that trigger the PDL custom-lite surcharge.
        Dim bIsOversized As Boolean
        Dim sSashSplit As String
        Dim bIsUserOnDevServer As Boolean
        ' The top-level unit, reached by climbing ParentWindow from oGlass. Unit-wide answers such
        ' as grille application, species, finishes and nominal size are read from it. Lite counts
        ' and per-lite glass answers are read from oGlass instead.
        Dim oMainWindow As Window
        Dim oCallWidth As Dimension
        ' Dimension objects for the call size. Their display names (e.g. "3-0", "6-8") become
        ' sCallWidth and sCallHeight, which key the door grille standard test and the wood grille
        ' sunburst transom lookups.
        Dim oCallHeight As Dimension

        ' Component totals, all starting at 0; a branch that does not run leaves its total at 0,
        ' and the closing Select Case returns one of them. Several totals are assigned (=) in one
        ' block and added to (+=) in another, so the order of the PDL, TDL, GIA and wood grille
        ' blocks decides the final figures.
        Dim nPDLPrice As Single = 0
        Dim nTDLPrice As Single = 0
        Dim nGIAPrice As Single = 0
        Dim nWoodGrillePrice As Single = 0
        Dim nWoodGrilleFramePrice As Single = 0
        ' Typed As Object so it can hold a looked-up minimum and, under Option Strict Off, be
        ' compared with nWoodGrillePrice and subtracted from oLitesTotal through late binding.
        Dim oWoodGrilleMinimum As Object = 0
        Dim nALitesPrice As Single = 0
        Dim nBLitesPrice As Single = 0
        Dim nCLitesPrice As Single = 0
        Dim nDLitesPrice As Single = 0
        Dim nELitesPrice As Single = 0
        Dim nFLitesPrice As Single = 0
        Dim nDiamondLitesPrice As Single = 0
        Dim nPDLSpeciesPrice As Single = 0
        Dim nTDLSpeciesPrice As Single = 0
        Dim nWoodGrilleSpeciesPrice As Single = 0
        Dim nTDLGlassPrice As Single = 0
        Dim nLowEPrice As Single = 0
        Dim nTDLOver3SqFtPrice As Single = 0
        Dim nLiteFinishPrice As Single = 0
        ' Total bar length in feet for the chosen pattern, computed from light size and grid
        ' counts. It drives the per-foot wide-bar TDL surcharges in both TDL blocks.
        Dim nBarLinearFeet As Single = 0
        Dim nDowelPrice As Single = 0
        ' Charge for the larger of two bar sizes. It is computed near the end from the larger-bar
        ' counts worked out in the second-bar loops.
        Dim nSecondBarPrice As Single = 0
        Dim nInternalSpacerPrice As Single = 0
        Dim nWireBrushedPrice As Single = 0

        ' -------------------- Start of Lite Pricing Section --------------------------------------
        'determine top level window
        oMainWindow = oGlass
        ' Loops until ParentWindow is Nothing, so oMainWindow ends at the root unit even when
        ' oGlass is nested several sub-units deep. A glass with no parent is its own main window.
        Do While Not oMainWindow.ParentWindow Is Nothing
            oMainWindow = oMainWindow.ParentWindow
        Loop

        ' The included checks look at the glass sub-unit itself. The component-parts PDL kit flag,
        ' by contrast, is read from the main window and is computed before the early exit.
        bSubUnitIncluded = CSSharedFunctions.CC_IsSubUnitIncludedGlass(oGlass) 'glass
        bSubUnitIncludedGrille = CSSharedFunctions.CC_IsSubUnitIncludedGrille(oGlass)
        bIsComponentPartsPDLKit = CSSharedFunctions.CC_IsComponentPartsPDLKit(oMainWindow) 'classic pieced lite kit pieces
        ' Neither glass nor grille is included, so nothing below is priced and 0 comes back for
        ' every strReturn key.
        If Not bSubUnitIncluded And Not bSubUnitIncludedGrille Then
            Return 0
        End If

        ' Every pricing lookup below passes this ID, so all amounts come from the price book tied
        ' to the main window's library object.
        iPriceBookID = GetPriceBookID(oMainWindow.LibraryObject)

        ' Flat-rate lookups use this "Yes" string as their key. Lite counts are Singles because
        ' they come from CurrentFloatValue.
        Dim sYes As String = "Yes"
        Dim nATypeLites As Single = 0
        Dim nBTypeLites As Single = 0
        Dim nCTypeLites As Single = 0
        Dim nDTypeLites As Single = 0
        Dim nETypeLites As Single = 0
        Dim nFTypeLites As Single = 0
        Dim nDiamondLites As Single = 0
        Dim nRadiusLites As Single = 0
        Dim nRadiusType As Single = 0
        Dim nTotalLites As Single = 0
        Dim nNumOfDiamondLites As Single = 0
        Dim nNumOfSpokes As Single = 0
        Dim nRadiusBars As Single = 0
        Dim sHubType As String = ""
        Dim sRadiusBarType As String = ""
        Dim sBringHorizontalBarsThrough As String = ""
        Dim sBringVerticalBarsThrough As String = ""
        Dim sHorizontalBars As String = ""
        Dim sVerticalBars As String = ""
        Dim sLadderCount As String = ""
        Dim nNumberOfWide As Single = 0
        Dim nNumberOfHigh As Single = 0
        Dim sGrilleapp As String = ""
        Dim sGrilleDivision As String = ""
        Dim sGrillepattern As String = ""
        Dim sGlazing As String = ""
        Dim sCallWidth As String = ""
        Dim sCallHeight As String = ""
        Dim sDoorSize As String = ""
        Dim sChoiceLiteOrBars As String = ""
        ' Both start as "-" and become "Y" only inside the first wood grille block, for French
        ' casements and hung transoms. They are passed as the third key of the nominal-size wood
        ' grille lookups.
        Dim sFrenchCasement As String = "-"
        Dim sDHTransom As String = "-"
        Dim strProduct As String = ""
        Dim sLiteType As String = ""
        ' Typed As Object and compared with "S", "DS" and "Oval". Each classification step resets
        ' it to "" before testing. A block that skips its classification therefore sees whatever
        ' value an earlier block left in it.
        Dim oStarburstType As Object = ""
        Dim bDiamondShape As Boolean = False
        Dim bRectSemiShape As Boolean = False
        Dim bOtherShape As Boolean = False

        ' Maps the main window's GAI code to a grille application name. A code other than 0, 5,
        ' 10, 15 or 20 leaves sGrilleapp as "", which is not "None", so the answers are still read
        ' but no PDL, TDL, GIA or wood grille block matches. Only the purchased-grille, second-bar
        ' and wire-brushed sections can then add anything.
        If oMainWindow.Grilleapp.GAI = 0 Then
            sGrilleapp = "None"
        ElseIf oMainWindow.Grilleapp.GAI = 5 Then
            sGrilleapp = "Wood Removable Grille"
        ElseIf oMainWindow.Grilleapp.GAI = 15 Then
            sGrilleapp = "PDL"
        ElseIf oMainWindow.Grilleapp.GAI = 10 Then
            sGrilleapp = "GIA"
        ElseIf oMainWindow.Grilleapp.GAI = 20 Then
            sGrilleapp = "TDL"
        End If

        ' With no grille there is nothing more in this branch. Control runs to End Function, and
        ' the Single default of 0 is returned whatever strReturn asks for.
        If sGrilleapp = "None" Then
            'no grille to price
        Else
            ' Translates the glass's Grille Division Type backend answer: Typical becomes
            ' Standard, Custom becomes Non-Standard, and Custom Specify becomes Custom. A missing
            ' question or another answer leaves sGrilleDivision empty, so it counts as not
            ' Standard wherever that is tested.
            If Not oGlass.glass(0).Questions.Item("Grille Division Type") Is Nothing Then
                If oGlass.glass(0).Questions.Item("Grille Division Type").CurrentAnswerBackendName = "Typical" Then
                    sGrilleDivision = "Standard"
                ElseIf oGlass.glass(0).Questions.Item("Grille Division Type").CurrentAnswerBackendName = "Custom" Then
                    sGrilleDivision = "Non-Standard"
                ElseIf oGlass.glass(0).Questions.Item("Grille Division Type").CurrentAnswerBackendName = "Custom Specify" Then
                    sGrilleDivision = "Custom"
                End If
            End If

            ' The base pattern code and the same code plus 1300 map to one name; for example, 5
            ' and 1305 are both Ladder. Special is matched on 20 alone. Any other GPI leaves
            ' sGrillepattern empty, so no pattern-specific bar footage or pattern surcharge is
            ' computed.
            If oMainWindow.Grillepattern.GPI = 1 Or oMainWindow.Grillepattern.GPI = 1301 Then
                sGrillepattern = "Colonial"
            ElseIf oMainWindow.Grillepattern.GPI = 2 Or oMainWindow.Grillepattern.GPI = 1302 Then
                sGrillepattern = "Marginal"
            ElseIf oMainWindow.Grillepattern.GPI = 3 Or oMainWindow.Grillepattern.GPI = 1303 Then
                sGrillepattern = "Double Marginal"
            ElseIf oMainWindow.Grillepattern.GPI = 5 Or oMainWindow.Grillepattern.GPI = 1305 Then
                sGrillepattern = "Ladder"
            ElseIf oMainWindow.Grillepattern.GPI = 10 Or oMainWindow.Grillepattern.GPI = 1310 Then
                sGrillepattern = "Sunburst"
            ElseIf oMainWindow.Grillepattern.GPI = 11 Or oMainWindow.Grillepattern.GPI = 1311 Then
                sGrillepattern = "Starburst"
            ElseIf oMainWindow.Grillepattern.GPI = 12 Or oMainWindow.Grillepattern.GPI = 1312 Then
                sGrillepattern = "Renaissance"
            ElseIf oMainWindow.Grillepattern.GPI = 13 Or oMainWindow.Grillepattern.GPI = 1313 Then
                sGrillepattern = "Gothic"
            ElseIf oMainWindow.Grillepattern.GPI = 15 Or oMainWindow.Grillepattern.GPI = 1315 Then
                sGrillepattern = "Spider"
            ElseIf oMainWindow.Grillepattern.GPI = 20 Then
                sGrillepattern = "Special"
            ElseIf oMainWindow.Grillepattern.GPI = 25 Or oMainWindow.Grillepattern.GPI = 1325 Then
                sGrillepattern = "Diamond"
            End If

            ' Bar sizes come back as fraction strings such as 7/8 or 1 1/8 with an inch mark, or
            ' "" when unanswered. They are compared as text against the size lists below and
            ' converted with Frac2Num where the two sizes must be compared as numbers.
            Dim sGGBarSizeBar As String = CommonConstants.GetQuestionCurrentBackEndValue(oMainWindow.Grilleapp.Questions.Item("Bar Size"), True, "")
            Dim sGGProfileInteriorBar As String = CommonConstants.GetQuestionCurrentBackEndValue(oMainWindow.Grilleapp.Questions.Item("Bar Profile - Interior"), True, "")
            Dim sSecondBarSize As String = CommonConstants.GetQuestionCurrentBackEndValue(oMainWindow.Grilleapp.Questions.Item("Second Bar Size"), True, "")
            Dim sInternalSpacers As String = CommonConstants.GetQuestionCurrentBackEndValue(oMainWindow.Grilleapp.Questions.Item("Internal Spacers"), True, "")
            ' Bead, glass and glass thickness are read from the main window. Glass type, obscure
            ' glass, pattern and tempered are read from oGlass, so lites in different sub-units
            ' can price differently.
            Dim sGlazingBead As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "Glass", "Glazing Bead", True, "")
            Dim sGlass As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "Glass", "Glass", True, "")
            ' A glass answer of "Other" is replaced by the Other Glass answer, so the Low-E,
            ' insulated and single-glazed comparisons below see the specific glass name.
            If sGlass = "Other" Then
                sGlass = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "Glass", "Other Glass", True, "")
            End If
            Dim sGlassThickness As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "Glass", "Glass Thickness", True, "")
            Dim sGlassType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oGlass, "Glass", "Glass Type", True, "")
            Dim sObscureGlass As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oGlass, "Glass", "Obscure / Opaque Glass", True, "")
            Dim sGlassPattern As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oGlass, "Glass", "Glass Pattern", True, "")
            Dim sTempered As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oGlass, "Glass", "Tempered", True, "")
            ' An unanswered Tempered becomes "No" so it can serve as a lookup key in the TDL glass
            ' and over-3-square-foot lookups.
            If sTempered = "" Then
                sTempered = "No"
            End If
            Dim sChangeSpecies As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "Species-Finish-Color", "Change Species", True, "")
            Dim sSpecies As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "Species-Finish-Color", "Species", True, "")
            ' Species falls back to Sash Species when it is blank. "Leave All Pine" then overrides
            ' either answer with Pine, and the species upcharges below skip Pine, so no species
            ' charge results.
            If sSpecies = "" Then
                sSpecies = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "Species-Finish-Color", "Sash Species", True, "")
            End If
            If sChangeSpecies = "Leave All Pine" Then
                sSpecies = "Pine"
            End If
            ' These exterior and interior finish, color and bar-material answers feed the lite
            ' finish and species charges. In most chains below, sash-level answers are tested
            ' before frame-level or general ones, and the first match sets the charge.
            Dim sExtBarFinish As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "Species-Finish-Color", "Exterior Divided Lite Bar Finish", True, "")
            Dim sIntBarFinish As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "Species-Finish-Color", "Interior Divided Lite Bar Finish", True, "")
            Dim sIntBarColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "Species-Finish-Color", "Interior Divided Lite Bar Color", True, "")
            Dim sExtSashFinish As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "Species-Finish-Color", "Exterior Sash Finish", True, "")
            Dim sIntSashFinish As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "Species-Finish-Color", "Interior Sash Finish", True, "")
            Dim sIntSashColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "Species-Finish-Color", "Interior Sash Color", True, "")
            Dim sIntFinish As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "Species-Finish-Color", "Interior Finish", True, "")
            Dim sIntColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "Species-Finish-Color", "Interior Color", True, "")
            Dim sExtFinishType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "Species-Finish-Color", "Exterior Finish Type", True, "")
            Dim sIntFrameFinish As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "Species-Finish-Color", "Interior Frame Finish", True, "")
            Dim sExtFrameFinish As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "Species-Finish-Color", "Exterior Frame Finish", True, "")
            Dim sMatchAllExtColors As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "Species-Finish-Color", "Match All Exterior Colors", True, "")
            Dim sExtColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "Species-Finish-Color", "Exterior Color", True, "")
            Dim sExtCoating As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "Species-Finish-Color", "Exterior Coating", True, "")
            Dim sExtBarColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "Species-Finish-Color", "Exterior Divided Lite Bar Color", True, "")
            Dim sExtBarMaterial As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "Species-Finish-Color", "Exterior Bar Material", True, "")
            Dim sGIABarColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "Species-Finish-Color", "Grids In Airspace Bar Color", True, "")
            Dim sPerformance As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "Performance", "Performance", True, "")
            ' The Model answer is kept as sFitType. Values such as Traditional, Sterling, Magnum,
            ' Craftsman, Old World Classic and Majesta variants steer the sash-size checks and
            ' decide which PDL or TDL rate applies.
            Dim sFitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "Unit", "Model", True, "")
            Dim sSashMaterial As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "Unit", "Sash Material", True, "")
            Dim sPanelStyle As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "Unit", "Panel Style", True, "")
            Dim sPanelType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "Unit", "Panel Type", True, "")
            Dim sPanelWithGlass As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "Unit", "Panel With Glass", True, "")
            Dim sPanelThickness As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "Unit", "Panel Thickness", True, "")
            Dim sHinging As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "Unit", "Hinging", True, "")
            ' Nominal Size is the one answer here read with False as the fourth argument. Its
            ' value serves as a size key (e.g. "2-0x2-0") for wood grille and shape lookups and as
            ' the single-panel door size. When it equals "Oversized", it also marks a hung sash
            ' oversized.
            Dim sMullSizes As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "Unit", "Nominal Size", False, "")
            Dim sExtFeature As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "Species-Finish-Color", "Exterior Feature", True, "")
            Dim sWireBrushed As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "Species-Finish-Color", "Wire Brushed Panel", True, "")

            'Set local product-related breakdown variables
            bIsCustomSize = CSSharedFunctions.CC_IsCustomSizeUnit(oMainWindow)
            ' The product-classification flags are computed once here from the main window and
            ' reused by all the pricing blocks. Apart from bl1838Thick, none of them is changed
            ' afterwards.
            bIsCustomHeight = CSSharedFunctions.CC_IsCustomHeightUnit(oMainWindow)
            bIsRectangle = CSSharedFunctions.CC_IsRectangle(oMainWindow)
            bIsGeometric = CSSharedFunctions.CC_IsGeometric(oMainWindow)
            bIsRadiusHead = CSSharedFunctions.CC_IsRadiusHead(oMainWindow)
            bIsWindow = CSSharedFunctions.CC_IsWindow(oMainWindow)
            bIsDoor = CSSharedFunctions.CC_IsDoor(oMainWindow)
            bIsExteriorDoor = CSSharedFunctions.CC_IsExteriorDoor(oMainWindow)
            bIsPivotDoor = False
            ' A pivot door counts as one only when it is not also a VistaLuxe AL unit. Such units
            ' therefore skip the pivot-door branches in the door-size, TDL and wood grille
            ' perimeter code.
            If CSSharedFunctions.CC_IsPivotDoor(oMainWindow) And Not CSSharedFunctions.CC_IsVistaLuxeAL(oMainWindow) Then
                bIsPivotDoor = True
            End If
            bIsFoldingDoorOrWindow = CSSharedFunctions.CC_IsFoldingDoorOrWindow(oMainWindow)
            bIsSlidingDoor = CSSharedFunctions.CC_IsSlidingDoor(oMainWindow)
            bIsFSCSlidingDoor = CSSharedFunctions.CC_IsFSCSlidingDoor(oMainWindow)
            bIsFSCSlidingDoorTransom = CSSharedFunctions.CC_IsFSCSlidingDoorTransom(oMainWindow)
            bIsVinyl = CSSharedFunctions.CC_IsVinyl(oMainWindow)
            bIsUltra = CSSharedFunctions.CC_IsUltra(oMainWindow)
            bIsVL = CSSharedFunctions.CC_IsVistaLuxe(oMainWindow)
            bIsForgent = CSSharedFunctions.CC_IsForgent(oMainWindow)
            bIsCasementProduct = CSSharedFunctions.CC_IsCasementProduct(oMainWindow)
            bIsFrenchCasement = CSSharedFunctions.CC_IsFrenchCasement(oMainWindow)
            bIsInswingFrenchCasement = CSSharedFunctions.CC_IsInswingFrenchCasement(oMainWindow)
            bIsDHProduct = CSSharedFunctions.CC_IsDHProduct(oMainWindow)
            bIsDoubleHung = CSSharedFunctions.CC_IsDoubleHung(oMainWindow)
            bIsSashKit = CSSharedFunctions.CC_IsSashKit(oMainWindow)
            bIsSingleHung = CSSharedFunctions.CC_IsSingleHung(oMainWindow)
            bIsDoubleSlider = CSSharedFunctions.CC_IsDoubleSlider(oMainWindow)
            bIsSingleSlider = CSSharedFunctions.CC_IsSingleSlider(oMainWindow)
            bIsTripleSlider = CSSharedFunctions.CC_IsTripleSlider(oMainWindow)
            bIsPictureSlider = CSSharedFunctions.CC_IsPictureSlider(oMainWindow)
            bIsTiltTurn = CSSharedFunctions.CC_IsTiltTurn(oMainWindow)
            bIsTransom = CSSharedFunctions.CC_IsTransom(oMainWindow)
            bIsCasementTransomPicture = CSSharedFunctions.CC_IsCasementTransomPicture(oMainWindow)
            bIsDoubleSingleHungTransom = CSSharedFunctions.CC_IsDoubleSingleHungTransom(oMainWindow)
            bIsDoubleSingleHungStudio = CSSharedFunctions.CC_IsDoubleSingleHungStudio(oMainWindow)
            bIsSwingingDoorTransom = CSSharedFunctions.CC_IsSwingingDoorTransom(oMainWindow)
            bIsSlidingDoorTransom = CSSharedFunctions.CC_IsSlidingDoorTransom(oMainWindow)
            bIsRemodHeight = CSSharedFunctions.CC_IsRemodHeight(oMainWindow)
            bIsMajestaProduct = CSSharedFunctions.CC_IsMajestaProduct(oMainWindow)
            bIsTripleGlazed = CSSharedFunctions.CC_IsTripleGlazed(oMainWindow)
            bl1838Thick = CSSharedFunctions.CC_Is138Thick(oMainWindow)
            bIsBasement = CSSharedFunctions.CC_IsBasement(oMainWindow)
            bIsKDoorSmooth = CSSharedFunctions.CC_IsKDoorSmooth(oMainWindow)
            bIsDirectSet = CSSharedFunctions.CC_IsDirectSet(oMainWindow)
            bIsVLDirectSet = CSSharedFunctions.CC_IsVistaLuxeDirectSet(oMainWindow)
            bIsVLCADirectSet = CSSharedFunctions.CC_IsVistaLuxeCasementAwningDirectSet(oMainWindow)
            ' When True, the Bronze and Mill Finish internal spacer surcharges in the PDL blocks
            ' are skipped.
            bIsNoChargeMillPDLSpacersAuthorized = CSSharedFunctions.CC_IsNoChargeMillPDLSpacersAuthorized(oMainWindow)
            bIsCustomStileRailDoor = CSSharedFunctions.CC_IsCustomStileRailDoor(oMainWindow)
            bIs4500 = CSSharedFunctions.CC_Is4500(oMainWindow)
            bIsVivante = CSSharedFunctions.CC_IsVivante(oMainWindow)
            bIsOld2011PricingUser = CSSharedFunctions.CC_Old2011PricingUser(oMainWindow)
            bIsNewKDoorPanels = CSSharedFunctions.CC_IsNewKDoorPanels(oMainWindow)
            bIsStandAloneComponentPartsGlass = CSSharedFunctions.CC_IsStandAloneComponentPartsGlass(oMainWindow)
            bIsLooseGlass = CSSharedFunctions.CC_IsLooseGlass(oMainWindow)
            bIsSingleSliding = CSSharedFunctions.CC_IsSingleSliding(oMainWindow)
            bIsDoubleSliding = CSSharedFunctions.CC_IsDoubleSliding(oMainWindow)
            bIsTripleSliding = CSSharedFunctions.CC_IsTripleSliding(oMainWindow)
            bIsQuadSliding = CSSharedFunctions.CC_IsQuadSliding(oMainWindow)
            bPurchasedGrille = CSSharedFunctions.CC_PurchasedGrille(oMainWindow)
            bIsUserOnDevServer = CSSharedFunctions.CC_IsUserOnDevServer(oMainWindow)

            'set flag for VL, UA, and Vinlyl Coastal products
            If bIsTripleGlazed And (bIsVL Or (bIsVinyl And sPerformance.Contains("Energy Performance"))) Then
                ' Forces bl1838Thick on for triple-glazed units that are VistaLuxe, or vinyl with
                ' a Performance answer containing "Energy Performance". The PDL triple-glazed
                ' surcharges then apply to them even if CC_Is138Thick returned False.
                bl1838Thick = True
            End If

            bWindow8Feet = False
            bWindow7Feet = False
            bWindow8Feet6Inch = False
            bWindow7Feet6Inch = False
            bWindow11Feet6Inch = False
            ' 999 matches none of the width or height lists below, so the bWindow flags stay False
            ' for units that are not sash kits.
            Dim nWidth As Single = 999
            Dim nHeight As Single = 999
            If bIsSashKit Then
                nWidth = oMainWindow.Width
                nHeight = oMainWindow.Height
            End If

            sSashSplit = ""
            ' Sash Split is read by display name and only for hung units and sash kits. A "Custom"
            ' split blocks bWindow11Feet6Inch, and a "Cottage 2/5 - 3/5" split enables
            ' bWindow7Feet6Inch. For other units it stays "", which the wood grille block treats
            ' like an Even split.
            If bIsDoubleHung Or bIsSingleHung Or bIsSashKit Then
                sSashSplit = oMainWindow.Dimensions("Sash Split").CurrentAnswer.DisplayName
            End If

            ' Example: a sash kit 28 wide with an Even split sets this flag. A width of 29, or a
            ' Custom split, leaves it False.
            If (nWidth = 20 Or nWidth = 24 Or nWidth = 28 Or nWidth = 32 Or nWidth = 36 Or nWidth = 40 Or nWidth = 44) And Not sSashSplit = "Custom" Then
                bWindow11Feet6Inch = True
            End If
            ' Heights are compared exactly, so a height of 54 sets bWindow7Feet but 54.5 does not.
            If nHeight = 34 Or nHeight = 38 Or nHeight = 46 Or nHeight = 50 Or nHeight = 54 Or nHeight = 58 Or nHeight = 62 Or nHeight = 66 Or nHeight = 70 Or nHeight = 74 Or nHeight = 78 Then
                bWindow7Feet = True
            End If
            ' A height of 66 with a cottage split sets this flag in addition to bWindow7Feet,
            ' because 66 is also in the list above.
            If nHeight = 66 And sSashSplit = "Cottage 2/5 - 3/5" Then
                bWindow7Feet6Inch = True
            End If

            ' Combines width and height. A 28 x 54 sash kit with an Even split gets bWindow8Feet.
            ' A 28 x 66 sash kit with a cottage split gets both bWindow8Feet and
            ' bWindow8Feet6Inch.
            If bWindow11Feet6Inch And bWindow7Feet Then
                bWindow8Feet = True
            End If

            If bWindow11Feet6Inch And bWindow7Feet6Inch Then
                bWindow8Feet6Inch = True
            End If

            ' set version of the product
            If oMainWindow.SeriesName.ToString.Contains("Heritage") Then
                strProduct = "Heritage"
            ElseIf oMainWindow.SeriesName.ToString.Contains("Classic") Then
                strProduct = "Classic"
            ElseIf oMainWindow.SeriesName.ToString.Contains("Ultra") Then
                strProduct = "Ultra"
            ElseIf oMainWindow.SeriesName.ToString.Contains("Latitude") Then
                strProduct = "Latitude"
            ElseIf oMainWindow.SeriesName.ToString.Contains("Windquest") Then
                strProduct = "Windquest"
            ElseIf oMainWindow.SeriesName.ToString.Contains("Forgent") Then
                strProduct = "Forgent"
            End If

            ' These bar answers are read by display name, unlike the division type, which uses the
            ' backend name. Their text must match literal strings compared later, such as "Yes",
            ' "Top & Bottom" or "Left Only".
            If Not oGlass.glass(0).Questions.Item("Bring Vertical Bars Through") Is Nothing Then
                sBringVerticalBarsThrough = oGlass.glass(0).Questions.Item("Bring Vertical Bars Through").CurrentAnswer.DisplayName
            End If
            If Not oGlass.glass(0).Questions.Item("Bring Horizontal Bars Through") Is Nothing Then
                sBringHorizontalBarsThrough = oGlass.glass(0).Questions.Item("Bring Horizontal Bars Through").CurrentAnswer.DisplayName
            End If

            If Not oGlass.glass(0).Questions.Item("Number of Radius Lites") Is Nothing Then
                nRadiusType = oGlass.glass(0).Questions.Item("Number of Radius Lites").CurrentFloatValue
            End If

            If Not oGlass.glass(0).Questions.Item("Vertical Bars") Is Nothing Then
                sVerticalBars = oGlass.glass(0).Questions.Item("Vertical Bars").CurrentAnswer.DisplayName
            End If
            If Not oGlass.glass(0).Questions.Item("Horizontal Bars") Is Nothing Then
                sHorizontalBars = oGlass.glass(0).Questions.Item("Horizontal Bars").CurrentAnswer.DisplayName
            End If
            If Not oGlass.glass(0).Questions.Item("Ladder Count") Is Nothing Then
                sLadderCount = oGlass.glass(0).Questions.Item("Ladder Count").CurrentAnswer.DisplayName
            End If

            If Not oGlass.glass(0) Is Nothing Then
                ' Lite counts for types A through F, plus diamond polygon and diamond radius
                ' lites, are read from the glass. A missing question or a negative value (such as
                ' -1) leaves that count at 0.
                Dim nA_Lites As Question = oGlass.glass(0).Questions.Item("Number of A Lites")
                Dim nB_Lites As Question = oGlass.glass(0).Questions.Item("Number of B Lites")
                Dim nC_Lites As Question = oGlass.glass(0).Questions.Item("Number of C Lites")
                Dim nD_Lites As Question = oGlass.glass(0).Questions.Item("Number of D Lites")
                Dim nE_Lites As Question = oGlass.glass(0).Questions.Item("Number of E Lites")
                Dim nF_Lites As Question = oGlass.glass(0).Questions.Item("Number of F Lites")
                Dim nDiamondPolyLites As Question = oGlass.glass(0).Questions.Item("Number of Diamond Polygon Lites")
                Dim nDiamondRadiusLites As Question = oGlass.glass(0).Questions.Item("Number of Diamond Radius Lites")

                If Not nA_Lites Is Nothing AndAlso nA_Lites.CurrentFloatValue >= 0 Then
                    nATypeLites = nA_Lites.CurrentFloatValue
                End If
                If Not nB_Lites Is Nothing AndAlso nB_Lites.CurrentFloatValue >= 0 Then
                    nBTypeLites = nB_Lites.CurrentFloatValue
                End If
                If Not nC_Lites Is Nothing AndAlso nC_Lites.CurrentFloatValue >= 0 Then
                    nCTypeLites = nC_Lites.CurrentFloatValue
                End If
                If Not nD_Lites Is Nothing AndAlso nD_Lites.CurrentFloatValue >= 0 Then
                    nDTypeLites = nD_Lites.CurrentFloatValue
                End If
                If Not nE_Lites Is Nothing AndAlso nE_Lites.CurrentFloatValue >= 0 Then
                    nETypeLites = nE_Lites.CurrentFloatValue
                End If
                If Not nF_Lites Is Nothing AndAlso nF_Lites.CurrentFloatValue >= 0 Then
                    nFTypeLites = nF_Lites.CurrentFloatValue
                End If
                If Not nDiamondPolyLites Is Nothing AndAlso nDiamondPolyLites.CurrentFloatValue >= 0 Then
                    nDiamondLites = nDiamondPolyLites.CurrentFloatValue
                End If
                If Not nDiamondRadiusLites Is Nothing AndAlso nDiamondRadiusLites.CurrentFloatValue >= 0 Then
                    nRadiusLites = nDiamondRadiusLites.CurrentFloatValue
                End If
            End If

            ' nTotalLites sums every lite type, including both diamond kinds; for example, 12 A
            ' lites and 2 C lites give 14. Many per-lite surcharges below multiply by this total.
            nTotalLites = nATypeLites + nBTypeLites + nCTypeLites + nDTypeLites + nETypeLites + nFTypeLites + nDiamondLites + nRadiusLites

            ' nNumOfDiamondLites is a subset of nTotalLites, not an addition to it. It is used to
            ' price diamond lites separately in the Diamond-pattern and Special-with-diamonds
            ' paths.
            nNumOfDiamondLites = nDiamondLites + nRadiusLites

            ' Radius bars, spokes, hub type and radius bar type drive the sunburst and starburst
            ' classification and the per-radius-bar Forgent charges. A missing question leaves 0
            ' or "".
            If Not oGlass.glass(0).Questions.Item("Number of Radius Bars") Is Nothing Then
                nRadiusBars = oGlass.glass(0).Questions.Item("Number of Radius Bars").CurrentFloatValue
            End If

            If Not oGlass.glass(0).Questions.Item("Number of Spokes") Is Nothing Then
                nNumOfSpokes = oGlass.glass(0).Questions.Item("Number of Spokes").CurrentFloatValue
            End If

            If Not oGlass.glass(0).Questions.Item("Hub Type") Is Nothing Then
                sHubType = oGlass.glass(0).Questions.Item("Hub Type").CurrentAnswer.DisplayName
            End If

            If Not oGlass.glass(0).Questions.Item("Radius Bar Type") Is Nothing Then
                sRadiusBarType = oGlass.glass(0).Questions.Item("Radius Bar Type").CurrentAnswer.DisplayName
            End If

            ' Exactly one shape flag is set. WindowTypes.Rectangle sets bDiamondShape; the listed
            ' polygon, arch, cross and trapezoid shapes set bRectSemiShape; anything else sets
            ' bOtherShape. The shape comes from oGlass.glass(0), whereas sShapeCode below uses the
            ' main window's Shape.
            Select Case oGlass.glass(0).GlassShape
                Case WindowTypes.Rectangle
                    bDiamondShape = True

                Case WindowTypes.Octagon, WindowTypes.Eight_Gon, WindowTypes.Trapezoid, _
                    WindowTypes.Trapezoid2, WindowTypes.Trapezoid3, WindowTypes.Trapezoid4, WindowTypes.Arch, WindowTypes.Hexagon, _
                    WindowTypes.Cross, WindowTypes.Rectangle_with_Diamond, WindowTypes.Rectangle_with_Triangle, _
                    WindowTypes.Three_Sided

                    bRectSemiShape = True
                Case Else
                    bOtherShape = True
            End Select

            ' Glazing code used as a lookup key. "SGL" is single glazed and "NG" covers the three
            ' no-glass answers. Everything else is "INS", including an empty glass answer.
            If sGlass = "Single Glazed" Then
                sGlazing = "SGL"
            ElseIf sGlass = "No Glass - Open for Insulated" Or sGlass = "No Glass - Open for Single Glazed" Or sGlass = "No Glass" Then
                sGlazing = "NG"
            Else
                sGlazing = "INS"
            End If

            ' Only visible Number Wide and Number High questions feed nNumberOfWide and
            ' nNumberOfHigh, which drive dowel counts and the second-bar loops; a hidden question
            ' leaves 0. The bar-footage code further down reads the same questions without this
            ' visibility check.
            If Not oGlass.glass(0).Questions.Item("Number Wide") Is Nothing Then
                If oGlass.glass(0).Questions.Item("Number Wide").Visible = True Then
                    nNumberOfWide = oGlass.glass(0).Questions.Item("Number Wide").CurrentFloatValue
                End If
            End If
            If Not oGlass.glass(0).Questions.Item("Number High") Is Nothing Then
                If oGlass.glass(0).Questions.Item("Number High").Visible = True Then
                    nNumberOfHigh = oGlass.glass(0).Questions.Item("Number High").CurrentFloatValue
                End If
            End If

            ' Becomes "Yes" when a colonial grille's specified spacings differ by more than 1/64
            ' inch, or when any second bar is applied. Together with sBarsThatRadiate it can
            ' trigger the PDL custom surcharge.
            Dim sDifferentSpacing As String = "No"
            If sGrillepattern = "Colonial" Then
                'check x horizontal for different specify fields
                Dim nMinS As Single = -999
                ' -999 marks that no spacing has been recorded yet; the first valid value then
                ' sets both the minimum and the maximum.
                Dim nMaxS As Single = -999
                Dim nMinW As Single = -999
                Dim nMaxW As Single = -999
                Dim nSpecifyCount As Integer = 0
                Dim nSpecifyCount1 As Integer = 0
                ' nSpecifyCount (from Number Wide) limits which Vertical Specify questions are
                ' read, and nSpecifyCount1 (from Number High) limits the Horizontal Specify ones.
                ' Answers left over from a larger grid are therefore ignored. A hidden count
                ' question leaves its limit at 0, so none of those questions count.
                If Not oGlass.glass(0).Questions.Item("Number Wide") Is Nothing Then
                    If oGlass.glass(0).Questions.Item("Number Wide").Visible = True Then
                        nSpecifyCount = CInt(oGlass.glass(0).Questions.Item("Number Wide").CurrentFloatValue)
                    End If
                End If
                If Not oGlass.glass(0).Questions.Item("Number High") Is Nothing Then
                    If oGlass.glass(0).Questions.Item("Number High").Visible = True Then
                        nSpecifyCount1 = CInt(oGlass.glass(0).Questions.Item("Number High").CurrentFloatValue)
                    End If
                End If

                ' Walks every glass question. A name like "Horizontal Specify 3" qualifies when
                ' its suffix is numeric and no greater than the count. AndAlso runs IsNumeric
                ' before CInt, so a non-numeric suffix never reaches CInt. A value of -1 is
                ' skipped.
                For Each q As WeltaRia.Question In oGlass.glass(0).Questions
                    Dim strQName As String = q.BackendName
                    If q.BackendName.Contains("Horizontal Specify ") AndAlso IsNumeric(strQName.Replace("Horizontal Specify ", "")) AndAlso CInt(strQName.Replace("Horizontal Specify ", "")) <= nSpecifyCount1 Then
                        If q.CurrentFloatValue <> -1 Then
                            If nMinS = -999 Or nMaxS = -999 Then
                                nMinS = q.CurrentFloatValue
                                nMaxS = q.CurrentFloatValue
                            Else
                                'check min and max for each q
                                If q.CurrentFloatValue < nMinS Then
                                    ' The larger-than-max test sits in the Else, so a value below
                                    ' the minimum moves only the minimum. That is enough, because
                                    ' the first value set both bounds and a value below the
                                    ' minimum cannot also exceed the maximum.
                                    nMinS = q.CurrentFloatValue
                                Else
                                    If q.CurrentFloatValue > nMaxS Then
                                        nMaxS = q.CurrentFloatValue
                                    End If
                                End If
                                'if different min and max
                                If Math.Abs(nMaxS - nMinS) > 0.015625 Then ' greater than 1/64th
                                    ' Example: spacings of 10 and 10.5 differ by 0.5, which
                                    ' exceeds 0.015625, so the spacing is marked different.
                                    ' Spacings of 10 and 10.01 differ by 0.01 and leave "No".
                                    sDifferentSpacing = "Yes"
                                End If
                            End If
                        End If
                    ElseIf q.BackendName.Contains("Vertical Specify ") AndAlso IsNumeric(strQName.Replace("Vertical Specify ", "")) AndAlso CInt(strQName.Replace("Vertical Specify ", "")) <= nSpecifyCount AndAlso q.CurrentFloatValue <> -1 Then
                        ' Vertical Specify values follow the same min/max rule, with the -1 test
                        ' folded into the ElseIf condition.
                        If nMinW = -999 Or nMaxW = -999 Then
                            nMinW = q.CurrentFloatValue
                            nMaxW = q.CurrentFloatValue
                        Else
                            'check min and max for each q
                            If q.CurrentFloatValue < nMinW Then
                                nMinW = q.CurrentFloatValue
                            Else
                                If q.CurrentFloatValue > nMaxW Then
                                    nMaxW = q.CurrentFloatValue
                                End If
                            End If
                            'if different min and max
                            If Math.Abs(nMaxW - nMinW) > 0.015625 Then ' greater than 1/64th
                                sDifferentSpacing = "Yes"
                            End If
                        End If
                    End If
                Next
            End If

            ' Only Windquest double hung, single hung and single slider units get a value here:
            ' "No" when the relevant bars are brought through, otherwise "Yes". Other products
            ' keep "", which cannot satisfy the sBarsThatRadiate = "Yes" test in the PDL custom
            ' surcharge.
            Dim sBarsThatRadiate As String = ""

            If strProduct = "Windquest" And (bIsDoubleHung Or bIsSingleHung Or bIsSingleSlider) Then
                If (bIsDoubleHung Or bIsSingleHung) And sBringVerticalBarsThrough = "Yes" And Not sGrilleDivision = "Custom Specify" Then
                    sBarsThatRadiate = "No"
                ElseIf bIsSingleSlider And sBringHorizontalBarsThrough = "Yes" And Not sGrilleDivision = "Custom Specify" Then
                    sBarsThatRadiate = "No"
                End If

                If sBarsThatRadiate <> "No" Then
                    sBarsThatRadiate = "Yes"
                End If
            End If

            ' Both flags start True. A listed standard sash width clears bTraditional and a listed
            ' height clears bMagnum. If either is still True at the end of the fit-type block, the
            ' sash is marked oversized. Outside that block both stay True without any effect.
            bTraditional = True
            bMagnum = True
            bIsOversized = False

            ' Any value other than "Oversized" counts as not oversized; the two-space start value
            ' is never compared with anything else.
            Dim sDimensionsCut As String = "  "
            Dim dblActualSashSizeWidth As Single = 999
            Dim dblActualSashSizeHeight As Single = 999

            ' The size checks cover double hung, single hung and sash-kit units with Traditional,
            ' Sterling, XL Sterling or Magnum models. The actual sash size is taken from the glass
            ' dimensions, not the main window.
            If (bIsDoubleHung Or bIsSingleHung Or bIsSashKit) And (sFitType = "Traditional" Or sFitType = "Sterling" Or sFitType = "XL Sterling" Or sFitType = "Magnum") Then

                dblActualSashSizeWidth = oGlass.Width
                dblActualSashSizeHeight = oGlass.Height

                ' A non-Magnum sash wider than 40 or taller than 42 is oversized, as is any listed
                ' fit type whose Nominal Size is "Oversized". For example, a Traditional sash 36 x
                ' 44 is oversized by its height.
                If ((dblActualSashSizeWidth > 40 Or dblActualSashSizeHeight > 42) And Not sFitType = "Magnum") Or sMullSizes = "Oversized" Then
                    sDimensionsCut = "Oversized"
                End If

                If sDimensionsCut = "Oversized" Then
                    bIsOversized = True
                End If

                If sDimensionsCut <> "Oversized" And Not sFitType = "Magnum" Then
                    ' Under Option Strict Off the string case labels are compared with the Single
                    ' width as numbers. Matching is exact, so a width of 24 clears bTraditional
                    ' but 24.25 does not.
                    Select Case dblActualSashSizeWidth
                        Case "16"
                            bTraditional = False

                        Case "20"
                            bTraditional = False

                        Case "24"
                            bTraditional = False

                        Case "26"
                            bTraditional = False

                        Case "28"
                            bTraditional = False

                        Case "30"
                            bTraditional = False

                        Case "32"
                            bTraditional = False

                        Case "34"
                            bTraditional = False

                        Case "36"
                            bTraditional = False

                        Case "40"
                            bTraditional = False
                    End Select

                Else
                    If sDimensionsCut <> "Oversized" And sFitType = "Magnum" Then
                        ' Magnum standard widths end in .5625, which is 9/16 inch; for example, a
                        ' width of 33.5625 clears bTraditional.
                        Select Case dblActualSashSizeWidth

                            Case "29.5625"
                                bTraditional = False

                            Case "33.5625"
                                bTraditional = False

                            Case "37.5625"
                                bTraditional = False

                            Case "41.5625"
                                bTraditional = False

                            Case "45.5625"
                                bTraditional = False

                            Case "49.5625"
                                bTraditional = False
                        End Select
                    End If
                End If

                If sDimensionsCut <> "Oversized" And Not sFitType = "Magnum" Then
                    ' Standard non-Magnum heights. A height missing from this list leaves bMagnum
                    ' True, and the test below then marks the sash oversized.
                    Select Case dblActualSashSizeHeight

                        Case "14"
                            bMagnum = False

                        Case "16"
                            bMagnum = False

                        Case "20"
                            bMagnum = False

                        Case "22"
                            bMagnum = False

                        Case "24"
                            bMagnum = False

                        Case "26"
                            bMagnum = False

                        Case "28"
                            bMagnum = False

                        Case "30"
                            bMagnum = False

                        Case "32"
                            bMagnum = False

                        Case "34"
                            bMagnum = False

                        Case "36"
                            bMagnum = False

                        Case "40"
                            bMagnum = False

                        Case "42"
                            bMagnum = False

                    End Select

                Else
                    If sDimensionsCut <> "Oversized" And sFitType = "Magnum" Then
                        ' Magnum standard heights, matched exactly like the widths above. The list
                        ' order does not matter, since a match simply clears bMagnum.
                        Select Case dblActualSashSizeHeight

                            Case "33.5625"
                                bMagnum = False

                            Case "35.5625"
                                bMagnum = False

                            Case "43.5625"
                                bMagnum = False

                            Case "39.5625"
                                bMagnum = False

                            Case "49.5625"
                                bMagnum = False

                            Case "47.5625"
                                bMagnum = False

                        End Select
                    End If
                End If

                ' Example: a Traditional sash 28 x 24 clears both flags and is not oversized. A
                ' sash 28 x 25 keeps bMagnum True, so bIsOversized becomes True and the PDL custom
                ' surcharge condition is met.
                If bTraditional Or bMagnum Then
                    bIsOversized = True
                End If
            End If

            ' The 9999999 start values are replaced below. Width always comes from oGlass; height
            ' comes from oGlass, or from a nested glass for remodel-height doors.
            Dim dblLightWidth As Single = 9999999
            Dim dblLightHeight As Single = 9999999

            dblLightWidth = oGlass.Width
            ' For remodel-height exterior doors, the light height is taken from a Glass sub-unit
            ' inside an Opening inside a Slab of the main window. The last matching glass wins,
            ' and if none is found the height stays 9999999.
            If bIsExteriorDoor And bIsRemodHeight Then
                For Each oSub As Window In oMainWindow.SubUnits
                    If oSub.SubUnitName.Contains("Slab") Then
                        For Each oSub2 As Window In oSub.SubUnits
                            If oSub2.SubUnitName.Contains("Opening") Then
                                For Each oSub3 As Window In oSub2.SubUnits
                                    If oSub3.SubUnitName.Contains("Glass") Then
                                        dblLightHeight = oSub3.Height ''glass height
                                    End If
                                Next
                            End If
                        Next
                    End If
                Next
            Else

                ' Other units use the glass sub-unit's own height.
                dblLightHeight = oGlass.Height

            End If

            ' Grid size as columns and rows. Bar counts are one less in each direction, which is
            ' why the footage formulas use (n - 1).
            Dim nColumnsToUse As Single = 0
            Dim nRowsToUse As Single = 0

            If sGrillepattern = "Colonial" Then
                If Not oGlass.glass(0).Questions.Item("Number Wide") Is Nothing Then
                    nColumnsToUse = oGlass.glass(0).Questions.Item("Number Wide").CurrentFloatValue
                End If
                If Not oGlass.glass(0).Questions.Item("Number High") Is Nothing Then
                    nRowsToUse = oGlass.glass(0).Questions.Item("Number High").CurrentFloatValue
                End If
                ' Horizontal bars span the width and vertical bars span the height, with inches
                ' converted to feet. Example: a 24 x 36 light, 3 wide and 4 high, gives (24 x 3 +
                ' 36 x 2) / 12 = 12 feet. A missing count question leaves 0, which makes its term
                ' negative.
                nBarLinearFeet = (dblLightWidth * (nRowsToUse - 1) + dblLightHeight * (nColumnsToUse - 1)) / 12
            ElseIf sGrillepattern = "Ladder" Then
                If Not oGlass.glass(0).Questions.Item("Number Wide") Is Nothing Then
                    nColumnsToUse = oGlass.glass(0).Questions.Item("Number Wide").CurrentFloatValue
                End If
                ' Ladder multiplicity: 1 by default, or 2, 3 or 4 for Double, Triple or Quad.
                Dim nLadderCount As Single = 1
                If sLadderCount = "Double" Then
                    nLadderCount = 2
                ElseIf sLadderCount = "Triple" Then
                    nLadderCount = 3
                ElseIf sLadderCount = "Quad" Then
                    nLadderCount = 4
                End If
                ' Rows for a ladder: a single band gives ladder + 1 rows; both bands with no
                ' vertical bars give 2 x ladder + 1; both bands with vertical bars use Number
                ' High. Example: Double, Top & Bottom, no verticals gives 5 rows, so 4 horizontal
                ' bars.
                If sHorizontalBars = "Top Only" Or sHorizontalBars = "Bottom Only" Then
                    nRowsToUse = nLadderCount + 1
                ElseIf sHorizontalBars = "Top & Bottom" Then
                    If sVerticalBars = "None" Then
                        nRowsToUse = nLadderCount * 2 + 1
                    ElseIf Not oGlass.glass(0).Questions.Item("Number High") Is Nothing Then
                        nRowsToUse = oGlass.glass(0).Questions.Item("Number High").CurrentFloatValue
                    End If
                End If
                nBarLinearFeet = (dblLightWidth * (nRowsToUse - 1) + dblLightHeight * (nColumnsToUse - 1)) / 12
            ElseIf sGrillepattern = "Marginal" Then
                ' Marginal is treated as a 3 x 3 grid, two bars each way. Dropping one side
                ' removes one bar and "None" removes both. Example: Top Only with Left & Right
                ' gives 2 rows and 3 columns, so one horizontal and two vertical bars.
                nColumnsToUse = 3
                nRowsToUse = 3
                If sHorizontalBars = "Top Only" Or sHorizontalBars = "Bottom Only" Then
                    nRowsToUse -= 1
                ElseIf sHorizontalBars = "None" Then
                    nRowsToUse -= 2
                End If
                If sVerticalBars = "Left Only" Or sVerticalBars = "Right Only" Then
                    nColumnsToUse -= 1
                ElseIf sVerticalBars = "None" Then
                    nColumnsToUse -= 2
                End If
                nBarLinearFeet = (dblLightWidth * (nRowsToUse - 1) + dblLightHeight * (nColumnsToUse - 1)) / 12
            ElseIf sGrillepattern = "Double Marginal" Then
                ' Double Marginal is treated as a 5 x 5 grid. Each omitted side removes two bars,
                ' so "None" removes all four in that direction.
                nColumnsToUse = 5
                nRowsToUse = 5
                If sHorizontalBars = "Top Only" Or sHorizontalBars = "Bottom Only" Then
                    nRowsToUse -= 2
                ElseIf sHorizontalBars = "None" Then
                    nRowsToUse -= 4
                End If
                If sVerticalBars = "Left Only" Or sVerticalBars = "Right Only" Then
                    nColumnsToUse -= 2
                ElseIf sVerticalBars = "None" Then
                    nColumnsToUse -= 4
                End If
                nBarLinearFeet = (dblLightWidth * (nRowsToUse - 1) + dblLightHeight * (nColumnsToUse - 1)) / 12
            ElseIf sGrillepattern = "Starburst" Or sGrillepattern = "Sunburst" Then
                ' Sunburst and starburst footage is spokes times light height; for example, 5
                ' spokes on an 18-inch-high light give 7.5 feet.
                nBarLinearFeet = nNumOfSpokes * dblLightHeight / 12
            End If

            oCallWidth = oMainWindow.Dimensions("Call Width")
            oCallHeight = oMainWindow.Dimensions("Call Height")
            ' Call width and height are read only when both dimensions have an answer; otherwise
            ' both stay empty.
            If Not oCallWidth.CurrentAnswer Is Nothing AndAlso Not oCallHeight.CurrentAnswer Is Nothing Then
                sCallWidth = oMainWindow.Dimensions("Call Width").CurrentAnswer.DisplayName
                sCallHeight = oMainWindow.Dimensions("Call Height").CurrentAnswer.DisplayName
            End If

            ' Non-vinyl exterior, folding and pivot doors get a door size and a letter code in
            ' sChoiceLiteOrBars. The TDL and wood grille blocks later test both.
            If (bIsExteriorDoor Or bIsFoldingDoorOrWindow Or bIsPivotDoor) And Not bIsVinyl Then
                Dim nPanelsWide As Single = 1
                ' Panels wide comes from the parent windowset's layout question and defaults to 1
                ' when that question is missing.
                If Not oMainWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide") Is Nothing Then
                    nPanelsWide = oMainWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide").CurrentFloatValue
                End If
                If nPanelsWide = 1 Or bIsFoldingDoorOrWindow Then
                    sDoorSize = sMullSizes
                ElseIf nPanelsWide > 1 Then
                    ' With more than one panel, the nominal size is mapped through
                    ' PK_LookupAttribute with ID 185. The result is compared below with door sizes
                    ' such as "3-0x6-8".
                    sDoorSize = CommonConstants.PK_LookupAttribute(oMainWindow, "185", sMullSizes, "-", "-")
                End If
                ' Standard-size doors without a marginal or ladder pattern default to "E" and
                ' become "F" when the door size and grid match a listed standard layout. Example:
                ' "3-0x6-8" with 3 columns and 5 rows becomes "F"; the same door with 4 columns
                ' stays "E".
                If Not bIsCustomSize And Not (sGrillepattern = "Marginal" Or sGrillepattern = "Double Marginal" Or sGrillepattern = "Ladder") Then
                    sChoiceLiteOrBars = "E"
                    ' In these tests And binds tighter than Or. A clause such as nColumnsToUse = 2
                    ' And nRowsToUse = 5 Or nColumnsToUse = 3 And nRowsToUse = 5 therefore accepts
                    ' either grid.
                    If (sDoorSize = "2-0x6-8" Or sDoorSize = "2-0x7-0") And nColumnsToUse = 2 And nRowsToUse = 5 Then
                        sChoiceLiteOrBars = "F"
                    ElseIf (sDoorSize = "2-6x6-8" Or sDoorSize = "2-6x7-0" Or sDoorSize = "2-6x6-6") And (nColumnsToUse = 2 And nRowsToUse = 5 Or nColumnsToUse = 3 And nRowsToUse = 5) Then
                        sChoiceLiteOrBars = "F"
                    ElseIf (sDoorSize = "2-8x6-8" Or sDoorSize = "2-8x7-0") And (nColumnsToUse = 2 And nRowsToUse = 5 Or nColumnsToUse = 3 And nRowsToUse = 5) Then
                        sChoiceLiteOrBars = "F"
                    ElseIf (sDoorSize = "3-0x6-8" Or sDoorSize = "3-0x7-0" Or sDoorSize = "3-0x6-6") And (nColumnsToUse = 2 And nRowsToUse = 5 Or nColumnsToUse = 3 And nRowsToUse = 5) Then
                        sChoiceLiteOrBars = "F"
                    ElseIf sDoorSize = "2-0x8-0" And nColumnsToUse = 2 And nRowsToUse = 6 Then
                        sChoiceLiteOrBars = "F"
                    ElseIf (sDoorSize = "2-6x8-0" Or sDoorSize = "2-8x8-0" Or sDoorSize = "3-0x8-0") And (nColumnsToUse = 2 And nRowsToUse = 6 Or nColumnsToUse = 3 And nRowsToUse = 6) Then
                        sChoiceLiteOrBars = "F"
                    ElseIf (sDoorSize = "1-0x6-8" Or sDoorSize = "1-2x6-8" Or sDoorSize = "1-4x6-8" Or sDoorSize = "1-6x6-8") And nColumnsToUse = 1 And nRowsToUse = 5 Then
                        sChoiceLiteOrBars = "F"
                    ElseIf (sDoorSize = "1-0x7-0" Or sDoorSize = "1-2x7-0" Or sDoorSize = "1-4x7-0" Or sDoorSize = "1-6x7-0") And nColumnsToUse = 1 And nRowsToUse = 5 Then
                        sChoiceLiteOrBars = "F"
                    ElseIf (sDoorSize = "1-0x8-0" Or sDoorSize = "1-2x8-0" Or sDoorSize = "1-4x8-0" Or sDoorSize = "1-6x8-0") And nColumnsToUse = 1 And nRowsToUse = 6 Then
                        sChoiceLiteOrBars = "F"
                    ElseIf (sPanelStyle.Contains("1 Lite Over 1 Panel") Or sPanelStyle.Contains("1 Lite Over Pet Portal")) And sHinging = "SDLT" And nColumnsToUse = 1 And nRowsToUse = 3 Then
                        ' A 1 Lite Over 1 Panel or Pet Portal style qualifies only with SDLT
                        ' hinging and a 1 x 3 grid. A 1 Lite Over 2 Panels style needs a 3 x 3
                        ' grid.
                        sChoiceLiteOrBars = "F"
                    ElseIf sPanelStyle.Contains("1 Lite Over 2 Panels") And nColumnsToUse = 3 And nRowsToUse = 3 Then
                        sChoiceLiteOrBars = "F"
                    End If
                ElseIf bIsCustomSize Or (sGrillepattern = "Marginal" Or sGrillepattern = "Double Marginal" Or sGrillepattern = "Ladder") Then
                    sChoiceLiteOrBars = "E"
                Else
                    sChoiceLiteOrBars = "B"
                End If
                ' Read as (KP2 Primed and Standard and not custom) or a marginal/ladder pattern.
                ' Any Marginal, Double Marginal or Ladder door therefore ends as "F" here, even
                ' though the branch above set "E".
                If sExtSashFinish = "KP2 Primed" And sGrilleDivision = "Standard" And Not bIsCustomSize Or (sGrillepattern = "Marginal" Or sGrillepattern = "Double Marginal" Or sGrillepattern = "Ladder") Then
                    sChoiceLiteOrBars = "F"
                End If
                ' A further override: a standard-size door with Standard division becomes "F"
                ' whatever its pattern.
                If Not bIsCustomSize And sGrilleDivision = "Standard" Then
                    sChoiceLiteOrBars = "F"
                End If
                ' For Oak, any code other than "F" is replaced with "C".
                If sSpecies = "Oak" And Not sChoiceLiteOrBars = "F" Then
                    sChoiceLiteOrBars = "C"
                End If
            End If

            ' Sliding doors get "A" for a standard-size, Standard-division colonial grille and "E"
            ' otherwise. This runs after the door block, so a unit flagged as both ends with the
            ' sliding-door code. In the first TDL block, "F" on swinging or folding doors and "A"
            ' on sliding doors mark a standard door lite.
            If bIsSlidingDoor And Not bIsVinyl Then
                If Not bIsCustomSize And sGrillepattern = "Colonial" And sGrilleDivision = "Standard" Then
                    sChoiceLiteOrBars = "A"
                Else
                    sChoiceLiteOrBars = "E"
                End If
            End If

            ' Sliding door size: 1 panel uses the nominal size, 2 or 3 panels map it through ID
            ' 197, and 4 panels through ID 198. Other counts keep the earlier sDoorSize.
            If bIsSlidingDoor And Not bIsVinyl Then
                Dim nSlidingPanelsWide As Single = 1
                If Not oMainWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide") Is Nothing Then
                    nSlidingPanelsWide = oMainWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide").CurrentFloatValue
                End If
                If nSlidingPanelsWide = 1 Then
                    sDoorSize = sMullSizes
                ElseIf nSlidingPanelsWide = 2 Or nSlidingPanelsWide = 3 Then
                    sDoorSize = CommonConstants.PK_LookupAttribute(oMainWindow, "197", sMullSizes, "-", "-")
                ElseIf nSlidingPanelsWide = 4 Then
                    sDoorSize = CommonConstants.PK_LookupAttribute(oMainWindow, "198", sMullSizes, "-", "-")
                End If
            End If

            ' "Y" or "-", passed as a lookup key in the second PDL block's interior finish charge.
            Dim sFiberglass As String = "-"
            If sSashMaterial = "Fiberglass" Then
                sFiberglass = "Y"
            End If

            Dim sWhite As String = "-"
            Dim sPrefinishColor As String = ""
            ' When any interior finish is Colored Prefinish, the color is taken from bar color,
            ' then sash color, then general interior color, and the first non-empty one wins.
            ' Bright White or Ultra Pure White set sWhite to "white", which keys the finish
            ' lookups.
            If sIntFinish = "Colored Prefinish" Or sIntSashFinish = "Colored Prefinish" Or sIntBarFinish = "Colored Prefinish" Then
                If sIntBarColor <> "" Then
                    sPrefinishColor = sIntBarColor
                ElseIf sIntSashColor <> "" Then
                    sPrefinishColor = sIntSashColor
                ElseIf sIntColor <> "" Then
                    sPrefinishColor = sIntColor
                End If
                If sPrefinishColor = "Bright White" Or sPrefinishColor = "Ultra Pure White" Then
                    sWhite = "white"
                End If
            End If

            Dim sShapeCode As String = ""
            ' Shape code for sunburst and starburst pricing: HC for half circles, QTR for quarter
            ' circles, EH for elliptical. Elliptical is caught by the EH branch first, so "OV"
            ' comes from Oval. Other shapes leave "", which keeps them out of the starburst paths.
            If oMainWindow.Shape = WindowTypes.Half_Circle Or oMainWindow.Shape = WindowTypes.Half_Circle_with_Legs Then
                sShapeCode = "HC"
            ElseIf oMainWindow.Shape = WindowTypes.Quarter_Circle_with_Legs Or oMainWindow.Shape = WindowTypes.Quarter_Circle Then
                sShapeCode = "QTR"
            ElseIf oMainWindow.Shape = WindowTypes.Elliptical Or oMainWindow.Shape = WindowTypes.Elliptical_with_Legs Then
                sShapeCode = "EH"
            ElseIf oMainWindow.Shape = WindowTypes.Elliptical Or oMainWindow.Shape = WindowTypes.Oval Then
                sShapeCode = "OV"
            End If

            Dim sCraftsmanStandard As String = "N"
            Dim sCraftsmanTwoHigh As String = "N"
            ' Applies to Craftsman PDL with Standard or Non-Standard division. sCraftsmanStandard
            ' marks the listed panel styles with their standard grids, and sCraftsmanTwoHigh marks
            ' the 2-row subset of those. Custom-size units never qualify.
            If sGrilleapp = "PDL" And sFitType = "Craftsman" AndAlso (sGrilleDivision = "Standard" Or sGrilleDivision = "Non-Standard") Then
                If (sPanelStyle = "PA 4661" Or sPanelStyle = "PA 4662" Or sPanelStyle = "PR 4661" Or sPanelStyle = "PR 4662") And nColumnsToUse = 3 And (nRowsToUse = 1 Or nRowsToUse = 2) And Not bIsCustomSize Then
                    sCraftsmanStandard = "Y"
                ElseIf (sPanelStyle = "PAS 4661" Or sPanelStyle = "PAS 4662") And nColumnsToUse = 1 And (nRowsToUse = 1 Or nRowsToUse = 2) And Not bIsCustomSize Then
                    sCraftsmanStandard = "Y"
                ElseIf (sPanelStyle = "PA 4982" Or sPanelStyle = "PR 4982") And nColumnsToUse = 3 And nRowsToUse = 3 And Not bIsCustomSize Then
                    sCraftsmanStandard = "Y"
                ElseIf sPanelStyle = "PAS 4982" And (nColumnsToUse = 1 And nRowsToUse = 3) And Not bIsCustomSize Then
                    sCraftsmanStandard = "Y"
                End If
                If (sPanelStyle = "PA 4661" Or sPanelStyle = "PA 4662" Or sPanelStyle = "PR 4661" Or sPanelStyle = "PR 4662") And nColumnsToUse = 3 And nRowsToUse = 2 And Not bIsCustomSize Then
                    sCraftsmanTwoHigh = "Y"
                ElseIf (sPanelStyle = "PAS 4661" Or sPanelStyle = "PAS 4662") And nColumnsToUse = 1 And nRowsToUse = 2 And Not bIsCustomSize Then
                    sCraftsmanTwoHigh = "Y"
                End If
            End If

            Dim nBarSize As Single = 0
            ' The 4-inch marginal border used twice per side in the marginal area formula.
            Dim nMarginWidth As Single = 4
            Dim nMarginalArea As Single = 0
            Dim nMarginalAreaOver3 As Single = 0
            Dim nLiteAreaOver3 As Single = 0
            Dim nLiteWidth As Single = 0
            Dim nLiteHeight As Single = 0
            Dim sOver3SqFt As String = "No"
            ' TDL only: estimates the area of one lite to decide whether the over-3-square-foot
            ' glass charge applies.
            If sGrilleapp = "TDL" Then
                If sGGBarSizeBar <> "" Then
                    nBarSize = CommonConstants.Frac2Num(sGGBarSizeBar)
                End If
                ' sOver3SqFt is set for rectangular glass (bDiamondShape) with a colonial grille
                ' in any listed division, or a marginal grille with Standard division. The area
                ' figures below are computed without this shape check.
                If sGrillepattern = "Colonial" And (sGrilleDivision = "Standard" Or sGrilleDivision = "Non-Standard" Or sGrilleDivision = "Custom") And bDiamondShape Then
                    sOver3SqFt = "Yes"
                ElseIf sGrillepattern = "Marginal" And sGrilleDivision = "Standard" And bDiamondShape Then
                    sOver3SqFt = "Yes"
                End If
                If sGrillepattern = "Colonial" And (sGrilleDivision = "Standard" Or sGrilleDivision = "Non-Standard" Or sGrilleDivision = "Custom") Then
                    ' Lite size subtracts 1 inch and the bar widths, splits the rest across the
                    ' grid and adds 0.75. Example: width 30, 3 columns, bar 0.875 gives (30 - 1 -
                    ' 1.75) / 3 + 0.75 = 9.83; height 40 in 4 rows gives 9.84. That is about 0.67
                    ' sq ft, and minus 3 is negative, so no charge. A 60 x 60 light in a 2 x 2
                    ' grid gives about 6.17 sq ft, leaving 3.17.
                    nLiteWidth = (dblLightWidth - 1 - (nColumnsToUse - 1) * nBarSize) / nColumnsToUse + 0.75
                    nLiteHeight = (dblLightHeight - 1 - (nRowsToUse - 1) * nBarSize) / nRowsToUse + 0.75
                    nLiteAreaOver3 = nLiteWidth * nLiteHeight / 144
                    nLiteAreaOver3 -= 3
                ElseIf sGrillepattern = "Marginal" And sGrilleDivision = "Standard" Then
                    ' The marginal area is one center lite: light size minus 1 inch, two 4-inch
                    ' margins and two bars, plus 0.75. Example: 36 x 48 with a 0.875 bar gives 26
                    ' x 38 = 988 sq in, about 6.86 sq ft, so 3.86 over.
                    nMarginalArea = (dblLightWidth - 1 - nMarginWidth * 2 - nBarSize * 2 + 0.75) * (dblLightHeight - 1 - nMarginWidth * 2 - nBarSize * 2 + 0.75) / 144
                    nMarginalAreaOver3 = nMarginalArea - 3
                End If
            End If

            Dim nLadderHorizontalBars As Single = 0
            Dim nLadderVerticalSides As Single = 0
            Dim nLadderVerticalBars As Single = 0
            Dim nLadderHorizontalSides As Single = 0
            Dim nDowelCount As Single = 0
            ' Dowels for TDL or wood grille ladders. Per-side bar counts come from the band
            ' choices and are doubled or tripled for Double or Triple ladders. Example: Top &
            ' Bottom and Left & Right, Double, 8 wide and 10 high give (8 - 1 - 4) x 2 = 6
            ' vertical and (10 - 1 - 4) x 2 = 10 horizontal dowels, 16 in all.
            If sGrillepattern = "Ladder" And (sGrilleapp = "TDL" Or sGrilleapp = "Wood Removable Grille") AndAlso sGrillepattern = "Ladder" Then
                If sHorizontalBars = "Top & Bottom" Then
                    nLadderHorizontalBars = 2
                    nLadderHorizontalSides = 2
                ElseIf sHorizontalBars = "Top Only" Or sHorizontalBars = "Bottom Only" Then
                    nLadderHorizontalBars = 1
                    nLadderHorizontalSides = 1
                End If
                If sVerticalBars = "Left & Right" Then
                    nLadderVerticalBars = 2
                    nLadderVerticalSides = 2
                ElseIf sVerticalBars = "Left Only" Or sVerticalBars = "Right Only" Then
                    nLadderVerticalBars = 1
                    nLadderVerticalSides = 1
                End If
                If sLadderCount = "Double" Then
                    nLadderHorizontalBars *= 2
                    nLadderVerticalBars *= 2
                ElseIf sLadderCount = "Triple" Then
                    nLadderHorizontalBars *= 3
                    nLadderVerticalBars *= 3
                End If
                Dim nVerticalDowels As Single = (nNumberOfWide - 1 - nLadderVerticalBars) * nLadderHorizontalSides
                Dim nHorizontalDowels As Single = (nNumberOfHigh - 1 - nLadderHorizontalBars) * nLadderVerticalSides
                ' Negative counts, which arise from grids smaller than the ladder bands, are
                ' clamped to 0.
                If nVerticalDowels < 0 Then
                    nVerticalDowels = 0
                End If
                If nHorizontalDowels < 0 Then
                    nHorizontalDowels = 0
                End If
                nDowelCount = nVerticalDowels + nHorizontalDowels
            End If

            Dim sDoorGrilleStandard As String = "No"
            ' The door grille standard applies to non-vinyl exterior, folding or pivot doors with
            ' wood removable colonial grilles of Non-Standard division, standard size and non-SDLT
            ' hinging. A "Yes" lets the first wood grille block's standard-price lookups run for
            ' these doors.
            If (bIsExteriorDoor Or bIsFoldingDoorOrWindow Or bIsPivotDoor) And Not bIsVinyl And sGrilleapp = "Wood Removable Grille" AndAlso (Not bIsCustomSize And sGrillepattern = "Colonial" And sGrilleDivision = "Non-Standard" And Not sHinging = "SDLT") Then
                ' And binds tighter than Or: 2 columns qualify, or 3 columns when the call width
                ' is neither 2-0 nor 4-0. Example: a 3 x 5 grid on a 3-0 x 6-8 door gives "Yes";
                ' the same grid on a 2-0 door does not.
                If (nColumnsToUse = 2 Or nColumnsToUse = 3 And (Not sCallWidth = "2-0" And Not sCallWidth = "4-0")) And (nRowsToUse = 5 And (sCallHeight = "6-8" Or sCallHeight = "7-0")) Then
                    sDoorGrilleStandard = "Yes"
                ElseIf (nColumnsToUse = 2 Or nColumnsToUse = 3 And (Not sCallWidth = "2-0" And Not sCallWidth = "4-0")) And (nRowsToUse = 6 And (sCallHeight = "8-0" Or sCallHeight = "9-0" Or sCallHeight = "10-0")) Then
                    sDoorGrilleStandard = "Yes"
                End If
            End If

            Dim nHorizontalSecondBars As Integer = 0
            Dim nVerticalSecondBars As Integer = 0
            Dim nLargerHorizontalBars As Single = 0
            Dim nLargerVerticalBars As Single = 0
            Dim nSecondBarSize As Single = 0
            Dim sSmallerBarSize As String = ""
            Dim sLargerBarSize As String = ""
            Dim nIndex As Integer = 0
            ' Frac2Num turns both bar-size strings into numbers so the primary and second sizes
            ' can be compared below. The counting runs only when a second size other than None or
            ' blank is chosen.
            nBarSize = CommonConstants.Frac2Num(sGGBarSizeBar)
            nSecondBarSize = CommonConstants.Frac2Num(sSecondBarSize)
            If Not (sSecondBarSize = "None" Or sSecondBarSize = "") Then
                nIndex = 1
                ' Counts interior horizontal positions 1 to Number High - 1 whose Horizontal
                ' Applied answer has the backend name Yes; these are counted as second bars. A
                ' hidden Number High leaves nNumberOfHigh at 0, so the loop then does nothing.
                Do While nIndex < nNumberOfHigh
                    If Not IsNothing(oGlass.glass(0).Questions.Item("Horizontal Applied " & nIndex)) Then
                        Dim bHApplies As Boolean = True
                        If oGlass.glass(0).Questions.Item("Horizontal Applied " & nIndex).CurrentAnswer.BackendName = "Yes" Then
                            nHorizontalSecondBars += 1
                            Dim nHLadder As Single = 1
                            Dim bReverse As Boolean = False
                            If sLadderCount = "Double" Then
                                nHLadder = 2
                            ElseIf sLadderCount = "Triple" Then
                                nHLadder = 3
                            ElseIf sLadderCount = "Quad" Then
                                nHLadder = 4
                            End If
                            ' For a ladder with no vertical bars, a Yes position outside the
                            ' ladder bands is taken back off when its display name equals
                            ' sSecondBarSize. With Top & Bottom, ladder 2 and 8 high, positions 2,
                            ' 6 and 7 count as applying and position 4 does not.
                            If sVerticalBars = "None" Then
                                If sHorizontalBars = "Top & Bottom" Then
                                    If Not (nIndex = nHLadder Or nIndex >= nNumberOfHigh - nHLadder) Then
                                        bHApplies = False
                                    End If
                                ElseIf sHorizontalBars = "Top Only" Then
                                    If Not bReverse Then
                                        If Not (nIndex >= nNumberOfHigh - nHLadder) Then
                                            bHApplies = False
                                        End If
                                    ElseIf Not (nIndex <= nNumberOfHigh - nHLadder) Then
                                        bHApplies = False
                                    End If
                                ElseIf sHorizontalBars = "Bottom Only" Then
                                    If Not bReverse Then
                                        If nIndex <> nHLadder Then
                                            bHApplies = False
                                        End If
                                    ElseIf nIndex = nHLadder Then
                                        bHApplies = False
                                    End If
                                End If
                                If oGlass.glass(0).Questions.Item("Horizontal Applied " & nIndex).CurrentAnswer.DisplayName = sSecondBarSize And Not bHApplies Then
                                    nHorizontalSecondBars -= 1
                                End If
                            End If
                        End If
                    End If
                    nIndex += 1
                Loop
                nIndex = 1
                Do While nIndex < nNumberOfWide
                    If Not IsNothing(oGlass.glass(0).Questions.Item("Vertical Applied " & nIndex)) Then
                        Dim bVApplies As Boolean = True
                        If oGlass.glass(0).Questions.Item("Vertical Applied " & nIndex).CurrentAnswer.BackendName = "Yes" Then
                            nVerticalSecondBars += 1
                            Dim nVLadder As Single = 1
                            If sLadderCount = "Double" Then
                                nVLadder = 2
                            ElseIf sLadderCount = "Triple" Then
                                nVLadder = 3
                            ElseIf sLadderCount = "Quad" Then
                                nVLadder = 4
                            End If
                            ' Vertical positions use the same rule when there are no horizontal
                            ' bars. Left & Right accepts the ladder position and the last ladder
                            ' positions; Left Only accepts positions from the ladder count upward;
                            ' Right Only accepts exactly Number Wide minus the ladder count.
                            If sHorizontalBars = "None" Then
                                If sVerticalBars = "Left & Right" Then
                                    If Not (nIndex = nVLadder Or nIndex >= nNumberOfWide - nVLadder) Then
                                        bVApplies = False
                                    End If
                                ElseIf sVerticalBars = "Left Only" Then
                                    If Not (nIndex >= nVLadder) Then
                                        bVApplies = False
                                    End If
                                ElseIf sVerticalBars = "Right Only" Then
                                    If nIndex <> nNumberOfWide - nVLadder Then
                                        bVApplies = False
                                    End If
                                End If
                                If oGlass.glass(0).Questions.Item("Vertical Applied " & nIndex).CurrentAnswer.DisplayName = sSecondBarSize And Not bVApplies Then
                                    nVerticalSecondBars -= 1
                                End If
                            End If
                        End If
                    End If
                    nIndex += 1
                Loop
                ' Any applied second bar marks the spacing as different, which feeds the PDL
                ' custom surcharge.
                If nHorizontalSecondBars + nVerticalSecondBars > 0 Then
                    sDifferentSpacing = "Yes"
                End If
                ' The larger bar size is what gets the second-bar charge. If the primary is
                ' larger, the larger bars are the remaining bars (rows - 1 and columns - 1, minus
                ' the seconds); if the second is larger, they are the second bars themselves.
                ' Equal sizes leave both counts at 0, so there is no second-bar price.
                If nBarSize > nSecondBarSize Then
                    sSmallerBarSize = sSecondBarSize
                    sLargerBarSize = sGGBarSizeBar
                    nLargerHorizontalBars = nRowsToUse - 1 - nHorizontalSecondBars
                    nLargerVerticalBars = nColumnsToUse - 1 - nVerticalSecondBars
                ElseIf nSecondBarSize > nBarSize Then
                    sSmallerBarSize = sGGBarSizeBar
                    sLargerBarSize = sSecondBarSize
                    nLargerHorizontalBars = nHorizontalSecondBars
                    nLargerVerticalBars = nVerticalSecondBars
                End If
            End If

            If sGrilleapp = "PDL" Then
                ' Vivante: A lites at the Standard rate, other lites and diamonds at Non-Standard,
                ' plus a base, times a cost multiplier, rounded up to a whole unit. With rates 10
                ' and 15, 6 A lites and 2 others, base 20 and multiplier 1.2, the result is (60 +
                ' 30 + 20) x 1.2 = 132.
                If bIsVivante Then
                    nPDLPrice += nATypeLites * DataAccess.LookupPricingAttr("Standard", "1670", "-", "-", iPriceBookID)
                    nPDLPrice += (nBTypeLites + nCTypeLites + nDTypeLites + nETypeLites + nFTypeLites + nNumOfDiamondLites) * DataAccess.LookupPricingAttr("Non-Standard", "1670", "-", "-", iPriceBookID)
                    nPDLPrice += DataAccess.LookupPricingAttr("Base", "1670", "-", "-", iPriceBookID)
                    nPDLPrice *= DataAccess.LookupPricingAttr("PDL Cost Multiplier", "1667", "-", "-", iPriceBookID)
                    nPDLPrice = SharedLibrary.MathHelpers.Round(nPDLPrice, 1.0F, TormeVex.GeneralMath.RoundDirection.Up)
                ElseIf bIsForgent Or bIs4500 And bIsFSCSlidingDoor Then
                    ' Reached for Forgent units, or 4500 units that are FSC sliding doors, since
                    ' And binds tighter than Or. A lites and shaped lites use bar-size rates,
                    ' radius bars add a flat amount each, and the sum is rounded up to 0.05. The
                    ' interior sash finish is tried before the frame finish for the per-lite
                    ' finish charge.
                    nPDLPrice = nATypeLites * DataAccess.LookupPricingAttr(sGGBarSizeBar, "392", "Forgent", "-", iPriceBookID)
                    nPDLPrice += (nBTypeLites + nCTypeLites + nDTypeLites + nETypeLites + nFTypeLites + nNumOfDiamondLites) * DataAccess.LookupPricingAttr(sGGBarSizeBar, "406", "Shape", "Forgent", iPriceBookID)
                    If nRadiusBars > 0 Then
                        nPDLPrice += nRadiusBars * DataAccess.LookupPricingAttr("Forgent", "325", "-", "-", iPriceBookID)
                    End If
                    nPDLPrice = SharedLibrary.MathHelpers.Round(nPDLPrice, 0.05, TormeVex.GeneralMath.RoundDirection.Up)
                    If sIntSashFinish = "Double Coat Clear" Or sIntSashFinish = "Stain with Double Coat Sealer" Or sIntSashFinish = "Interior Paint" Or sIntSashFinish = "Primed Latex" Then
                        nLiteFinishPrice = nTotalLites * DataAccess.LookupPricingAttr(sIntSashFinish, "1680", "PDL", "-", iPriceBookID)
                    ElseIf sIntFrameFinish = "Double Coat Clear" Or sIntFrameFinish = "Stain with Double Coat Sealer" Or sIntFrameFinish = "Interior Paint" Or sIntFrameFinish = "Primed Latex" Then
                        nLiteFinishPrice = nTotalLites * DataAccess.LookupPricingAttr(sIntFrameFinish, "1680", "PDL", "-", iPriceBookID)
                    End If
                ElseIf bIsNewKDoorPanels And sPanelType = "Deluxe" And sPanelWithGlass = "Non-Decorative" And sPanelStyle.Contains("SDL") Then
                    ' New K-door Deluxe non-decorative SDL panels get only spacer charges, kept in
                    ' nInternalSpacerPrice rather than nPDLPrice. Any spacer other than None adds
                    ' one rate, and Bronze or Mill Finish add a second unless waived.
                    If sInternalSpacers <> "None" Then
                        nInternalSpacerPrice = nTotalLites * DataAccess.LookupPricingAttr(sYes, "541", "-", "-", iPriceBookID)
                    End If
                    If (sInternalSpacers = "Bronze" Or sInternalSpacers = "Mill Finish") And Not bIsNoChargeMillPDLSpacersAuthorized Then
                        nInternalSpacerPrice += nTotalLites * DataAccess.LookupPricingAttr(sYes, "227", "-", "-", iPriceBookID)
                    End If
                Else
                    ' The general PDL path runs for rectangular glass, Craftsman models or the
                    ' Diamond pattern. It excludes a rectangular Special grille that has non-A or
                    ' diamond lites, which the second PDL block prices instead.
                    Dim nOtherLites As Single = nBTypeLites + nCTypeLites + nDTypeLites + nETypeLites + nFTypeLites
                    If (bDiamondShape Or sFitType = "Craftsman" Or sGrillepattern = "Diamond") And Not (bDiamondShape And sGrillepattern = "Special" And nOtherLites + nNumOfDiamondLites >= 1) Then
                        ' Regular patterns on glass that is neither loose nor stand-alone get a
                        ' per-lite base. The Diamond pattern gets a per-diamond price in the
                        ' ElseIf.
                        If Not sGrillepattern = "Diamond" And Not bIsLooseGlass And Not bIsStandAloneComponentPartsGlass Then
                            ' The first matching base wins. Non-Craftsman non-vinyl prices A
                            ' lites; a non-standard Craftsman prices all lites; vinyl prices A
                            ' lites by bar size; a Craftsman two-high layout gets a flat price by
                            ' panel style. A standard non-vinyl Craftsman that is not two-high
                            ' gets no base here.
                            If Not sFitType = "Craftsman" And Not sGrilleapp = "Custom" And Not bIsVinyl Then
                                nPDLPrice = nATypeLites * DataAccess.LookupPricingAttr(sYes, "223", "-", "-", iPriceBookID)
                            ElseIf sFitType = "Craftsman" And sCraftsmanStandard = "N" And Not sGrilleapp = "Custom" Then
                                nPDLPrice = nTotalLites * DataAccess.LookupPricingAttr(sYes, "223", "-", "-", iPriceBookID)
                            ElseIf bIsVinyl And Not sGrilleapp = "Custom" Then
                                nPDLPrice = nATypeLites * DataAccess.LookupPricingAttr(sGGBarSizeBar, "392", "-", "-", iPriceBookID)
                            ElseIf sCraftsmanTwoHigh = "Y" Then
                                nPDLPrice = DataAccess.LookupPricingAttr(sPanelStyle, "407", "-", "-", iPriceBookID)
                            End If
                            ' And binds tighter than Or, so the custom surcharge applies when any
                            ' one of these holds: custom size without a custom split and not
                            ' bWindow8Feet6Inch; an oversized sash; a Marginal, Double Marginal,
                            ' Ladder or Special pattern; a non-standard Craftsman; Custom
                            ' division; a fiberglass sash without Standard division; different
                            ' spacing with radiating bars; or a component-parts PDL kit.
                            If bIsCustomSize And Not sSashSplit = "Custom" And Not bWindow8Feet6Inch Or bIsOversized Or (sGrillepattern = "Marginal" Or sGrillepattern = "Double Marginal" Or sGrillepattern = "Ladder" Or sGrillepattern = "Special") Or sFitType = "Craftsman" And sCraftsmanStandard = "N" Or sGrilleDivision = "Custom" Or sSashMaterial = "Fiberglass" And Not sGrilleDivision = "Standard" Or sDifferentSpacing = "Yes" And sBarsThatRadiate = "Yes" Or bIsComponentPartsPDLKit Then
                                ' The surcharge follows the same split as the base: A lites for
                                ' non-vinyl non-Craftsman, all lites for Craftsman, and A lites at
                                ' the vinyl rate for vinyl.
                                If Not bIsVinyl And Not sFitType = "Craftsman" Then
                                    nPDLPrice += nATypeLites * DataAccess.LookupPricingAttr(sYes, "224", "-", "-", iPriceBookID)
                                ElseIf sFitType = "Craftsman" Then
                                    nPDLPrice += nTotalLites * DataAccess.LookupPricingAttr(sYes, "224", "-", "-", iPriceBookID)
                                ElseIf bIsVinyl Then
                                    nPDLPrice += nATypeLites * DataAccess.LookupPricingAttr(sYes, "394", "-", "-", iPriceBookID)
                                End If
                            End If
                        ElseIf Not bIsLooseGlass And Not bIsStandAloneComponentPartsGlass Then
                            ' Diamond pattern: priced per diamond lite, counting polygon and
                            ' radius lites together. Loose glass and stand-alone glass get nothing
                            ' here.
                            nPDLPrice = nNumOfDiamondLites * DataAccess.LookupPricingAttr(sYes, "417", "-", "-", iPriceBookID)
                        End If

                        ' Per-lite exterior bar charge; only the first match applies. The order
                        ' is: unfinished or clear sash finish; the same for the finish type; a
                        ' Craftsman custom stile-and-rail door; a kit with a non-metal bar
                        ' material; then Wood bar material. Aluminum bars are excluded in the
                        ' first three tests.
                        If (sExtSashFinish = "Unfinished" Or sExtSashFinish = "Double Coat Clear" Or sExtSashFinish = "Stain with Double Coat Sealer") And Not sFitType = "Craftsman" And Not sExtBarMaterial = "Aluminum" Then
                            nPDLPrice += nTotalLites * DataAccess.LookupPricingAttr(sYes, "469", "-", "-", iPriceBookID)
                        ElseIf (sExtFinishType = "Unfinished" Or sExtFinishType = "Double Coat Clear" Or sExtFinishType = "Stain with Double Coat Sealer") And Not sFitType = "Craftsman" And Not sExtBarMaterial = "Aluminum" Then
                            nPDLPrice += nTotalLites * DataAccess.LookupPricingAttr(sYes, "469", "-", "-", iPriceBookID)
                        ElseIf (sExtFinishType = "Unfinished" Or sExtSashFinish = "Unfinished" Or sExtFinishType = "Double Coat Clear" Or sExtSashFinish = "Double Coat Clear" Or sExtFinishType = "Stain with Double Coat Sealer" Or sExtSashFinish = "Stain with Double Coat Sealer") And sFitType = "Craftsman" And bIsCustomStileRailDoor And Not sExtBarMaterial = "Aluminum" Then
                            nPDLPrice += nTotalLites * DataAccess.LookupPricingAttr(sYes, "469", "-", "-", iPriceBookID)
                        ElseIf bIsComponentPartsPDLKit And Not sExtBarMaterial = "" And Not sExtBarMaterial = "Metal" Then
                            nPDLPrice += nTotalLites * DataAccess.LookupPricingAttr(sYes, "469", "-", "-", iPriceBookID)
                        ElseIf sExtBarMaterial = "Wood" Then
                            nPDLPrice += nTotalLites * DataAccess.LookupPricingAttr(sYes, "469", "-", "-", iPriceBookID)
                        End If

                        If sSecondBarSize = "None" Or sSecondBarSize = "" Then
                            ' Wide bar sizes add a per-lite charge, keyed by bar size, when no
                            ' second bar size is chosen. Loose glass, stand-alone glass and
                            ' component kits are excluded.
                            If (sGGBarSizeBar = "1 3/8""" Or sGGBarSizeBar = "1 3/4""" Or sGGBarSizeBar = "2 1/4""" Or sGGBarSizeBar = "4 1/2""") And Not bIsVinyl And Not bIsLooseGlass And Not bIsStandAloneComponentPartsGlass And Not bIsComponentPartsPDLKit Then
                                If Not bIsVinyl Then
                                    nPDLPrice += nTotalLites * DataAccess.LookupPricingAttr(sGGBarSizeBar, "225", "-", "-", iPriceBookID)
                                ElseIf bIsVinyl Then
                                    nPDLPrice += nTotalLites * DataAccess.LookupPricingAttr(sGGBarSizeBar, "393", "-", "-", iPriceBookID)
                                End If
                            ElseIf Not (sSecondBarSize = "None" Or sSecondBarSize = "") AndAlso ((sGGBarSizeBar = "1 3/8""" Or sSmallerBarSize = "1 3/4""" Or sSmallerBarSize = "2 1/4""" Or sSmallerBarSize = "4 1/2""") And Not bIsVinyl And Not bIsLooseGlass And Not bIsStandAloneComponentPartsGlass) Then
                                If Not bIsVinyl Then
                                    nPDLPrice += nTotalLites * DataAccess.LookupPricingAttr(sSmallerBarSize, "225", "-", "-", iPriceBookID)
                                ElseIf bIsVinyl Then
                                    nPDLPrice += nTotalLites * DataAccess.LookupPricingAttr(sSmallerBarSize, "393", "-", "-", iPriceBookID)
                                End If
                            End If
                        End If

                        ' Bronze or Mill Finish spacers add a per-lite charge unless the unit is
                        ' authorized for no-charge mill spacers.
                        If (sInternalSpacers = "Bronze" Or sInternalSpacers = "Mill Finish") And Not bIsNoChargeMillPDLSpacersAuthorized Then
                            nPDLPrice += nTotalLites * DataAccess.LookupPricingAttr(sYes, "227", "-", "-", iPriceBookID)
                        End If
                        ' A Square (S4S) bead or interior profile adds a per-lite charge except on
                        ' Craftsman units. A Triangular profile adds its own profile-keyed rate.
                        If (sGlazingBead = "Square (S4S)" Or sGGProfileInteriorBar = "Square (S4S)") And Not sFitType = "Craftsman" Then
                            nPDLPrice += nTotalLites * DataAccess.LookupPricingAttr(sYes, "228", "-", "-", iPriceBookID)
                        End If
                        If sGGProfileInteriorBar = "Triangular" Then
                            nPDLPrice += nTotalLites * DataAccess.LookupPricingAttr(sGGProfileInteriorBar, "1713", "-", "-", iPriceBookID)
                        End If
                        ' Non-vinyl triple-glazed units flagged by bl1838Thick, with spacers, add
                        ' a per-lite charge.
                        If Not bIsVinyl And (bIsTripleGlazed And bl1838Thick) And Not sInternalSpacers = "None" Then
                            nPDLPrice += nTotalLites * DataAccess.LookupPricingAttr(sYes, "432", "-", "-", iPriceBookID)
                        End If

                        ' Species upcharge per lite for species other than Oak, Pine, Custom or
                        ' blank. Craftsman doors without custom stile and rail are also exempt in
                        ' Vertical Grain Fir or Knotty Alder. The upcharge is charged a second
                        ' time when the exterior is unfinished or clear and the species change
                        ' covers both faces, or for Craftsman custom stile-and-rail doors.
                        If Not sSpecies = "Oak" And Not sSpecies = "Pine" And Not sSpecies = "Custom" And Not sSpecies = "" And Not (sFitType = "Craftsman" And Not bIsCustomStileRailDoor And (sSpecies = "Pine" Or sSpecies = "Vertical Grain Fir" Or sSpecies = "Knotty Alder")) Then
                            nPDLSpeciesPrice = nTotalLites * DataAccess.LookupPricingAttr(sSpecies, "273", "-", "-", iPriceBookID)
                            If (sExtFinishType = "Unfinished" Or sExtSashFinish = "Unfinished" Or sExtFinishType = "Double Coat Clear" Or sExtSashFinish = "Double Coat Clear" Or sExtFinishType = "Stain with Double Coat Sealer" Or sExtSashFinish = "Stain with Double Coat Sealer") And sChangeSpecies = "Visible Interior and Exterior" Then
                                nPDLSpeciesPrice += nTotalLites * DataAccess.LookupPricingAttr(sSpecies, "273", "-", "-", iPriceBookID)
                            ElseIf sFitType = "Craftsman" And bIsCustomStileRailDoor And Not sSpecies = "Pine" Then
                                nPDLSpeciesPrice += nTotalLites * DataAccess.LookupPricingAttr(sSpecies, "273", "-", "-", iPriceBookID)
                            End If
                        End If
                        ' Component kits whose bar material is not one of the excluded values add
                        ' a species charge keyed by the bar material itself.
                        If bIsComponentPartsPDLKit And Not sExtBarMaterial = "" And Not sExtBarMaterial = "Metal" And Not sExtBarMaterial = "Pine" And Not sExtBarMaterial = "Wood" And Not sExtBarMaterial = "Custom" Then
                            nPDLSpeciesPrice += nTotalLites * DataAccess.LookupPricingAttr(sExtBarMaterial, "273", "-", "-", iPriceBookID)
                        End If

                        ' Interior finish per lite; the first match applies. It tries the sash
                        ' finish, then the bar finish for direct-set units, then the general
                        ' interior finish. Unfinished, Custom and blank are skipped and vinyl gets
                        ' none. This assigns nLiteFinishPrice rather than adding to it.
                        If Not sIntSashFinish = "Unfinished" And Not sIntSashFinish.Contains("Custom") And Not sIntSashFinish = "" And Not bIsVinyl Then
                            nLiteFinishPrice = nTotalLites * DataAccess.LookupPricingAttr(sIntSashFinish, "288", "-", sWhite, iPriceBookID)
                        ElseIf Not sIntBarFinish = "Unfinished" And Not sIntBarFinish.Contains("Custom") And Not sIntBarFinish = "" And (bIsDirectSet Or bIsVLDirectSet Or bIsVLCADirectSet) And Not bIsVinyl Then
                            nLiteFinishPrice = nTotalLites * DataAccess.LookupPricingAttr(sIntBarFinish, "288", "-", sWhite, iPriceBookID)
                        ElseIf Not sIntFinish = "Unfinished" And Not sIntFinish.Contains("Custom") And Not sIntFinish = "" And Not bIsVinyl Then
                            nLiteFinishPrice = nTotalLites * DataAccess.LookupPricingAttr(sIntFinish, "288", "-", sWhite, iPriceBookID)
                        End If
                        ' K-Kron2 or stain bar finishes replace the interior finish charge just
                        ' set, keyed without sWhite.
                        If sIntBarFinish = "K-Kron2" Or sIntBarFinish.Contains("Stain") Then
                            nLiteFinishPrice = nTotalLites * DataAccess.LookupPricingAttr(sIntBarFinish, "288", "-", "-", iPriceBookID)
                        End If
                        ' Exterior custom, anodized or flagged-color finishes add one per-lite
                        ' rate, first match only. A Yes exterior coating adds a different rate
                        ' when none of those matched. The ID 448 attribute lookup counts as a flag
                        ' only when it returns the string "True".
                        If sExtSashFinish.Contains("Custom") Or sExtSashFinish = "Anodized" Or sExtBarFinish = "Anodized" Then
                            nLiteFinishPrice += nTotalLites * DataAccess.LookupPricingAttr(sYes, "385", "-", "-", iPriceBookID)
                        ElseIf sExtFrameFinish.Contains("Custom") Or sExtFrameFinish = "Anodized" And bIsDirectSet Then
                            nLiteFinishPrice += nTotalLites * DataAccess.LookupPricingAttr(sYes, "385", "-", "-", iPriceBookID)
                        ElseIf sExtFrameFinish.Contains("Custom") Or sExtFrameFinish = "Anodized" And bIsDirectSet Then
                            nLiteFinishPrice += nTotalLites * DataAccess.LookupPricingAttr(sYes, "385", "-", "-", iPriceBookID)
                        ElseIf sExtFinishType.Contains("Custom") Or CommonConstants.PK_LookupAttribute(oMainWindow, "448", sExtColor, "-", "-") = "True" Or CommonConstants.PK_LookupAttribute(oMainWindow, "448", sExtBarColor, "-", "-") = "True" Or sExtFinishType = "Anodized" Then
                            nLiteFinishPrice += nTotalLites * DataAccess.LookupPricingAttr(sYes, "385", "-", "-", iPriceBookID)
                        ElseIf sExtCoating = "Yes" Then
                            nLiteFinishPrice += nTotalLites * DataAccess.LookupPricingAttr(sYes, "395", "-", "-", iPriceBookID)
                        End If
                        ' Clear or stain exterior bar finishes add a per-lite charge keyed by the
                        ' finish and sWhite.
                        If sExtBarFinish = "Double Coat Clear" Or sExtBarFinish = "Stain with Double Coat Sealer" Then
                            nLiteFinishPrice += nTotalLites * DataAccess.LookupPricingAttr(sExtBarFinish, "288", "-", sWhite, iPriceBookID)
                        End If
                        ' K-Kron2 on a non-fiberglass sash adds a flat per-lite rate. Otherwise
                        ' K-Kron2, primed or stain bar finishes on non-metal bars add a
                        ' finish-keyed rate, and Solid Copper on a kit adds its own rate.
                        If sExtBarFinish = "K-Kron2" And Not sSashMaterial = "Fiberglass" Then
                            nLiteFinishPrice += nTotalLites * DataAccess.LookupPricingAttr(sYes, "385", "-", "-", iPriceBookID)
                        ElseIf (sExtBarFinish = "K-Kron2" Or sExtBarFinish = "Primed Latex" Or sExtBarFinish = "KP2 Primed" Or sExtBarFinish = "Stain with Double Coat Sealer") And Not sExtBarMaterial = "Metal" And Not sExtBarMaterial = "Aluminum" Then
                            nLiteFinishPrice += nTotalLites * DataAccess.LookupPricingAttr(sExtBarFinish, "288", "-", "-", iPriceBookID)
                        ElseIf sExtBarFinish = "Solid Copper" And bIsComponentPartsPDLKit Then
                            nLiteFinishPrice += nTotalLites * DataAccess.LookupPricingAttr(sYes, "597", "-", "-", iPriceBookID)
                        End If
                        If bIs4500 Then
                            ' For 4500 units the laminate rate is looked up once. An EXOFOL
                            ' exterior replaces the whole finish charge with lites times that
                            ' rate, and an interior laminate adds the same amount again.
                            Dim nLaminatePrice As Single = DataAccess.LookupPricingAttr("PDL", "594", "-", "-", iPriceBookID)
                            If sExtFeature = "EXOFOL - Standard Colors" Or sExtFeature = "EXOFOL - Other Colors" Then
                                nLiteFinishPrice = nTotalLites * nLaminatePrice
                            End If
                            If sIntFinish.StartsWith("Interior Laminate") Then
                                nLiteFinishPrice += nTotalLites * nLaminatePrice
                            End If
                        End If
                    End If
                End If
            End If

            ' First TDL block: rectangular glass (bDiamondShape), excluding a Special grille with
            ' non-A or diamond lites, which the second TDL block handles.
            If sGrilleapp = "TDL" Then
                Dim nOtherTDLLites As Single = nBTypeLites + nCTypeLites + nDTypeLites + nETypeLites + nFTypeLites
                If bDiamondShape And Not (bDiamondShape And sGrillepattern = "Special" And nOtherTDLLites + nNumOfDiamondLites >= 1) Then
                    If sGrillepattern <> "Diamond" Then
                        ' Read as ((hung or sash kit) and a Magnum, Majesta or Old World Classic
                        ' model) or Tilt-Turn. These units price A lites at separate
                        ' single/no-glass and insulated rates, and Majesta adds a further per-lite
                        ' amount.
                        If (bIsDHProduct Or bIsSashKit) And (sFitType.Contains("Magnum") Or sFitType.Contains("Majesta") Or sFitType.Contains("Old World Classic")) Or bIsTiltTurn Then
                            If sGlazing = "SGL" Or sGlazing = "NG" Then
                                nTDLPrice = nATypeLites * DataAccess.LookupPricingAttr(sYes, "372", "-", "-", iPriceBookID)
                            ElseIf sGlazing = "INS" Then
                                nTDLPrice = nATypeLites * DataAccess.LookupPricingAttr(sYes, "373", "-", "-", iPriceBookID)
                            End If
                            If bIsMajestaProduct Then
                                nTDLPrice += nATypeLites * DataAccess.LookupPricingAttr(sYes, "432", "-", "-", iPriceBookID)
                            End If
                        ElseIf bIsSlidingDoor Or (bIsExteriorDoor Or bIsFoldingDoorOrWindow) And Not sFitType = "Craftsman" And Not sPanelThickness = "2 1/4""" Then
                            ' For sliding doors, and for exterior or folding doors that are not
                            ' Craftsman and not 2 1/4 inch panels. A lites are priced by glazing,
                            ' with a Yes/No key saying whether the door lite is standard.
                            Dim sStandardDoorLite As String = "No"
                            If sChoiceLiteOrBars = "F" And (bIsExteriorDoor Or bIsFoldingDoorOrWindow) Or sChoiceLiteOrBars = "A" And bIsSlidingDoor Then
                                sStandardDoorLite = "Yes"
                            End If
                            nTDLPrice = nATypeLites * DataAccess.LookupPricingAttr(sGlazing, "285", sStandardDoorLite, "-", iPriceBookID)
                        ElseIf (bIsExteriorDoor Or bIsFoldingDoorOrWindow) And Not sFitType = "Craftsman" And sPanelThickness = "2 1/4""" Or bIsPivotDoor Then
                            ' Non-Craftsman 2 1/4 inch exterior or folding doors, and pivot doors,
                            ' use a separate glazing-keyed rate. The remaining units use
                            ' single/no-glass or insulated window rates.
                            nTDLPrice = nATypeLites * DataAccess.LookupPricingAttr(sGlazing, "468", "-", "-", iPriceBookID)
                        ElseIf sGlazing = "SGL" Or sGlazing = "NG" Then
                            nTDLPrice = nATypeLites * DataAccess.LookupPricingAttr(sYes, "255", "-", "-", iPriceBookID)
                        ElseIf sGlazing = "INS" Then
                            nTDLPrice = nATypeLites * DataAccess.LookupPricingAttr(sYes, "256", "-", "-", iPriceBookID)
                        End If
                        Dim oIsDoor As Object = "No"
                        If bIsDoor Then
                            oIsDoor = "Yes"
                        End If
                        ' Custom surcharge on A lites for custom-size windows, custom-size
                        ' non-colonial doors, or marginal and ladder patterns. Tilt-Turn, Old
                        ' World Classic, Majesta, Magnum, Match Majesta Profile and
                        ' bWindow8Feet6Inch units are excluded. The lookup is keyed by glazing and
                        ' by oIsDoor as "Yes" or "No".
                        If (bIsCustomSize And (bIsWindow Or bIsDoor And Not sGrillepattern = "Colonial") Or (sGrillepattern = "Marginal" Or sGrillepattern = "Double Marginal" Or sGrillepattern = "Ladder")) And Not bIsTiltTurn And Not sFitType = "Old World Classic" And Not bIsMajestaProduct And Not sFitType.Contains("Magnum") And Not sFitType = "Match Majesta Profile" And Not bWindow8Feet6Inch Then
                            nTDLPrice += nATypeLites * DataAccess.LookupPricingAttr(sGlazing, "258", CStr(oIsDoor), "-", iPriceBookID)
                        End If
                    ElseIf sGrillepattern = "Diamond" Then
                        ' Diamond pattern: per diamond lite, keyed by bar size for single or no
                        ' glass, or at a flat insulated rate.
                        If sGlazing = "SGL" Or sGlazing = "NG" Then
                            nTDLPrice = nNumOfDiamondLites * DataAccess.LookupPricingAttr(sGGBarSizeBar, "418", "-", "-", iPriceBookID)
                        ElseIf sGlazing = "INS" Then
                            nTDLPrice = nNumOfDiamondLites * DataAccess.LookupPricingAttr(sYes, "419", "-", "-", iPriceBookID)
                        End If
                    End If

                    ' Wide bars are charged per foot of nBarLinearFeet. A 1 3/4 bar has no floor;
                    ' 2 1/4 and 1 5/8 share one rate, and other listed sizes use a size-keyed
                    ' rate, both raised to a minimum. The result is rounded up to 0.05 and added
                    ' to nTDLPrice. Example: 12 feet at 2.10 is 25.20, and a minimum of 30 would
                    ' raise it to 30.
                    If sGGBarSizeBar = "1 5/8""" Or sGGBarSizeBar = "1 3/4""" Or sGGBarSizeBar = "2 1/4""" Or sGGBarSizeBar = "4 3/4""" Or sGGBarSizeBar = "5 1/4""" Or sGGBarSizeBar = "5 3/4""" Then
                        Dim nWideBarPrice As Single = 0
                        If sGGBarSizeBar = "1 3/4""" Then
                            nWideBarPrice = nBarLinearFeet * DataAccess.LookupPricingAttr(sYes, "259", "-", "-", iPriceBookID)
                        ElseIf sGGBarSizeBar = "2 1/4""" Or sGGBarSizeBar = "1 5/8""" Then
                            nWideBarPrice = nBarLinearFeet * DataAccess.LookupPricingAttr(sYes, "260", "-", "-", iPriceBookID)
                            If nWideBarPrice < DataAccess.LookupPricingAttr(sYes, "261", "-", "-", iPriceBookID) Then
                                nWideBarPrice = DataAccess.LookupPricingAttr(sYes, "261", "-", "-", iPriceBookID)
                            End If
                        Else
                            nWideBarPrice = nBarLinearFeet * DataAccess.LookupPricingAttr(sGGBarSizeBar, "573", "-", "-", iPriceBookID)
                            If nWideBarPrice < DataAccess.LookupPricingAttr(sYes, "261", "-", "-", iPriceBookID) Then
                                nWideBarPrice = DataAccess.LookupPricingAttr(sYes, "261", "-", "-", iPriceBookID)
                            End If
                        End If
                        nWideBarPrice = SharedLibrary.MathHelpers.Round(nWideBarPrice, 0.05, TormeVex.GeneralMath.RoundDirection.Up)
                        nTDLPrice += nWideBarPrice
                    End If
                    ' Single-glazed units with 7/8 bars and a 1/4 glass type, or a 5/32 or 3/16
                    ' pattern, add a per-lite charge.
                    If sGlass = "Single Glazed" And sGGBarSizeBar = "7/8""" AndAlso (sGlassType.Contains("1/4""") Or sGlassPattern.Contains("5/32""") Or sGlassPattern.Contains("3/16""")) Then
                        nTDLPrice += nTotalLites * DataAccess.LookupPricingAttr(sYes, "567", "-", "-", iPriceBookID)
                    End If
                    ' Species per lite, doubled when the species change covers both visible faces.
                    If Not sSpecies = "Pine" And Not sSpecies = "Custom" And Not sSpecies = "" Then
                        nTDLSpeciesPrice = nTotalLites * DataAccess.LookupPricingAttr(sSpecies, "274", "-", "-", iPriceBookID)
                        If sChangeSpecies = "Visible Interior and Exterior" Then
                            nTDLSpeciesPrice *= 2
                        End If
                    End If
                    ' Exterior finish per lite: the sash finish is tested first, then the finish
                    ' type. KP2 Primed has its own rate, and Unfinished, Primed Latex and blank
                    ' add nothing.
                    If Not sExtSashFinish = "Unfinished" And Not sExtSashFinish = "KP2 Primed" And Not sExtSashFinish = "Primed Latex" And Not sExtSashFinish = "" Then
                        nLiteFinishPrice += nTotalLites * DataAccess.LookupPricingAttr(sYes, "298", "-", "-", iPriceBookID)
                    ElseIf sExtSashFinish = "KP2 Primed" Then
                        nLiteFinishPrice += nTotalLites * DataAccess.LookupPricingAttr(sYes, "299", "-", "-", iPriceBookID)
                    ElseIf Not sExtFinishType = "Unfinished" And Not sExtFinishType = "KP2 Primed" And Not sExtFinishType = "Primed Latex" And Not sExtFinishType = "" Then
                        nLiteFinishPrice += nTotalLites * DataAccess.LookupPricingAttr(sYes, "298", "-", "-", iPriceBookID)
                    ElseIf sExtFinishType = "KP2 Primed" Then
                        nLiteFinishPrice += nTotalLites * DataAccess.LookupPricingAttr(sYes, "299", "-", "-", iPriceBookID)
                    End If
                    ' Interior finish per lite, keyed by finish and sWhite, with the sash finish
                    ' tried before the general interior finish. Unlike the PDL charge, this one is
                    ' added rather than assigned.
                    If Not sIntSashFinish = "Unfinished" And Not sIntSashFinish.Contains("Custom") And Not sIntSashFinish = "" Then
                        nLiteFinishPrice += nTotalLites * DataAccess.LookupPricingAttr(sIntSashFinish, "291", sWhite, "-", iPriceBookID)
                    ElseIf Not sIntFinish = "Unfinished" And Not sIntFinish.Contains("Custom") And Not sIntFinish = "" Then
                        nLiteFinishPrice += nTotalLites * DataAccess.LookupPricingAttr(sIntFinish, "291", sWhite, "-", iPriceBookID)
                    End If
                    ' Glass charges skip no-glass units and Art glass. Windows pay for tempered
                    ' clear glass, for non-clear non-custom glass types (except Pattern 62) and
                    ' for patterns. Doors pay for non-clear types and for patterns.
                    If Not sGlazing = "NG" And Not sGlassType = "Art" Then
                        If Not bIsDoor Then
                            ' Read as ((tempered and clear) or (not clear and not custom)) and not
                            ' Pattern 62, since And binds tighter than Or.
                            If ((sTempered = "Yes" Or sTempered = "Yes, Inside Pane Only - Fire Glass") And sGlassType = "Clear" Or Not sGlassType = "Clear" And Not sGlassType = "Custom") And Not sGlassPattern = "Pattern 62" Then
                                nTDLGlassPrice = nTotalLites * DataAccess.LookupPricingAttr(sGlassType, "300", sTempered, sGlazing, iPriceBookID)
                            End If
                            If Not sGlassPattern = "" And Not sGlassPattern = "Custom" Then
                                nTDLGlassPrice += nTotalLites * DataAccess.LookupPricingAttr(sGlassPattern, "538", sTempered, sGlazing, iPriceBookID)
                            End If
                        ElseIf bIsDoor Then
                            If sGlassType <> "Clear" Then
                                nTDLGlassPrice = nTotalLites * DataAccess.LookupPricingAttr(sGlassType, "302", sGlazing, "-", iPriceBookID)
                            End If
                            If Not sGlassPattern = "" And Not sGlassPattern = "Custom" Then
                                nTDLGlassPrice += nTotalLites * DataAccess.LookupPricingAttr(sGlassPattern, "540", sGlazing, "-", iPriceBookID)
                            End If
                        End If
                        ' On non-triple-glazed units, listed Low-E and insulated glass add a
                        ' per-lite charge. Plain Insulated is raised to a minimum when there is at
                        ' least one lite. The result is folded into nTDLGlassPrice.
                        If Not bIsTripleGlazed And (sGlass = "Solar Low-E with Therma Plus" Or sGlass = "Solar Control Low-E" Or sGlass = "Solar Increased Control Low-E" Or sGlass = "Solar Control Low-E with Therma Plus" Or sGlass = "Solar Increased Control Low-E with Therma Plus" Or sGlass = "H-K LoE 240 Insulated" Or sGlass = "Solar Advanced Control Low-E" Or sGlass = "Solar Advanced Control Low-E with Therma Plus" Or sGlass = "H-K LoE 272 Insulated" Or sGlass = "Insulated") Then
                            nLowEPrice = nTotalLites * DataAccess.LookupPricingAttr(sGlass, "303", "-", "-", iPriceBookID)
                        End If
                        If sGlass = "Insulated" And nTotalLites > 0 And nLowEPrice < DataAccess.LookupPricingAttr(sYes, "488", "-", "-", iPriceBookID) Then
                            nLowEPrice = DataAccess.LookupPricingAttr(sYes, "488", "-", "-", iPriceBookID)
                        End If
                        nTDLGlassPrice += nLowEPrice
                        ' Over-3-square-foot charge for rectangular colonial or marginal TDL.
                        ' Colonial multiplies the excess per lite by the lite count; marginal uses
                        ' the single center-lite excess. Listed Low-E glass is priced as Grey, a
                        ' pattern replaces the glass-type figure, and both results are rounded up
                        ' to 0.05. For the 60 x 60 2 x 2 example above, that is 3.17 times the
                        ' rate times 4 lites.
                        If sOver3SqFt = "Yes" Then
                            If nLiteAreaOver3 > 0 Then
                                If Not bIsTripleGlazed And (sGlass = "Solar Control Low-E" Or sGlass = "Solar Increased Control Low-E" Or sGlass = "H-K LoE 240 Insulated" Or sGlass = "Solar Advanced Control Low-E" Or sGlass.Contains("Therma Plus")) Then
                                    sGlassType = "Grey"
                                End If
                                If Not sGlass.Contains("No") And Not sGlassType = "Custom" And sGlassPattern = "" Then
                                    nTDLOver3SqFtPrice = nLiteAreaOver3 * DataAccess.LookupPricingAttr(sGlassType, "301", sTempered, sGlazing, iPriceBookID) * nTotalLites
                                    nTDLOver3SqFtPrice = SharedLibrary.MathHelpers.Round(nTDLOver3SqFtPrice, 0.05, TormeVex.GeneralMath.RoundDirection.Up)
                                End If
                                If Not sGlassPattern = "" And Not sGlassPattern = "Custom" Then
                                    nTDLOver3SqFtPrice = nLiteAreaOver3 * DataAccess.LookupPricingAttr(sGlassPattern, "539", sTempered, sGlazing, iPriceBookID) * nTotalLites
                                    nTDLOver3SqFtPrice = SharedLibrary.MathHelpers.Round(nTDLOver3SqFtPrice, 0.05, TormeVex.GeneralMath.RoundDirection.Up)
                                End If
                            ElseIf nMarginalAreaOver3 > 0 Then
                                If Not bIsTripleGlazed And (sGlass = "Solar Control Low-E" Or sGlass = "Solar Increased Control Low-E" Or sGlass = "H-K LoE 240 Insulated" Or sGlass = "Solar Advanced Control Low-E" Or sGlass.Contains("Therma Plus")) Then
                                    sGlassType = "Grey"
                                End If
                                If Not sGlass.Contains("No") And Not sGlassType = "Custom" And sGlassPattern = "" Then
                                    nTDLOver3SqFtPrice = nMarginalAreaOver3 * DataAccess.LookupPricingAttr(sGlassType, "301", sTempered, sGlazing, iPriceBookID)
                                    nTDLOver3SqFtPrice = SharedLibrary.MathHelpers.Round(nTDLOver3SqFtPrice, 0.05, TormeVex.GeneralMath.RoundDirection.Up)
                                End If
                                If Not sGlassPattern = "" And Not sGlassPattern = "Custom" Then
                                    nTDLOver3SqFtPrice = nMarginalAreaOver3 * DataAccess.LookupPricingAttr(sGlassPattern, "539", sTempered, sGlazing, iPriceBookID)
                                    nTDLOver3SqFtPrice = SharedLibrary.MathHelpers.Round(nTDLOver3SqFtPrice, 0.05, TormeVex.GeneralMath.RoundDirection.Up)
                                End If
                            End If
                        End If
                    End If
                    ' Dowels counted in the ladder section above are priced per dowel.
                    If nDowelCount >= 1 Then
                        nDowelPrice = nDowelCount * DataAccess.LookupPricingAttr(sYes, "485", "-", "-", iPriceBookID)
                    End If
                End If
            End If

            ' GIA pricing is keyed by bar size and bar color.
            If sGrilleapp = "GIA" Then
                Dim nGIAALites As Single = nATypeLites
                Dim nGIAOtherLites As Single = nBTypeLites + nCTypeLites + nDTypeLites + nETypeLites + nFTypeLites
                Dim nGIADiamondLites As Single = nNumOfDiamondLites
                Dim sGIAShape As String = "  "
                If Not bIsVinyl Then
                    ' Non-vinyl units: with A or other lites on rectangular or listed-shape glass,
                    ' the Rect rate (Shape for a Special pattern) is charged on nTotalLites. On
                    ' other shapes, the Shape rate for A and other lites is added. Diamond lites
                    ' add a separate amount either way.
                    If nGIAALites + nGIAOtherLites > 0 And Not sGrillepattern = "Special" And (bDiamondShape Or bRectSemiShape) Then
                        sGIAShape = "Rect"
                        nGIAPrice = nTotalLites * DataAccess.LookupPricingAttr(sGGBarSizeBar, "321", sGIABarColor, sGIAShape, iPriceBookID)
                    End If
                    If nGIAALites + nGIAOtherLites > 0 And sGrillepattern = "Special" And (bDiamondShape Or bRectSemiShape) Then
                        sGIAShape = "Shape"
                        nGIAPrice = nTotalLites * DataAccess.LookupPricingAttr(sGGBarSizeBar, "321", sGIABarColor, sGIAShape, iPriceBookID)
                    End If
                    If Not bDiamondShape And Not bRectSemiShape Then
                        sGIAShape = "Shape"
                        nGIAPrice += (nGIAALites + nGIAOtherLites) * DataAccess.LookupPricingAttr(sGGBarSizeBar, "321", sGIABarColor, sGIAShape, iPriceBookID)
                    End If
                    If nGIADiamondLites > 0 Then
                        nGIAPrice += nGIADiamondLites * DataAccess.LookupPricingAttr(sYes, "545", "-", "-", iPriceBookID)
                    End If
                ElseIf bIsVinyl Then
                    ' Vinyl GIA is "Special" for custom size, marginal or ladder patterns,
                    ' non-Standard division or basement units, and "Standard" otherwise. That type
                    ' is the fourth key for the A-lite rate.
                    Dim sGIAType As String = "  "
                    If bIsCustomSize Or (sGrillepattern = "Marginal" Or sGrillepattern = "Double Marginal" Or sGrillepattern = "Ladder") Or Not sGrilleDivision = "Standard" Or bIsBasement Then
                        sGIAType = "Special"
                    Else
                        sGIAType = "Standard"
                    End If
                    ' Not (Not a And Not b) is a Or b, so these run for rectangular or
                    ' listed-shape glass. Other lites use a second ID without the type key.
                    If nGIAALites > 0 And Not (Not bDiamondShape And Not bRectSemiShape) Then
                        nGIAPrice = nGIAALites * DataAccess.LookupPricingAttr(sGGBarSizeBar, "325", sGIABarColor, sGIAType, iPriceBookID)
                    End If
                    If nGIAOtherLites > 0 And Not (Not bDiamondShape And Not bRectSemiShape) Then
                        nGIAPrice += nGIAOtherLites * DataAccess.LookupPricingAttr(sGGBarSizeBar, "405", sGIABarColor, "-", iPriceBookID)
                    End If
                    If Not bDiamondShape And Not bRectSemiShape Then
                        nGIAPrice += (nGIAALites + nGIAOtherLites) * DataAccess.LookupPricingAttr(sGGBarSizeBar, "405", sGIABarColor, "-", iPriceBookID)
                    End If
                    If nGIADiamondLites > 0 Then
                        nGIAPrice += nGIADiamondLites * DataAccess.LookupPricingAttr(sYes, "545", "-", "-", iPriceBookID)
                    End If
                    ' Inside the vinyl branch, Forgent units, and 4500 FSC sliding doors and
                    ' transoms, discard the price above. They use bar-size rates keyed by the
                    ' radius-head flag as "True" or "False". A glass thickness other than Double
                    ' Glazed adds the "Triple" key, and radius bars add a flat amount each.
                    If bIsForgent Or bIs4500 And (bIsFSCSlidingDoor Or bIsFSCSlidingDoorTransom) Then
                        nGIAPrice = 0
                        If sGlassThickness = "Double Glazed" Then
                            If nGIAALites > 0 Then
                                nGIAPrice = nGIAALites * DataAccess.LookupPricingAttr(sGGBarSizeBar, "325", CStr(bIsRadiusHead), "-", iPriceBookID)
                            End If
                            If nGIAOtherLites > 0 Then
                                nGIAPrice += nGIAOtherLites * DataAccess.LookupPricingAttr(sGGBarSizeBar, "325", CStr(bIsRadiusHead), "-", iPriceBookID)
                            End If
                        Else
                            If nGIAALites > 0 Then
                                nGIAPrice = nGIAALites * DataAccess.LookupPricingAttr(sGGBarSizeBar, "325", CStr(bIsRadiusHead), "Triple", iPriceBookID)
                            End If
                            If nGIAOtherLites > 0 Then
                                nGIAPrice += nGIAOtherLites * DataAccess.LookupPricingAttr(sGGBarSizeBar, "325", CStr(bIsRadiusHead), "Triple", iPriceBookID)
                            End If
                        End If
                        If nRadiusBars > 0 Then
                            nGIAPrice += nRadiusBars * DataAccess.LookupPricingAttr("Forgent", "325", "-", "-", iPriceBookID)
                        End If
                    End If
                    If strProduct = "Windquest" Or strProduct = "Latitude" Then
                        Dim sGIAOctagon As String = "No"
                        ' Vinyl Windquest and Latitude 2-0x2-0 octagons with a standard colonial
                        ' 3/4 profile GIA replace the price with a flat amount keyed by the
                        ' octagon's shape number.
                        If sGrillepattern = "Colonial" And oMainWindow.Shape = WindowTypes.Octagon And sMullSizes = "2-0x2-0" And sGGBarSizeBar = "3/4"" Profile" And sGrilleDivision = "Standard" Then
                            sGIAOctagon = "Yes"
                        End If
                        If sGIAOctagon = "Yes" Then
                            nGIAPrice = 0
                            nGIAPrice = DataAccess.LookupPricingAttr(CStr(CInt(oMainWindow.Shape)), "621", "GIA", "-", iPriceBookID)
                        End If
                    End If
                End If
            End If

            ' First wood removable grille block, skipped when there are no lites.
            If sGrilleapp = "Wood Removable Grille" And Not nTotalLites = 0 Then
                ' True for the Diamond pattern on glass that is neither rectangular nor a listed
                ' shape. As the string "True" or "False", it keys the frame and diamond lookups.
                Dim oIsDiamond As Object = False
                If Not bDiamondShape And Not bRectSemiShape And sGrillepattern = "Diamond" Then
                    oIsDiamond = True
                End If
                ' Grille species falls back to the unit species. Grille finish falls back to the
                ' interior sash finish and then the interior finish.
                Dim sGrilleSpecies As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "Species-Finish-Color", "Grille Species", True, "")
                If sGrilleSpecies = "" Then
                    sGrilleSpecies = sSpecies
                End If
                Dim sGrilleFinish As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "Species-Finish-Color", "Grille Finish", True, "")
                If sGrilleFinish = "" Then
                    If sIntSashFinish <> "" Then
                        sGrilleFinish = sIntSashFinish
                    ElseIf sIntFinish <> "" Then
                        sGrilleFinish = sIntFinish
                    End If
                End If
                If bDiamondShape Or bRectSemiShape Or sGrillepattern = "Diamond" Or sGrillepattern = "Special" And nNumOfDiamondLites >= 1 Then
                    ' Passed as the species multiplier key; this block uses "No", while the second
                    ' wood grille block uses "Yes".
                    Dim sSpeciesUpcharge As String = "No"
                    ' Standard-price lookups for standard-size colonial grilles (or sash kits with
                    ' bWindow8Feet or bWindow8Feet6Inch) on non-listed-shape glass. They need
                    ' Standard division or a standard door grille, and Vertical Grain Fir is
                    ' excluded. Later lookups overwrite earlier ones, so sliding doors and
                    ' fiberglass exterior doors end with their own figure.
                    If (Not bIsCustomSize Or (bWindow8Feet Or bWindow8Feet6Inch)) And sGrillepattern = "Colonial" And Not bRectSemiShape And (sGrilleDivision = "Standard" Or sDoorGrilleStandard = "Yes") And Not sGrilleSpecies = "Vertical Grain Fir" Then
                        If bIsCasementProduct Then
                            If bIsFrenchCasement Or bIsInswingFrenchCasement Then
                                sFrenchCasement = "Y"
                            End If
                            ' Casements are keyed by nominal size, with "Y" as the second key for
                            ' French and inswing French casements.
                            nWoodGrillePrice = DataAccess.LookupPricingAttr(sMullSizes, "356", sFrenchCasement, "-", iPriceBookID)
                        End If
                        ' Hung and sash-kit units outside Magnum, Old World Classic and Majesta,
                        ' excluding double and triple sliders. An Even or blank split is keyed by
                        ' nominal size and transom flag; a cottage split uses a dimensional lookup
                        ' by light width and height.
                        If (bIsDHProduct Or bIsSashKit) And Not (sFitType = "Magnum" Or sFitType = "Old World Classic" Or bIsMajestaProduct) And Not bIsDoubleSlider And Not bIsTripleSlider Then
                            If bIsDoubleSingleHungTransom Then
                                sDHTransom = "Y"
                            End If
                            If (bIsDHProduct Or bIsSashKit) And Not (sFitType = "Magnum" Or sFitType = "Old World Classic" Or bIsMajestaProduct) And (sSashSplit = "Even" Or sSashSplit = "") Then
                                nWoodGrillePrice = DataAccess.LookupPricingAttr(sMullSizes, "359", sDHTransom, "-", iPriceBookID)
                            ElseIf (bIsDHProduct Or bIsSashKit) And Not (sFitType = "Magnum" Or sFitType = "Old World Classic" Or bIsMajestaProduct) And sSashSplit = "Cottage 2/5 - 3/5" Then
                                nWoodGrillePrice = DataAccess.LookupPricingDim(sYes, "48", dblLightWidth, dblLightHeight, iReturnCode, iPriceBookID)
                            End If
                        End If
                        ' Double sliders are keyed by nominal size; triple sliders use a
                        ' dimensional lookup by light size.
                        If bIsDoubleSlider Then
                            nWoodGrillePrice = DataAccess.LookupPricingAttr(sMullSizes, "360", "-", "-", iPriceBookID)
                        ElseIf bIsTripleSlider Then
                            nWoodGrillePrice = DataAccess.LookupPricingDim(sYes, "47", dblLightWidth, dblLightHeight, iReturnCode, iPriceBookID)
                        End If
                        If bIsSlidingDoor Then
                            nWoodGrillePrice = DataAccess.LookupPricingAttr(sDoorSize, "363", "-", "-", iPriceBookID)
                        End If
                        ' Full Lite non-Craftsman doors are keyed by door size and grid, and other
                        ' wood-sash non-Craftsman doors use a grid-dimensional lookup. Fiberglass
                        ' exterior doors with Standard division then use a light-size lookup,
                        ' which overrides either.
                        If (bIsExteriorDoor Or bIsFoldingDoorOrWindow) And sPanelStyle = "Full Lite" And Not sFitType = "Craftsman" Then
                            nWoodGrillePrice = DataAccess.LookupPricingDim(sDoorSize, "50", nColumnsToUse, nRowsToUse, iReturnCode, iPriceBookID)
                        ElseIf (bIsExteriorDoor Or bIsFoldingDoorOrWindow) And sSashMaterial = "Wood" And Not sFitType = "Craftsman" Then
                            nWoodGrillePrice = DataAccess.LookupPricingDim(sYes, "70", nColumnsToUse, nRowsToUse, iReturnCode, iPriceBookID)
                        End If
                        If bIsExteriorDoor And sSashMaterial = "Fiberglass" And sGrilleDivision = "Standard" Then
                            nWoodGrillePrice = DataAccess.LookupPricingDim(sYes, "54", dblLightWidth, dblLightHeight, iReturnCode, iPriceBookID)
                        End If
                    End If
                    ' Fallback when no standard price was found. A result of 0 and a result of
                    ' 999999 are treated alike, and the price is rebuilt from perimeter feet plus
                    ' per-lite amounts.
                    If sGrilleapp = "Wood Removable Grille" And (nWoodGrillePrice = 0 Or nWoodGrillePrice = 999999) Then
                        Dim nPerimeterFeet As Single = 0
                        ' Casements and listed shapes use the main window size, unrounded; other
                        ' units use the light size rounded to 0.01. Example: a 24 x 36 light gives
                        ' (24 + 36) x 2 / 12 = 10 feet.
                        If bIsCasementProduct Or bRectSemiShape Then
                            nPerimeterFeet = (oMainWindow.Width + oMainWindow.Height) * 2 / 12
                        Else
                            nPerimeterFeet = (dblLightWidth + dblLightHeight) * 2 / 12
                            nPerimeterFeet = SharedLibrary.MathHelpers.Round(nPerimeterFeet, 0.01, TormeVex.GeneralMath.RoundDirection.Nearest)
                        End If
                        If bDiamondShape Or bRectSemiShape Or (sGrillepattern = "Diamond" Or sGrillepattern = "Special" And nNumOfDiamondLites >= 1) Then
                            ' Regular patterns: frame feet times a rate keyed by oIsDiamond,
                            ' rounded up to 0.05, plus a per-lite amount.
                            If Not sGrillepattern = "Diamond" And Not sGrillepattern = "Special" Then
                                nWoodGrillePrice = nPerimeterFeet * DataAccess.LookupPricingAttr(CStr(oIsDiamond), "340", "-", "-", iPriceBookID)
                                nWoodGrillePrice = SharedLibrary.MathHelpers.Round(nWoodGrillePrice, 0.05, TormeVex.GeneralMath.RoundDirection.Up)
                                nWoodGrillePrice += nTotalLites * DataAccess.LookupPricingAttr(sYes, "341", "-", "-", iPriceBookID)
                            ElseIf sGrillepattern = "Diamond" Or sGrillepattern = "Special" And nNumOfDiamondLites >= 1 Then
                                ' Diamond, or Special with diamonds: frame feet, then a
                                ' per-polygon-diamond amount. When oIsDiamond is True, or a
                                ' Special pattern has radius lites, polygon and radius diamond
                                ' lites add further amounts.
                                nWoodGrillePrice = nPerimeterFeet * DataAccess.LookupPricingAttr(CStr(oIsDiamond), "340", "-", "-", iPriceBookID)
                                nWoodGrillePrice = SharedLibrary.MathHelpers.Round(nWoodGrillePrice, 0.05, TormeVex.GeneralMath.RoundDirection.Up)
                                nWoodGrillePrice += nDiamondLites * DataAccess.LookupPricingAttr(CStr(oIsDiamond), "342", "-", "-", iPriceBookID)
                                If oIsDiamond = True Or (sGrillepattern = "Special" And nRadiusLites >= 1) Then
                                    If nDiamondLites > 0 Then
                                        sLiteType = "Diamond"
                                        nWoodGrillePrice += nDiamondLites * DataAccess.LookupPricingAttr(sLiteType, "434", "-", "-", iPriceBookID)
                                    End If
                                    If nRadiusLites > 0 Then
                                        sLiteType = "Diamond Radius"
                                        nWoodGrillePrice += nRadiusLites * DataAccess.LookupPricingAttr(sLiteType, "434", "-", "-", iPriceBookID)
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' A species multiplier is applied to the whole wood grille price, keyed by
                    ' species and sSpeciesUpcharge. Pine, Mixed Grain Fir, Special and blank are
                    ' exempt, except that oIsDiamond units are charged for every species but Pine.
                    ' Because the price is multiplied, a 0 price stays 0.
                    If sGrilleapp = "Wood Removable Grille" And Not sGrilleSpecies = "Pine" And Not sGrilleSpecies = "Mixed Grain Fir" And Not sGrilleSpecies = "Special" And Not sGrilleSpecies = "" Or oIsDiamond = True And Not sGrilleSpecies = "Pine" Then
                        nWoodGrillePrice *= DataAccess.LookupPricingAttr(sGrilleSpecies, "348", sSpeciesUpcharge, "-", iPriceBookID)
                    End If
                    ' Stain, colored prefinish, clear or paint grille finishes set a per-lite
                    ' finish charge, raised to a minimum if it falls below one.
                    If sGrilleFinish = "Stain with Double Coat Sealer" Or sGrilleFinish = "Colored Prefinish" Or sGrilleFinish = "Double Coat Clear" Or sGrilleFinish = "Interior Paint" Then
                        nLiteFinishPrice = nTotalLites * DataAccess.LookupPricingAttr(sYes, "376", "-", "-", iPriceBookID)
                        If nLiteFinishPrice < DataAccess.LookupPricingAttr(sYes, "377", "-", "-", iPriceBookID) Then
                            nLiteFinishPrice = DataAccess.LookupPricingAttr(sYes, "377", "-", "-", iPriceBookID)
                        End If
                    End If
                    ' Non-rectangular glass adds a flat amount: one rate for regular patterns and
                    ' another for Diamond or Special-with-diamonds.
                    If Not bDiamondShape Then
                        If Not sGrillepattern = "Diamond" And Not (sGrillepattern = "Special" And nNumOfDiamondLites > 0) Then
                            nWoodGrillePrice += DataAccess.LookupPricingAttr(sYes, "389", "-", "-", iPriceBookID)
                        Else
                            nWoodGrillePrice += DataAccess.LookupPricingAttr(sYes, "390", "-", "-", iPriceBookID)
                        End If
                    End If
                    If nDowelCount >= 1 Then
                        nDowelPrice = nDowelCount * DataAccess.LookupPricingAttr(sYes, "485", "-", "-", iPriceBookID)
                    End If
                End If
            End If

            ' Purchased grilles with A lites replace nWoodGrillePrice with A lites times a rate
            ' for 7/8 or 1 1/8 bars. This runs whatever the grille application, so it overrides
            ' the wood grille price computed above.
            If bPurchasedGrille And nATypeLites >= 1 Then
                If sGGBarSizeBar = "7/8""" Then
                    nWoodGrillePrice = nATypeLites * DataAccess.LookupPricingAttr("7/8""", "356", "-", "-", iPriceBookID)
                End If
                If sGGBarSizeBar = "1 1/8""" Then
                    nWoodGrillePrice = nATypeLites * DataAccess.LookupPricingAttr("1 1/8""", "356", "-", "-", iPriceBookID)
                End If
            End If

            ' Second PDL block, for non-Craftsman units or Craftsman Full Lite. Its pricing runs
            ' for non-rectangular glass without the Diamond pattern, or for a rectangular Special
            ' grille with non-A or diamond lites. The surcharges after that inner test run
            ' whenever this outer test passes.
            If sGrilleapp = "PDL" And (Not sFitType = "Craftsman" Or sFitType = "Craftsman" And sPanelStyle = "Full Lite") Then
                Dim nOtherPDLLites As Single = nBTypeLites + nCTypeLites + nDTypeLites + nETypeLites + nFTypeLites
                If Not bDiamondShape And Not sGrillepattern = "Diamond" Or bDiamondShape And sGrillepattern = "Special" And nOtherPDLLites + nNumOfDiamondLites >= 1 Then
                    If Not bIsLooseGlass And Not bIsStandAloneComponentPartsGlass Then
                        ' Standard-size transoms in half circle, quarter circle or elliptical
                        ' shape, with a sunburst (not open hub) or a starburst, may get a flat
                        ' starburst price. Under Option Strict Off the comparison with "False" is
                        ' evaluated as a Boolean test of bIsCustomSize.
                        If bIsCustomSize = "False" And bIsTransom And (sShapeCode = "HC" Or sShapeCode = "QTR" Or sShapeCode = "EH") And (sGrillepattern = "Sunburst" And Not sHubType = "Open Hub" Or sGrillepattern = "Starburst") Then
                            oStarburstType = ""
                            If sShapeCode = "HC" Then
                                ' Half circles get "S" when there is no radius bar, or one with an
                                ' open hub, and the division is Standard, or Non-Standard with 3
                                ' spokes. They get "DS" for one solid-hub or two open-hub radius
                                ' bars with Non-Standard division and 3 spokes. Quarter circles
                                ' use 1 or 2 spokes instead, and elliptical heads 5.
                                If (sGrillepattern = "Sunburst" Or sGrillepattern = "Starburst") And (nRadiusBars = 0 Or nRadiusBars = 1 And sHubType = "Open Hub") And (sGrilleDivision = "Standard" Or sGrilleDivision = "Non-Standard" And nNumOfSpokes = 3) Then
                                    oStarburstType = "S"
                                ElseIf (sGrillepattern = "Sunburst" Or sGrillepattern = "Starburst") And (nRadiusBars = 1 And sHubType = "Solid Hub" Or nRadiusBars = 2 And sHubType = "Open Hub") And sGrilleDivision = "Non-Standard" And nNumOfSpokes = 3 Then
                                    oStarburstType = "DS"
                                End If
                            ElseIf sShapeCode = "QTR" Then
                                If (sGrillepattern = "Sunburst" Or sGrillepattern = "Starburst") And (nRadiusBars = 0 Or nRadiusBars = 1 And sHubType = "Open Hub") And (sGrilleDivision = "Standard" Or sGrilleDivision = "Non-Standard" And (nNumOfSpokes = 1 Or nNumOfSpokes = 2)) Then
                                    oStarburstType = "S"
                                ElseIf (sGrillepattern = "Sunburst" Or sGrillepattern = "Starburst") And (nRadiusBars = 1 And sHubType = "Solid Hub" Or nRadiusBars = 2 And sHubType = "Open Hub") And sGrilleDivision = "Non-Standard" And (nNumOfSpokes = 1 Or nNumOfSpokes = 2) Then
                                    oStarburstType = "DS"
                                End If
                            ElseIf sShapeCode = "EH" Then
                                If (sGrillepattern = "Sunburst" Or sGrillepattern = "Starburst") And (nRadiusBars = 0 Or nRadiusBars = 1 And sHubType = "Open Hub") And (sGrilleDivision = "Standard" Or sGrilleDivision = "Non-Standard" And nNumOfSpokes = 5) Then
                                    oStarburstType = "S"
                                ElseIf (sGrillepattern = "Sunburst" Or sGrillepattern = "Starburst") And (nRadiusBars = 1 And sHubType = "Solid Hub" Or nRadiusBars = 2 And sHubType = "Open Hub") And sGrilleDivision = "Non-Standard" And nNumOfSpokes = 5 Then
                                    oStarburstType = "DS"
                                End If
                            End If
                            ' An "S" or "DS" result prices C lites at a Heritage/Classic rate or
                            ' an Ultra rate. Other products get nothing here and fall through to
                            ' per-lite pricing.
                            If oStarburstType = "S" Or oStarburstType = "DS" Then
                                If strProduct = "Heritage" Or strProduct = "Classic" Then
                                    nPDLPrice = nCTypeLites * DataAccess.LookupPricingAttr(sYes, "380", "-", "-", iPriceBookID)
                                ElseIf strProduct = "Ultra" Then
                                    nPDLPrice = nCTypeLites * DataAccess.LookupPricingAttr(sYes, "379", "-", "-", iPriceBookID)
                                End If
                            End If
                        End If
                        ' Per-lite-type prices apply when nPDLPrice is still 0. Non-vinyl lites
                        ' are keyed by lite letter; vinyl A lites by bar size and rectangle/shape;
                        ' vinyl B to F lites by letter on another ID. These go into the A to F and
                        ' diamond totals, not into nPDLPrice.
                        If nPDLPrice = 0 Then
                            If nATypeLites > 0 Then
                                sLiteType = "A"
                                If Not bIsVinyl Then
                                    nALitesPrice = nATypeLites * DataAccess.LookupPricingAttr(sLiteType, "383", "-", "-", iPriceBookID)
                                ElseIf bIsVinyl Then
                                    Dim sVinylShape As String = "  "
                                    ' Vinyl A lites use "Rect" for rectangular or geometric units
                                    ' and "Shape" otherwise.
                                    If bIsRectangle Or bIsGeometric Then
                                        sVinylShape = "Rect"
                                    Else
                                        sVinylShape = "Shape"
                                    End If
                                    nALitesPrice = nATypeLites * DataAccess.LookupPricingAttr(sGGBarSizeBar, "406", sVinylShape, "-", iPriceBookID)
                                End If
                            End If
                            If nBTypeLites > 0 Then
                                sLiteType = "B"
                                If Not bIsVinyl Then
                                    nBLitesPrice = nBTypeLites * DataAccess.LookupPricingAttr(sLiteType, "383", "-", "-", iPriceBookID)
                                ElseIf bIsVinyl Then
                                    nBLitesPrice = nBTypeLites * DataAccess.LookupPricingAttr(sLiteType, "399", "-", "-", iPriceBookID)
                                End If
                            End If
                            If nCTypeLites > 0 Then
                                sLiteType = "C"
                                If Not bIsVinyl Then
                                    nCLitesPrice = nCTypeLites * DataAccess.LookupPricingAttr(sLiteType, "383", "-", "-", iPriceBookID)
                                    ' On Ultra units, standard-size sunburst or starburst C lites
                                    ' with Standard division add a second per-lite amount.
                                    If (sGrillepattern = "Sunburst" Or sGrillepattern = "Starburst") And (sGrilleDivision = "Standard" And Not bIsCustomSize) And bIsUltra Then
                                        nCLitesPrice += nCTypeLites * DataAccess.LookupPricingAttr(sYes, "582", "-", "-", iPriceBookID)
                                    End If
                                ElseIf bIsVinyl Then
                                    nCLitesPrice = nCTypeLites * DataAccess.LookupPricingAttr(sLiteType, "399", "-", "-", iPriceBookID)
                                End If
                            End If
                            If nDTypeLites > 0 Then
                                sLiteType = "D"
                                If Not bIsVinyl Then
                                    nDLitesPrice = nDTypeLites * DataAccess.LookupPricingAttr(sLiteType, "383", "-", "-", iPriceBookID)
                                ElseIf bIsVinyl Then
                                    nDLitesPrice = nDTypeLites * DataAccess.LookupPricingAttr(sLiteType, "399", "-", "-", iPriceBookID)
                                End If
                            End If
                            If nETypeLites > 0 Then
                                sLiteType = "E"
                                If Not bIsVinyl Then
                                    nELitesPrice = nETypeLites * DataAccess.LookupPricingAttr(sLiteType, "383", "-", "-", iPriceBookID)
                                ElseIf bIsVinyl Then
                                    nELitesPrice = nETypeLites * DataAccess.LookupPricingAttr(sLiteType, "399", "-", "-", iPriceBookID)
                                End If
                            End If
                            If nFTypeLites > 0 Then
                                sLiteType = "F"
                                If Not bIsVinyl Then
                                    nFLitesPrice = nFTypeLites * DataAccess.LookupPricingAttr(sLiteType, "383", "-", "-", iPriceBookID)
                                ElseIf bIsVinyl Then
                                    nFLitesPrice = nFTypeLites * DataAccess.LookupPricingAttr(sLiteType, "399", "-", "-", iPriceBookID)
                                End If
                            End If
                            ' Diamond polygon and radius lites are priced separately and summed
                            ' into nDiamondLitesPrice.
                            If nDiamondLites + nRadiusLites >= 1 Then
                                If nDiamondLites > 0 Then
                                    sLiteType = "Diamond"
                                    nDiamondLitesPrice = nDiamondLites * DataAccess.LookupPricingAttr(sLiteType, "383", "-", "-", iPriceBookID)
                                End If
                                If nRadiusLites > 0 Then
                                    sLiteType = "Diamond Radius"
                                    nDiamondLitesPrice += nRadiusLites * DataAccess.LookupPricingAttr(sLiteType, "383", "-", "-", iPriceBookID)
                                End If
                            End If
                        End If
                        If strProduct = "Windquest" Or strProduct = "Latitude" Then
                            Dim sPDLStandardShape As String = "No"
                            ' Windquest and Latitude standard shapes get a flat price keyed by
                            ' shape number. These are sunbursts or starbursts with 5/8, 7/8 or 1
                            ' 1/8 bars on a half round, quarter circle or eyebrow of a listed
                            ' nominal size, or the 2-0x2-0 colonial octagon. The A to F per-lite
                            ' totals are zeroed so the flat price replaces them.
                            If (sGrillepattern = "Sunburst" Or sGrillepattern = "Starburst") And sGrilleDivision = "Standard" And (sGGBarSizeBar = "5/8""" Or sGGBarSizeBar = "7/8""" Or sGGBarSizeBar = "1 1/8""") Then
                                If oMainWindow.Shape = WindowTypes.Half_Round And (sMullSizes = "2-0x11 1/2""" Or sMullSizes = "2-6x14 1/2""" Or sMullSizes = "3-0x17 1/2""" Or sMullSizes = "3-6x20 1/2""" Or sMullSizes = "4-0x23 1/2""" Or sMullSizes = "5-0x29 1/2""" Or sMullSizes = "6-0x35 1/2""" Or sMullSizes = "7-0x41 1/2""" Or sMullSizes = "8-0x47 1/2""") Or oMainWindow.Shape = WindowTypes.Quarter_Circle And (sMullSizes = "2-0x23 1/2""" Or sMullSizes = "2-6x29 1/2""" Or sMullSizes = "3-0x35 1/2""") Or oMainWindow.Shape = WindowTypes.Eyebrow And (sMullSizes = "4-0x17 1/2""" Or sMullSizes = "5-0x17 1/2""" Or sMullSizes = "6-0x17 1/2""") Then
                                    sPDLStandardShape = "Yes"
                                End If
                            ElseIf sGrillepattern = "Colonial" And oMainWindow.Shape = WindowTypes.Octagon And sMullSizes = "2-0x2-0" And sGrilleDivision = "Standard" Then
                                sPDLStandardShape = "Yes"
                            End If
                            If sPDLStandardShape = "Yes" Then
                                nALitesPrice = 0
                                nBLitesPrice = 0
                                nCLitesPrice = 0
                                nDLitesPrice = 0
                                nELitesPrice = 0
                                nFLitesPrice = 0
                                nPDLPrice = DataAccess.LookupPricingAttr(CStr(CInt(oMainWindow.Shape)), "621", "PDL", "-", iPriceBookID)
                            End If
                        End If
                    End If
                    ' An unfinished exterior (sash finish first, then finish type) adds a per-lite
                    ' charge, except for Craftsman units, aluminum bars and Vivante.
                    If sExtSashFinish = "Unfinished" And Not sFitType = "Craftsman" And Not sExtBarMaterial = "Aluminum" And Not bIsVivante Then
                        nPDLPrice += nTotalLites * DataAccess.LookupPricingAttr(sYes, "469", "-", "-", iPriceBookID)
                    ElseIf sExtFinishType = "Unfinished" And Not sFitType = "Craftsman" And Not sExtBarMaterial = "Aluminum" And Not bIsVivante Then
                        nPDLPrice += nTotalLites * DataAccess.LookupPricingAttr(sYes, "469", "-", "-", iPriceBookID)
                    End If
                    If sSecondBarSize = "None" Or sSecondBarSize = "" Then
                        ' The wide-bar per-lite charge matches the first PDL block's, but 1 3/8 is
                        ' not in this list.
                        If (sGGBarSizeBar = "1 3/4""" Or sGGBarSizeBar = "2 1/4""" Or sGGBarSizeBar = "4 1/2""") And Not bIsVinyl And Not bIsLooseGlass And Not bIsStandAloneComponentPartsGlass Then
                            If Not bIsVinyl Then
                                nPDLPrice += nTotalLites * DataAccess.LookupPricingAttr(sGGBarSizeBar, "225", "-", "-", iPriceBookID)
                            ElseIf bIsVinyl Then
                                nPDLPrice += nTotalLites * DataAccess.LookupPricingAttr(sGGBarSizeBar, "393", "-", "-", iPriceBookID)
                            End If
                        ElseIf Not (sSecondBarSize = "None" Or sSecondBarSize = "") AndAlso ((sSmallerBarSize = "1 3/4""" Or sSmallerBarSize = "2 1/4""" Or sSmallerBarSize = "4 1/2""") And Not bIsVinyl And Not bIsLooseGlass And Not bIsStandAloneComponentPartsGlass) Then
                            If Not bIsVinyl Then
                                nPDLPrice += nTotalLites * DataAccess.LookupPricingAttr(sSmallerBarSize, "225", "-", "-", iPriceBookID)
                            ElseIf bIsVinyl Then
                                nPDLPrice += nTotalLites * DataAccess.LookupPricingAttr(sSmallerBarSize, "393", "-", "-", iPriceBookID)
                            End If
                        End If
                    End If
                    If (sInternalSpacers = "Bronze" Or sInternalSpacers = "Mill Finish") And Not bIsNoChargeMillPDLSpacersAuthorized Then
                        nPDLPrice += nTotalLites * DataAccess.LookupPricingAttr(sYes, "227", "-", "-", iPriceBookID)
                    End If
                    ' Loose or stand-alone glass with spacers: A lites at one rate and the
                    ' remaining lites at another.
                    If (bIsLooseGlass Or bIsStandAloneComponentPartsGlass) And Not sInternalSpacers = "None" Then
                        If nATypeLites > 0 Then
                            nPDLPrice += nATypeLites * DataAccess.LookupPricingAttr(sYes, "541", "-", "-", iPriceBookID)
                        End If
                        If nTotalLites - nATypeLites > 0 Then
                            nPDLPrice += (nTotalLites - nATypeLites) * DataAccess.LookupPricingAttr(sYes, "542", "-", "-", iPriceBookID)
                        End If
                    End If
                    If sGlazingBead = "Square (S4S)" And Not sFitType = "Craftsman" Then
                        nPDLPrice += nTotalLites * DataAccess.LookupPricingAttr(sYes, "228", "-", "-", iPriceBookID)
                    End If
                    If Not bIsVinyl And (bIsTripleGlazed And bl1838Thick) And Not sInternalSpacers = "None" Then
                        nPDLPrice += nTotalLites * DataAccess.LookupPricingAttr(sYes, "432", "-", "-", iPriceBookID)
                    End If
                    ' Species: A, B, C and diamond lites at one rate and D, E, F at another. The
                    ' sum is doubled for an unfinished exterior when the species change covers
                    ' both faces.
                    If Not sSpecies = "Oak" And Not sSpecies = "Pine" And Not sSpecies = "Custom" And Not sSpecies = "" Then
                        Dim nPDLSpeciesLites As Single = nATypeLites + nBTypeLites + nCTypeLites + nNumOfDiamondLites
                        If nPDLSpeciesLites > 0 Then
                            nPDLSpeciesPrice = nPDLSpeciesLites * DataAccess.LookupPricingAttr(sSpecies, "273", "-", "-", iPriceBookID)
                        End If
                        Dim nPDLSpeciesSpecialLites As Single = nDTypeLites + nETypeLites + nFTypeLites
                        If nPDLSpeciesSpecialLites > 0 Then
                            nPDLSpeciesPrice += nPDLSpeciesSpecialLites * DataAccess.LookupPricingAttr(sSpecies, "381", "-", "-", iPriceBookID)
                        End If
                        If (sExtFinishType = "Unfinished" Or sExtSashFinish = "Unfinished") And sChangeSpecies = "Visible Interior and Exterior" Then
                            nPDLSpeciesPrice *= 2
                        End If
                    End If
                    If bIsComponentPartsPDLKit AndAlso (Not sExtBarMaterial = "" And Not sExtBarMaterial = "Metal" And Not sExtBarMaterial = "Pine" And Not sExtBarMaterial = "Wood" And Not sExtBarMaterial = "Custom") Then
                        nPDLSpeciesPrice += nTotalLites * DataAccess.LookupPricingAttr(sExtBarMaterial, "273", "-", "-", iPriceBookID)
                    End If
                    ' Interior finish per lite, keyed by finish, sFiberglass and sWhite. It tries
                    ' the sash finish, then the frame finish for direct-set units, then the
                    ' general interior finish. The value is assigned, not added.
                    If Not sIntSashFinish = "Unfinished" And Not sIntSashFinish.Contains("Custom") And Not sIntSashFinish = "" And Not bIsVinyl Then
                        nLiteFinishPrice = nTotalLites * DataAccess.LookupPricingAttr(sIntSashFinish, "288", sFiberglass, sWhite, iPriceBookID)
                    ElseIf Not sIntFrameFinish = "Unfinished" And Not sIntFrameFinish.Contains("Custom") And Not sIntFrameFinish = "" And bIsDirectSet And Not bIsVinyl Then
                        nLiteFinishPrice = nTotalLites * DataAccess.LookupPricingAttr(sIntFrameFinish, "288", sFiberglass, sWhite, iPriceBookID)
                    ElseIf Not sIntFinish = "Unfinished" And Not sIntFinish.Contains("Custom") And Not sIntFinish = "" And bIsVinyl = "False" Then
                        nLiteFinishPrice = nTotalLites * DataAccess.LookupPricingAttr(sIntFinish, "288", sFiberglass, sWhite, iPriceBookID)
                    End If
                    ' Exterior custom, anodized or flagged-color finishes, or a Yes exterior
                    ' coating, add per-lite amounts; only the first match applies.
                    If sExtSashFinish.Contains("Custom") Or sExtSashFinish = "Anodized" Then
                        nLiteFinishPrice += nTotalLites * DataAccess.LookupPricingAttr(sYes, "385", "-", "-", iPriceBookID)
                    ElseIf sExtFrameFinish.Contains("Custom") Or sExtFrameFinish = "Anodized" And bIsDirectSet Then
                        nLiteFinishPrice += nTotalLites * DataAccess.LookupPricingAttr(sYes, "385", "-", "-", iPriceBookID)
                    ElseIf sExtFrameFinish.Contains("Custom") Or sExtFrameFinish = "Anodized" And bIsDirectSet Then
                        nLiteFinishPrice += nTotalLites * DataAccess.LookupPricingAttr(sYes, "385", "-", "-", iPriceBookID)
                    ElseIf sExtFinishType.Contains("Custom") Or CommonConstants.PK_LookupAttribute(oMainWindow, "448", sExtColor, "-", "-") = "True" Or sExtFinishType = "Anodized" Then
                        nLiteFinishPrice += nTotalLites * DataAccess.LookupPricingAttr(sYes, "385", "-", "-", iPriceBookID)
                    ElseIf sExtCoating = "Yes" Then
                        nLiteFinishPrice += nTotalLites * DataAccess.LookupPricingAttr(sYes, "395", "-", "-", iPriceBookID)
                    End If
                End If
            End If

            ' Second TDL block: non-rectangular glass, or a rectangular Special grille with non-A
            ' or diamond lites, which is the case the first TDL block excludes.
            If sGrilleapp = "TDL" Then
                Dim nOtherTDLLites2 As Single = nBTypeLites + nCTypeLites + nDTypeLites + nETypeLites + nFTypeLites
                If Not bDiamondShape Or bDiamondShape And sGrillepattern = "Special" And nOtherTDLLites2 + nNumOfDiamondLites >= 1 Then
                    ' Same starburst classification as the second PDL block, but without the
                    ' open-hub exclusion. An "S" or "DS" result gets a flat price keyed by shape
                    ' code and product.
                    If bIsCustomSize = "False" And bIsTransom And (sShapeCode = "HC" Or sShapeCode = "QTR" Or sShapeCode = "EH") And (sGrillepattern = "Sunburst" Or sGrillepattern = "Starburst") Then
                        oStarburstType = ""
                        If sShapeCode = "HC" Then
                            If (sGrillepattern = "Sunburst" Or sGrillepattern = "Starburst") And (nRadiusBars = 0 Or nRadiusBars = 1 And sHubType = "Open Hub") And (sGrilleDivision = "Standard" Or sGrilleDivision = "Non-Standard" And nNumOfSpokes = 3) Then
                                oStarburstType = "S"
                            ElseIf (sGrillepattern = "Sunburst" Or sGrillepattern = "Starburst") And (nRadiusBars = 1 And sHubType = "Solid Hub" Or nRadiusBars = 2 And sHubType = "Open Hub") And sGrilleDivision = "Non-Standard" And nNumOfSpokes = 3 Then
                                oStarburstType = "DS"
                            End If
                        ElseIf sShapeCode = "QTR" Then
                            If (sGrillepattern = "Sunburst" Or sGrillepattern = "Starburst") And (nRadiusBars = 0 Or nRadiusBars = 1 And sHubType = "Open Hub") And (sGrilleDivision = "Standard" Or sGrilleDivision = "Non-Standard" And (nNumOfSpokes = 1 Or nNumOfSpokes = 2)) Then
                                oStarburstType = "S"
                            ElseIf (sGrillepattern = "Sunburst" Or sGrillepattern = "Starburst") And (nRadiusBars = 1 And sHubType = "Solid Hub" Or nRadiusBars = 2 And sHubType = "Open Hub") And sGrilleDivision = "Non-Standard" And (nNumOfSpokes = 1 Or nNumOfSpokes = 2) Then
                                oStarburstType = "DS"
                            End If
                        ElseIf sShapeCode = "EH" Then
                            If (sGrillepattern = "Sunburst" Or sGrillepattern = "Starburst") And (nRadiusBars = 0 Or nRadiusBars = 1 And sHubType = "Open Hub") And (sGrilleDivision = "Standard" Or sGrilleDivision = "Non-Standard" And nNumOfSpokes = 5) Then
                                oStarburstType = "S"
                            ElseIf (sGrillepattern = "Sunburst" Or sGrillepattern = "Starburst") And (nRadiusBars = 1 And sHubType = "Solid Hub" Or nRadiusBars = 2 And sHubType = "Open Hub") And sGrilleDivision = "Non-Standard" And nNumOfSpokes = 5 Then
                                oStarburstType = "DS"
                            End If
                        End If
                        If oStarburstType = "S" Or oStarburstType = "DS" Then
                            nTDLPrice = DataAccess.LookupPricingAttr(sShapeCode, "378", strProduct, "-", iPriceBookID)
                            ' A starburst with any radius bar, or a sunburst with more than one,
                            ' adds one amount. Otherwise, an open-hub sunburst adds a
                            ' glazing-keyed amount.
                            If sGrillepattern = "Sunburst" And nRadiusBars > 1 Or sGrillepattern = "Starburst" And nRadiusBars >= 1 Then
                                nTDLPrice += DataAccess.LookupPricingAttr(sYes, "397", "-", "-", iPriceBookID)
                            ElseIf sGrillepattern = "Sunburst" And sHubType = "Open Hub" Then
                                nTDLPrice += DataAccess.LookupPricingAttr(sGlazing, "398", "-", "-", iPriceBookID)
                            End If
                        End If
                    End If
                    ' Per-lite-type pricing applies when no flat price was set. Magnum, Old World
                    ' Classic or Majesta hung and sash-kit units use one ID, and Majesta adds a
                    ' further amount per lite. Exterior doors use their own ID for A and B lites,
                    ' and others use the general ID; all are keyed by glazing.
                    If nTDLPrice = 0 Then
                        If nATypeLites > 0 Then
                            sLiteType = "A"
                            If (bIsDHProduct Or bIsSashKit) And (sFitType = "Magnum" Or sFitType = "Old World Classic" Or bIsMajestaProduct) Then
                                nALitesPrice = nATypeLites * DataAccess.LookupPricingAttr(sLiteType, "433", sGlazing, "-", iPriceBookID)
                                If bIsMajestaProduct Then
                                    nALitesPrice += nATypeLites * DataAccess.LookupPricingAttr(sYes, "432", "-", "-", iPriceBookID)
                                End If
                            ElseIf bIsExteriorDoor Then
                                nALitesPrice = nATypeLites * DataAccess.LookupPricingAttr(sLiteType, "563", sGlazing, "-", iPriceBookID)
                            Else
                                nALitesPrice = nATypeLites * DataAccess.LookupPricingAttr(sLiteType, "384", sGlazing, "-", iPriceBookID)
                            End If
                        End If
                        If nBTypeLites > 0 Then
                            sLiteType = "B"
                            If (bIsDHProduct Or bIsSashKit) And (sFitType = "Magnum" Or sFitType = "Old World Classic" Or bIsMajestaProduct) Then
                                nBLitesPrice = nBTypeLites * DataAccess.LookupPricingAttr(sLiteType, "433", sGlazing, "-", iPriceBookID)
                                If bIsMajestaProduct Then
                                    nBLitesPrice += nBTypeLites * DataAccess.LookupPricingAttr(sYes, "432", "-", "-", iPriceBookID)
                                End If
                            ElseIf bIsExteriorDoor Then
                                nBLitesPrice = nBTypeLites * DataAccess.LookupPricingAttr(sLiteType, "563", sGlazing, "-", iPriceBookID)
                            Else
                                nBLitesPrice = nBTypeLites * DataAccess.LookupPricingAttr(sLiteType, "384", sGlazing, "-", iPriceBookID)
                            End If
                        End If
                        If nCTypeLites > 0 Then
                            sLiteType = "C"
                            If (bIsDHProduct Or bIsSashKit) And (sFitType = "Magnum" Or sFitType = "Old World Classic" Or bIsMajestaProduct) Then
                                nCLitesPrice = nCTypeLites * DataAccess.LookupPricingAttr(sLiteType, "433", sGlazing, "-", iPriceBookID)
                                If bIsMajestaProduct Then
                                    nCLitesPrice += nCTypeLites * DataAccess.LookupPricingAttr(sYes, "432", "-", "-", iPriceBookID)
                                End If
                            Else
                                nCLitesPrice = nCTypeLites * DataAccess.LookupPricingAttr(sLiteType, "384", sGlazing, "-", iPriceBookID)
                            End If
                        End If
                        If nDTypeLites > 0 Then
                            sLiteType = "D"
                            If (bIsDHProduct Or bIsSashKit) And (sFitType = "Magnum" Or sFitType = "Old World Classic" Or bIsMajestaProduct) Then
                                nDLitesPrice = nDTypeLites * DataAccess.LookupPricingAttr(sLiteType, "433", sGlazing, "-", iPriceBookID)
                                If bIsMajestaProduct Then
                                    nDLitesPrice += nDTypeLites * DataAccess.LookupPricingAttr(sYes, "432", "-", "-", iPriceBookID)
                                End If
                            Else
                                nDLitesPrice = nDTypeLites * DataAccess.LookupPricingAttr(sLiteType, "384", sGlazing, "-", iPriceBookID)
                            End If
                        End If
                        If nETypeLites > 0 Then
                            sLiteType = "E"
                            If (bIsDHProduct Or bIsSashKit) And (sFitType = "Magnum" Or sFitType = "Old World Classic" Or bIsMajestaProduct) Then
                                nELitesPrice = nETypeLites * DataAccess.LookupPricingAttr(sLiteType, "433", sGlazing, "-", iPriceBookID)
                                If bIsMajestaProduct Then
                                    nELitesPrice += nETypeLites * DataAccess.LookupPricingAttr(sYes, "432", "-", "-", iPriceBookID)
                                End If
                            Else
                                nELitesPrice = nETypeLites * DataAccess.LookupPricingAttr(sLiteType, "384", sGlazing, "-", iPriceBookID)
                            End If
                        End If
                        If nFTypeLites > 0 Then
                            sLiteType = "F"
                            If (bIsDHProduct Or bIsSashKit) And (sFitType = "Magnum" Or sFitType = "Old World Classic" Or bIsMajestaProduct) Then
                                nFLitesPrice = nFTypeLites * DataAccess.LookupPricingAttr(sLiteType, "433", sGlazing, "-", iPriceBookID)
                                If bIsMajestaProduct Then
                                    nFLitesPrice += nFTypeLites * DataAccess.LookupPricingAttr(sYes, "432", "-", "-", iPriceBookID)
                                End If
                            Else
                                nFLitesPrice = nFTypeLites * DataAccess.LookupPricingAttr(sLiteType, "384", sGlazing, "-", iPriceBookID)
                            End If
                        End If
                        ' Diamond polygon and radius lites are priced separately under the same
                        ' model split and added into nDiamondLitesPrice.
                        If nNumOfDiamondLites > 0 Then
                            sLiteType = "Diamond"
                            If (bIsDHProduct Or bIsSashKit) And (sFitType = "Magnum" Or sFitType = "Old World Classic" Or bIsMajestaProduct) Then
                                If nDiamondLites > 0 Then
                                    sLiteType = "Diamond"
                                    nDiamondLitesPrice += nDiamondLites * DataAccess.LookupPricingAttr(sLiteType, "433", sGlazing, "-", iPriceBookID)
                                End If
                                If nRadiusLites > 0 Then
                                    sLiteType = "Diamond Radius"
                                    nDiamondLitesPrice += nRadiusLites * DataAccess.LookupPricingAttr(sLiteType, "433", sGlazing, "-", iPriceBookID)
                                End If
                                If bIsMajestaProduct Then
                                    nDiamondLitesPrice += nNumOfDiamondLites * DataAccess.LookupPricingAttr(sYes, "432", "-", "-", iPriceBookID)
                                End If
                            Else
                                If nDiamondLites > 0 Then
                                    sLiteType = "Diamond"
                                    nDiamondLitesPrice += nDiamondLites * DataAccess.LookupPricingAttr(sLiteType, "384", sGlazing, "-", iPriceBookID)
                                End If
                                If nRadiusLites > 0 Then
                                    sLiteType = "Diamond Radius"
                                    nDiamondLitesPrice += nRadiusLites * DataAccess.LookupPricingAttr(sLiteType, "384", sGlazing, "-", iPriceBookID)
                                End If
                            End If
                        End If
                    End If
                    ' Wide-bar footage charge, computed exactly as in the first TDL block.
                    If sGGBarSizeBar = "1 5/8""" Or sGGBarSizeBar = "1 3/4""" Or sGGBarSizeBar = "2 1/4""" Or sGGBarSizeBar = "4 3/4""" Or sGGBarSizeBar = "5 1/4""" Or sGGBarSizeBar = "5 3/4""" Then
                        Dim nWideBarPrice2 As Single = 0
                        If sGGBarSizeBar = "1 3/4""" Then
                            nWideBarPrice2 = nBarLinearFeet * DataAccess.LookupPricingAttr(sYes, "259", "-", "-", iPriceBookID)
                        ElseIf sGGBarSizeBar = "2 1/4""" Or sGGBarSizeBar = "1 5/8""" Then
                            nWideBarPrice2 = nBarLinearFeet * DataAccess.LookupPricingAttr(sYes, "260", "-", "-", iPriceBookID)
                            If nWideBarPrice2 < DataAccess.LookupPricingAttr(sYes, "261", "-", "-", iPriceBookID) Then
                                nWideBarPrice2 = DataAccess.LookupPricingAttr(sYes, "261", "-", "-", iPriceBookID)
                            End If
                        Else
                            nWideBarPrice2 = nBarLinearFeet * DataAccess.LookupPricingAttr(sGGBarSizeBar, "573", "-", "-", iPriceBookID)
                            If nWideBarPrice2 < DataAccess.LookupPricingAttr(sYes, "261", "-", "-", iPriceBookID) Then
                                nWideBarPrice2 = DataAccess.LookupPricingAttr(sYes, "261", "-", "-", iPriceBookID)
                            End If
                        End If
                        nWideBarPrice2 = SharedLibrary.MathHelpers.Round(nWideBarPrice2, 0.05, TormeVex.GeneralMath.RoundDirection.Up)
                        nTDLPrice += nWideBarPrice2
                    End If
                    If sGlass = "Single Glazed" And sGGBarSizeBar = "7/8""" AndAlso (sGlassType.Contains("1/4""") Or sGlassPattern.Contains("5/32""") Or sGlassPattern.Contains("3/16""")) Then
                        nTDLPrice += nTotalLites * DataAccess.LookupPricingAttr(sYes, "567", "-", "-", iPriceBookID)
                    End If
                    ' Species: A, B, C and diamond lites at one rate and D, E, F at another,
                    ' doubled when both faces change species.
                    If Not sSpecies = "Pine" And Not sSpecies = "Custom" And Not sSpecies = "" Then
                        Dim nTDLSpeciesLites As Single = nATypeLites + nBTypeLites + nCTypeLites + nNumOfDiamondLites
                        If nTDLSpeciesLites > 0 Then
                            nTDLSpeciesPrice = nTDLSpeciesLites * DataAccess.LookupPricingAttr(sSpecies, "274", "-", "-", iPriceBookID)
                        End If
                        Dim nTDLSpeciesSpecialLites As Single = nDTypeLites + nETypeLites + nFTypeLites
                        If nTDLSpeciesSpecialLites > 0 Then
                            nTDLSpeciesPrice += nTDLSpeciesSpecialLites * DataAccess.LookupPricingAttr(sSpecies, "382", "-", "-", iPriceBookID)
                        End If
                        If sChangeSpecies = "Visible Interior and Exterior" Then
                            nTDLSpeciesPrice *= 2
                        End If
                    End If
                    ' The exterior and interior finish charges follow the same order and keys as
                    ' in the first TDL block.
                    If Not sExtSashFinish = "Unfinished" And Not sExtSashFinish = "KP2 Primed" And Not sExtSashFinish = "Primed Latex" And Not sExtSashFinish = "" Then
                        nLiteFinishPrice += nTotalLites * DataAccess.LookupPricingAttr(sYes, "298", "-", "-", iPriceBookID)
                    ElseIf sExtSashFinish = "KP2 Primed" Then
                        nLiteFinishPrice += nTotalLites * DataAccess.LookupPricingAttr(sYes, "299", "-", "-", iPriceBookID)
                    ElseIf Not sExtFinishType = "Unfinished" And Not sExtFinishType = "KP2 Primed" And Not sExtFinishType = "Primed Latex" And Not sExtFinishType = "" Then
                        nLiteFinishPrice += nTotalLites * DataAccess.LookupPricingAttr(sYes, "298", "-", "-", iPriceBookID)
                    ElseIf sExtFinishType = "KP2 Primed" Then
                        nLiteFinishPrice += nTotalLites * DataAccess.LookupPricingAttr(sYes, "299", "-", "-", iPriceBookID)
                    End If
                    If Not sIntSashFinish = "Unfinished" And Not sIntSashFinish.Contains("Custom") And Not sIntSashFinish = "" Then
                        nLiteFinishPrice += nTotalLites * DataAccess.LookupPricingAttr(sIntSashFinish, "291", sWhite, "-", iPriceBookID)
                    ElseIf Not sIntFinish = "Unfinished" And Not sIntFinish.Contains("Custom") And Not sIntFinish = "" Then
                        nLiteFinishPrice += nTotalLites * DataAccess.LookupPricingAttr(sIntFinish, "291", sWhite, "-", iPriceBookID)
                    End If
                    ' Glass charges mirror the first TDL block, without the over-3-square-foot
                    ' charge. Doors here skip Custom glass types as well as Clear.
                    If Not sGlazing = "NG" And Not sGlassType = "Art" Then
                        If Not bIsDoor Then
                            If ((sTempered = "Yes" Or sTempered = "Yes, Inside Pane Only - Fire Glass") And sGlassType = "Clear" Or Not sGlassType = "Clear" And Not sGlassType = "Custom") And Not sGlassPattern = "Pattern 62" Then
                                nTDLGlassPrice = nTotalLites * DataAccess.LookupPricingAttr(sGlassType, "300", sTempered, sGlazing, iPriceBookID)
                            End If
                            If Not sGlassPattern = "" And Not sGlassPattern = "Custom" Then
                                nTDLGlassPrice += nTotalLites * DataAccess.LookupPricingAttr(sGlassPattern, "538", sTempered, sGlazing, iPriceBookID)
                            End If
                        ElseIf bIsDoor Then
                            If Not sGlassType = "Clear" And Not sGlassType = "Custom" Then
                                nTDLGlassPrice = nTotalLites * DataAccess.LookupPricingAttr(sGlassType, "302", sGlazing, "-", iPriceBookID)
                            End If
                            If Not sGlassPattern = "" And Not sGlassPattern = "Custom" Then
                                nTDLGlassPrice += nTotalLites * DataAccess.LookupPricingAttr(sGlassPattern, "540", sGlazing, "-", iPriceBookID)
                            End If
                        End If
                        If Not bIsTripleGlazed And (sGlass = "Solar Low-E with Therma Plus" Or sGlass = "Solar Control Low-E" Or sGlass = "Solar Increased Control Low-E" Or sGlass = "Solar Control Low-E with Therma Plus" Or sGlass = "Solar Increased Control Low-E with Therma Plus" Or sGlass = "H-K LoE 240 Insulated" Or sGlass = "Solar Advanced Control Low-E" Or sGlass = "Solar Advanced Control Low-E with Therma Plus" Or sGlass = "H-K LoE 272 Insulated" Or sGlass = "Insulated") Then
                            nLowEPrice = nTotalLites * DataAccess.LookupPricingAttr(sGlass, "303", "-", "-", iPriceBookID)
                        End If
                        If sGlass = "Insulated" And nTotalLites > 0 And nLowEPrice < DataAccess.LookupPricingAttr(sYes, "488", "-", "-", iPriceBookID) Then
                            nLowEPrice = DataAccess.LookupPricingAttr(sYes, "488", "-", "-", iPriceBookID)
                        End If
                        nTDLGlassPrice += nLowEPrice
                    End If
                End If
            End If

            ' Second wood removable grille block, skipped when there are no lites. It rereads the
            ' grille species and finish with the same fallbacks as the first block.
            If sGrilleapp = "Wood Removable Grille" And Not nTotalLites = 0 Then
                Dim nOtherWRGLites As Single = nBTypeLites + nCTypeLites + nDTypeLites + nETypeLites + nFTypeLites
                Dim sGrilleSpecies2 As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "Species-Finish-Color", "Grille Species", True, "")
                If sGrilleSpecies2 = "" Then
                    sGrilleSpecies2 = sSpecies
                End If
                Dim sGrilleFinish2 As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "Species-Finish-Color", "Grille Finish", True, "")
                If sGrilleFinish2 = "" Then
                    If sIntSashFinish <> "" Then
                        sGrilleFinish2 = sIntSashFinish
                    ElseIf sIntFinish <> "" Then
                        sGrilleFinish2 = sIntFinish
                    End If
                End If
                ' Runs for glass that is neither rectangular nor a listed shape and has no Diamond
                ' pattern, or for a rectangular Special grille with A or other lites.
                If Not bDiamondShape And Not bRectSemiShape And Not sGrillepattern = "Diamond" Or bDiamondShape And sGrillepattern = "Special" And (nOtherWRGLites >= 1 Or nATypeLites >= 1) Then
                    Dim sSpeciesUpcharge2 As String = "Yes"
                    ' Classifies standard-size sunbursts, and starbursts that are not ovals. Ovals
                    ' get "Oval" for a Standard sunburst or for three listed sizes. Example: a 24
                    ' x 36 oval with Non-Standard division, no radius bar and 8 elliptical spokes
                    ' gets "Oval".
                    If Not bIsCustomSize And (sGrillepattern = "Sunburst" Or sGrillepattern = "Starburst" And Not sShapeCode = "OV") Then
                        oStarburstType = ""
                        If sShapeCode = "HC" Then
                            If (sGrillepattern = "Sunburst" Or sGrillepattern = "Starburst") And (nRadiusBars = 0 Or nRadiusBars = 1 And sHubType = "Open Hub") And (sGrilleDivision = "Standard" Or sGrilleDivision = "Non-Standard" And nNumOfSpokes = 3) Then
                                oStarburstType = "S"
                            ElseIf (sGrillepattern = "Sunburst" Or sGrillepattern = "Starburst") And (nRadiusBars = 1 And sHubType = "Solid Hub" Or nRadiusBars = 2 And sHubType = "Open Hub") And sGrilleDivision = "Non-Standard" And nNumOfSpokes = 3 Then
                                oStarburstType = "DS"
                            End If
                        ElseIf sShapeCode = "QTR" Then
                            If (sGrillepattern = "Sunburst" Or sGrillepattern = "Starburst") And (nRadiusBars = 0 Or nRadiusBars = 1 And sHubType = "Open Hub") And (sGrilleDivision = "Standard" Or sGrilleDivision = "Non-Standard" And (nNumOfSpokes = 1 Or nNumOfSpokes = 2)) Then
                                oStarburstType = "S"
                            ElseIf (sGrillepattern = "Sunburst" Or sGrillepattern = "Starburst") And (nRadiusBars = 1 And sHubType = "Solid Hub" Or nRadiusBars = 2 And sHubType = "Open Hub") And sGrilleDivision = "Non-Standard" And (nNumOfSpokes = 1 Or nNumOfSpokes = 2) Then
                                oStarburstType = "DS"
                            End If
                        ElseIf sShapeCode = "EH" Then
                            If (sGrillepattern = "Sunburst" Or sGrillepattern = "Starburst") And (nRadiusBars = 0 Or nRadiusBars = 1 And sHubType = "Open Hub") And (sGrilleDivision = "Standard" Or sGrilleDivision = "Non-Standard" And nNumOfSpokes = 5) Then
                                oStarburstType = "S"
                            ElseIf (sGrillepattern = "Sunburst" Or sGrillepattern = "Starburst") And (nRadiusBars = 1 And sHubType = "Solid Hub" Or nRadiusBars = 2 And sHubType = "Open Hub") And sGrilleDivision = "Non-Standard" And nNumOfSpokes = 5 Then
                                oStarburstType = "DS"
                            End If
                        ElseIf sShapeCode = "OV" Then
                            If sGrillepattern = "Sunburst" And sGrilleDivision = "Standard" Then
                                oStarburstType = "Oval"
                            ElseIf sGrillepattern = "Sunburst" And sGrilleDivision = "Non-Standard" Then
                                If oMainWindow.Width = 20 And oMainWindow.Height = 30 And (nRadiusBars = 0 And nNumOfSpokes = 4 And sRadiusBarType = "Elliptical") Then
                                    oStarburstType = "Oval"
                                ElseIf oMainWindow.Width = 24 And oMainWindow.Height = 36 And (nRadiusBars = 0 And nNumOfSpokes = 8 And sRadiusBarType = "Elliptical") Then
                                    oStarburstType = "Oval"
                                ElseIf oMainWindow.Width = 36 And oMainWindow.Height = 54 And (nRadiusBars = 1 And nNumOfSpokes = 8 And sRadiusBarType = "Elliptical") Then
                                    oStarburstType = "Oval"
                                End If
                            End If
                        End If
                    End If
                    ' A classified grille takes a flat price keyed by call width and
                    ' classification. Half circle and elliptical transoms over casements, hung
                    ' units or sliding doors use one ID each, and those over swinging doors use
                    ' another. Quarter circles use one ID, and oval casement or hung transoms are
                    ' keyed by nominal size.
                    If oStarburstType = "S" Or oStarburstType = "DS" Or oStarburstType = "Oval" Then
                        If bIsCustomSize = "False" And bIsTransom And sShapeCode = "HC" And (sGrillepattern = "Sunburst" Or sGrillepattern = "Starburst") And (bIsCasementTransomPicture Or bIsDoubleSingleHungTransom Or bIsSlidingDoorTransom) Then
                            nWoodGrillePrice = DataAccess.LookupPricingAttr(sCallWidth, "367", CStr(oStarburstType), "-", iPriceBookID)
                        ElseIf bIsCustomSize = "False" And bIsTransom And sShapeCode = "HC" And (sGrillepattern = "Sunburst" Or sGrillepattern = "Starburst") And bIsSwingingDoorTransom Then
                            nWoodGrillePrice = DataAccess.LookupPricingAttr(sCallWidth, "368", CStr(oStarburstType), "-", iPriceBookID)
                        ElseIf bIsCustomSize = "False" And bIsTransom And sShapeCode = "EH" And (sGrillepattern = "Sunburst" Or sGrillepattern = "Starburst") And (bIsCasementTransomPicture Or bIsDoubleSingleHungTransom Or bIsSlidingDoorTransom) Then
                            nWoodGrillePrice = DataAccess.LookupPricingAttr(sCallWidth, "369", CStr(oStarburstType), "-", iPriceBookID)
                        ElseIf bIsCustomSize = "False" And bIsTransom And sShapeCode = "EH" And (sGrillepattern = "Sunburst" Or sGrillepattern = "Starburst") And bIsSwingingDoorTransom Then
                            nWoodGrillePrice = DataAccess.LookupPricingAttr(sCallWidth, "370", CStr(oStarburstType), "-", iPriceBookID)
                        ElseIf bIsCustomSize = "False" And bIsTransom And sShapeCode = "QTR" And (sGrillepattern = "Sunburst" Or sGrillepattern = "Starburst") And Not bIsSwingingDoorTransom Then
                            nWoodGrillePrice = DataAccess.LookupPricingAttr(sCallWidth, "371", CStr(oStarburstType), "-", iPriceBookID)
                        ElseIf sShapeCode = "OV" And ((bIsCasementProduct Or bIsDHProduct) And bIsTransom) Then
                            nWoodGrillePrice = DataAccess.LookupPricingAttr(sMullSizes, "559", "-", "-", iPriceBookID)
                        End If
                        ' A flat price found above gets hub, species and finish adjustments. An
                        ' open hub on a non-oval adds the hub amount once, and a solid hub on an
                        ' oval adds it twice.
                        If nWoodGrillePrice <> 0 Then
                            If sHubType = "Open Hub" And Not sShapeCode = "OV" Then
                                nWoodGrillePrice += DataAccess.LookupPricingAttr(sYes, "387", "-", "-", iPriceBookID)
                            ElseIf sHubType = "Solid Hub" And sShapeCode = "OV" Then
                                nWoodGrillePrice += DataAccess.LookupPricingAttr(sYes, "387", "-", "-", iPriceBookID) * 2
                            End If
                            If sGrilleapp = "Wood Removable Grille" And Not sGrilleSpecies2 = "Pine" And Not sGrilleSpecies2 = "Special" Then
                                nWoodGrillePrice *= DataAccess.LookupPricingAttr(sGrilleSpecies2, "348", sSpeciesUpcharge2, "-", iPriceBookID)
                            End If
                            If sGrilleFinish2 = "Stain with Double Coat Sealer" Or sGrilleFinish2 = "Colored Prefinish" Or sGrilleFinish2 = "Double Coat Clear" Or sGrilleFinish2 = "Interior Paint" Then
                                nLiteFinishPrice = nTotalLites * DataAccess.LookupPricingAttr(sYes, "376", "-", "-", iPriceBookID)
                                If nLiteFinishPrice < DataAccess.LookupPricingAttr(sYes, "377", "-", "-", iPriceBookID) Then
                                    nLiteFinishPrice = DataAccess.LookupPricingAttr(sYes, "377", "-", "-", iPriceBookID)
                                End If
                            End If
                        End If
                    End If
                    ' Fallback or supplement: runs when no flat price was found, or for a Special
                    ' grille with non-diamond lites, since And binds tighter than Or.
                    If nWoodGrillePrice = 0 Or sGrillepattern = "Special" And nTotalLites - nNumOfDiamondLites >= 1 Then
                        Dim oIsDiamond2 As Object = False
                        Dim nPerimeterFeet2 As Single = 0
                        ' The perimeter uses the main window size for non-door units and the main
                        ' window's first glass for exterior and pivot doors, rounded to 0.01
                        ' either way.
                        If Not bIsExteriorDoor And Not bIsPivotDoor Then
                            nPerimeterFeet2 = (oMainWindow.Width + oMainWindow.Height) * 2 / 12
                            nPerimeterFeet2 = SharedLibrary.MathHelpers.Round(nPerimeterFeet2, 0.01, TormeVex.GeneralMath.RoundDirection.Nearest)
                        ElseIf bIsExteriorDoor Or bIsPivotDoor Then
                            nPerimeterFeet2 = (oMainWindow.glass(0).Width + oMainWindow.glass(0).Height) * 2 / 12
                            nPerimeterFeet2 = SharedLibrary.MathHelpers.Round(nPerimeterFeet2, 0.01, TormeVex.GeneralMath.RoundDirection.Nearest)
                        End If
                        ' The frame price is computed only when nothing was priced yet; for a
                        ' Special grille that already has a price, it is not computed here.
                        If nWoodGrillePrice = 0 Then
                            nWoodGrilleFramePrice = nPerimeterFeet2 * DataAccess.LookupPricingAttr(CStr(oIsDiamond2), "340", "-", "-", iPriceBookID)
                            nWoodGrilleFramePrice = SharedLibrary.MathHelpers.Round(nWoodGrilleFramePrice, 0.05, TormeVex.GeneralMath.RoundDirection.Up)
                        End If
                        ' Per-lite-type grille prices go into the A to F totals, which are
                        ' returned separately from nWoodGrillePrice.
                        If nATypeLites > 0 Then
                            sLiteType = "A"
                            nALitesPrice = nATypeLites * DataAccess.LookupPricingAttr(sLiteType, "388", "-", "-", iPriceBookID)
                        End If
                        If nBTypeLites > 0 Then
                            sLiteType = "B"
                            nBLitesPrice = nBTypeLites * DataAccess.LookupPricingAttr(sLiteType, "388", "-", "-", iPriceBookID)
                        End If
                        If nCTypeLites > 0 Then
                            sLiteType = "C"
                            nCLitesPrice = nCTypeLites * DataAccess.LookupPricingAttr(sLiteType, "388", "-", "-", iPriceBookID)
                        End If
                        If nDTypeLites > 0 Then
                            sLiteType = "D"
                            nDLitesPrice = nDTypeLites * DataAccess.LookupPricingAttr(sLiteType, "388", "-", "-", iPriceBookID)
                        End If
                        If nETypeLites > 0 Then
                            sLiteType = "E"
                            nELitesPrice = nETypeLites * DataAccess.LookupPricingAttr(sLiteType, "388", "-", "-", iPriceBookID)
                        End If
                        If nFTypeLites > 0 Then
                            sLiteType = "F"
                            nFLitesPrice = nFTypeLites * DataAccess.LookupPricingAttr(sLiteType, "388", "-", "-", iPriceBookID)
                        End If
                        Dim oLitesTotal As Object = 0
                        oLitesTotal = nALitesPrice + nBLitesPrice + nCLitesPrice + nDLitesPrice + nELitesPrice + nFLitesPrice
                        ' Pine or Special grilles without diamonds: if frame plus lites falls
                        ' below the minimum, the frame is raised so the two reach it. Example:
                        ' lites 30, frame 15 and a minimum of 60 give a frame of 30.
                        If (sGrilleSpecies2 = "Pine" Or sGrilleSpecies2 = "Special") AndAlso nNumOfDiamondLites = 0 Then
                            nWoodGrillePrice = oLitesTotal + nWoodGrilleFramePrice
                            oWoodGrilleMinimum = DataAccess.LookupPricingAttr(sYes, "523", "-", "-", iPriceBookID)
                            If nWoodGrillePrice < oWoodGrilleMinimum Then
                                nWoodGrilleFramePrice = oWoodGrilleMinimum - oLitesTotal
                            End If
                        End If
                        ' For other species, nWoodGrillePrice is the frame plus the species uplift
                        ' on frame and lites together. Example: frame 20, lites 40 and multiplier
                        ' 1.25 give 75 - 60 = 15, so 35. Pine or Special grilles without diamonds
                        ' return the frame alone, because the lites sit in the A to F totals.
                        If sGrilleapp = "Wood Removable Grille" And Not sGrilleSpecies2 = "Pine" And Not sGrilleSpecies2 = "Special" Then
                            Dim nBaseTotal As Single = nWoodGrilleFramePrice + oLitesTotal
                            Dim nSpeciesTotal As Single = (nWoodGrilleFramePrice + oLitesTotal) * DataAccess.LookupPricingAttr(sGrilleSpecies2, "348", sSpeciesUpcharge2, "-", iPriceBookID)
                            nWoodGrillePrice = nWoodGrilleFramePrice + (nSpeciesTotal - nBaseTotal)
                        ElseIf sGrilleapp = "Wood Removable Grille" And nNumOfDiamondLites = 0 Then
                            nWoodGrillePrice = nWoodGrilleFramePrice
                        End If
                        ' The grille finish charge is set per lite and raised to a minimum, as in
                        ' the first block.
                        If sGrilleFinish2 = "Stain with Double Coat Sealer" Or sGrilleFinish2 = "Colored Prefinish" Or sGrilleFinish2 = "Double Coat Clear" Or sGrilleFinish2 = "Interior Paint" Then
                            nLiteFinishPrice = nTotalLites * DataAccess.LookupPricingAttr(sYes, "376", "-", "-", iPriceBookID)
                            If nLiteFinishPrice < DataAccess.LookupPricingAttr(sYes, "377", "-", "-", iPriceBookID) Then
                                nLiteFinishPrice = DataAccess.LookupPricingAttr(sYes, "377", "-", "-", iPriceBookID)
                            End If
                        End If
                    End If
                End If
            End If

            ' Second bars: the larger bars times a rate keyed by the larger size. The "Forgent"
            ' key is used for Forgent units, or FSC sliding doors with the Complementary Forgent -
            ' Glastra model.
            If Not (sSecondBarSize = "None" Or sSecondBarSize = "") Then
                If bIsForgent Or bIsFSCSlidingDoor And sFitType = "Complementary Forgent - Glastra" Then
                    If nLargerHorizontalBars + nLargerVerticalBars > 0 Then
                        nSecondBarPrice = (nLargerHorizontalBars + nLargerVerticalBars) * DataAccess.LookupPricingAttr(sLargerBarSize, "564", "Forgent", "-", iPriceBookID)
                    End If
                ElseIf nLargerHorizontalBars + nLargerVerticalBars > 0 Then
                    nSecondBarPrice = (nLargerHorizontalBars + nLargerVerticalBars) * DataAccess.LookupPricingAttr(sLargerBarSize, "564", "-", "-", iPriceBookID)
                End If
            End If

            ' Any wire-brushed answer other than No or blank adds a per-lite amount.
            If Not sWireBrushed = "No" And Not sWireBrushed = "" Then
                nWireBrushedPrice = nTotalLites * DataAccess.LookupPricingAttr(sYes, "72", "-", "-", iPriceBookID)
            End If

            ' Returns one computed total. There is no Case Else, so an unknown key falls through
            ' and the function returns 0.
            Select Case strReturn
                Case "PDL Price"
                    Return nPDLPrice
                Case "TDL Price"
                    Return nTDLPrice
                Case "GIA Price"
                    Return nGIAPrice
                Case "Wood Grille Price"
                    Return nWoodGrillePrice
                Case "A Lites Price"
                    Return nALitesPrice
                Case "B Lites Price"
                    Return nBLitesPrice
                Case "C Lites Price"
                    Return nCLitesPrice
                Case "D Lites Price"
                    Return nDLitesPrice
                Case "E Lites Price"
                    Return nELitesPrice
                Case "F Lites Price"
                    Return nFLitesPrice
                Case "Diamond Lites Price"
                    Return nDiamondLitesPrice
                Case "PDL Species Price"
                    Return nPDLSpeciesPrice
                Case "TDL Species Price"
                    Return nTDLSpeciesPrice
                Case "Wood Grille Species Price"
                    Return nWoodGrilleSpeciesPrice
                Case "TDL Glass Price"
                    Return nTDLGlassPrice
                Case "TDL Lites Over 3 Sq Ft Price"
                    Return nTDLOver3SqFtPrice
                Case "Lite Finish Price"
                    Return nLiteFinishPrice
                Case "Dowel Price"
                    Return nDowelPrice
                Case "Second Bar Price"
                    Return nSecondBarPrice
                Case "PDL Internal Spacer Price"
                    Return nInternalSpacerPrice
                Case "Wire Brushed Lite Price"
                    Return nWireBrushedPrice
            End Select
        End If

    End Function

#End Region

End Class
