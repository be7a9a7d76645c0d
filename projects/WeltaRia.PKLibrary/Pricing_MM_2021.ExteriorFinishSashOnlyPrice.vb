' Works out the exterior-finish surcharge for a window or door unit whose sash is finished on its
' own, and returns it as a Single. It climbs to the top-level window to read product and finish
' answers, then measures the sash or door opening and turns that into linear feet of perimeter
' (vGS2). That figure is multiplied by a per-foot rate, or replaced by a flat panel price for
' doors. The running price bBoxPrice then passes through several finish-specific steps in a fixed
' order: multipliers, an anodized colour adjustment, fiberglass stain overrides and a
' corner-section override. Finally a separate Heritage surcharge held in bBoxPrice2 is added to
' it.
Imports TormeVex

Partial Public Class Pricing_MM_2021 : Inherits VSAPKLibrary

    Private Function ExteriorFinishSashOnlyPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim bIsSpecialRadius As Boolean
        Dim bIsStandardRoundTop As Boolean
        Dim bIsSashKit As Boolean
        Dim bIsVistaLuxe As Boolean
        Dim ubFixedWidth As Single
        Dim ubFixedHeight As Single
        Dim uCenterOSMWidth As Single
        Dim lSashOSMHeight As Single
        Dim lSashOSMWidth As Single
        Dim lBottomGNWidthIn As Single
        Dim lTopGNWidthIn As Single
        Dim lTopGNHeight As Single
        Dim lBottomGNHeight As Single
        Dim lTopSashOSMHeight As Single
        Dim lTopSashOSMWidth As Single
        Dim lBottomSashOSMHeight As Single
        Dim lBottomSashOSMWidth As Single
        Dim uCenterOSMHeight As Single
        Dim lFlankerSashOSMWidth As Single
        Dim lFlankerSashOSMHeight As Single
        Dim sDoorType As String
        Dim tlTotalLinearFeetGlassStops As Single
        Dim bIsWideStiles As Boolean
        Dim tlTotalLinearFeetGlassStops2 As Single
        Dim bIsRegularStiles As Boolean

        ' bBoxPrice is the running price that every later pricing step reads and overwrites.
        ' bBoxPrice2 holds only the Heritage Series surcharge, which is kept apart and added at
        ' the end.
        Dim bBoxPrice As Single = 0
        Dim bBoxPrice2 As Single = 0
        Dim dPrice As Single
        Dim smithDDSashDiscount As Single
        Dim smithDDSashFinish As Single
        Dim smithDDSashFinish2 As Single
        Dim lttotalLinearFeetGlassStops As Single
        Dim ultotalLinearFeetGlassStops As Single
        'Ticket29482 - Begin
        Dim sExteriorFinishType As String
        Dim sExteriorSashColor As String
        Dim sExteriorColor As String
        Dim sExteriorFinishSashOnly As String
        Dim sSashColor As String
        Dim sExteriorColorOption As String
        'Ticket29482 - End
        Dim sExteriorGlassType As String
        Dim sNumberOfSashInTransomFrame As String
        Dim sSashMaterial As String
        Dim sUnitModel As String
        Dim sSpeciesandFinish As String
        Dim sCaseCheck As String
        Dim pricingTemp As Single
        Dim dbPrice As Single
        Dim sLite As String
        Dim bIsWindow As Boolean
        Dim bExteriorDoor As Boolean
        Dim bPivotDoor As Boolean
        Dim bFoldingDoor As Boolean
        Dim bSlidingDoor As Boolean
        Dim bLiftandSlide As Boolean
        Dim bExtPrice As Boolean
        Dim bCasementTransomPicture As Boolean
        Dim bDirectset As Boolean
        Dim bIsRectangle As Boolean
        Dim bSlidingDoorTransom As Boolean
        Dim bSwingDoorTransom As Boolean
        Dim bCasementProduct As Boolean
        Dim bDoubleSingleHungTransom As Boolean
        Dim bTiltTurn As Boolean
        Dim bDoubleHung As Boolean
        Dim bSingleHung As Boolean
        Dim bSlider As Boolean
        Dim bDoubleSingleHung As Boolean
        Dim bTripleSlider As Boolean
        Dim bInswingCasement As Boolean
        Dim bFrenchCasement As Boolean
        Dim bInswingFrenchCasement As Boolean
        Dim bCasement As Boolean
        Dim bAwning As Boolean
        Dim bPocketWindow As Boolean
        Dim bDoubleHungProduct As Boolean
        Dim bMajestaProduct As Boolean
        Dim bMagnumProduct As Boolean
        Dim bMultiSlide As Boolean
        Dim bcornersection As Boolean
        Dim bNewKDoorPanels As Boolean
        Dim bSingleSliding As Boolean
        Dim bDoubleSliding As Boolean
        Dim bTripleSliding As Boolean
        Dim bQuadSliding As Boolean
        Dim bLooseSash As Boolean
        Dim bSuAll As Boolean
        Dim bSuLeft As Boolean
        Dim bSuRigth As Boolean
        Dim bSuLeftandRight As Boolean
        Dim bSuCenter As Boolean
        Dim bSuTop As Boolean
        Dim bSuBottom As Boolean
        Dim sEntryDoorOpeningStyles As String

        Dim oSubUnits As WindowList
        Dim ofSash2 As WeltaRia.WindowList

        ' vGS2 is the priced perimeter in linear feet. Several blocks below may each assign it,
        ' and the last block that matches wins.
        Dim vGS2 As Single

        Dim sHinging As String
        ' lPanelsWide stays 0 when the windowset has no "Number of Panels Wide" answer, so any
        ' price multiplied by it comes out as 0.
        Dim lPanelsWide As Single

        Dim UParentWindow As Window
        ' Product-level questions are read from the outermost window, so the loop walks
        ' ParentWindow links until the top is reached. It stops at the first window whose parent
        ' is Nothing.
        UParentWindow = oWindow

        While Not UParentWindow.ParentWindow Is Nothing
            UParentWindow = UParentWindow.ParentWindow
        End While
        Dim glassApp As WeltaRia.AGrilleApp
        glassApp = oWindow.Grilleapp
        ' The price book id is passed to every pricing lookup below, so all rates come from the
        ' unit's own book.
        Dim iPriceBookId As Integer = GetPriceBookID(oWindow.LibraryObject)

        ' Other shapes get no surcharge: this branch is empty, so the function ends without a
        ' Return and Visual Basic gives back the default Single, 0.
        If CSSharedFunctions.CC_IsOtherShape(oWindow) Then
        Else
            ' Finish and colour answers come from the top-level window. Panel style, sash
            ' material, model and hinging (below) are read from oWindow itself, because they can
            ' differ per unit.
            sExteriorFinishType = CSSharedFunctions.GetQuestionCurrentBackEndValue(UParentWindow, "Species-Finish-Color", "Exterior Finish Type", True, "")
            sExteriorSashColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(UParentWindow, "Species-Finish-Color", "Exterior Sash Finish", True, "")
            sExteriorFinishSashOnly = CSSharedFunctions.GetQuestionCurrentBackEndValue(UParentWindow, "Species-Finish-Color", "Exterior Sterling Sash Extrusion Finish", True, "")
            sSashColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(UParentWindow, "Species-Finish-Color", "Exterior Sash Color", True, "")
            sExteriorColorOption = CSSharedFunctions.GetQuestionCurrentBackEndValue(UParentWindow, "Species-Finish-Color", "Exterior Color", True, "")

            sEntryDoorOpeningStyles = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Style", True, "")
            bIsRegularStiles = CSSharedFunctions.CC_IsRegularStiles(oWindow)
            bIsWideStiles = CSSharedFunctions.CC_IsWideStiles(oWindow)

            sNumberOfSashInTransomFrame = CSSharedFunctions.GetQuestionCurrentBackEndValue(UParentWindow, "Unit", "Number of Sash in Transom Frame", True, "")
            sSashMaterial = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material", True, "")
            sUnitModel = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
            sSpeciesandFinish = CSSharedFunctions.GetQuestionCurrentBackEndValue(UParentWindow, "Species-Finish-Color", "Change Species", True, "")
            sHinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")
            sExteriorGlassType = ""
            sDoorType = ""
            sLite = ""
            ' sCaseCheck stays "Yes" and is used only as the key for the anodized multiplier
            ' lookup.
            sCaseCheck = "Yes"
            bIsWindow = CSSharedFunctions.CC_IsWindow(UParentWindow)
            bExteriorDoor = CSSharedFunctions.CC_IsExteriorDoor(UParentWindow)
            bPivotDoor = False
            ' A pivot door that is also VistaLuxe AL is not treated as a pivot door here, so it
            ' skips the door perimeter and door panel pricing.
            If CSSharedFunctions.CC_IsPivotDoor(UParentWindow) = True And CSSharedFunctions.CC_IsVistaLuxeAL(UParentWindow) = False Then bPivotDoor = True
            bFoldingDoor = CSSharedFunctions.CC_IsFoldingDoorOrWindow((UParentWindow))
            bSlidingDoor = CSSharedFunctions.CC_IsSlidingDoor((UParentWindow))
            bLiftandSlide = CSSharedFunctions.CC_IsLiftandSlide((UParentWindow))
            bExtPrice = CSSharedFunctions.CC_ExtPrice(UParentWindow)
            bCasementTransomPicture = CSSharedFunctions.CC_IsCasementTransomPicture(UParentWindow)
            bDirectset = CSSharedFunctions.CC_IsDirectSet(UParentWindow)
            bIsRectangle = CSSharedFunctions.CC_IsRectangle(UParentWindow)
            bSlidingDoorTransom = CSSharedFunctions.CC_IsSlidingDoorTransom((UParentWindow))
            bSwingDoorTransom = CSSharedFunctions.CC_IsSwingingDoorTransom((UParentWindow))
            bIsSashKit = CSSharedFunctions.CC_IsSashKit(UParentWindow)
            bCasementProduct = CSSharedFunctions.CC_IsCasementProduct(UParentWindow)
            bDoubleSingleHungTransom = CSSharedFunctions.CC_IsDoubleSingleHungTransom((UParentWindow))
            bTiltTurn = CSSharedFunctions.CC_IsTiltTurn(UParentWindow)
            bDoubleHung = CSSharedFunctions.CC_IsDoubleHung(UParentWindow)
            bSingleHung = CSSharedFunctions.CC_IsSingleHung(UParentWindow)
            bSlider = CSSharedFunctions.CC_IsDoubleSlider(UParentWindow)
            bDoubleSingleHung = CSSharedFunctions.CC_IsDoubleSingleHungStudio(UParentWindow)
            bTripleSlider = CSSharedFunctions.CC_IsTripleSlider(UParentWindow)
            bIsStandardRoundTop = CSSharedFunctions.CC_IsStandardRoundTop((UParentWindow))
            bIsSpecialRadius = CSSharedFunctions.CC_IsSpecialRadius((UParentWindow))
            bInswingCasement = CSSharedFunctions.CC_IsInswingCasement(UParentWindow)
            bFrenchCasement = CSSharedFunctions.CC_IsFrenchCasement(UParentWindow)
            bInswingFrenchCasement = CSSharedFunctions.CC_IsInswingFrenchCasement(UParentWindow)
            bCasement = CSSharedFunctions.CC_IsCasement(UParentWindow)
            bAwning = CSSharedFunctions.CC_IsAwning((UParentWindow))
            bPocketWindow = CSSharedFunctions.CC_IsPocketWindow((UParentWindow))
            bDoubleHungProduct = CSSharedFunctions.CC_IsDoubleHungProduct(UParentWindow)
            bMajestaProduct = CSSharedFunctions.CC_IsMajestaProduct(UParentWindow)
            bMagnumProduct = CSSharedFunctions.CC_IsMagnumProduct(UParentWindow)
            bMultiSlide = CSSharedFunctions.CC_IsMultiSlide(UParentWindow)
            bcornersection = CSSharedFunctions.CC_IsCornerSection(UParentWindow)
            bNewKDoorPanels = CSSharedFunctions.CC_IsNewKDoorPanels((UParentWindow))
            bSingleSliding = CSSharedFunctions.CC_IsSingleSliding(UParentWindow)
            bDoubleSliding = CSSharedFunctions.CC_IsDoubleSliding((UParentWindow))
            bTripleSliding = CSSharedFunctions.CC_IsTripleSliding((UParentWindow))
            bQuadSliding = CSSharedFunctions.CC_IsQuadSliding(UParentWindow)
            bIsVistaLuxe = CSSharedFunctions.CC_IsVistaLuxe((UParentWindow))
            bLooseSash = CSSharedFunctions.CC_IsLooseSash((UParentWindow))
            bSuAll = CSSharedFunctions.CC_IsSUAll((UParentWindow))
            bSuLeft = CSSharedFunctions.CC_IsSULeft((UParentWindow))
            bSuRigth = CSSharedFunctions.CC_IsSURight((UParentWindow))
            bSuLeftandRight = CSSharedFunctions.CC_IsSULeftandRight((UParentWindow))
            bSuCenter = CSSharedFunctions.CC_IsSUCenter((UParentWindow))
            bSuTop = CSSharedFunctions.CC_IsSUTop((UParentWindow))
            bSuBottom = CSSharedFunctions.CC_IsSUBottom((UParentWindow))
            ' All dimensions start at 0, so a sash type whose measuring block is skipped adds
            ' nothing to the perimeter formulas.
            vGS2 = 0
            lBottomGNWidthIn = 0
            lTopGNWidthIn = 0
            lTopGNHeight = 0
            lBottomGNHeight = 0
            ubFixedWidth = 0
            ubFixedHeight = 0
            lTopSashOSMHeight = 0
            lBottomSashOSMHeight = 0
            lTopSashOSMWidth = 0
            lBottomSashOSMWidth = 0
            lSashOSMWidth = 0
            lSashOSMHeight = 0
            lFlankerSashOSMWidth = 0
            lFlankerSashOSMHeight = 0
            uCenterOSMWidth = 0
            uCenterOSMHeight = 0

            ' AndAlso stops the LayoutQuestions indexer from being called on a missing windowset.
            If Not oWindow.ParentWindowset Is Nothing AndAlso Not oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
                lPanelsWide = oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
            End If

            If bExteriorDoor = True Or bFoldingDoor = True Or bMultiSlide = True Or bPivotDoor = True Then
                oSubUnits = oWindow.SubUnits.GetByType(WeltaRia.SubUnitTypes.Jamb)
                If oSubUnits.Count > 0 Then
                    ubFixedHeight = oSubUnits(0).Height
                    ubFixedWidth = oSubUnits(0).Width
                End If
            End If

            'Sliding Door product line and their lift and slide
            If bExteriorDoor = True Or bFoldingDoor = True Or bMultiSlide = True Or bPivotDoor = True Or bSlidingDoor Then
                ' For door-type products, the fixed opening size comes from the first Jamb
                ' sub-unit. If there is no Jamb sub-unit, the width and height stay 0.
                oSubUnits = oWindow.SubUnits.GetByType(SubUnitTypes.Jamb)
                If oSubUnits.Count > 0 Then
                    ubFixedWidth = oSubUnits(0).Width
                    ubFixedHeight = oSubUnits(0).Height
                End If
                If bSuCenter Then
                    ' When only the centre sash is ordered, the width is replaced by the centre
                    ' sash width, while the height stays at the jamb height.
                    ubFixedWidth = CSSharedFunctions.CustomValue("CalculateCenterSashOSMWidth", Nothing, oWindow)
                End If

            End If

            If bLiftandSlide Then
                ofSash2 = New WeltaRia.WindowList
                ' Lift-and-slide units are sized from their first Glass sub-unit plus 7.25 in each
                ' direction. For example, glass of 40 x 80 gives 47.25 x 87.25. This replaces any
                ' jamb size taken above.
                For Each SO As Window In CommonConstants.FindSubUnits(oWindow, "Glass")
                    ofSash2.Add(SO)
                Next
                If ofSash2.Count > 0 Then
                    ubFixedWidth = ofSash2(0).Width
                    ubFixedHeight = ofSash2(0).Height
                    ubFixedWidth = ubFixedWidth + 7.25
                    ubFixedHeight = ubFixedHeight + 7.25
                End If
            End If


            ' Hung windows, pocket windows and sash kits need separate top and bottom sash sizes.
            ' They also need next-largest glass sizes, and only those lookups are passed oCommon.
            If (bDoubleHung = True Or bSingleHung = True Or bPocketWindow = True Or bIsSashKit) Then
                lTopSashOSMWidth = CSSharedFunctions.CustomValue("CalculateTopSashOSMWidth", Nothing, oWindow)
                lBottomSashOSMWidth = CSSharedFunctions.CustomValue("CalculateBottomSashOSMWidth", Nothing, oWindow)
                lTopSashOSMHeight = CSSharedFunctions.CustomValue("CalculateTopSashOSMHeight", Nothing, oWindow)
                lBottomSashOSMHeight = CSSharedFunctions.CustomValue("CalculateBottomSashOSMHeight", Nothing, oWindow)
                lTopGNWidthIn = CSSharedFunctions.CustomValue("GetNextLargestGSWidth", oCommon, oWindow)
                lTopGNHeight = CSSharedFunctions.CustomValue("GetNextLargestTopGSHeight", oCommon, oWindow)
                lBottomGNHeight = CSSharedFunctions.CustomValue("GetNextLargestBottomGSHeight", oCommon, oWindow)

            End If
            '*************************** sash type questions for calculating linear multiplier *****************

            If bCasement = True Or bAwning Or bCasementTransomPicture Or bInswingCasement Or bSwingDoorTransom Or bSlidingDoorTransom Or bDoubleSingleHung Or bDoubleSingleHungTransom Or _
                bTiltTurn Or (bExteriorDoor = True And sSashMaterial = "Fiberglass") Then
                ' One-sash types use a single sash opening, measured by the CalculateSashOSM
                ' custom values.
                lSashOSMWidth = CSSharedFunctions.CustomValue("CalculateSashOSMWidth", Nothing, oWindow)
                lSashOSMHeight = CSSharedFunctions.CustomValue("CalculateSashOSMHeight", Nothing, oWindow)
            End If

            If (bSlider Or bSingleSliding Or bDoubleSliding Or bInswingFrenchCasement = True Or bFrenchCasement = True Or (bTripleSlider Or bTripleSliding Or bQuadSliding And (bSuLeftandRight Or bSuLeft Or bSuRigth Or bSuAll))) Then
                ' Flanker sash sizes feed the slider and French casement formulas and the
                ' side-sash cases of triple and quad units.
                lFlankerSashOSMWidth = CSSharedFunctions.CustomValue("CalculateFlankerSashOSMWidth", Nothing, oWindow)
                lFlankerSashOSMHeight = CSSharedFunctions.CustomValue("CalculateFlankerSashOSMHeight", Nothing, oWindow)
            End If

            If bTripleSlider Or bTripleSliding Or bQuadSliding And (bSuCenter Or bSuAll) Then
                ' Centre sash sizes are used only by the triple and quad formulas for the centre
                ' and all-sash cases.
                uCenterOSMWidth = CSSharedFunctions.CustomValue("CalculateCenterSashOSMWidth", Nothing, oWindow)
                uCenterOSMHeight = CSSharedFunctions.CustomValue("CalculateCenterSashOSMHeight", Nothing, oWindow)
            End If

            '************************** sash type questions for calculating linear multiplier ************************* 
            If (bCasement = True Or bAwning Or bCasementTransomPicture Or bInswingCasement Or bDoubleSingleHung Or (bExteriorDoor = True And sSashMaterial = "Fiberglass") Or bDoubleSingleHungTransom Or bTiltTurn) Then
                ' The perimeter in feet is (width + height) * 2 / 12. For example, a 30 x 60 sash
                ' gives 90 * 2 / 12 = 15 ft.
                vGS2 = (lSashOSMWidth + lSashOSMHeight) * 2 / 12

                If bExteriorDoor = True And sSashMaterial = "Fiberglass" And bSuAll Then
                    ' A fiberglass exterior door with all sash ordered is priced as one sash
                    ' perimeter for each panel wide.
                    vGS2 = ((lSashOSMWidth + lSashOSMHeight) * 2 / 12) * lPanelsWide
                End If
            ElseIf (bSwingDoorTransom Or bSlidingDoorTransom) And ((bSuAll = False) Or (sNumberOfSashInTransomFrame = "1 Sash in 1 Frame")) Then
                vGS2 = ((lSashOSMWidth + lSashOSMHeight) * 2 / 12)
            ElseIf (bSwingDoorTransom Or bSlidingDoorTransom) And (sNumberOfSashInTransomFrame = "2 Sash in 1 Frame") And (bSuAll) Then
                vGS2 = ((lSashOSMWidth + lSashOSMHeight) * 2 / 12) * 2
            ElseIf (bSwingDoorTransom Or bSlidingDoorTransom) And (sNumberOfSashInTransomFrame = "3 Sash in 1 Frame") And (bSuAll) Then
                vGS2 = ((lSashOSMWidth + lSashOSMHeight) * 2 / 12) * 3
            ElseIf (bSwingDoorTransom Or bSlidingDoorTransom) And (sNumberOfSashInTransomFrame = "4 Sash in 1 Frame") And (bSuAll) Then
                vGS2 = ((lSashOSMWidth + lSashOSMHeight) * 2 / 12) * 4
            ElseIf (bSlider Or bSingleSliding Or bDoubleSliding Or bInswingFrenchCasement = True Or bFrenchCasement = True) And (bSuLeft Or bSuRigth) Then
                vGS2 = (lFlankerSashOSMWidth + lFlankerSashOSMHeight) * 2 / 12
            ElseIf (bSlider Or bSingleSliding Or bDoubleSliding Or bInswingFrenchCasement = True Or bFrenchCasement = True) And bSuAll Then
                vGS2 = ((lFlankerSashOSMWidth + lFlankerSashOSMHeight) * 2 / 12) * 2
            ElseIf (bDoubleHung = True Or bSingleHung = True Or bPocketWindow = True Or bIsSashKit) And bSuTop Then
                vGS2 = (lTopSashOSMWidth + lTopSashOSMHeight) * 2 / 12
            ElseIf (bDoubleHung = True Or bSingleHung = True Or bPocketWindow = True Or bIsSashKit) And bSuBottom Then
                vGS2 = (lBottomSashOSMWidth + lBottomSashOSMHeight) * 2 / 12
            ElseIf (bDoubleHung = True Or bSingleHung = True Or bPocketWindow = True Or bIsSashKit) And bSuAll Then
                ' When all sash of a hung unit are ordered, the next-largest glass sizes are used,
                ' with 4 added to the width and 6 to the combined height. For example, width 30
                ' and heights 28 and 28 give (30 + 4 + 62) * 2 / 12 = 16 ft.
                vGS2 = (lTopGNWidthIn + 4 + (lTopGNHeight + lBottomGNHeight + 6)) * 2 / 12
            ElseIf (bTripleSlider Or bTripleSliding Or bQuadSliding) And bSuAll Then
                ' All sash of a triple or quad unit counts two flanker perimeters plus one centre
                ' perimeter.
                vGS2 = ((lFlankerSashOSMWidth + lFlankerSashOSMHeight) * 2 / 12) * 2 + ((uCenterOSMWidth + uCenterOSMHeight) * 2 / 12)
            ElseIf (bTripleSlider Or bTripleSliding Or bQuadSliding) And (bSuRigth Or bSuLeft) Then
                vGS2 = (lFlankerSashOSMWidth + lFlankerSashOSMHeight) * 2 / 12
            ElseIf (bTripleSlider Or bTripleSliding Or bQuadSliding) And bSuCenter Then
                vGS2 = ((uCenterOSMWidth + uCenterOSMHeight) * 2 / 12)
            ElseIf (bTripleSlider Or bTripleSliding Or bQuadSliding) And bSuLeftandRight Then
                vGS2 = ((lFlankerSashOSMWidth + lFlankerSashOSMHeight) * 2 / 12) * 2
            End If

            ' A Magnum sash kit replaces any earlier figure with two perimeters, one for the top
            ' sash and one for the bottom, each with its own allowances. For example, width 30 and
            ' heights 28 and 28 give (65.4375 * 2 + 66.5 * 2) / 12 ≈ 21.99 ft.
            If (bIsSashKit And sUnitModel = "Magnum") = True Then
                vGS2 = ((((lTopGNWidthIn + 4.125 + (lTopGNHeight + 3.3125)) * 2) + ((lTopGNWidthIn + 4.125 + (lBottomGNHeight + 4.375)) * 2)) / 12)
            End If
            ' For non-fiberglass doors, the door opening perimeter overrides every sash-based
            ' figure above. One opening is counted when not all sash are ordered, and one opening
            ' per panel wide when they are.
            If (bSlidingDoor = True Or bExteriorDoor = True Or bFoldingDoor = True Or bMultiSlide = True Or bLiftandSlide Or bPivotDoor = True) And bSuAll = False And (sSashMaterial <> "Fiberglass") Then
                vGS2 = ((ubFixedWidth + ubFixedHeight) * 2 / 12)

            ElseIf (bSlidingDoor = True Or bExteriorDoor = True Or bFoldingDoor = True Or bMultiSlide = True Or bLiftandSlide Or bPivotDoor = True) And (sSashMaterial <> "Fiberglass") Then
                vGS2 = (((ubFixedWidth + ubFixedHeight) * 2 / 12) * lPanelsWide)

            End If

            If bSlidingDoor = True And sHinging = "AFA" And bSuAll Then
                ' An AFA-hinged sliding door with all sash ordered counts the width 8 times and
                ' the height 6 times. For example, 72 x 80 gives (576 + 480) / 12 = 88 ft.
                vGS2 = (((ubFixedWidth * 8) + (ubFixedHeight * 6)) / 12)

            End If
            ' The final footage is rounded to a 0.1 step before pricing. For example, 35.5 x 54.25
            ' gives 14.958, which rounds to 15.0.
            vGS2 = SharedLibrary.MathHelpers.Round(vGS2, 0.1, TormeVex.GeneralMath.RoundDirection.NearestWhole)
            '********************************************************************************************
            If sExteriorSashColor = "" Then
                sExteriorSashColor = sExteriorFinishType
            End If
            sExteriorColor = sExteriorSashColor

            If bIsWindow Then
                ' On windows with both sides visible, a Primed Latex finish is looked up under the
                ' "Unfinished" key.
                If sSpeciesandFinish = "Visible Interior and Exterior" And sExteriorSashColor = "Primed Latex" Then
                    sExteriorFinishType = "Unfinished"
                    sExteriorColor = "Unfinished"
                End If
            End If

            ' The same "Unfinished" key is used for lift-and-slide, folding, multi-slide and
            ' regular-stile sliding doors. Other doors keep Primed Latex.
            If (bLiftandSlide Or bFoldingDoor Or bMultiSlide Or (bSlidingDoor And bIsRegularStiles)) And sSpeciesandFinish = "Visible Interior and Exterior" And sExteriorSashColor = "Primed Latex" Then
                sExteriorColor = "Unfinished"
            End If

            If sExteriorColor.Contains("70% Fluoropolymer") = True And CommonConstants.PK_LookupAttribute(oWindow, "448", sSashColor, "-", "-") = "True" Or sExteriorColor = "Mica 70% Fluoropolymer" Then

            End If

            ' The colour key for attribute 22 defaults to the exterior colour answer. Champagne
            ' keeps its own name, while Auburn, any Custom colour and both bronzes are all priced
            ' as Auburn.
            sExteriorGlassType = sExteriorColorOption

            If sSashColor = "Champagne" Then
                sExteriorGlassType = "Champagne"
            ElseIf sSashColor = "Auburn" Then
                sExteriorGlassType = "Auburn"
            ElseIf sSashColor.Contains("Custom") Or sSashColor = "Light Bronze" Or sSashColor = "Medium Bronze" Then
                sExteriorGlassType = "Auburn"
            End If

            ' The door type is set only for fiberglass sash, and the fiberglass stain pricing
            ' below uses it to choose between SDLT and other panels.
            If sSashMaterial = "Fiberglass" Then
                If sHinging = "SDLT" Then
                    sDoorType = "SDLT"
                ElseIf lPanelsWide = "1" Then
                    sDoorType = "SDOOR"
                ElseIf lPanelsWide = "2" Then
                    sDoorType = "DDOOR"
                End If
            End If

            ' The branches run in order, so a unit matching more than one takes the first. Windows
            ' use rate 505, regular-stile sliding doors and lift-and-slide use 464, and other
            ' sliding doors, full-lite doors and any fiberglass sash use 465 with "Ext". If
            ' nothing matches, bBoxPrice stays 0.
            If bIsWindow Then
                lttotalLinearFeetGlassStops = oWindow.LookupPricingAttr(sExteriorColor, "505", "-", "-", iPriceBookId)
                bBoxPrice = SharedLibrary.MathHelpers.Round((vGS2 * lttotalLinearFeetGlassStops), 1, TormeVex.GeneralMath.RoundDirection.NearestWhole)
            ElseIf (bSlidingDoor = True And bIsRegularStiles) Or bLiftandSlide Then
                ultotalLinearFeetGlassStops = oWindow.LookupPricingAttr(sExteriorColor, "464", "-", "-", iPriceBookId)
                bBoxPrice = SharedLibrary.MathHelpers.Round((vGS2 * ultotalLinearFeetGlassStops), 1, TormeVex.GeneralMath.RoundDirection.NearestWhole)
            ElseIf (bSlidingDoor = True) And (bIsWideStiles Or Not bIsWideStiles And Not bIsRegularStiles) Then
                tlTotalLinearFeetGlassStops2 = oWindow.LookupPricingAttr(sExteriorColor, "465", "-", "Ext", iPriceBookId)
                bBoxPrice = SharedLibrary.MathHelpers.Round((vGS2 * tlTotalLinearFeetGlassStops2), 1, TormeVex.GeneralMath.RoundDirection.NearestWhole)

            ElseIf ((bExteriorDoor = True Or bFoldingDoor = True Or bMultiSlide = True Or bPivotDoor = True) And sEntryDoorOpeningStyles = "Full Lite") Or sSashMaterial = "Fiberglass" Then
                tlTotalLinearFeetGlassStops2 = oWindow.LookupPricingAttr(sExteriorColor, "465", "-", "Ext", iPriceBookId)
                bBoxPrice = SharedLibrary.MathHelpers.Round((vGS2 * tlTotalLinearFeetGlassStops2), 1, TormeVex.GeneralMath.RoundDirection.NearestWhole)
            End If

            ' Listed finishes on solid-panel or Craftsman doors are priced as a flat panel amount
            ' that replaces the footage price. Full-lite and custom panel styles keep the footage
            ' price unless the model is Craftsman.
            If ((bExteriorDoor = True And sSashMaterial <> "Fiberglass") Or bFoldingDoor Or bMultiSlide Or bLiftandSlide Or bPivotDoor) _
                And ((sEntryDoorOpeningStyles <> "Full Lite" And sEntryDoorOpeningStyles.Contains("Custom Panel Style") = False) Or sUnitModel = "Craftsman") _
                And (sExteriorSashColor = "KP2 Primed" Or sExteriorSashColor = "Anodized" Or sExteriorSashColor = "Colored Prefinish" Or sExteriorColor = "K-Kron2" Or sExteriorColor = "70% Fluoropolymer" Or sExteriorColor = "Mica 70% Fluoropolymer" Or sExteriorSashColor = "Primed Latex" Or sExteriorSashColor = "Stain with Double Coat Sealer") _
                Then

                If sHinging <> "SDLT" Then
                    ' Door height picks the lookup band. A height of exactly 96 uses "96", and
                    ' anything taller, such as 96.5, uses "999".
                    If ubFixedHeight > 96 Then
                        sLite = "999"
                    Else
                        sLite = "96"
                    End If
                    If sEntryDoorOpeningStyles <> "8 Panels" Then
                        ' Every panel style except "8 Panels" uses attribute 9 for the selected
                        ' height band. "8 Panels" uses attribute 467, which has no height band.
                        pricingTemp = oWindow.LookupPricingAttr(sExteriorColor, "9", sLite, "Ext", iPriceBookId)
                        bBoxPrice = pricingTemp
                    ElseIf sEntryDoorOpeningStyles = "8 Panels" Then
                        pricingTemp = oWindow.LookupPricingAttr(sExteriorColor, "467", "-", "-", iPriceBookId)
                        bBoxPrice = pricingTemp
                    End If

                ElseIf sHinging = "SDLT" Then
                    If ubFixedHeight > 96 Then
                        sLite = "999"
                    Else
                        sLite = "96"
                    End If
                    ' SDLT hinging uses its own attribute, 11, with the same height bands.
                    pricingTemp = oWindow.LookupPricingAttr(sExteriorColor, "11", sLite, "Ext", iPriceBookId)
                    bBoxPrice = pricingTemp
                End If

                ' Loose sash pricing is rounded to 0.05. When all sash are ordered, the flat panel
                ' price is first multiplied by the number of panels wide.
                If bLooseSash Then
                    If bSuAll Then
                        bBoxPrice = SharedLibrary.MathHelpers.Round(bBoxPrice * lPanelsWide, 0.05, TormeVex.GeneralMath.RoundDirection.NearestWhole)

                    Else
                        bBoxPrice = SharedLibrary.MathHelpers.Round(bBoxPrice, 0.05, TormeVex.GeneralMath.RoundDirection.NearestWhole)
                    End If
                End If
            End If

            If (sExteriorSashColor = "K-Kron2" Or sExteriorSashColor.Contains("70% Fluoropolymer")) And CommonConstants.PK_LookupAttribute(oWindow, "448", sSashColor, "-", "-") = "True" Or sExteriorSashColor = "Mica 70% Fluoropolymer" Then
                ' With a True Divided Lites grille, a fluoropolymer sash colour is priced with the
                ' K-Kron2 multiplier. This change to sExteriorSashColor also affects every later
                ' check that reads it, including the corner-section test.
                If (sExteriorSashColor.Contains("70% Fluoropolymer") And CommonConstants.PK_LookupAttribute(oWindow, "448", sSashColor, "-", "-") = "True" Or sExteriorSashColor = "Mica 70% Fluoropolymer") And glassApp.DisplayName = "True Divided Lites" Then
                    sExteriorSashColor = "K-Kron2"
                End If

                ' Attribute 31 is a multiplier applied to the price built so far, and the result
                ' is rounded to 0.05.
                pricingTemp = oWindow.LookupPricingAttr(sExteriorSashColor, "31", "-", "-", iPriceBookId)
                bBoxPrice = SharedLibrary.MathHelpers.Round((bBoxPrice * pricingTemp), 0.05, TormeVex.GeneralMath.RoundDirection.NearestWhole)

            End If

            ' The anodized adjustments run only when some price has already been set, since
            ' multiplying 0 would change nothing.
            If bBoxPrice <> 0 Then
                If sExteriorSashColor = "Anodized" Then
                    Dim pricingMultiplier1 As Single
                    ' The anodized multiplier comes from a shared table keyed by sCaseCheck, not
                    ' from a per-window lookup.
                    pricingMultiplier1 = DataAccess.LookupPricingAttr("Exterior Finish Multiplier - Anodized 2017", "0", sCaseCheck, "", iPriceBookId)
                    dbPrice = SharedLibrary.MathHelpers.Round((bBoxPrice * pricingMultiplier1), 0.05, TormeVex.GeneralMath.RoundDirection.NearestWhole)
                    bBoxPrice = dbPrice
                    ' Special anodized colours apply a second multiplier, attribute 22, keyed by
                    ' the colour chosen above. The colour can be named directly or flagged by
                    ' attribute 448.
                    If sExteriorColorOption = "Champagne" Or sExteriorColorOption = "Auburn" Or sSashColor = "Auburn" Or sSashColor = "Champagne" Or CommonConstants.PK_LookupAttribute(oWindow, "448", sExteriorColorOption, "-", "-") = "True" Or CommonConstants.PK_LookupAttribute(oWindow, "448", sSashColor, "-", "-") = "True" Then
                        pricingTemp = oWindow.LookupPricingAttr(sExteriorGlassType, "22", "-", "-", iPriceBookId)
                        bBoxPrice = SharedLibrary.MathHelpers.Round((bBoxPrice * pricingTemp), 0.05, TormeVex.GeneralMath.RoundDirection.NearestWhole)
                    End If
                End If
            End If

            ' Fiberglass stained panels on new K door panels get a fixed stain price that replaces
            ' the earlier result. That price is divided by the discount read from the top-level
            ' window. For example, 300 / 0.75 = 400, rounded to 1. If the sash is not loose, the
            ' earlier price is kept.
            If bNewKDoorPanels = True And sSashMaterial = "Fiberglass" And sExteriorSashColor = "Stained" Then
                If bLooseSash = True And sDoorType <> "SDLT" Then
                    tlTotalLinearFeetGlassStops = oWindow.LookupPricingAttr("Panel Stain", "637", "-", "-", iPriceBookId)

                    dbPrice = UParentWindow.LookupPricingAttr("Discount", "635", "-", "-", iPriceBookId)
                    bBoxPrice = tlTotalLinearFeetGlassStops / dbPrice
                    bBoxPrice = SharedLibrary.MathHelpers.Round((bBoxPrice), 1, TormeVex.GeneralMath.RoundDirection.NearestWhole)
                ElseIf bLooseSash = True And sDoorType = "SDLT" Then
                    smithDDSashFinish = oWindow.LookupPricingAttr("SL Panel Stain", "637", "-", "-", iPriceBookId)
                    smithDDSashDiscount = UParentWindow.LookupPricingAttr("Discount", "635", "-", "-", iPriceBookId)
                    bBoxPrice = smithDDSashFinish / smithDDSashDiscount
                    bBoxPrice = SharedLibrary.MathHelpers.Round((bBoxPrice), 1, TormeVex.GeneralMath.RoundDirection.NearestWhole)
                End If
                ' With all sash ordered, the stained panel price is multiplied by the panels wide.
                ' No rounding follows this step.
                If bSuAll Then
                    bBoxPrice = (bBoxPrice * lPanelsWide)
                End If

            ElseIf sSashMaterial = "Fiberglass" AndAlso sExteriorSashColor = "Stained" Then
                ' Other stained fiberglass sash multiply the existing price by the "DOUBLE" factor
                ' from attribute 37.
                smithDDSashFinish2 = oWindow.LookupPricingAttr("DOUBLE", "37", "-", "-", iPriceBookId)
                bBoxPrice = bBoxPrice * smithDDSashFinish2

            End If
            ' Heritage Series loose sash with a Mica or Anodized finish adds a separate charge:
            ' 25% of the K-Kron2 footage price. For example, 15 ft at a rate of 4 gives 60, and
            ' 25% of that is 15.
            If oWindow.SeriesName = "Heritage Series" And (bLooseSash And (bSuAll Or bSuTop)) And (sExteriorFinishSashOnly.Contains("Mica") Or sExteriorFinishSashOnly = "Anodized") Then
                lttotalLinearFeetGlassStops = oWindow.LookupPricingAttr("K-Kron2", "505", "-", "-", iPriceBookId)
                bBoxPrice2 = SharedLibrary.MathHelpers.Round((vGS2 * lttotalLinearFeetGlassStops), 1, TormeVex.GeneralMath.RoundDirection.NearestWhole)
                bBoxPrice2 = SharedLibrary.MathHelpers.Round((bBoxPrice2 * 0.25), 1, TormeVex.GeneralMath.RoundDirection.NearestWhole)
            End If

            ' Exterior door corner sections discard everything priced above. K-Kron2 and Stained
            ' finishes get the flat attribute 636 amount, and any other finish gets 0. The
            ' Heritage charge is still added below.
            If bExteriorDoor = True And bcornersection Then
                bBoxPrice = 0
                If sExteriorSashColor = "K-Kron2" Or sExteriorSashColor = "Stained" Then
                    bBoxPrice = oWindow.LookupPricingAttr("KKron", "636", "-", "-", iPriceBookId)
                End If
            End If
            ' The Heritage surcharge is added last, so none of the multipliers above apply to it.
            bBoxPrice = bBoxPrice + bBoxPrice2
            dPrice = bBoxPrice
            Return dPrice
        End If
    End Function
End Class
