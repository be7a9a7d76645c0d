' Prices the interior finish of one section of a window or door, reading finish, colour and
' product answers from the assembly's top window and sizes from the section itself. Sizes become
' perimeter figures, mostly in feet, which are multiplied by rates looked up in the section's
' price book. A main block prices the four listed series by product family. Fiberglass,
' exterior-door corner, steel, transom group-box and French casement blocks then run in that
' order, and each can replace or add to the total. A second total, dIntFinPrice2, is added at the
' end for doors and for windows whose finishes match.
Imports WeltaRia.CommonLibrary
Imports ZALDETIA.DataAccessInterface
Imports PK3
Imports RoundDirection = TormeVex.GeneralMath.RoundDirection

Partial Public Class Pricing_MM_2021
    Inherits WeltaRia.VSAPKLibrary

#Region "X. EXTERIOR/INTERIOR FINISH PRICE"


    ''' <summary>
    ''' Returns the interior finish price of one window or door section. All finish and colour
    ''' answers are read from the topmost window of the assembly; dimensions come from the section
    ''' itself.
    ''' </summary>
    Private Function InteriorFinishPrice(ByVal oCommon As WeltaRia.VSACommon, ByVal oWindow As WeltaRia.Window) As Single

        'This function returns the price for Interior Finish of a given Window.

        'Query control
        Dim bIsBay As Boolean
        Dim bIsCasementWin As Boolean
        Dim bIsCasement As Boolean
        Dim bIsCasementTransomPicture As Boolean
        Dim bIsCompleteUnit As Boolean
        Dim bIsCornerSection As Boolean
        Dim bIsCustomWindow As Boolean
        Dim bIsDHStudioSameSizeAsDH As Boolean
        Dim bIsDirectSet As Boolean
        Dim bIsDoor As Boolean
        Dim bIsDH As Boolean
        Dim bIsDoubleHungBay As Boolean
        Dim bIsDoubleHung As Boolean
        Dim bIsDSHStudio As Boolean
        Dim bIsDSHTransom As Boolean
        Dim bIs2SD As Boolean
        Dim bIsExteriorDoor As Boolean
        Dim bIsFoldWinOrDoor As Boolean
        Dim bIsFoldingWindow As Boolean
        Dim bIsTransom As Boolean
        Dim bIsFrenchCasement As Boolean
        Dim bIsGeometric As Boolean
        Dim bIsInswingCasement As Boolean
        Dim bIsInswingFrenchCasement As Boolean
        Dim bIsPremiumSeries As Boolean
        Dim bIsASD As Boolean
        Dim bIsLooseSash As Boolean
        Dim bIsMagnum As Boolean
        Dim bIsMajesta As Boolean
        Dim bIsMultiSlide As Boolean
        Dim bIsNewKDoor As Boolean
        Dim bIsPivotDoor As Boolean
        Dim bIsPocket As Boolean
        Dim bIs4SD As Boolean
        Dim bIsRadiusHead As Boolean
        Dim bIsRectangle As Boolean
        Dim bIsReg As Boolean
        Dim bIsSashKit As Boolean
        Dim bIsSingleHung As Boolean
        Dim bIsSingleHungBay As Boolean
        Dim bIsSS As Boolean
        Dim bIsDoubleSlider As Boolean
        Dim bIsSlidingDoor As Boolean
        Dim bIsSlidingDoorTransom As Boolean
        Dim bIsSpecialRadius As Boolean
        Dim bIsSpecialColor As Boolean
        Dim bIsStandardRoundTop As Boolean
        Dim bIsSwingingDoorTransom As Boolean
        Dim bIsTiltTurn As Boolean
        Dim bIsTripleSlider As Boolean
        Dim bIs3SD As Boolean
        Dim bIsVistaLuxe As Boolean
        Dim bIsVLCAW As Boolean
        Dim bIsVL As Boolean
        Dim bIsLL As Boolean
        Dim bIsWindow As Boolean
        Dim bIsOversized As Boolean

        'Input data
        Dim iAbsPriceBkID As Integer
        Dim dRModelWidth As Single
        Dim dFramePerimA As Single
        Dim dFramePerim As Single
        Dim dPanelPerim As Single
        Dim dFramePerimB As Single
        Dim dTotalPerimCaseCur As Single
        Dim dTotalPerimDORReg As Single
        ' Read from the section rather than the top window. Only its DisplayName is used, in one
        ' of the primed-sash tests.
        Dim oGrilleApp As WeltaRia.AGrilleApp
        Dim toppw As WeltaRia.Window
        Dim SMGGroup1 As MullHelpers.SubMullGroup
        Dim dRWidth As Single
        Dim dRHeight As Single
        Dim dSqftInterior As Single
        Dim dTotalPerimSlide As Single
        Dim dSqftExterior As Single
        Dim dTotalPerimIS As Single
        Dim dTotalPerimDBLHReg As Single
        Dim dTotalPerimDBLH As Single
        Dim dHeight As Single
        Dim dWidth As Single
        Dim sDoorCode As String
        Dim dMinPrice As Single
        Dim dMinPrice3 As Single
        Dim dMinPrice2 As Single
        Dim MDLH As Single
        Dim MDLW As Single
        Dim dMullBoxPerim As Single
        Dim dSHeight As Single
        Dim dSWidth As Single
        Dim dNextHeight As Single
        Dim dNextWidth As Single
        Dim dPHeight As Single
        Dim dPWidth As Single
        Dim dNextROHeight As Single
        Dim dNextROWidth As Single
        Dim dSLGHeight2 As Single
        Dim dSLGHeight As Single
        Dim dSLGWidth As Single
        Dim dPanelWide As Single
        Dim swrap As WeltaRia.AVSAWrapping
        Dim dGlGarHeight As Single
        Dim dGlGarWidth As Single
        ' dIntFinPrice is the running total that each pricing block writes, replaces or adds to.
        ' dIntFinPrice2 holds a second part: a split-finish sash, a fiberglass frame or a steel
        ' flat charge. Both start at 0, so blocks that do not apply leave nothing behind.
        Dim dIntFinPrice As Single = 0
        Dim dIntFinPrice2 As Single = 0

        ' Walks up to the top-level window. Finish answers, product flags, rough-opening sizes and
        ' the group-box test all key off this window rather than the section being priced.
        toppw = oWindow
        ' If the section has no parent, toppw is the section itself. A single unit then reads its
        ' answers and its sizes from one object.
        While toppw.ParentWindow IsNot Nothing
            toppw = toppw.ParentWindow
        End While
        ' The sub-mull group is used only to decide which window in a transom group box carries
        ' the box price.
        SMGGroup1 = MullHelpers.GetSMGFromWindow(toppw)
        ' The wrapping is read only for the insulated platform answer, and that answer decides
        ' which bay exterior perimeter formula applies.
        swrap = toppw.ParentWrapping

        ' Every rate lookup below passes this price book ID.
        iAbsPriceBkID = GetPriceBookID(oWindow.LibraryObject)

        ' Other shapes skip all pricing and reach End Function without a Return, so the function
        ' yields 0 for them.
        If (CSSharedFunctions.CC_IsOtherShape(oWindow)) Then
        Else
            ' These locals exist only inside the priced branch. The rough-opening and sash OSM
            ' sizes below are measured on toppw, not on the section.
            Dim dROHeight As Single
            Dim dROWidth As Single
            Dim dNRHeight As Single
            Dim dNRWidth As Single
            Dim dFixedPanelWidth As Single
            Dim sDeflection As String
            Dim sExtFinType As String
            Dim sExtFrameFin As String
            Dim sExtSashFin As String
            Dim sTBox As String
            Dim sColorWT As String
            Dim sFrameFinCode As String
            Dim sSashFinCode As String
            Dim sHinging As String
            Dim sDurabuilt As String
            Dim sColor As String
            Dim sIntFin As String
            Dim sFrameColor As String
            Dim sFrameFinish As String
            Dim sSashColor As String
            Dim sSashFinish As String
            Dim sFinLookup As String
            Dim sDenti As String
            Dim sMatchAllIntColors As String
            Dim sWinHardwareModel As String
            Dim dNomSize As String
            Dim sSashInFrame As String
            Dim sSizeCode As String
            Dim sStile As String
            Dim sFramePrimed As String
            Dim sSashPrimed As String
            Dim sPocket As String
            Dim sHomeExt As String
            Dim sSashMaterial As String
            Dim sSideLiteOp As String
            Dim sIntColorsSpec As String
            Dim sIntWhite As String
            Dim sFrameWhite As String
            Dim sSashWhite As String
            Dim dMullPerim As Single
            Dim oDeflection As WeltaRia.Dimension
            Dim dGSSashWidth As Single
            Dim dGSSHeight2 As Single
            Dim dGSSHeight As Single
            Dim dGSSWidth As Single
            Dim oOuterCor As WeltaRia.WindowList
            Dim oColl As WeltaRia.WindowList
            Dim oColl2 As WeltaRia.WindowList
            Dim oLoopWin2 As WeltaRia.Window
            Dim dGlazeBoxPrice As Single

            '------------------------------------------------------------------------------------------------------------
            '* Check for Interior/Exterior Finish display values
            '------------------------------------------------------------------------------------------------------------
            sIntFin = CSSharedFunctions.GetQuestionCurrentBackEndValue(toppw, "Species-Finish-Color", "Interior Finish", True, "")
            sSashFinish = CSSharedFunctions.GetQuestionCurrentBackEndValue(toppw, "Species-Finish-Color", "Interior Sash Finish", True, "")
            sFrameFinish = CSSharedFunctions.GetQuestionCurrentBackEndValue(toppw, "Species-Finish-Color", "Interior Frame Finish", True, "")
            sColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(toppw, "Species-Finish-Color", "Interior Color", True, "")
            sSashColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(toppw, "Species-Finish-Color", "Interior Sash Color", True, "")
            sFrameColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(toppw, "Species-Finish-Color", "Interior Frame Color", True, "")
            sMatchAllIntColors = CSSharedFunctions.GetQuestionCurrentBackEndValue(toppw, "Species-Finish-Color", "Match All Interior Colors", True, "")
            ' The two finish codes stay empty unless a primed flag, the premium block or the
            ' fiberglass block fills them. Door rate lookups use these codes rather than the raw
            ' finish answers.
            sFrameFinCode = ""
            sSashFinCode = ""
            sFinLookup = ""
            ' The primed flags are the text "Yes" or "No", not Booleans, and only the primed tests
            ' below can set them to "Yes".
            sSashPrimed = "No"
            sFramePrimed = "No"
            ' Holds text despite its prefix. It is matched with StartsWith/Contains and used
            ' directly as a lookup key.
            dNomSize = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Nominal Size", False, "")
            ' The model answer comes from the section, not from toppw. Many branches below compare
            ' it against exact model names.
            sWinHardwareModel = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
            ' Only the exact answers for two, three or four sash in one frame change the
            ' door-transom perimeter. The two-sash answer also selects a separate flat-price
            ' table.
            sSashInFrame = CSSharedFunctions.GetQuestionCurrentBackEndValue(toppw, "Unit", "Number of Sash in Transom Frame", True, "")
            sSashMaterial = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material", True, "")
            sHomeExt = "Yes"
            sExtFinType = CSSharedFunctions.GetQuestionCurrentBackEndValue(toppw, "Species-Finish-Color", "Exterior Finish Type", True, "")
            sExtFrameFin = CSSharedFunctions.GetQuestionCurrentBackEndValue(toppw, "Species-Finish-Color", "Exterior Frame Finish", True, "")
            sExtSashFin = CSSharedFunctions.GetQuestionCurrentBackEndValue(toppw, "Species-Finish-Color", "Exterior Sash Finish", True, "")
            sTBox = CSSharedFunctions.GetQuestionCurrentBackEndValue(toppw, "Species-Finish-Color", "Extension Jamb Finish", True, "")
            sStile = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Style", True, "")
            ' These two flags split sliding doors. Regular stiles take the first door path. Wide
            ' stiles, or units flagged neither regular nor wide, take the next path.
            bIsReg = CSSharedFunctions.CC_IsRegularStiles(oWindow)
            bIsLL = CSSharedFunctions.CC_IsWideStiles(oWindow)
            sPocket = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Pocket", True, "")
            sSideLiteOp = CSSharedFunctions.GetQuestionCurrentBackEndValue(toppw, "Unit", "Sidelite Operation", True, "")
            sHinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")
            ' Compared only against "Yes" and "No" in the bay perimeter. Any other answer leaves a
            ' DH or SH bay's exterior perimeter at 0.
            sDurabuilt = CSSharedFunctions.GetQuestionCurrentBackEndValue(DirectCast(swrap, WeltaRia.VSAWrapping), "Casing-Jambs-Trim", "Insulated Platform", True, "")
            sDeflection = ""
            sSizeCode = ""
            sDenti = ""

            bIsPremiumSeries = False
            ' Every product flag below is read from toppw, so a section is classed by its top
            ' window rather than by its own type.
            bIsDoubleHung = CSSharedFunctions.CC_IsDoubleHungProduct(toppw)
            ' bIsOversized can only become True inside the premium window block. There it reaches
            ' the rectangle rate lookup as text.
            bIsOversized = False
            bIsDSHTransom = CSSharedFunctions.CC_IsDoubleSingleHungTransom(toppw)
            bIsCasement = CSSharedFunctions.CC_IsCasementProduct(toppw)
            bIsInswingCasement = CSSharedFunctions.CC_IsInswingCasement(toppw)
            bIsDoor = CSSharedFunctions.CC_IsDoor(toppw)
            bIsWindow = CSSharedFunctions.CC_IsWindow(toppw)
            bIsDH = CSSharedFunctions.CC_IsDoubleHung(toppw)
            bIsSingleHung = CSSharedFunctions.CC_IsSingleHung(toppw)
            bIsDoubleSlider = CSSharedFunctions.CC_IsDoubleSlider(toppw)
            bIsDSHStudio = CSSharedFunctions.CC_IsDoubleSingleHungStudio(toppw)
            bIsTripleSlider = CSSharedFunctions.CC_IsTripleSlider(toppw)
            bIsRectangle = CSSharedFunctions.CC_IsRectangle(toppw)
            bIsSashKit = CSSharedFunctions.CC_IsSashKit(toppw)
            bIsRadiusHead = CSSharedFunctions.CC_IsRadiusHead(toppw)
            bIsDoubleHungBay = CSSharedFunctions.CC_IsDoubleHungBay(toppw)
            bIsSingleHungBay = CSSharedFunctions.CC_IsSingleHungBay(toppw)
            bIsDHStudioSameSizeAsDH = CSSharedFunctions.CC_IsDHStudioSameSizeAsDH(toppw)
            bIsBay = CSSharedFunctions.CC_IsBay(toppw)
            bIsSlidingDoorTransom = CSSharedFunctions.CC_IsSlidingDoorTransom(toppw)
            bIsSwingingDoorTransom = CSSharedFunctions.CC_IsSwingingDoorTransom(toppw)
            bIsTiltTurn = CSSharedFunctions.CC_IsTiltTurn(toppw)
            bIsDirectSet = CSSharedFunctions.CC_IsDirectSet(toppw)
            bIsCasementTransomPicture = CSSharedFunctions.CC_IsCasementTransomPicture(toppw)
            bIsCasementWin = CSSharedFunctions.CC_IsCasement(toppw)
            bIsStandardRoundTop = CSSharedFunctions.CC_IsStandardRoundTop(toppw)
            bIsGeometric = CSSharedFunctions.CC_IsGeometric(toppw)
            bIsSpecialRadius = CSSharedFunctions.CC_IsSpecialRadius(toppw)
            bIsExteriorDoor = CSSharedFunctions.CC_IsExteriorDoor(toppw)
            bIsPivotDoor = False
            ' The pivot-door flag excludes units that CC_IsVistaLuxeAL reports.
            If (CSSharedFunctions.CC_IsPivotDoor(toppw)) And Not CSSharedFunctions.CC_IsVistaLuxeAL(toppw) Then
                bIsPivotDoor = True
            End If
            bIsFoldWinOrDoor = CSSharedFunctions.CC_IsFoldingDoorOrWindow(toppw)
            bIsFoldingWindow = CSSharedFunctions.CC_IsFoldingWindow(toppw)
            bIsSlidingDoor = CSSharedFunctions.CC_IsSlidingDoor(toppw)
            bIsInswingFrenchCasement = CSSharedFunctions.CC_IsInswingFrenchCasement(toppw)
            bIsFrenchCasement = CSSharedFunctions.CC_IsFrenchCasement(toppw)
            bIsPocket = CSSharedFunctions.CC_IsPocketWindow(toppw)
            bIsASD = CSSharedFunctions.CC_IsLiftandSlide(toppw)
            bIsMajesta = CSSharedFunctions.CC_IsMajestaProduct(toppw)
            bIsMagnum = CSSharedFunctions.CC_IsMagnumProduct(toppw)
            bIsCustomWindow = CSSharedFunctions.CC_IsCustomSizeUnit(toppw)
            bIsMultiSlide = CSSharedFunctions.CC_IsMultiSlide(toppw)
            bIsVL = CSSharedFunctions.CC_IsVistaLuxeDirectSet(toppw)
            bIsVLCAW = CSSharedFunctions.CC_IsVistaLuxeCasementAwningDirectSet(toppw)
            bIsCornerSection = CSSharedFunctions.CC_IsCornerSection(toppw)
            bIsNewKDoor = CSSharedFunctions.CC_IsNewKDoorPanels(toppw)
            bIsCompleteUnit = CSSharedFunctions.CC_IsCompleteUnit(toppw)
            bIsLooseSash = CSSharedFunctions.CC_IsLooseSash(toppw)
            bIsSS = CSSharedFunctions.CC_IsSingleSliding(toppw)
            bIs2SD = CSSharedFunctions.CC_IsDoubleSliding(toppw)
            bIs3SD = CSSharedFunctions.CC_IsTripleSliding(toppw)
            bIs4SD = CSSharedFunctions.CC_IsQuadSliding(toppw)
            ' bIsTransom comes from CC_IsForgent and gates the transom group-box block near the
            ' end.
            bIsTransom = CSSharedFunctions.CC_IsForgent(toppw)
            bIsVistaLuxe = CSSharedFunctions.CC_IsVistaLuxe(toppw)
            ' Mull box width and height are measured on toppw. They are used only to build the
            ' group-box perimeter, in inches.
            MDLW = CSSharedFunctions.CustomValue("CalculateSMGMullBoxWidth", oCommon, toppw)
            MDLH = CSSharedFunctions.CustomValue("CalculateSMGMullBoxHeight", oCommon, toppw)

            ' sDeflection is set only for bays. Elsewhere it stays "", so the 45/30 bay perimeter
            ' branches cannot match.
            If bIsBay Then
                oDeflection = oWindow.Dimensions("Angle of Deflection")
                ' The deflection answer is read as text from the parent windowset, so a bay must
                ' have one. The bay formulas then need the exact strings "45" or "30".
                sDeflection = oWindow.ParentWindowset.Dimensions("Angle of Deflection").CurrentAnswer.ToString()
            End If

            oGrilleApp = oWindow.Grilleapp

            ' Only these series set bIsPremiumSeries, which gates the main pricing block. Other
            ' series are priced only by the fiberglass, corner, steel and transom blocks.
            If oWindow.SeriesName = "Heritage Series" Or oWindow.SeriesName = "Ultra Series" Or oWindow.SeriesName = "Classic Series" Or oWindow.SeriesName = "VistaLuxe Collection" Then
                bIsPremiumSeries = True
            End If

            ' dPanelWide stays 0 when there is no parent windowset or no "Number of Panels Wide"
            ' question. The panel-width division and per-panel multipliers below depend on it
            ' being at least 1.
            If (Not (oWindow.ParentWindowset Is Nothing)) Then
                If (Not (oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing)) Then
                    ' Later tests such as dPanelWide = "2" compare this Single with text, which VB
                    ' converts to a number. They therefore test the numeric panel count.
                    dPanelWide = oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
                End If
            End If

            bIsSpecialColor = False
            sIntColorsSpec = ""
            ' Any one of the three colour answers being in this list switches the stain multiplier
            ' key to "SPECIAL"; otherwise every stain lookup uses "DOUBLE".
            Select Case sColor
                Case "Brown Cherry", "Gunstock", "Fumed Oak", "Dark Walnut", "San Miguel", "Regency Mahogany", "Brown Mahogany"
                    bIsSpecialColor = True
            End Select
            Select Case sSashColor
                Case "Brown Cherry", "Gunstock", "Fumed Oak", "Dark Walnut", "San Miguel", "Regency Mahogany", "Brown Mahogany"
                    bIsSpecialColor = True
            End Select
            Select Case sFrameColor
                Case "Brown Cherry", "Gunstock", "Fumed Oak", "Dark Walnut", "San Miguel", "Regency Mahogany", "Brown Mahogany"
                    bIsSpecialColor = True
            End Select

            ' sIntColorsSpec is the only key passed to the stain-factor lookups under "37". This
            ' holds for windows, doors, fiberglass and split finishes alike.
            If bIsSpecialColor Then
                'Special
                sIntColorsSpec = "SPECIAL"
            Else
                'Double
                sIntColorsSpec = "DOUBLE"
            End If

            '-------------------------- variables if sash material = FIBERGLASS --------------------------
            If sSashMaterial = "Fiberglass" Then
                ' SDLT hinging takes precedence over panel count. Panel counts other than 1 or 2
                ' leave sDenti empty.
                If sHinging = "SDLT" Then
                    sDenti = "SDLT"
                ElseIf dPanelWide = "1" Then
                    sDenti = "SDOOR"
                ElseIf dPanelWide = "2" Then
                    sDenti = "DDOOR"
                End If
            End If

            '------------------------------------------------------------------------------------------------------------
            '* Declare and initialize variables
            '------------------------------------------------------------------------------------------------------------
            dSqftInterior = 0
            dTotalPerimDBLH = 0
            dTotalPerimIS = 0
            dSqftExterior = 0
            dSLGWidth = 0
            dSLGHeight = 0
            dSLGHeight2 = 0
            dGlGarWidth = 0
            dGlGarHeight = 0
            dPWidth = 0
            dPHeight = 0
            dFramePerim = 0
            dPanelPerim = 0
            dFixedPanelWidth = 0
            dFramePerimA = 0
            dFramePerimB = 0
            dTotalPerimSlide = 0
            sDoorCode = ""
            dRHeight = 0

            '------------------------------------------------------------------------------------------------------------
            '* Calculate the sash and frame pieces
            '------------------------------------------------------------------------------------------------------------
            dWidth = oWindow.Width
            dHeight = oWindow.Height

            ' The next-largest BS and RO sizes and the next sizes are all measured on the section.
            ' The BS pair feeds the casement, frame and panel perimeters and most window
            ' perimeters.
            dSWidth = CSSharedFunctions.CustomValue("GetNextLargestBSWidth", oCommon, oWindow)
            dSHeight = CSSharedFunctions.CustomValue("GetNextLargestBSHeight", oCommon, oWindow)
            dNextROWidth = CSSharedFunctions.CustomValue("GetNextLargestROWidth", oCommon, oWindow)
            dNextROHeight = CSSharedFunctions.CustomValue("GetNextLargestROHeight", oCommon, oWindow)
            dNextWidth = CSSharedFunctions.CustomValue("CalculateNextWidth", oCommon, oWindow)
            dNextHeight = CSSharedFunctions.CustomValue("CalculateNextHeight", oCommon, oWindow)
            ' Rough opening is measured on toppw, so every section of one assembly shares the same
            ' dRHeight.
            dROWidth = CSSharedFunctions.CustomValue("GetRoughOpeningWidth", oCommon, toppw)
            dROHeight = CSSharedFunctions.CustomValue("GetRoughOpeningHeight", oCommon, toppw)
            ' Sash OSM sizes come from toppw and replace the glass-derived panel width and height
            ' for fiberglass doors.
            dNRWidth = CSSharedFunctions.CustomValue("CalculateSashOSMWidth", oCommon, toppw)
            dNRHeight = CSSharedFunctions.CustomValue("CalculateSashOSMHeight", oCommon, toppw)
            ' Used only when building dRHeight for multi-slide units.
            dRModelWidth = CSSharedFunctions.CustomValue("GetSMGOverallUDWidth", oCommon, toppw)

            ' Exterior door rough-opening height is floored at 88 inches before dRHeight is
            ' derived. For example, 82 becomes 88.
            If bIsExteriorDoor And dROHeight < 88 Then
                dROHeight = 88
            End If

            ' The sash kit offsets must be applied before the perimeters below are computed,
            ' because those read the adjusted width, height and BS sizes.
            If bIsSashKit Then
                dWidth = dWidth + CSSharedFunctions.CustomValue("ReturnSashKitBS2SOWidthOffset", oCommon, oWindow)
                dHeight = dHeight + CSSharedFunctions.CustomValue("ReturnSashKitBS2SOHeightOffset", oCommon, oWindow)
                dSWidth = dSWidth + CSSharedFunctions.CustomValue("ReturnSashKitBS2SOWidthOffset", oCommon, oWindow)
                dSHeight = dSHeight + CSSharedFunctions.CustomValue("ReturnSashKitBS2SOHeightOffset", oCommon, oWindow)
            End If

            ' Must stay before the DOR perimeter so the extra 2 inches of width reaches it.
            If bIsDH And dNomSize.StartsWith("26") Then
                dSWidth = dSWidth + 2
            End If

            ' Perimeter in feet with half an inch added to each side. Example: 30 × 48 gives (30.5
            ' + 48.5) × 2 / 12 = 13.1667, which rounds to 13.17.
            dTotalPerimDBLHReg = ((dWidth + 0.5 + (dHeight + 0.5)) * 2) / 12
            dTotalPerimDBLHReg = SharedLibrary.MathHelpers.Round(dTotalPerimDBLHReg, 0.01, RoundDirection.Nearest)

            dTotalPerimDORReg = ((dSWidth + 0.5 + (dSHeight + 0.5)) * 2) / 12
            dTotalPerimDORReg = SharedLibrary.MathHelpers.Round(dTotalPerimDORReg, 0.01, RoundDirection.Nearest)

            '---------- Glazed sash kit
            If bIsSashKit Then
                ' Glazed sash sizes feed two things: the slide perimeter for non-model sash kits,
                ' and the sash-glass sizes used by one kit arm.
                dGSSWidth = CSSharedFunctions.CustomValue("GetNextLargestGSWidth", oCommon, oWindow)
                dGSSHeight = CSSharedFunctions.CustomValue("GetNextLargestTopGSHeight", oCommon, oWindow)
                dGSSHeight2 = CSSharedFunctions.CustomValue("GetNextLargestBottomGSHeight", oCommon, oWindow)
                ' Sash kits are expected to have at least one glass item. dSLGWidth adds the
                ' unit-to-glass width difference onto the glazed sash width.
                dGSSashWidth = oWindow.glass(0).Width
                ' Example: GS width 28, unit width 30 and glass width 26.5 give 28 + 3.5 = 31.5.
                dSLGWidth = dGSSWidth + (dWidth - oWindow.glass(0).Width)
                ' Each sash-glass height adds 3.3125 to its glazed height. Only the sash-kit arm
                ' that tests both the model answer and KP2 Primed reads these values.
                dSLGHeight = dGSSHeight + 3.3125
                dSLGHeight2 = dGSSHeight2 + 3.3125
                ' Example: GS width 28, top 24, bottom 24 gives (34 + 57) × 2 / 12 = 15.17. This
                ' value is left unrounded.
                dTotalPerimSlide = (dGSSWidth + 6 + (dGSSHeight + dGSSHeight2 + 9)) * 2 / 12
            End If

            ' Only the tilt-turn arm uses this perimeter. Example: a double-hung 30 × 48 gives
            ' (30.5 + 48.5625) × 2 / 12 = 13.177, which rounds to 13.18; a non-double-hung unit of
            ' the same size gets 13.17.
            If Not bIsDoubleHung Then
                dTotalPerimDBLH = ((dWidth + 0.5 + (dHeight + 0.5)) * 2) / 12
            Else
                ' Double-hung units use a 0.5625 height allowance instead of 0.5.
                dTotalPerimDBLH = ((dWidth + 0.5 + (dHeight + 0.5625)) * 2) / 12
            End If
            dTotalPerimDBLH = SharedLibrary.MathHelpers.Round(dTotalPerimDBLH, 0.01, RoundDirection.Nearest)

            ' DH and SH bays match no branch and keep 0. French casements use half the width, and
            ' the price is doubled later.
            If Not (bIsDoubleHungBay Or bIsSingleHungBay Or bIsFrenchCasement Or bIsInswingFrenchCasement) Then
                ' Used by the KP2 Primed casement arm and the L-Series French arm. A plain 30 × 48
                ' gives 156 / 12 = 13.0. A non-L-Series French 60 × 48 halves the width and also
                ' gives 13.0. An L-Series French with BS width 62 gives (31 − 4 + 48) × 2 / 12 =
                ' 12.5.
                dTotalPerimIS = (dWidth + dHeight) * 2 / 12
            ElseIf (bIsFrenchCasement Or bIsInswingFrenchCasement) And Not dNomSize.Contains("L-Series") Then
                dTotalPerimIS = (dWidth / 2 + dHeight) * 2 / 12
            ElseIf (bIsFrenchCasement Or bIsInswingFrenchCasement) And dNomSize.Contains("L-Series") Then
                dTotalPerimIS = (dSWidth / 2 - 4 + dHeight) * 2 / 12
            End If
            dTotalPerimIS = SharedLibrary.MathHelpers.Round(dTotalPerimIS, 0.01, RoundDirection.Nearest)

            ' Default casement perimeter from BS sizes, used by the plain casement arm. Example:
            ' 24 × 36 gives (2 + 3) × 2 = 10.0. A French 48 × 36 halves the width and also gives
            ' 10.0.
            dTotalPerimCaseCur = (dSWidth / 12 + dSHeight / 12) * 2
            If bIsCasementWin And dNomSize.Contains("L-Series") Then
                ' L-Series takes 4 inches off the width and rounds each side up to 0.01 ft before
                ' summing. Example: 24.3 × 36 gives (1.70 + 3.00) × 2 = 9.40.
                dTotalPerimCaseCur = (SharedLibrary.MathHelpers.Round((dSWidth - 4) / 12, 0.01, RoundDirection.Up) + SharedLibrary.MathHelpers.Round(dSHeight / 12, 0.01, RoundDirection.Up)) * 2
            ElseIf bIsFrenchCasement Or bIsInswingFrenchCasement Then
                dTotalPerimCaseCur = (dSWidth / 2 / 12 + dSHeight / 12) * 2
            End If
            ' Rounded to the nearest 0.01 after whichever formula applied. The L-Series arm has
            ' already rounded each side up.
            dTotalPerimCaseCur = SharedLibrary.MathHelpers.Round(dTotalPerimCaseCur, 0.01, RoundDirection.Nearest)

            'Bay units by angle of deflection
            If Not (bIsDoubleHungBay Or bIsSingleHungBay) Then
                ' Non-bays round twice the width and twice the height down to 0.01 before
                ' converting to feet. Bays depend on deflection and the insulated platform answer;
                ' any other combination leaves 0.
                dSqftExterior = (SharedLibrary.MathHelpers.Round(dWidth * 2, 0.01, RoundDirection.Down) + SharedLibrary.MathHelpers.Round(dHeight * 2, 0.01, RoundDirection.Down)) / 12
            ElseIf bIsDoubleHungBay Or bIsSingleHungBay Then
                ' Example at 45 degrees without the platform: 36 × 48 gives (3.30 + 4.05) × 2 =
                ' 14.70. At 30 degrees the same unit gives (2.87 + 3.96) × 2 = 13.66. With the
                ' platform at any deflection it gives (2.87 + 3.81) × 2 = 13.36.
                If sDeflection = "45" And sDurabuilt = "No" Then
                    dSqftExterior = (SharedLibrary.MathHelpers.Round((dWidth + 3.5) / 12, 0.01, RoundDirection.Up) + SharedLibrary.MathHelpers.Round((dHeight + 0.5) / 12, 0.01, RoundDirection.Up)) * 2
                ElseIf sDeflection = "30" And sDurabuilt = "No" Then
                    dSqftExterior = (SharedLibrary.MathHelpers.Round((dWidth - 1.5625) / 12, 0.01, RoundDirection.Up) + SharedLibrary.MathHelpers.Round((dHeight - 0.5) / 12, 0.01, RoundDirection.Up)) * 2
                ElseIf sDurabuilt = "Yes" Then
                    dSqftExterior = (SharedLibrary.MathHelpers.Round((dWidth - 1.5625) / 12, 0.01, RoundDirection.Up) + SharedLibrary.MathHelpers.Round((dHeight - 2.3125) / 12, 0.01, RoundDirection.Up)) * 2
                End If
            End If

            ' Exterior, folding, multi-slide and pivot units take the first glass sub-unit's size.
            ' The door block below reads the same list again and also covers sliding doors.
            If bIsExteriorDoor Or bIsFoldWinOrDoor Or bIsMultiSlide Or bIsPivotDoor Then
                oOuterCor = oWindow.SubUnits.GetByType(WeltaRia.SubUnitTypes.GlassSubUnit)
                If oOuterCor.Count > 0 Then
                    dGlGarWidth = oOuterCor(0).Width
                    dGlGarHeight = oOuterCor(0).Height
                End If
            End If

            dMullPerim = 0
            ' Unlike the other perimeters, this one stays in inches. Only the transom block uses
            ' it.
            dMullPerim = oWindow.Width + 0.5 + oWindow.Height + 0.5

            dMullBoxPerim = 0
            ' Mull box perimeter, also in inches, for the group-box charge. Example: 70 × 20 gives
            ' 70.5 + 20.5 = 91.
            dMullBoxPerim = MDLW + 0.5 + MDLH + 0.5

            '------- Door panel pieces
            If bIsExteriorDoor Or bIsFoldWinOrDoor Or bIsMultiSlide Or bIsPivotDoor Or bIsSlidingDoor Then
                ' Sliding doors join here, so they get glass sizes even though the block above
                ' skipped them. With no glass sub-unit, the sizes keep their earlier values, which
                ' are 0 for a sliding door.
                oColl = oWindow.SubUnits.GetByType(WeltaRia.SubUnitTypes.GlassSubUnit)
                If oColl.Count > 0 Then
                    dGlGarHeight = oColl(0).Height
                    dGlGarWidth = oColl(0).Width
                End If
                ' Panel width is the BS width per panel, less the per-panel margin between unit
                ' width and glass. Example: BS 72, width 71.5, 2 panels, glass 30 gives 36 −
                ' (35.75 − 30) = 30.25.
                dPWidth = dSWidth / dPanelWide - (dWidth / dPanelWide - dGlGarWidth)
                ' Panel height is the BS height less the unit-to-glass height margin. Example: BS
                ' 82, height 81.5 and glass 76 give 82 − 5.5 = 76.5.
                dPHeight = dSHeight - (dHeight - dGlGarHeight)
                If sSashMaterial = "Fiberglass" Then
                    ' Fiberglass panels use the sash OSM sizes from toppw instead of the
                    ' glass-derived sizes.
                    dPWidth = dNRWidth
                    dPHeight = dNRHeight
                End If
            End If

            If bIsSlidingDoor Then
                ' Sliding doors count the glass width 8 times and the height 6 times. This
                ' replaces the sash kit value if both flags are set.
                dTotalPerimSlide = (dGlGarWidth * 8 + dGlGarHeight * 6) / 12
            End If

            'if lift and slide then find sidelite width and height
            If bIsASD Then
                ' Lift-and-slide glass comes from FindSubUnits rather than SubUnits. When that
                ' list is not empty, its first item overrides any glass size set above.
                oColl2 = New WeltaRia.WindowList
                For Each oLoopWin2 In CommonConstants.FindSubUnits(oWindow, "Glass")
                    oColl2.Add(oLoopWin2)
                Next
                If oColl2.Count > 0 Then
                    dGlGarWidth = oColl2(0).Width
                    dGlGarHeight = oColl2(0).Height
                    ' Adds 7.25 to each lift-and-slide glass side. Example: 40 × 80 gives (47.25 +
                    ' 87.25) × 2 / 12 = 22.42.
                    dGlGarWidth = dGlGarWidth + 7.25
                    dGlGarHeight = dGlGarHeight + 7.25
                    dTotalPerimSlide = (dGlGarWidth + dGlGarHeight) * 2 / 12
                    dTotalPerimSlide = SharedLibrary.MathHelpers.Round(dTotalPerimSlide, 0.01, RoundDirection.Nearest)
                End If
            End If

            ' dRWidth is one width plus two heights of the unit. dRHeight is the same shape over
            ' the rough opening; for example, 72 × 88 gives (72 + 176) / 12 = 20.67.
            dRWidth = (dHeight * 2 + dWidth) / 12
            dRHeight = (dROWidth + dROHeight * 2) / 12
            If bIsMultiSlide Then
                ' Multi-slide swaps the rough-opening width for the overall width. The doubled
                ' rough-opening height term is unchanged.
                dRHeight = (dRModelWidth + dROHeight * 2) / 12
            End If

            ' Only premium sliding doors skip this first formula. Every other unit rounds its BS
            ' sizes down to even inches.
            If Not (bIsSlidingDoor And bIsPremiumSeries) Then
                ' Rounds BS width and height down to even inches. Example: 71.5 × 81.75 gives (70
                ' + 80 × 2) / 12 = 19.17, which becomes 19.1 after the 0.1 round-down below.
                dFramePerim = (SharedLibrary.MathHelpers.Round(dSWidth, 2.0F, RoundDirection.Down) + SharedLibrary.MathHelpers.Round(dSHeight, 2.0F, RoundDirection.Down) * 2) / 12
            ElseIf Not (dNomSize.StartsWith("3-6") Or dNomSize.StartsWith("10-0")) And Not dNomSize.Contains("6-6") Then
                ' Example: BS 71.5 × 81.75 gives (163.5 + 71.5) / 12 = 19.58, which becomes 19.5
                ' after the 0.1 round-down.
                dFramePerim = (dSHeight * 2 + dSWidth) / 12
            ElseIf dNomSize.StartsWith("3-6") Or dNomSize.StartsWith("10-0") Then
                ' Takes 3 inches per panel off the width. Example: 2 panels with BS 71.5 × 81.75
                ' give (163.5 + 65.5) / 12 = 19.08, which becomes 19.0.
                dFramePerim = (dSHeight * 2 + (dSWidth - dPanelWide * 3)) / 12
            Else
                ' Reached only for a 6-6 size and adds half an inch per panel. The same 2-panel
                ' unit gives 236 / 12 = 19.67, which becomes 19.6.
                dFramePerim = (dSHeight * 2 + (dSWidth + dPanelWide * 0.5)) / 12
            End If

            If bIsSlidingDoor And dPanelWide = 3 Then
                ' Three-panel sliding doors add 2.25 to the glass width. Example: glass 30 gives
                ' 32.25, or 29.25 for a 10-0 size and 31.75 for 6-6(Remod). The value feeds only
                ' dFramePerimA.
                dFixedPanelWidth = dGlGarWidth + 2.25
                If bIsSlidingDoor And dPanelWide = 3 And dNomSize.Contains("10-0") Then
                    dFixedPanelWidth = dFixedPanelWidth - 3
                ElseIf bIsSlidingDoor And dPanelWide = 3 And dNomSize.Contains("6-6(Remod)") Then
                    dFixedPanelWidth = dFixedPanelWidth - 0.5
                End If
            End If

            ' The Remod branch omits bIsPivotDoor, so pivot doors with a Remod nominal size keep a
            ' panel perimeter of 0.
            If (bIsSlidingDoor Or bIsExteriorDoor Or bIsFoldWinOrDoor Or bIsMultiSlide Or bIsPivotDoor) And Not dNomSize.Contains("Remod") Then
                ' Example: a panel of 30.25 × 76.5 gives 213.5 / 12 = 17.79, which becomes 17.7
                ' after the 0.1 round-down.
                dPanelPerim = (dPWidth + dPHeight) * 2 / 12
            ElseIf (bIsSlidingDoor Or bIsExteriorDoor Or bIsFoldWinOrDoor) And dNomSize.Contains("Remod") Then
                dPanelPerim = (dPWidth + dPHeight) * 2 / 12
            End If

            ' For four panels, A and B use the same half-frame figure: half the width less 1.6875,
            ' plus both heights.
            If bIsSlidingDoor And dPanelWide = 4 Then
                ' Example: BS 143.5 × 81.75 gives (70.91 + 163.5) / 12 = 19.53, used for A and
                ' again for B.
                dFramePerimA = ((dSWidth - 1.6875) / 2 + dSHeight * 2) / 12
            ElseIf bIsSlidingDoor And dPanelWide = 3 Then
                ' Example: BS 107.5 × 81.75 with a fixed panel of 32.25 gives (75.25 + 163.5) / 12
                ' = 19.90. A 10-0 size takes 9 more inches off the width, and a Remod size adds 2
                ' to each height.
                dFramePerimA = (dSWidth - dFixedPanelWidth + dSHeight * 2) / 12
                If bIsSlidingDoor And dPanelWide = 3 And dNomSize.Contains("10-0") Then
                    dFramePerimA = (dSWidth - 9 - dFixedPanelWidth + dSHeight * 2) / 12
                ElseIf bIsSlidingDoor And dPanelWide = 3 And dNomSize.Contains("Remod") Then
                    dFramePerimA = (dSWidth - dFixedPanelWidth + (dSHeight + 2) * 2) / 12
                End If
            End If

            If bIsSlidingDoor And dPanelWide = 3 And Not dNomSize.Contains("Remod") Then
                ' Example: panel width 30.25 and BS height 81.75 give (32.5 + 163.5) / 12 = 16.33.
                ' A Remod size adds 2 to each height, giving 200 / 12 = 16.67.
                dFramePerimB = (dPWidth + 2.25 + dSHeight * 2) / 12
            ElseIf bIsSlidingDoor And dPanelWide = 3 And dNomSize.Contains("Remod") Then
                dFramePerimB = (dPWidth + 2.25 + (dSHeight + 2) * 2) / 12
            ElseIf bIsSlidingDoor And dPanelWide = 4 Then
                dFramePerimB = ((dSWidth - 1.6875) / 2 + dSHeight * 2) / 12
            End If

            ' Frame and panel perimeters round down to 0.1 ft, while the split frame pieces round
            ' to the nearest 0.01.
            dFramePerim = SharedLibrary.MathHelpers.Round(dFramePerim, 0.1, RoundDirection.Down)
            dPanelPerim = SharedLibrary.MathHelpers.Round(dPanelPerim, 0.1, RoundDirection.Down)
            dFramePerimA = SharedLibrary.MathHelpers.Round(dFramePerimA, 0.01, RoundDirection.Nearest)
            dFramePerimB = SharedLibrary.MathHelpers.Round(dFramePerimB, 0.01, RoundDirection.Nearest)
            ' dRHeight is rounded here, after the multi-slide swap, so 20.666 becomes 20.67 before
            ' any frame rate multiplies it.
            dRHeight = SharedLibrary.MathHelpers.Round(dRHeight, 0.01, RoundDirection.Nearest)

            '------------------------------------------------------------------------------------------------------------
            '* Frame and sash finishes
            '------------------------------------------------------------------------------------------------------------
            If sFrameFinish = "" Then
                sFrameFinish = sIntFin
            End If
            If sSashFinish = "" Then
                sSashFinish = sIntFin
            End If
            ' Sash kits price the frame as Unfinished. Frame and sash then differ, and the window
            ' block takes its split-finish path, unless the sash is also Unfinished or the
            ' direct-set rule below copies this value onto the sash.
            If bIsSashKit Then
                sFrameFinish = "Unfinished"
            End If
            ' Direct-set units have no separate sash finish. Copying the frame finish makes the
            ' two match.
            If bIsDirectSet Or bIsVL Or bIsVLCAW Then
                sSashFinish = sFrameFinish
            End If
            ' sFinLookup stays "" when the finishes differ, unless one of the door rules below
            ' sets it.
            If sFrameFinish = sSashFinish Then
                sFinLookup = sFrameFinish
            End If
            ' Non-fiberglass doors, except lift-and-slide, use the overall interior finish as the
            ' lookup key even when frame and sash differ. Fiberglass always uses the sash finish.
            If Not (sSashMaterial = "Fiberglass") And bIsDoor And Not bIsASD Then
                sFinLookup = sIntFin
            ElseIf sSashMaterial = "Fiberglass" Then
                sFinLookup = sSashFinish
            End If

            ' All three minimums use the same lookup keys; each is compared against a different
            ' rate branch below.
            dMinPrice = oWindow.LookupPricingAttr(sFinLookup, "35", "-", "-", iAbsPriceBkID)
            dMinPrice2 = oWindow.LookupPricingAttr(sFinLookup, "35", "-", "-", iAbsPriceBkID)
            dMinPrice3 = oWindow.LookupPricingAttr(sFinLookup, "35", "-", "-", iAbsPriceBkID)

            ' And binds tighter than Or, so "Primed Latex" alone marks the frame primed whatever
            ' the series or exterior finish. The series and exterior tests only qualify the KP2
            ' Primed case. The three checks below group the same way.
            If sFrameFinish = "Primed Latex" Or (sFrameFinish = "KP2 Primed" Or sIntFin = "KP2 Primed") And oWindow.SeriesName = "Heritage Series" And (sExtFrameFin = "KP2 Primed" Or sExtFrameFin = "K-Kron2" Or sExtFinType = "KP2 Primed" Or sExtFinType = "K-Kron2") Then
                sFramePrimed = "Yes"
            End If
            If sSashFinish = "Primed Latex" Or sSashFinish = "KP2 Primed" And (oWindow.SeriesName = "Heritage Series" Or oWindow.SeriesName = "Ultra Series") And (sExtSashFin = "KP2 Primed" Or sExtSashFin = "K-Kron2" Or sExtFinType = "KP2 Primed" Or sExtFinType = "K-Kron2") And (bIsReg Or bIsFoldingWindow And sStile = "Full Lite") Then
                sSashPrimed = "Yes"
            End If
            ' VB's Or and And do not short-circuit, so oGrilleApp.DisplayName is evaluated on
            ' every call that reaches this test, whatever the sash finish.
            If sSashFinish = "Primed Latex" Or sSashFinish = "KP2 Primed" And sSashMaterial = "Clad" And oGrilleApp.DisplayName = "True Divided Lites" And bIsReg Then
                sSashPrimed = "Yes"
            End If
            If sFrameFinish = "Primed Latex" Or sFrameFinish = "KP2 Primed" And sSashMaterial = "Wood" And (sExtFrameFin = "KP2 Primed" Or sExtFrameFin = "K-Kron2" Or sExtFinType = "KP2 Primed" Or sExtFinType = "K-Kron2") And sWinHardwareModel = "Heritage" Then
                sFramePrimed = "Yes"
            End If
            ' A primed flag replaces the finish code with "Primed Latex". The premium block
            ' repeats this after copying the finishes.
            If sFramePrimed = "Yes" Then
                sFrameFinCode = "Primed Latex"
            End If
            If sSashPrimed = "Yes" Then
                sSashFinCode = "Primed Latex"
            End If

            If bIsExteriorDoor Or bIsFoldWinOrDoor Or bIsMultiSlide Then
                sDoorCode = CommonConstants.PK_LookupAttribute(oWindow, "193", dNomSize, "-", "-")
            End If

            ' The white keys default to "-". They become "white" only in the colored-prefinish
            ' block below, and most rate queries pass them as lookup keys.
            sIntWhite = "-"
            sFrameWhite = "-"
            sSashWhite = "-"
            sColorWT = ""

            ' The "white" key is set only for the two listed white colours. Both parts white makes
            ' the whole interior white, and interior white forces both parts white.
            If sIntFin = "Colored Prefinish" Or sFrameFinish = "Colored Prefinish" Or sSashFinish = "Colored Prefinish" Then
                If Not (sFrameColor = "") And sFrameFinish = "Colored Prefinish" Then
                    sColorWT = sFrameColor
                    ' Only these two colour names mark a part white. Any other colour leaves that
                    ' part's key at "-".
                    If sColorWT = "Bright White" Or sColorWT = "Ultra Pure White" Then
                        sFrameWhite = "white"
                    End If
                End If
                If Not (sSashColor = "") And sSashFinish = "Colored Prefinish" Then
                    sColorWT = sSashColor
                    If sColorWT = "Bright White" Or sColorWT = "Ultra Pure White" Then
                        sSashWhite = "white"
                    End If
                End If
                ' sColorWT is only a scratch value here. The white keys are what later lookups
                ' read.
                If sColor <> "" Then
                    sColorWT = sColor
                    If sColorWT = "Bright White" Or sColorWT = "Ultra Pure White" Then
                        sIntWhite = "white"
                    End If
                End If
                ' Reads as ((VL Or direct set) And radius head) Or VLCAW.
                If (bIsVL Or bIsDirectSet) And bIsRadiusHead Or bIsVLCAW Then
                    ' This can set the interior white key from the frame colour even when the
                    ' overall colour answer is not white.
                    sColorWT = sFrameColor
                    If sColorWT = "Bright White" Or sColorWT = "Ultra Pure White" Then
                        sIntWhite = "white"
                    End If
                End If
                If sFrameWhite = "white" And sSashWhite = "white" Then
                    sIntWhite = "white"
                End If
                If sIntWhite = "white" Then
                    sFrameWhite = "white"
                    sSashWhite = "white"
                End If
            End If

            '********************************************************
            ' Determine prices for the various parts
            '********************************************************
            If bIsPremiumSeries And (Not (sFrameFinish = "Unfinished") Or Not (sSashFinish = "Unfinished")) Then
                ' Premium units start their finish codes from the finishes just resolved. The
                ' primed override is reapplied because this assignment overwrites the earlier one.
                sFrameFinCode = sFrameFinish
                sSashFinCode = sSashFinish
                If sFramePrimed = "Yes" Then
                    sFrameFinCode = "Primed Latex"
                End If
                If sSashPrimed = "Yes" Then
                    sSashFinCode = "Primed Latex"
                End If

                ' Reads as (Oversized And one of DH, DSH transom or casement) Or (inswing casement
                ' And not W-Series). Inswing casements are therefore flagged whatever their size.
                ' The flag reaches the rate lookup as the text "True" or "False".
                If dNomSize = "Oversized" And (bIsDoubleHung Or bIsDSHTransom Or bIsCasement) Or bIsInswingCasement And Not dNomSize.Contains("W-Series") Then
                    bIsOversized = True
                End If

                ' Windows go to the perimeter-rate path. Doors and lift-and-slide units whose sash
                ' is neither fiberglass nor steel take the ElseIf branch below.
                If bIsWindow Then
                    ' Hung, slider, pocket, DSH and bay families build dSqftInterior from BS
                    ' sizes. Casements, door transoms, tilt-turn and direct-set units use the
                    ' ElseIf group further down.
                    If bIsDH Or bIsSashKit Or bIsPocket Or bIsSingleHung Or bIsDSHStudio Or bIsDoubleSlider Or bIsTripleSlider Or bIsDSHTransom Or bIsDoubleHungBay Or bIsSingleHungBay Or bIsSS Or bIs2SD Or bIs3SD Or bIs4SD Then
                        ' Sash kits skip the perimeter arms here and take one of the three kit
                        ' arms after the ElseIf.
                        If Not bIsSashKit Then
                            If (bIsDH Or bIsPocket Or bIsSingleHung Or bIsBay Or bIsDSHTransom) And bIsRectangle And Not bIsRadiusHead And Not (dNomSize = "Oversized") And Not (sIntFin = "KP2 Primed") And Not (bIsMagnum Or sWinHardwareModel = "Old World Classic" Or bIsMajesta) Then
                                ' Example: BS 30 × 48 gives (2.55 + 4.05) × 2 = 13.20, which stays
                                ' 13.2 after the 0.1 round-down.
                                dSqftInterior = SharedLibrary.MathHelpers.Round((dSWidth + 0.5) / 12, 0.01, RoundDirection.Up) * 2 + SharedLibrary.MathHelpers.Round((dSHeight + 0.5625) / 12, 0.01, RoundDirection.Up) * 2
                            ElseIf (bIsDH Or bIsPocket Or bIsSingleHung Or bIsDSHTransom) And bIsRectangle And Not bIsRadiusHead And Not (dNomSize = "Oversized") And (bIsMagnum Or sWinHardwareModel = "Old World Classic" Or bIsMajesta) Then
                                ' Rounds to whole inches down. Example: BS 30.25 × 48.1 gives (30
                                ' + 48) × 2 / 12 = 13.0.
                                dSqftInterior = (SharedLibrary.MathHelpers.Round(dSWidth + 0.5, 1.0, RoundDirection.Down) + SharedLibrary.MathHelpers.Round(dSHeight + 0.4375, 1.0, RoundDirection.Down)) * 2 / 12
                            ElseIf (bIsDoubleSlider Or bIsSS Or bIs2SD) And bIsRectangle And Not bIsRadiusHead And Not (dNomSize = "Oversized") And Not (sIntFin = "KP2 Primed") Then
                                ' Example: BS 60 × 36 gives 60.5 + 36.5625 = 97.06, which rounds
                                ' down to 97. Then 194 / 12 = 16.17, which becomes 16.1.
                                dSqftInterior = SharedLibrary.MathHelpers.Round(dSWidth + 0.5 + (dSHeight + 0.5625), 1.0, RoundDirection.Down) * 2 / 12
                            ElseIf bIsDH Or bIsPocket Or bIsSingleHung Or bIsDoubleSlider Or bIsSS Or bIs2SD Or bIsDSHTransom And Not (sIntFin = "Colored Prefinish") Or bIsDoubleHungBay Or bIsSingleHungBay And Not (bIsMagnum Or sWinHardwareModel = "Old World Classic" Or bIsMajesta) Then
                                ' And binds tighter than Or, so only the DSH-transom term carries
                                ' the colored-prefinish test and only the SH-bay term carries the
                                ' model-group test. Any DH, pocket, SH, slider or DH-bay unit that
                                ' gets this far stops at this arm. The next two arms can therefore
                                ' be reached only by DSH transoms.
                                dSqftInterior = (dSWidth + dSHeight) * 2 / 12
                            ElseIf bIsDH Or bIsPocket Or bIsSingleHung Or bIsDoubleSlider Or bIsSS Or bIs2SD Or bIsDSHTransom And sIntFin = "Colored Prefinish" And Not (bIsMagnum Or sWinHardwareModel = "Old World Classic" Or bIsMajesta) Then
                                dSqftInterior = SharedLibrary.MathHelpers.Round((dSWidth + 0.5) / 12, 0.01, RoundDirection.Up) * 2 + SharedLibrary.MathHelpers.Round((dSHeight + 0.5625) / 12, 0.01, RoundDirection.Up) * 2
                            ElseIf bIsDH Or bIsPocket Or bIsSingleHung Or bIsDoubleSlider Or bIsSS Or bIs2SD Or bIsDSHTransom And (bIsMagnum Or sWinHardwareModel = "Old World Classic" Or bIsMajesta) Then
                                ' Uses unit sizes, not BS sizes. Example: 30.25 × 48.4 gives (30 +
                                ' 48) × 2 / 12 = 13.0.
                                dSqftInterior = (SharedLibrary.MathHelpers.Round(dWidth + 0.5, 1.0, RoundDirection.Down) + SharedLibrary.MathHelpers.Round(dHeight, 1.0F, RoundDirection.Down)) * 2 / 12
                            ElseIf bIsDSHStudio And bIsRectangle And Not bIsRadiusHead And Not (dNomSize = "Oversized") And Not (sIntFin = "KP2 Primed") Then
                                ' Example: BS 30 × 48 gives (30.5 + 48.5625) × 2 / 12 = 13.18, cut
                                ' to 13.1. A studio the same size as a DH is priced on the next
                                ' sizes instead.
                                dSqftInterior = (dSWidth + 0.5 + (dSHeight + 0.5625)) * 2 / 12
                                If bIsDSHStudio And bIsDHStudioSameSizeAsDH Then
                                    dSqftInterior = SharedLibrary.MathHelpers.Round((dNextWidth + 0.5) / 12, 0.01, RoundDirection.Up) * 2 + SharedLibrary.MathHelpers.Round((dNextHeight + 0.5625) / 12, 0.01, RoundDirection.Up) * 2
                                End If
                            ElseIf bIsDSHStudio Then
                                ' Studios that fail the rectangle, radius, oversized or KP2 Primed
                                ' tests above use the raw unit sizes with no allowance.
                                dSqftInterior = (dWidth + dHeight) * 2 / 12
                            ElseIf (bIsTripleSlider Or bIs3SD) And bIsRectangle And Not bIsRadiusHead And Not (dNomSize = "Oversized") And Not (sIntFin = "KP2 Primed") Then
                                dSqftInterior = SharedLibrary.MathHelpers.Round(dSWidth + 0.5 + (dSHeight + 0.5625), 1.0, RoundDirection.Down) * 2 / 12
                            ElseIf bIsTripleSlider Or bIs3SD Then
                                ' Example: BS 72 × 36 gives 216 / 12 = 18.0.
                                dSqftInterior = (dSWidth + dSHeight) * 2 / 12
                            ElseIf bIs4SD Then
                                ' Quad sliders always use the raw BS perimeter. Example: 120 × 60
                                ' gives 30.0.
                                dSqftInterior = (dSWidth + dSHeight) * 2 / 12
                            End If
                            ' Rounds down to 0.1 ft. Example: 13.177 becomes 13.1.
                            dSqftInterior = SharedLibrary.MathHelpers.Round(dSqftInterior, 0.1, RoundDirection.Down)
                        ElseIf bIsSashKit And Not (sWinHardwareModel = "Magnum") Then
                            ' Non-Magnum sash kits reuse the glazed-sash perimeter computed
                            ' earlier; it stays 0 if the kit had no glazed sizes.
                            dSqftInterior = dTotalPerimSlide
                        ElseIf bIsSashKit And sWinHardwareModel = "Magnum" And Not (sIntFin = "KP2 Primed") Then
                            ' Example: 30 × 48 gives (30 + 48) × 2 / 12 = 13.0, then rounded down
                            ' to 0.01.
                            dSqftInterior = (SharedLibrary.MathHelpers.Round(dWidth + 0.5, 1.0, RoundDirection.Down) + SharedLibrary.MathHelpers.Round(dHeight + 0.5625, 1.0, RoundDirection.Down)) * 2 / 12
                            dSqftInterior = SharedLibrary.MathHelpers.Round(dSqftInterior, 0.01, RoundDirection.Down)
                        ElseIf bIsSashKit And sWinHardwareModel = "Magnum" And sIntFin = "KP2 Primed" Then
                            ' Adds the top and bottom sash perimeters, each built from glass sizes
                            ' plus 3.3125 of height.
                            dSqftInterior = ((dSLGWidth + dSLGHeight) * 2 + (dSLGWidth + dSLGHeight2) * 2) / 12
                            ' Example: sash glass 30 wide and 27.3125 high for both sashes gives
                            ' (57.3125 × 2 × 2) / 12 = 19.10 after this round-down.
                            dSqftInterior = SharedLibrary.MathHelpers.Round(dSqftInterior, 0.01, RoundDirection.Down)
                        End If
                    ElseIf bIsCasement Or bIsSwingingDoorTransom Or bIsSlidingDoorTransom Or bIsTiltTurn Or bIsVL Or bIsVLCAW Then
                        ' Branch order matters: tilt-turn first, then KP2 Primed, before the size
                        ' and L-Series tests.
                        If bIsTiltTurn Then
                            ' Tilt-turn uses the double-hung-style perimeter, which is already
                            ' rounded to 0.01.
                            dSqftInterior = dTotalPerimDBLH
                        ElseIf sIntFin = "KP2 Primed" Then
                            dSqftInterior = dTotalPerimIS
                        ElseIf Not (bIsSwingingDoorTransom Or bIsSlidingDoorTransom) And Not dNomSize.Contains("L-Series") And Not bIsDirectSet And Not ((bIsCasementWin Or bIsCasementTransomPicture) And bIsRadiusHead) Then
                            ' Plain casement path: not a door transom, not L-Series, not direct
                            ' set, and not a radius-head casement or casement transom picture.
                            dSqftInterior = dTotalPerimCaseCur
                        ElseIf Not dNomSize.Contains("L-Series") Then
                            ' Door transoms, direct-set units and radius-head casements outside
                            ' L-Series use the rounded exterior perimeter.
                            dSqftInterior = dSqftExterior
                        ElseIf dNomSize.Contains("L-Series") And Not bIsFrenchCasement Then
                            ' Example: BS 28 × 36 gives (24 + 36) × 2 / 12 = 10.0.
                            dSqftInterior = (dSWidth - 4 + dSHeight) * 2 / 12
                        ElseIf dNomSize.Contains("L-Series") And bIsFrenchCasement Then
                            dSqftInterior = dTotalPerimIS
                        End If
                        ' Multi-sash transoms override the value above with one perimeter per
                        ' sash. Example: 72 × 18 with 2 sash gives (36 + 18) × 2 / 12 × 2 = 18.
                        If bIsSwingingDoorTransom Or bIsSlidingDoorTransom Then
                            If sSashInFrame = "2 Sash in 1 Frame" Then
                                dSqftInterior = (dWidth / 2 + dHeight) * 2 / 12 * 2
                            ElseIf sSashInFrame = "3 Sash in 1 Frame" Then
                                ' Example: 72 × 18 with 3 sash gives (24 + 18) × 2 / 12 × 3 =
                                ' 21.0.
                                dSqftInterior = (dWidth / 3 + dHeight) * 2 / 12 * 3
                            ElseIf sSashInFrame = "4 Sash in 1 Frame" Then
                                dSqftInterior = (dWidth / 4 + dHeight) * 2 / 12 * 4
                            End If
                        End If
                    End If
                    ' A second 0.1 round-down. Casement values at 0.01, such as 13.66 or 13.18,
                    ' become 13.6 or 13.1. Values already at 0.1 are unchanged.
                    dSqftInterior = SharedLibrary.MathHelpers.Round(dSqftInterior, 0.1, RoundDirection.Down)

                    ' sIntFin is overwritten with the shared finish, and later tests in this block
                    ' see that value.
                    If sFrameFinish = sSashFinish Then
                        sIntFin = sFrameFinish
                        ' Plain rectangles use key "23" with the oversized flag text and the
                        ' interior white key. Excluded are direct-set, VL, door-transom,
                        ' model-group, tilt-turn and sash-kit units.
                        If bIsRectangle And Not bIsDirectSet And Not bIsVL And Not (bIsSwingingDoorTransom Or bIsSlidingDoorTransom Or bIsMagnum Or sWinHardwareModel = "Old World Classic" Or bIsMajesta Or bIsTiltTurn) And Not bIsSashKit Then
                            ' Example: 13.2 ft at a rate of 4.00 gives 52.80. The rounding below
                            ' cuts it to 52 unless the minimum raised it.
                            Dim dRate As Single = oWindow.LookupPricingAttr(sIntFin, "23", CStr(bIsOversized), sIntWhite, iAbsPriceBkID)
                            Dim dTotal As Single = dSqftInterior * dRate
                            dIntFinPrice = dTotal
                            ' The minimum applies only to the four listed finishes and to DH, DSH
                            ' transom or casement units.
                            If dIntFinPrice < dMinPrice And (sIntFin = "Double Coat Clear" Or sIntFin = "Stain with Double Coat Sealer" Or sIntFin = "Primed Latex" Or sIntFin = "Colored Prefinish") And (bIsDSHTransom Or bIsDoubleHung Or bIsCasement) Then
                                dIntFinPrice = dMinPrice
                            End If
                        ElseIf bIsRectangle And bIsSashKit Then
                            ' Rectangular sash kits reach this arm only when frame and sash
                            ' finishes match. The rate uses key "24" with the interior white key,
                            ' and no minimum applies.
                            Dim dRate As Single = oWindow.LookupPricingAttr(sFinLookup, "24", sIntWhite, "-", iAbsPriceBkID)
                            Dim dTotal As Single = dSqftInterior * dRate
                            dIntFinPrice = dTotal
                        ElseIf bIsStandardRoundTop And (sIntFin = "Stain with Double Coat Sealer" Or sIntFin = "Colored Prefinish") Then
                            ' Round tops look up this rate with a fixed finish key rather than
                            ' sIntFin, then round down to whole units before the minimum is
                            ' applied.
                            Dim dRate As Single = oWindow.LookupPricingAttr("K-Kron2", "462", sIntWhite, "-", iAbsPriceBkID)
                            ' Example: 13.2 at a rate of 4.10 gives 54.12, cut to 54, then raised
                            ' to dMinPrice2 if that is higher.
                            dIntFinPrice = dSqftInterior * dRate
                            dIntFinPrice = SharedLibrary.MathHelpers.Round(dIntFinPrice, 1.0F, RoundDirection.Down)
                            If dIntFinPrice < dMinPrice2 Then
                                dIntFinPrice = dMinPrice2
                            End If
                        ElseIf Not bIsGeometric And Not bIsRectangle And (Not (bIsStandardRoundTop And Not bIsSpecialRadius And sIntFin = "Primed Latex") Or bIsStandardRoundTop And oWindow.Shape = WeltaRia.WindowTypes.Circle) And Not ((bIsDH Or bIsPocket Or bIsSingleHung) And sIntFin = "Colored Prefinish") Then
                            ' Non-rectangular, non-geometric units use key "26" with the lookup
                            ' finish rather than sIntFin. Primed round tops are excluded unless
                            ' they are circles, and so are colored-prefinish hung units.
                            Dim dRate As Single = oWindow.LookupPricingAttr(sFinLookup, "26", sIntWhite, "-", iAbsPriceBkID)
                            Dim dTotal As Single = dSqftInterior * dRate
                            dIntFinPrice = dTotal
                            If dIntFinPrice < dMinPrice2 And (sIntFin = "Double Coat Clear" Or sIntFin = "Stain with Double Coat Sealer" Or sIntFin = "Primed Latex") Then
                                dIntFinPrice = dMinPrice2
                            End If
                        ElseIf Not bIsGeometric And Not bIsRectangle And (Not (bIsStandardRoundTop And sIntFin = "Primed Latex") Or bIsStandardRoundTop And oWindow.Shape = WeltaRia.WindowTypes.Circle) And ((bIsDH Or bIsPocket Or bIsSingleHung) And sIntFin = "Colored Prefinish") Then
                            ' Colored-prefinish hung units of other shapes use the rectangle table
                            ' with the oversized flag. The result is rounded down to whole units,
                            ' with no minimum.
                            Dim dRate As Single = oWindow.LookupPricingAttr(sIntFin, "23", CStr(bIsOversized), sIntWhite, iAbsPriceBkID)
                            Dim dTotal As Single = SharedLibrary.MathHelpers.Round(dSqftInterior * dRate, 1.0F, RoundDirection.Down)
                            dIntFinPrice = dTotal
                        ElseIf bIsStandardRoundTop And sIntFin = "Primed Latex" Then
                            ' Primed round tops get a flat price by nominal size instead of a
                            ' perimeter rate.
                            dIntFinPrice = oWindow.LookupPricingAttr(dNomSize, "29", "-", "-", iAbsPriceBkID)
                        ElseIf (bIsSwingingDoorTransom Or bIsSlidingDoorTransom) And Not (dNomSize = "Oversized") And (sFinLookup = "Double Coat Clear" Or sFinLookup = "Stain with Double Coat Sealer" Or sFinLookup = "Colored Prefinish") And Not (sSashInFrame = "2 Sash in 1 Frame") Then
                            ' Door transoms get a flat price by nominal size, from a separate
                            ' table for two sash in one frame.
                            dIntFinPrice = DataAccess.LookupPricingAttr("Exterior KKron - Std Door Transom 2017", "0", dNomSize, "", iAbsPriceBkID)
                        ElseIf (bIsSwingingDoorTransom Or bIsSlidingDoorTransom) And Not (dNomSize = "Oversized") And (sFinLookup = "Double Coat Clear" Or sFinLookup = "Stain with Double Coat Sealer" Or sFinLookup = "Colored Prefinish") And sSashInFrame = "2 Sash in 1 Frame" Then
                            ' Same flat price as the arm above, from the two-sash table. For
                            ' either table, sFinLookup must be one of the three listed finishes.
                            dIntFinPrice = DataAccess.LookupPricingAttr("Exterior KKron - Std Door Transom 2Sash1Frame 2017", "0", dNomSize, "", iAbsPriceBkID)
                        ElseIf bIsGeometric Or (bIsSwingingDoorTransom Or bIsSlidingDoorTransom) Or bIsRectangle And (bIsDirectSet Or bIsVL) Then
                            ' Geometric shapes, door transoms outside the flat tables, and
                            ' rectangular direct-set or VL units use key "26". The second key is
                            ' the frame white key rather than the interior one.
                            Dim dRate As Single = oWindow.LookupPricingAttr(sFinLookup, "26", sFrameWhite, "-", iAbsPriceBkID)
                            Dim dTotal As Single = dSqftInterior * dRate
                            dIntFinPrice = dTotal
                            If dIntFinPrice < dMinPrice3 And (sIntFin = "Double Coat Clear" Or sIntFin = "Stain with Double Coat Sealer" Or sIntFin = "Primed Latex") Then
                                dIntFinPrice = dMinPrice3
                            End If
                        ElseIf bIsMagnum Or sWinHardwareModel = "Old World Classic" Or bIsMajesta Or bIsTiltTurn Then
                            ' Model-group and tilt-turn units use key "26" and round the product
                            ' down to whole units, with no minimum.
                            Dim dRate As Single = oWindow.LookupPricingAttr(sFinLookup, "26", sIntWhite, "-", iAbsPriceBkID)
                            Dim dTotal As Single = SharedLibrary.MathHelpers.Round(dSqftInterior * dRate, 1.0F, RoundDirection.Down)
                            dIntFinPrice = dTotal
                        End If

                        ' Whichever condition holds, the total is rounded down to a whole unit, so
                        ' every arm above leaves this block as a whole number. Example: 52.80
                        ' becomes 52.
                        If (sIntFin = "Stain with Double Coat Sealer" Or sIntFin = "Double Coat Clear" Or sIntFin = "Primed Latex" Or sIntFin = "Colored Prefinish") And Not (bIsCasement And dNomSize = "Oversized") And bIsRectangle And Not (bIsExteriorDoor Or bIsSlidingDoor Or bIsFoldWinOrDoor Or bIsMultiSlide Or bIsPivotDoor) Or (bIsDoubleHung Or bIsSashKit) And sIntFin = "KP2 Primed" Then
                            dIntFinPrice = SharedLibrary.MathHelpers.Round(dIntFinPrice, 1.0F, RoundDirection.Down)
                        ElseIf Not (bIsMagnum Or sWinHardwareModel = "Old World Classic" Or bIsMajesta) Then
                            dIntFinPrice = SharedLibrary.MathHelpers.Round(dIntFinPrice, 1.0F, RoundDirection.Down)
                        ElseIf bIsMagnum Or sWinHardwareModel = "Old World Classic" Or bIsMajesta Then
                            dIntFinPrice = SharedLibrary.MathHelpers.Round(dIntFinPrice, 1.0F, RoundDirection.Down)
                        End If

                        ' Halving happens after rounding, so 57 becomes 28.50.
                        If sIntFin = "Double Coat Clear" Then
                            dIntFinPrice = dIntFinPrice / 2
                        End If
                    ElseIf sFrameFinish <> sSashFinish Then
                        ' Split finishes price frame and sash separately on the same
                        ' dSqftInterior: the frame under key "506" and the sash under "507". Each
                        ' part has its own white key and is rounded down to whole units.
                        Dim dFrameRate As Single = oWindow.LookupPricingAttr(sFrameFinish, "506", sFrameWhite, "-", iAbsPriceBkID)
                        dIntFinPrice = SharedLibrary.MathHelpers.Round(dSqftInterior * dFrameRate, 1.0F, RoundDirection.Down)
                        If sFrameFinish = "Double Coat Clear" Then
                            dIntFinPrice = dIntFinPrice / 2
                        End If
                        If sFrameFinish = "Stain with Double Coat Sealer" Then
                            Dim dStainFactor As Single = oWindow.LookupPricingAttr(sIntColorsSpec, "37", "-", "-", iAbsPriceBkID)
                            ' Example: frame 13.2 ft × 4.10 = 54.12, rounded down to 54; a stain
                            ' factor of 1.25 gives 67.50.
                            dIntFinPrice = SharedLibrary.MathHelpers.Round(dIntFinPrice * dStainFactor, 0.05, RoundDirection.Down)
                        End If
                        ' French casements double each part here. The later French doubling
                        ' applies only when finishes match, so split parts are not doubled twice.
                        If bIsFrenchCasement Or bIsInswingFrenchCasement Then
                            dIntFinPrice = dIntFinPrice * 2
                        End If

                        ' Example: 13.2 ft at a sash rate of 3.00 gives 39.6, cut to 39. A clear
                        ' sash then halves to 19.5.
                        Dim dSashRate As Single = oWindow.LookupPricingAttr(sSashFinish, "507", sSashWhite, "-", iAbsPriceBkID)
                        dIntFinPrice2 = SharedLibrary.MathHelpers.Round(dSqftInterior * dSashRate, 1.0F, RoundDirection.Down)
                        If sSashFinish = "Double Coat Clear" Then
                            dIntFinPrice2 = dIntFinPrice2 / 2
                        End If
                        If sSashFinish = "Stain with Double Coat Sealer" Then
                            Dim dStainFactor2 As Single = oWindow.LookupPricingAttr(sIntColorsSpec, "37", "-", "-", iAbsPriceBkID)
                            dIntFinPrice2 = SharedLibrary.MathHelpers.Round(dIntFinPrice2 * dStainFactor2, 0.05, RoundDirection.Down)
                        End If
                        If bIsFrenchCasement Or bIsInswingFrenchCasement Then
                            dIntFinPrice2 = dIntFinPrice2 * 2
                        End If
                        ' The sash part is folded into dIntFinPrice here, yet dIntFinPrice2 keeps
                        ' its value. The stain step below may still rescale it, but for windows it
                        ' is not added again at the end.
                        dIntFinPrice = dIntFinPrice + dIntFinPrice2
                    End If
                ElseIf (bIsDoor Or bIsASD) And Not (sSashMaterial = "Fiberglass") And Not sSashMaterial.Contains("Steel") Then
                    ' Reads as (sliding And regular stiles) Or (folding window And Full Lite).
                    If bIsSlidingDoor And bIsReg Or bIsFoldingWindow And sStile = "Full Lite" Then
                        ' The model test reads as the first listed model Or ((the second listed
                        ' model Or bIsVistaLuxe) And sliding door). Each primed test reads as
                        ' Primed Latex Or (KP2 Primed And that part's primed flag), so Primed
                        ' Latex alone passes both.
                        If (sWinHardwareModel = "Garden-Aire" Or (sWinHardwareModel = "Complementary Forgent - Wood" Or bIsVistaLuxe) And bIsSlidingDoor) And (dPanelWide = "1" Or dPanelWide = "2") And (sIntFin = "Primed Latex" Or sIntFin = "KP2 Primed" And sSashPrimed = "Yes") And (sIntFin = "Primed Latex" Or sIntFin = "KP2 Primed" And sFramePrimed = "Yes") Then
                            Dim dFrameRate As Single = oWindow.LookupPricingAttr(sFrameFinCode, "473", sFrameWhite, "-", iAbsPriceBkID)
                            Dim dSashRate As Single = oWindow.LookupPricingAttr(sSashFinCode, "471", sSashWhite, "-", iAbsPriceBkID)
                            ' Each part is rounded down to whole units before panels multiply.
                            ' Example: frame 19.1 × 5 = 95.5, which rounds to 95; panel 15.2 × 4 =
                            ' 60.8, which rounds to 60, × 2 panels = 120; total 215.
                            Dim dTotal As Single = SharedLibrary.MathHelpers.Round(dFramePerim * dFrameRate, 1.0F, RoundDirection.Down) + SharedLibrary.MathHelpers.Round(dPanelPerim * dSashRate, 1.0F, RoundDirection.Down) * dPanelWide
                            dIntFinPrice = dTotal
                        ElseIf (sWinHardwareModel = "Garden-Aire" Or (sWinHardwareModel = "Complementary Forgent - Wood" Or bIsVistaLuxe) And bIsSlidingDoor) And (dPanelWide = "3" Or dPanelWide = "4") And (sIntFin = "Primed Latex" Or sIntFin = "KP2 Primed" And sSashPrimed = "Yes") And (sIntFin = "Primed Latex" Or sIntFin = "KP2 Primed" And sFramePrimed = "Yes") And Not (sHinging = "AFA") Then
                            Dim dFrameRate As Single = oWindow.LookupPricingAttr(sFrameFinCode, "473", sFrameWhite, "-", iAbsPriceBkID)
                            Dim dSashRate As Single = oWindow.LookupPricingAttr(sSashFinCode, "471", sSashWhite, "-", iAbsPriceBkID)
                            Dim dTotal As Single = SharedLibrary.MathHelpers.Round(dFramePerimA * dFrameRate, 1.0F, RoundDirection.Down) + SharedLibrary.MathHelpers.Round(dFramePerimB * dFrameRate, 1.0F, RoundDirection.Down) + SharedLibrary.MathHelpers.Round(dPanelPerim * dSashRate, 1.0F, RoundDirection.Down) * dPanelWide
                            dIntFinPrice = dTotal
                        ElseIf (sWinHardwareModel = "Garden-Aire" Or (sWinHardwareModel = "Complementary Forgent - Wood" Or bIsVistaLuxe) And bIsSlidingDoor) And dPanelWide = "3" And (sIntFin = "Primed Latex" Or sIntFin = "KP2 Primed" And sSashPrimed = "Yes") And (sIntFin = "Primed Latex" Or sIntFin = "KP2 Primed" And sFramePrimed = "Yes") And sHinging = "AFA" Then
                            Dim dFrameRate As Single = oWindow.LookupPricingAttr(sFrameFinCode, "473", sFrameWhite, "-", iAbsPriceBkID)
                            Dim dSashRate As Single = oWindow.LookupPricingAttr(sSashFinCode, "471", sSashWhite, "-", iAbsPriceBkID)
                            ' Three-panel AFA doors price the frame on dRWidth and the sash on the
                            ' slide perimeter once, not per panel.
                            Dim dTotal As Single = SharedLibrary.MathHelpers.Round(dRWidth * dFrameRate, 1.0F, RoundDirection.Down) + SharedLibrary.MathHelpers.Round(dTotalPerimSlide * dSashRate, 1.0F, RoundDirection.Down)
                            dIntFinPrice = dTotal
                        ElseIf sWinHardwareModel = "Garden-Aire" Or (sWinHardwareModel = "Complementary Forgent - Wood" Or bIsVistaLuxe) And bIsSlidingDoor Then
                            If (sWinHardwareModel = "Garden-Aire" Or (sWinHardwareModel = "Complementary Forgent - Wood" Or bIsVistaLuxe) And bIsSlidingDoor) And (dPanelWide = "1" Or dPanelWide = "2") Then
                                Dim dFrameRate As Single = oWindow.LookupPricingAttr(sFrameFinCode, "473", sFrameWhite, "-", iAbsPriceBkID)
                                Dim dSashRate As Single = oWindow.LookupPricingAttr(sSashFinCode, "471", sSashWhite, "-", iAbsPriceBkID)
                                Dim dTotal As Single = SharedLibrary.MathHelpers.Round(dFramePerim * dFrameRate, 1.0F, RoundDirection.Down) + SharedLibrary.MathHelpers.Round(dPanelPerim * dSashRate, 1.0F, RoundDirection.Down) * dPanelWide
                                dIntFinPrice = dTotal
                            ElseIf (sWinHardwareModel = "Garden-Aire" Or (sWinHardwareModel = "Complementary Forgent - Wood" Or bIsVistaLuxe) And bIsSlidingDoor) And (dPanelWide = "3" Or dPanelWide = "4") And Not (sHinging = "AFA") Then
                                Dim dFrameRate As Single = oWindow.LookupPricingAttr(sFrameFinCode, "473", sFrameWhite, "-", iAbsPriceBkID)
                                Dim dSashRate As Single = oWindow.LookupPricingAttr(sSashFinCode, "471", sSashWhite, "-", iAbsPriceBkID)
                                Dim dTotal As Single = SharedLibrary.MathHelpers.Round(dFramePerimA * dFrameRate, 1.0F, RoundDirection.Down) + SharedLibrary.MathHelpers.Round(dFramePerimB * dFrameRate, 1.0F, RoundDirection.Down) + SharedLibrary.MathHelpers.Round(dPanelPerim * dSashRate, 1.0F, RoundDirection.Down) * dPanelWide
                                dIntFinPrice = dTotal
                            ElseIf (sWinHardwareModel = "Garden-Aire" Or (sWinHardwareModel = "Complementary Forgent - Wood" Or bIsVistaLuxe) And bIsSlidingDoor) And dPanelWide = "3" And sHinging = "AFA" Then
                                Dim dFrameRate As Single = oWindow.LookupPricingAttr(sFrameFinCode, "473", sFrameWhite, "-", iAbsPriceBkID)
                                Dim dSashRate As Single = oWindow.LookupPricingAttr(sSashFinCode, "471", sSashWhite, "-", iAbsPriceBkID)
                                Dim dTotal As Single = SharedLibrary.MathHelpers.Round(dRWidth * dFrameRate, 1.0F, RoundDirection.Down) + SharedLibrary.MathHelpers.Round(dTotalPerimSlide * dSashRate, 1.0F, RoundDirection.Down)
                                dIntFinPrice = dTotal
                            End If
                        ElseIf sWinHardwareModel = "Viewport" And sIntFin = "Primed Latex" Then
                            ' Glass taller than 80.25 uses the "999" size code; otherwise "6-8".
                            ' The price is flat by panel count.
                            If dGlGarHeight > 80.25 Then
                                sSizeCode = "999"
                            Else
                                sSizeCode = "6-8"
                            End If
                            ' CStr turns the panel count into text, so 2 panels look up "2".
                            dIntFinPrice = oWindow.LookupPricingAttr(CStr(dPanelWide), "86", sSizeCode, "-", iAbsPriceBkID)
                        ElseIf bIsFoldingWindow And sStile = "Full Lite" Then
                            Dim dFrameRate As Single = oWindow.LookupPricingAttr(sFrameFinCode, "473", sFrameWhite, "-", iAbsPriceBkID)
                            Dim dSashRate As Single = oWindow.LookupPricingAttr(sSashFinCode, "471", sSashWhite, "-", iAbsPriceBkID)
                            ' Folding full-lite frames are priced on dRHeight, which is the
                            ' rough-opening width plus twice its height, in feet. Each panel is
                            ' priced on its perimeter at the sash rate.
                            Dim dTotal As Single = SharedLibrary.MathHelpers.Round(dRHeight * dFrameRate, 1.0F, RoundDirection.Down) + SharedLibrary.MathHelpers.Round(dPanelPerim * dSashRate, 1.0F, RoundDirection.Down) * dPanelWide
                            dIntFinPrice = dTotal
                        End If
                    ElseIf bIsSlidingDoor And (bIsLL Or Not bIsLL And Not bIsReg) Then
                        ' The primed and non-primed arms below use identical keys and formulas.
                        ' KP2 Primed with the sash primed flag only selects which copy runs.
                        If (sWinHardwareModel = "Garden-Aire" Or (sWinHardwareModel = "Complementary Forgent - Wood" Or bIsVistaLuxe) And bIsSlidingDoor) And (sSashFinish = "KP2 Primed" And sSashPrimed = "Yes") Then
                            If (sWinHardwareModel = "Garden-Aire" Or (sWinHardwareModel = "Complementary Forgent - Wood" Or bIsVistaLuxe) And bIsSlidingDoor) And (dPanelWide = "1" Or dPanelWide = "2") Then
                                Dim dFrameRate As Single = oWindow.LookupPricingAttr(sFrameFinCode, "473", sFrameWhite, "-", iAbsPriceBkID)
                                Dim dSashRate As Single = oWindow.LookupPricingAttr(sSashFinCode, "465", sSashWhite, "Int", iAbsPriceBkID)
                                Dim dTotal As Single = SharedLibrary.MathHelpers.Round(dFramePerim * dFrameRate, 1.0F, RoundDirection.Down) + SharedLibrary.MathHelpers.Round(dPanelPerim * dSashRate, 1.0F, RoundDirection.Down) * dPanelWide
                                dIntFinPrice = dTotal
                            ElseIf (sWinHardwareModel = "Garden-Aire" Or (sWinHardwareModel = "Complementary Forgent - Wood" Or bIsVistaLuxe) And bIsSlidingDoor) And (dPanelWide = "3" Or dPanelWide = "4") And Not (sHinging = "AFA") Then
                                Dim dFrameRate As Single = oWindow.LookupPricingAttr(sFrameFinCode, "473", sFrameWhite, "-", iAbsPriceBkID)
                                Dim dSashRate As Single = oWindow.LookupPricingAttr(sSashFinCode, "465", sSashWhite, "Int", iAbsPriceBkID)
                                Dim dTotal As Single = SharedLibrary.MathHelpers.Round(dFramePerimA * dFrameRate, 1.0F, RoundDirection.Down) + SharedLibrary.MathHelpers.Round(dFramePerimB * dFrameRate, 1.0F, RoundDirection.Down) + SharedLibrary.MathHelpers.Round(dPanelPerim * dSashRate, 1.0F, RoundDirection.Down) * dPanelWide
                                dIntFinPrice = dTotal
                            ElseIf (sWinHardwareModel = "Garden-Aire" Or (sWinHardwareModel = "Complementary Forgent - Wood" Or bIsVistaLuxe) And bIsSlidingDoor) And dPanelWide = "3" And sHinging = "AFA" Then
                                Dim dFrameRate As Single = oWindow.LookupPricingAttr(sFrameFinCode, "473", sFrameWhite, "-", iAbsPriceBkID)
                                Dim dSashRate As Single = oWindow.LookupPricingAttr(sSashFinCode, "465", sSashWhite, "Int", iAbsPriceBkID)
                                Dim dTotal As Single = SharedLibrary.MathHelpers.Round(dRWidth * dFrameRate, 1.0F, RoundDirection.Down) + SharedLibrary.MathHelpers.Round(dTotalPerimSlide * dSashRate, 1.0F, RoundDirection.Down)
                                dIntFinPrice = dTotal
                            End If
                        ElseIf sWinHardwareModel = "Garden-Aire" Or (sWinHardwareModel = "Complementary Forgent - Wood" Or bIsVistaLuxe) And bIsSlidingDoor Then
                            If (sWinHardwareModel = "Garden-Aire" Or (sWinHardwareModel = "Complementary Forgent - Wood" Or bIsVistaLuxe) And bIsSlidingDoor) And (dPanelWide = "1" Or dPanelWide = "2") Then
                                Dim dFrameRate As Single = oWindow.LookupPricingAttr(sFrameFinCode, "473", sFrameWhite, "-", iAbsPriceBkID)
                                Dim dSashRate As Single = oWindow.LookupPricingAttr(sSashFinCode, "465", sSashWhite, "Int", iAbsPriceBkID)
                                Dim dTotal As Single = SharedLibrary.MathHelpers.Round(dFramePerim * dFrameRate, 1.0F, RoundDirection.Down) + SharedLibrary.MathHelpers.Round(dPanelPerim * dSashRate, 1.0F, RoundDirection.Down) * dPanelWide
                                dIntFinPrice = dTotal
                            ElseIf (sWinHardwareModel = "Garden-Aire" Or (sWinHardwareModel = "Complementary Forgent - Wood" Or bIsVistaLuxe) And bIsSlidingDoor) And (dPanelWide = "3" Or dPanelWide = "4") And Not (sHinging = "AFA") Then
                                Dim dFrameRate As Single = oWindow.LookupPricingAttr(sFrameFinCode, "473", sFrameWhite, "-", iAbsPriceBkID)
                                Dim dSashRate As Single = oWindow.LookupPricingAttr(sSashFinCode, "465", sSashWhite, "Int", iAbsPriceBkID)
                                Dim dTotal As Single = SharedLibrary.MathHelpers.Round(dFramePerimA * dFrameRate, 1.0F, RoundDirection.Down) + SharedLibrary.MathHelpers.Round(dFramePerimB * dFrameRate, 1.0F, RoundDirection.Down) + SharedLibrary.MathHelpers.Round(dPanelPerim * dSashRate, 1.0F, RoundDirection.Down) * dPanelWide
                                dIntFinPrice = dTotal
                            ElseIf (sWinHardwareModel = "Garden-Aire" Or (sWinHardwareModel = "Complementary Forgent - Wood" Or bIsVistaLuxe) And bIsSlidingDoor) And dPanelWide = "3" And sHinging = "AFA" Then
                                Dim dFrameRate As Single = oWindow.LookupPricingAttr(sFrameFinCode, "473", sFrameWhite, "-", iAbsPriceBkID)
                                Dim dSashRate As Single = oWindow.LookupPricingAttr(sSashFinCode, "465", sSashWhite, "Int", iAbsPriceBkID)
                                Dim dTotal As Single = SharedLibrary.MathHelpers.Round(dRWidth * dFrameRate, 1.0F, RoundDirection.Down) + SharedLibrary.MathHelpers.Round(dTotalPerimSlide * dSashRate, 1.0F, RoundDirection.Down)
                                dIntFinPrice = dTotal
                            End If
                        End If
                    ElseIf (sWinHardwareModel = "Garden-Aire" Or (sWinHardwareModel = "Complementary Forgent - Wood" Or bIsVistaLuxe) And bIsSlidingDoor) And sStile.Contains("Custom Panel Style") Then
                        If sFrameFinish <> "Unfinished" Then
                            Dim dFrameRate As Single = oWindow.LookupPricingAttr(sFrameFinCode, "473", sFrameWhite, "-", iAbsPriceBkID)
                            If dPanelWide = "1" Or dPanelWide = "2" Then
                                dIntFinPrice = SharedLibrary.MathHelpers.Round(dFramePerim * dFrameRate, 1.0F, RoundDirection.Down)
                            ElseIf (dPanelWide = "3" Or dPanelWide = "4") And Not (sHinging = "AFA") Then
                                dIntFinPrice = SharedLibrary.MathHelpers.Round(dFramePerimA * dFrameRate, 1.0F, RoundDirection.Down) + SharedLibrary.MathHelpers.Round(dFramePerimB * dFrameRate, 1.0F, RoundDirection.Down)
                            ElseIf dPanelWide = "3" And sHinging = "AFA" Then
                                dIntFinPrice = SharedLibrary.MathHelpers.Round(dRWidth * dFrameRate, 1.0F, RoundDirection.Down)
                            End If
                        End If
                    ElseIf (bIsExteriorDoor Or bIsFoldWinOrDoor Or bIsMultiSlide Or bIsPivotDoor) And Not (sSashMaterial = "Fiberglass") Then
                        ' Reads as (sash finished And Full Lite, not Craftsman, not direct-set
                        ' sidelite) Or frame finished. Direct-set sidelites zero the sash rate, so
                        ' only the frame is charged.
                        If Not (sSashFinish = "Unfinished") And (sStile = "Full Lite" And Not (sWinHardwareModel = "Craftsman") And Not sSideLiteOp.Contains("Direct Set")) Or Not (sFrameFinish = "Unfinished") Then
                            ' The frame rate uses key "473" with the frame white key. The sash
                            ' rate uses "465" with "Int" as the second key.
                            Dim dFrameRate As Single = oWindow.LookupPricingAttr(sFrameFinCode, "473", sFrameWhite, "-", iAbsPriceBkID)
                            Dim dSashRate As Single = oWindow.LookupPricingAttr(sSashFinCode, "465", sSashWhite, "Int", iAbsPriceBkID)
                            If sSideLiteOp.Contains("Direct Set") Then
                                dSashRate = 0
                            End If
                            ' Example: dRHeight 20.67 at frame rate 4 gives 82.68, cut to 82.
                            ' Panel 17.7 at 3 gives 53.1, cut to 53, times 2 panels = 106. Total
                            ' 188.
                            Dim dTotal As Single = SharedLibrary.MathHelpers.Round(dRHeight * dFrameRate, 1.0F, RoundDirection.Down) + SharedLibrary.MathHelpers.Round(dPanelPerim * dSashRate, 1.0F, RoundDirection.Down) * dPanelWide
                            dIntFinPrice = dTotal
                        End If

                        'Pocket adder for multi slide
                        Dim dPocketPrice As Single = 0
                        ' AndAlso skips the tracks lookup entirely for units that are not
                        ' multi-slide.
                        If bIsMultiSlide AndAlso sPocket <> "No Pocket(s)" Then
                            Dim sTracks As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Total Number of Tracks", False, "")
                            Dim iTracks As Integer = 0
                            ' A non-numeric tracks answer leaves 0 tracks. That gives a depth of
                            ' −2.125, which falls in the first band.
                            If IsNumeric(sTracks) Then
                                iTracks = CInt(sTracks)
                            End If
                            ' Depth grows by 2.5 per track, less 2.125. Example: 3 tracks give
                            ' 5.375, which falls in the second band and doubles the rate.
                            Dim dPocketDepth As Single = iTracks * 2.5 - 2.125
                            If iTracks = 1 Then
                                dPocketDepth = 1.5
                            End If
                            Dim dPocketRate As Single = oWindow.LookupPricingAttr(sFrameFinCode, "608", "-", "-", iAbsPriceBkID)
                            ' Each 4-inch band adds one rate unit, up to 8 units at 32 inches.
                            ' From 14 tracks the depth is 32.875, which matches no band, so the
                            ' adder is 0.
                            If dPocketDepth <= 4 Then
                                dPocketPrice = dPocketRate
                            ElseIf dPocketDepth <= 8 Then
                                dPocketPrice = dPocketRate * 2
                            ElseIf dPocketDepth <= 12 Then
                                dPocketPrice = dPocketRate * 3
                            ElseIf dPocketDepth <= 16 Then
                                dPocketPrice = dPocketRate * 4
                            ElseIf dPocketDepth <= 20 Then
                                dPocketPrice = dPocketRate * 5
                            ElseIf dPocketDepth <= 24 Then
                                dPocketPrice = dPocketRate * 6
                            ElseIf dPocketDepth <= 28 Then
                                dPocketPrice = dPocketRate * 7
                            ElseIf dPocketDepth <= 32 Then
                                dPocketPrice = dPocketRate * 8
                            End If
                            ' Scales the unit count by height in feet, rounded down to 0.05.
                            ' Example: rate 3.10, 2 units, height 96 gives 6.20 × 8 = 49.60,
                            ' doubled to 99.20 below for pockets on both sides.
                            dPocketPrice = SharedLibrary.MathHelpers.Round(dHeight / 12 * dPocketPrice, 0.05, RoundDirection.Down)
                            If sPocket = "Pocket on Both Sides" Then
                                dPocketPrice = dPocketPrice * 2
                            End If
                            ' Rounded again after doubling, which keeps the adder on a 0.05 step.
                            dPocketPrice = SharedLibrary.MathHelpers.Round(dPocketPrice, 0.05, RoundDirection.Down)
                            dIntFinPrice = dIntFinPrice + dPocketPrice
                        End If

                        ' This assignment replaces the total built above and adds the pocket
                        ' adder back. And binds tighter than Or, so the style test reads as (not Full
                        ' Lite And not Custom Panel Style) Or the "Craftsman" model.
                        If (Not (sStile = "Full Lite") And Not sStile.Contains("Custom Panel Style") Or sWinHardwareModel = "Craftsman") And (sSashFinish = "KP2 Primed" Or sSashFinish = "Double Coat Clear" Or sSashFinish = "Colored Prefinish" Or sSashFinish = "Stain with Double Coat Sealer" Or sSashFinish = "K-Kron2" Or sSashFinish = "Primed Latex") Then
                            ' Non-SDLT panels use key "9" and SDLT panels key "11". Both use size
                            ' code "999" for glass taller than 96 inches and "96" otherwise. The
                            ' panel rate is a flat per-panel price, not a perimeter rate.
                            If sHinging <> "SDLT" Then
                                If dGlGarHeight > 96 Then
                                    sSizeCode = "999"
                                Else
                                    sSizeCode = "96"
                                End If
                                Dim dPanelRate As Single = oWindow.LookupPricingAttr(sSashFinCode, "9", sSizeCode, "Int", iAbsPriceBkID)
                                Dim dFrameRate As Single = oWindow.LookupPricingAttr(sFrameFinCode, "473", sFrameWhite, "-", iAbsPriceBkID)
                                ' Example: panel rate 120 with 2 panels gives 240. Add dRHeight
                                ' 20.67 at rate 4, cut to 82, plus any pocket adder.
                                dIntFinPrice = dPanelRate * dPanelWide + SharedLibrary.MathHelpers.Round(dRHeight * dFrameRate, 1.0F, RoundDirection.Down) + dPocketPrice
                            ElseIf sHinging = "SDLT" Then
                                If dGlGarHeight > 96 Then
                                    sSizeCode = "999"
                                Else
                                    sSizeCode = "96"
                                End If
                                Dim dPanelRate As Single = oWindow.LookupPricingAttr(sSashFinCode, "11", sSizeCode, "Int", iAbsPriceBkID)
                                Dim dFrameRate As Single = oWindow.LookupPricingAttr(sFrameFinCode, "473", sFrameWhite, "-", iAbsPriceBkID)
                                Dim dTotal As Single = dPanelRate * dPanelWide + SharedLibrary.MathHelpers.Round(dRHeight * dFrameRate, 1.0F, RoundDirection.Down) + dPocketPrice
                                dIntFinPrice = dTotal
                            End If
                        End If
                    ElseIf bIsASD Then
                        ' Lift-and-slide uses the sash finish directly, with key "83" and the sash
                        ' white key.
                        Dim dRate As Single = oWindow.LookupPricingAttr(sSashFinish, "83", sSashWhite, "-", iAbsPriceBkID)
                        ' The slide perimeter times the rate is rounded to 0.05, then multiplied
                        ' by the panel count.
                        Dim dTotal As Single = SharedLibrary.MathHelpers.Round(dTotalPerimSlide * dRate, 0.05, RoundDirection.Down) * dPanelWide
                        dIntFinPrice = dTotal
                    End If
                End If

                ' Windows with matching finishes get the stain multiplier here, rounded to 0.05.
                ' The model group and non-rectangles then round further. Doors get the multiplier
                ' unrounded. Windows with split finishes skip it because each part was already
                ' multiplied.
                If sSashFinish = "Stain with Double Coat Sealer" Or sFrameFinish = "Stain with Double Coat Sealer" Then
                    If Not (bIsExteriorDoor Or bIsFoldWinOrDoor Or bIsMultiSlide Or bIsASD Or bIsPivotDoor) And sFrameFinish = sSashFinish Then
                        Dim dStainFactor As Single = oWindow.LookupPricingAttr(sIntColorsSpec, "37", "-", "-", iAbsPriceBkID)
                        dIntFinPrice = SharedLibrary.MathHelpers.Round(dIntFinPrice * dStainFactor, 0.05, RoundDirection.Down)
                        ' Example: 57 × 1.25 = 71.25. The model group keeps 71, a non-rectangle
                        ' 71.0, and other rectangles 71.25.
                        If bIsMagnum Or sWinHardwareModel = "Old World Classic" Or bIsMajesta Then
                            dIntFinPrice = SharedLibrary.MathHelpers.Round(dIntFinPrice, 1.0F, RoundDirection.Down)
                        ElseIf Not bIsRectangle Then
                            dIntFinPrice = SharedLibrary.MathHelpers.Round(dIntFinPrice, 0.5, RoundDirection.Down)
                        End If
                    ElseIf bIsExteriorDoor Or bIsFoldWinOrDoor Or bIsMultiSlide Or bIsASD Or bIsPivotDoor Then
                        Dim dStainFactor As Single = oWindow.LookupPricingAttr(sIntColorsSpec, "37", "-", "-", iAbsPriceBkID)
                        ' Example: a door total of 190 with factor 1.25 becomes 237.5 and is left
                        ' unrounded.
                        dIntFinPrice = dIntFinPrice * dStainFactor
                    End If
                    ' Applies a second stain factor to any separate frame or sash total still held
                    ' in dIntFinPrice2.
                    If dIntFinPrice2 <> 0 Then
                        Dim dStainFactor2 As Single = oWindow.LookupPricingAttr(sIntColorsSpec, "37", "-", "-", iAbsPriceBkID)
                        dIntFinPrice2 = dIntFinPrice2 * dStainFactor2
                    End If
                End If
            End If

            '-------------------------- Fiberglass doors --------------------------
            If sSashMaterial = "Fiberglass" AndAlso (Not (sFrameFinish = "Unfinished") Or Not (sSashFinish = "Unfinished")) Then
                dIntFinPrice = 0
                dIntFinPrice2 = 0
                ' Finish codes come straight from the finishes. The primed overrides earlier in
                ' the function do not carry into this block.
                sFrameFinCode = sFrameFinish
                sSashFinCode = sSashFinish
                If sFrameFinish <> "Unfinished" Then
                    Dim dFrameRate As Single = oWindow.LookupPricingAttr(sFrameFinCode, "473", sFrameWhite, "-", iAbsPriceBkID)
                    ' Example: dRHeight 20.67 at frame rate 4 gives 82.68, cut to 82. The listed
                    ' frame finish halves it to 41.
                    dIntFinPrice2 = SharedLibrary.MathHelpers.Round(dRHeight * dFrameRate, 1.0F, RoundDirection.Down)
                    If sFrameFinish = "K-Kron2" Then
                        dIntFinPrice2 = dIntFinPrice2 / 2
                    End If
                End If
                ' New-style panels with a "Stained" sash take a flat stain price per panel. Other
                ' fiberglass sashes are priced by perimeter in the Else branch.
                If bIsNewKDoor And sSashMaterial = "Fiberglass" And sSashFinish = "Stained" Then
                    If (bIsCompleteUnit Or bIsLooseSash) And Not (sDenti = "SDLT") Then
                        Dim dStainPrice As Single = oWindow.LookupPricingAttr("Panel Stain", "637", "-", "-", iAbsPriceBkID)
                        Dim dDiscount As Single = toppw.LookupPricingAttr("Discount", "635", "-", "-", iAbsPriceBkID)
                        ' The flat stain price is divided by the discount read from the top
                        ' window, then multiplied by the panel count below when there is more than
                        ' one panel.
                        dIntFinPrice = dStainPrice / dDiscount
                        dIntFinPrice = SharedLibrary.MathHelpers.Round(dIntFinPrice, 1.0F, RoundDirection.Down)
                    ElseIf (bIsCompleteUnit Or bIsLooseSash) And sDenti = "SDLT" Then
                        Dim dStainPrice As Single = oWindow.LookupPricingAttr("SL Panel Stain", "637", "-", "-", iAbsPriceBkID)
                        Dim dDiscount As Single = toppw.LookupPricingAttr("Discount", "635", "-", "-", iAbsPriceBkID)
                        dIntFinPrice = dStainPrice / dDiscount
                        dIntFinPrice = SharedLibrary.MathHelpers.Round(dIntFinPrice, 1.0F, RoundDirection.Down)
                    End If
                    ' Example: a flat stain price of 300 with discount 0.75 gives 400, and 2
                    ' panels give 800.
                    If dPanelWide > 1 Then
                        dIntFinPrice = dIntFinPrice * dPanelWide
                    End If
                Else
                    ' The "ASL-DS" style is excluded from the panel charge.
                    If Not (sSashFinish = "Unfinished") And Not (sStile = "ASL-DS") Then
                        ' Fiberglass sash rates use key "465" with "Ext" as the second key.
                        ' Example: panel perimeter 17.7 at 5 gives 88.5, cut to 88, times 2 panels
                        ' = 176.
                        Dim dSashRate As Single = oWindow.LookupPricingAttr(sSashFinCode, "465", sSashWhite, "Ext", iAbsPriceBkID)
                        dIntFinPrice = SharedLibrary.MathHelpers.Round(dPanelPerim * dSashRate, 1.0F, RoundDirection.Down) * dPanelWide
                    End If
                    ' Only the perimeter path takes this unrounded stain factor. The flat
                    ' new-panel stain price above does not.
                    If sSashFinish = "Double Coat Clear" Or sSashFinish = "Stained" Then
                        Dim dStainFactor As Single = oWindow.LookupPricingAttr(sIntColorsSpec, "37", "-", "-", iAbsPriceBkID)
                        dIntFinPrice = dIntFinPrice * dStainFactor
                    End If
                End If
                ' The frame part gets its own stain factor when its finish is clear or stain. It
                ' stays separate until the final add for doors.
                If sFrameFinish = "Double Coat Clear" Or sFrameFinish = "Stain with Double Coat Sealer" Then
                    Dim dStainFactor2 As Single = oWindow.LookupPricingAttr(sIntColorsSpec, "37", "-", "-", iAbsPriceBkID)
                    dIntFinPrice2 = dIntFinPrice2 * dStainFactor2
                End If
            End If

            ' Corner sections of exterior doors run after the fiberglass block and override it.
            ' They get only a flat charge, and only for the listed finishes. Contains("Stain")
            ' also matches "Stain with Double Coat Sealer".
            If bIsExteriorDoor And bIsCornerSection Then
                dIntFinPrice = 0
                dIntFinPrice2 = 0
                ' The flat charge uses key "636". Corner sections with other finishes are left at
                ' 0 here, apart from any change by the later blocks.
                If sSashFinish = "K-Kron2" Or sFrameFinish = "K-Kron2" Or sSashFinish = "Stained" Or sFrameFinish.Contains("Stain") Or sSashFinish = "Colored Prefinish" Or sFrameFinish = "Colored Prefinish" Then
                    dIntFinPrice = oWindow.LookupPricingAttr("KKron", "636", "-", "-", iAbsPriceBkID)
                End If
            End If

            ' Steel with an unfinished frame carries a flat charge in dIntFinPrice2. It reaches
            ' the result only through the final add for doors.
            If sSashMaterial.Contains("Steel") AndAlso sFrameFinish = "Unfinished" Then
                ' Example: a steel flat price of 100 with discount 0.6 gives 166.67, rounded down
                ' to 166.65.
                Dim dDiscount As Single = toppw.LookupPricingAttr("Discount", "635", "-", "-", iAbsPriceBkID)
                dIntFinPrice2 = oWindow.LookupPricingAttr("Steel Unfinished", "637", "-", "-", iAbsPriceBkID)
                dIntFinPrice2 = SharedLibrary.MathHelpers.Round(dIntFinPrice2 / dDiscount, 0.05, RoundDirection.Down)
            End If

            '-------------------------- Transom group box --------------------------
            If bIsTransom Then
                ' Reset so that the add at the end of this block contributes 0 unless a box charge
                ' is set.
                dGlazeBoxPrice = 0
                If sWinHardwareModel = "Glastra/Wood" And sFrameFinish = "Primed Latex" Then
                    ' A primed frame on the box/wood model gets a flat rate under "1680". The
                    ' finish test below cannot also match, since the frame finish has only one
                    ' value.
                    dIntFinPrice = oWindow.LookupPricingAttr("WoodGlastra", "1680", "-", "-", iAbsPriceBkID)
                End If
                If sFrameFinish = "Double Coat Clear" Or sFrameFinish = "Stain with Double Coat Sealer" Or sFrameFinish = "Interior Paint" Then
                    Dim dRate As Single = oWindow.LookupPricingAttr(sFrameFinish, "1680", "-", "-", iAbsPriceBkID)
                    ' dMullPerim is in inches, not feet, unlike the other perimeters. Example: a
                    ' 36 × 24 unit gives 36.5 + 24.5 = 61 times the rate.
                    dIntFinPrice = SharedLibrary.MathHelpers.Round(dMullPerim * dRate, 0.05, RoundDirection.Down)
                End If
                ' A primed box on either box model, with a frame that is not Primed Latex, adds a
                ' flat box price under "1680".
                If (sWinHardwareModel = "Glastra" Or sWinHardwareModel = "Glastra/Wood") And sTBox = "Primed" And Not (sFrameFinish = "Primed Latex") Then
                    If SMGGroup1 IsNot Nothing AndAlso SMGGroup1.WIDs IsNot Nothing AndAlso SMGGroup1.WIDs.Count > 0 AndAlso SMGGroup1.WIDs(0) IsNot toppw Then
                        ' Returns 0 for this whole window, not only for the box part. Only the
                        ' first window in the group's WIDs list carries the group-box charge, so
                        ' the other members report no interior finish price at all.
                        Return 0 'Only price this once for each transom Group Box
                    End If
                    dGlazeBoxPrice = oWindow.LookupPricingAttr("Glastra", "1680", "-", "-", iAbsPriceBkID)
                End If
                ' Reads as box-model Or (box/wood model And frame finish differs from box finish),
                ' then And one of the three box finishes.
                If (sWinHardwareModel = "Glastra" Or sWinHardwareModel = "Glastra/Wood" And Not (sFrameFinish = sTBox)) AndAlso (sTBox = "Double Coat Clear" Or sTBox = "Stain with Double Coat Sealer" Or sTBox = "Interior Paint") Then
                    ' The box rate is keyed by the box finish with "Frame Only" as the second key.
                    ' Example: a box perimeter of 91 at a rate of 0.30 gives 27.30.
                    Dim dGlazeBoxRate As Single = oWindow.LookupPricingAttr(sTBox, "1680", "Frame Only", "-", iAbsPriceBkID)
                    If SMGGroup1 IsNot Nothing AndAlso SMGGroup1.WIDs IsNot Nothing AndAlso SMGGroup1.WIDs.Count > 0 AndAlso SMGGroup1.WIDs(0) IsNot toppw Then
                        ' Same rule as the check above. The rate is looked up first, but every
                        ' member except the first in WIDs still returns 0 for its whole price.
                        Return 0 'Only price this once for each transom Group Box
                    End If
                    ' dMullBoxPerim is also in inches, the half-inch allowances added to the mull
                    ' box width and height.
                    dGlazeBoxPrice = SharedLibrary.MathHelpers.Round(dMullBoxPerim * dGlazeBoxRate, 0.05, RoundDirection.Down)
                End If
                ' The box price adds to whatever frame price this block or earlier blocks left.
                ' Group members other than the first never reach this line when a box charge
                ' applies.
                dIntFinPrice = dIntFinPrice + dGlazeBoxPrice
            End If

            ' French casements with matching finishes double here. Split finishes were doubled per
            ' part above.
            If (bIsFrenchCasement Or bIsInswingFrenchCasement) And sFrameFinish = sSashFinish Then
                ' Example: 52 becomes 104. This doubles whatever total the blocks above left, flat
                ' charges included.
                dIntFinPrice = dIntFinPrice * 2
            End If

            ' Because And binds tighter than Or, this reads as (finishes match And window) Or
            ' door. Doors always add dIntFinPrice2. Windows add it only when frame and sash
            ' finishes match; with split finishes, dIntFinPrice already includes it from the
            ' split-finish branch.
            If sFrameFinish = sSashFinish And bIsWindow Or bIsDoor Then
                dIntFinPrice = dIntFinPrice + dIntFinPrice2
            End If

            ' Only the priced branch returns explicitly. Other shapes leave through the end of the
            ' function.
            Return dIntFinPrice
        End If

    End Function

#End Region

End Class
