' Computes an interior finish price for one window or door unit. It reads finish, color and unit
' answers, classifies the product through the CSSharedFunctions predicates, and multiplies
' width-plus-height sums by rates that LookupPricingAttr returns for the unit's price book.
' Windows are priced once when frame and sash finishes match, and also for direct set and sash kit
' units; otherwise frame and sash are priced separately. Doors price the frame by panel count and
' the sash panels by their summed sizes. Color answers decide whether a white multiplier applies
' at the end, and the total is then rounded, with all state held in locals.
Option Strict Off
Option Explicit On

Imports WeltaRia
Imports TormeVex.GeneralMath
Imports SharedLibrary = WeltaRia.PKLibrary.SharedLibrary


Partial Public Class Pricing_MM_2021
    Inherits VSAPKLibrary

#Region "Interior Finish"


    ''' <summary>
    ''' Returns 0 for other-shape units and otherwise the rounded finish price. Finish answers and
    ''' product-type flags come from the top-level window. Model, panel style, sash material, sizes
    ''' and price book come from oWindow itself, so a child unit is sized on its own but takes the
    ''' finish choices of its top window.
    ''' </summary>
    Private Function InteriorFinishPrice2020(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        Dim bIsCasement, bIsFrenchCasement, bIsAwning, bIsTransomPicture, bIsInSwingCasement, bIsInSwingFrenchCasement, bIsSlidingDoorTransom, bIsSwingingDoorTransom As Boolean
        Dim bIsSingleHung, bIsDoubleHung, bIsDoubleHungBay, bIsDoubleHungProduct As Boolean
        Dim bIsDoubleSlider, bIsTripleSlider As Boolean
        Dim bIsSingleSliding, bIsDoubleSliding, bIsTripleSliding, bIsQuadSliding As Boolean
        Dim bIsSashKit, bIsTiltTurn As Boolean
        Dim bIsPocketWindow As Boolean
        Dim bIsDoubleSingleHungStudio, bIsDoubleSingleHungTransom, bIsSingleHungBay, bIsCasementProduct As Boolean
        Dim bIsWindow As Boolean
        Dim bIsRectangle As Boolean
        Dim bIsDirectSet, bIsVistaLuxeDirectSet, bIsVistaLuxeCasementAwningDirectSet, bIsRadiusHead, bIsCasementBay, bIsCasementBow As Boolean
        Dim bIsCompleteUnit, bIsLooseSash, bIsLooseFrame, bIsSUAll As Boolean
        Dim bIsSULeft, bIsSURight, bIsSULeftandRight, bIsSUCenter, bIsSUTop, bIsSUBottom As Boolean
        Dim bIsSULeftCenter, bIsSURightCenter As Boolean
        Dim bIsDoor As Boolean
        Dim bIsNewKDoorPanels As Boolean
        Dim bCaseNew, bCaseUnder As Boolean

        Dim oMainWindow As Window, PK_GroupInsideArray As MullHelpers.SubMullGroup
        Dim SashWrapping As AVSAWrapping
        Dim sProdNo As String, sSide As String
        Dim iPriceBookID As Integer
        Dim sPanelType As String, sSashMaterial As String, sSubUnitPanelStyle As String

        Dim dBaseWidth As Single, dBaseHeight As Single, dTotalPerim As Single, dWindowPerim As Single, dSashPerim As Single
        Dim dOversizeCalc, dShapeCalc, dDirectSetCalc, dFlatRate, dRatePerInch, dCategoryCalc As Single
        Dim dSashWidth, dSashHeight As Single
        Dim dFrameInteriorPrice, dSashInteriorPrice As Single
        Dim dFrameFinishPrice, dSashFinishPrice As Single
        Dim dTotalFinishPrice1 As Single
        Dim dPanelWideAnswer As Single
        Dim dSubWidth, dsubHeight, dTotalSub As Single
        Dim dTotalPanelFinishPrice, dPanelDiscount, dTotalSLPanelFinishPrice, dSLPanelDiscount As Single

        Dim sTempFinish, sFinish, sColor As String
        Dim sTempFinish2 As String, sTempFinish3 As String
        Dim sTempColor As String, sTempColor2 As String, sTempColor3 As String, sTempColor4 As String
        Dim sWhiteFrame As String, sWhiteNearSash As String, sWhiteFarSash As String

        Dim dWhiteFlag As Single = 1

        'intital all values
        dTotalFinishPrice1 = 0.0#
        dFrameInteriorPrice = 0.0#
        dSashInteriorPrice = 0.0#
        dFrameFinishPrice = 0.0#
        dSashFinishPrice = 0.0#
        ' Multipliers start at 1 and rates at 0, but the window path reassigns each of these from
        ' lookups before it reads them.
        dOversizeCalc = 1.0#
        dDirectSetCalc = 1.0#
        dFlatRate = 1.0#
        dRatePerInch = 0.0#
        dShapeCalc = 0.0#
        dCategoryCalc = 0.0#

        'Assign window object
        oMainWindow = oWindow
        ' Follows ParentWindow links until a window with no parent is reached; for a unit with no
        ' parent, oMainWindow stays oWindow.
        Do Until oMainWindow.ParentWindow Is Nothing
            oMainWindow = CType(oMainWindow.ParentWindow, Window)
        Loop
        PK_GroupInsideArray = MullHelpers.GetSMGFromWindow(oMainWindow)

        'Assign AVSAWrapping object
        SashWrapping = oMainWindow.ParentWrapping
        ' This price book ID, taken from oWindow's library object, is passed to every
        ' LookupPricingAttr call below.
        iPriceBookID = GetPriceBookID(oWindow.LibraryObject)

        ' Other-shape units leave before any lookup, so the function returns the Single default of
        ' 0.
        If CSSharedFunctions.CC_IsOtherShape(oWindow) Then
            Exit Function
        End If

        ' sFinish is the fixed key "Yes", not a finish answer; it is used only for the white
        ' multiplier and door adder lookups.
        sFinish = "Yes"

        ' The general interior finish, the sash finish (sTempFinish2) and the frame finish
        ' (sTempFinish3). Later code compares sash against frame finish to choose between one
        ' combined price and separate frame and sash prices.
        sTempFinish = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "Species-Finish-Color", "Interior Finish", True, "")
        sTempFinish2 = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "Species-Finish-Color", "Interior Sash Finish", True, "")
        sTempFinish3 = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "Species-Finish-Color", "Interior Frame Finish", True, "")

        ' Color answers feed only the white decision below; no rate lookup uses them.
        sTempColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "Species-Finish-Color", "Interior Color", True, "")
        sTempColor2 = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "Species-Finish-Color", "Interior Sash Color", True, "")
        sTempColor3 = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "Species-Finish-Color", "Interior Frame Color", True, "")
        sTempColor4 = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "Species-Finish-Color", "Match All Interior Colors", True, "")

        ' Unit answers are read from oWindow rather than the top window, so each child unit can
        ' have its own model, panel style and sash material.
        sSide = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")
        sProdNo = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
        sPanelType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Style", True, "")
        sSashMaterial = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material", True, "")

        ' Product-family flags, all evaluated on the top window. Several can be true at once; the
        ' size-limit chain below uses the first family that matches.
        bIsInSwingFrenchCasement = CSSharedFunctions.CC_IsInswingFrenchCasement(oMainWindow)
        bIsFrenchCasement = CSSharedFunctions.CC_IsFrenchCasement(oMainWindow)
        bIsPocketWindow = CSSharedFunctions.CC_IsPocketWindow(oMainWindow)
        bIsDoubleHung = CSSharedFunctions.CC_IsDoubleHung(oMainWindow)
        bIsSingleHung = CSSharedFunctions.CC_IsSingleHung(oMainWindow)
        bIsAwning = CSSharedFunctions.CC_IsAwning(oMainWindow)
        bIsTransomPicture = CSSharedFunctions.CC_IsCasementTransomPicture(oMainWindow)
        bIsCasement = CSSharedFunctions.CC_IsCasement(oMainWindow)
        bIsDoubleHungProduct = CSSharedFunctions.CC_IsDoubleHungProduct(oMainWindow)
        bIsDoubleSingleHungTransom = CSSharedFunctions.CC_IsDoubleSingleHungTransom(oMainWindow)
        bIsCasementProduct = CSSharedFunctions.CC_IsCasementProduct(oMainWindow)
        bIsInSwingCasement = CSSharedFunctions.CC_IsInswingCasement(oMainWindow)
        bIsSingleSliding = CSSharedFunctions.CC_IsSingleSliding(oMainWindow)
        bIsDoubleSliding = CSSharedFunctions.CC_IsDoubleSliding(oMainWindow)
        bIsTripleSliding = CSSharedFunctions.CC_IsTripleSliding(oMainWindow)
        bIsQuadSliding = CSSharedFunctions.CC_IsQuadSliding(oMainWindow)
        bIsDoubleSlider = CSSharedFunctions.CC_IsDoubleSlider(oMainWindow)
        bIsDoubleSingleHungStudio = CSSharedFunctions.CC_IsDoubleSingleHungStudio(oMainWindow)
        bIsTripleSlider = CSSharedFunctions.CC_IsTripleSlider(oMainWindow)
        bIsSashKit = CSSharedFunctions.CC_IsSashKit(oMainWindow)
        bIsTiltTurn = CSSharedFunctions.CC_IsTiltTurn(oMainWindow)
        bIsSlidingDoorTransom = CSSharedFunctions.CC_IsSlidingDoorTransom(oMainWindow)
        bIsSwingingDoorTransom = CSSharedFunctions.CC_IsSwingingDoorTransom(oMainWindow)
        bIsCasementBay = CSSharedFunctions.CC_IsCasementBay(oMainWindow)
        bIsCasementBow = CSSharedFunctions.CC_IsCasementBow(oMainWindow)
        bIsDoubleHungBay = CSSharedFunctions.CC_IsDoubleHungBay(oMainWindow)
        bIsSingleHungBay = CSSharedFunctions.CC_IsSingleHungBay(oMainWindow)
        bIsDoor = CSSharedFunctions.CC_IsDoor(oMainWindow)
        bIsWindow = CSSharedFunctions.CC_IsWindow(oMainWindow)
        bIsRectangle = CSSharedFunctions.CC_IsRectangle(oMainWindow)
        bIsDirectSet = CSSharedFunctions.CC_IsDirectSet(oMainWindow)
        bIsVistaLuxeDirectSet = CSSharedFunctions.CC_IsVistaLuxeDirectSet(oMainWindow)
        bIsVistaLuxeCasementAwningDirectSet = CSSharedFunctions.CC_IsVistaLuxeCasementAwningDirectSet(oMainWindow)
        bIsRadiusHead = CSSharedFunctions.CC_IsRadiusHead(oMainWindow)
        bIsCompleteUnit = CSSharedFunctions.CC_IsCompleteUnit(oMainWindow)
        bIsLooseSash = CSSharedFunctions.CC_IsLooseSash(oMainWindow)
        bIsLooseFrame = CSSharedFunctions.CC_IsLooseFrame(oMainWindow)
        bIsSUAll = CSSharedFunctions.CC_IsSUAll(oMainWindow)
        bIsSULeft = CSSharedFunctions.CC_IsSULeft(oMainWindow)
        bIsSURight = CSSharedFunctions.CC_IsSURight(oMainWindow)
        bIsSULeftandRight = CSSharedFunctions.CC_IsSULeftandRight(oMainWindow)
        bIsSUCenter = CSSharedFunctions.CC_IsSUCenter(oMainWindow)
        bIsSUTop = CSSharedFunctions.CC_IsSUTop(oMainWindow)
        bIsSUBottom = CSSharedFunctions.CC_IsSUBottom(oMainWindow)
        bIsSULeftCenter = CSSharedFunctions.CC_IsSULeftCenter(oMainWindow)
        bIsSURightCenter = CSSharedFunctions.CC_IsSURightCenter(oMainWindow)
        bIsNewKDoorPanels = CSSharedFunctions.CC_IsNewKDoorPanels(oMainWindow)


        ' Computed sash sizes, used only to replace the door sash size sum for fiberglass units
        ' flagged by bIsNewKDoorPanels.
        dSashWidth = CSSharedFunctions.CustomValue("CalculateSashOSMWidth", oCommon, oMainWindow)
        dSashHeight = CSSharedFunctions.CustomValue("CalculateSashOSMHeight", oCommon, oMainWindow)

        'Assign Width and Height to BaseWidth and BaseHeight
        dBaseWidth = oWindow.Width
        dBaseHeight = oWindow.Height

        dSubWidth = 0.0#
        dsubHeight = 0.0#
        dSashPerim = 0.0#
        dTotalPerim = 0.0#
        dTotalSub = 0.0#
        dWindowPerim = 0.0#

        ' Window rates are per inch of width plus height, i.e. half the perimeter. For example, a
        ' 30 by 60 unit gives 90.
        dWindowPerim = dBaseWidth + dBaseHeight

        '//Case 2583
        'Get Panels Wide Question Value
        If oWindow.ParentWindowset IsNot Nothing AndAlso oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing Then
            dPanelWideAnswer = oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
        End If

        sSubUnitPanelStyle = ""
        ' Under Option Strict Off, the Single is compared with the strings "1" and "2" by numeric
        ' conversion. Only the SDLT value is tested later, in the stained fiberglass panel branch.
        If sSashMaterial = "Fiberglass" Then
            If sProdNo = "SDLT" Then
                sSubUnitPanelStyle = "SDLT"
            ElseIf dPanelWideAnswer = "1" Then
                sSubUnitPanelStyle = "SDOOR"
            ElseIf dPanelWideAnswer = "2" Then

                sSubUnitPanelStyle = "DDOOR"
            End If
        End If

        ' // Case 2644 - Set the New Variables
        sWhiteFrame = "-"
        sWhiteNearSash = "-"
        sWhiteFarSash = "-"
        sColor = ""

        ' White detection runs only when at least one finish is Colored Prefinish. A white frame
        ' color answer marks sWhiteNearSash, a white sash color marks sWhiteFarSash, and a white
        ' general color marks sWhiteFrame. sColor is overwritten by each block and only holds the
        ' value being tested.
        If sTempFinish = "Colored Prefinish" Or sTempFinish3 = "Colored Prefinish" Or sTempFinish2 = "Colored Prefinish" Then
            If Not sTempColor3 = "" And sTempFinish3 = "Colored Prefinish" Then
                sColor = sTempColor3
                If sColor = "Bright White" Or sColor = "Ultra Pure White" Then
                    sWhiteNearSash = "white"
                End If
            End If

            If Not sTempColor2 = "" And sTempFinish2 = "Colored Prefinish" Then
                sColor = sTempColor2
                If sColor = "Bright White" Or sColor = "Ultra Pure White" Then
                    sWhiteFarSash = "white"
                End If
            End If
            If sTempColor <> "" Then
                sColor = sTempColor
                If sColor = "Bright White" Or sColor = "Ultra Pure White" Then
                    sWhiteFrame = "white"
                End If
            End If
            ' For any direct set type, a white frame color marks both sash sides white. Unlike the
            ' first block, this does not check that the frame finish is Colored Prefinish.
            If bIsVistaLuxeDirectSet = True Or bIsDirectSet = True Or bIsVistaLuxeCasementAwningDirectSet = True Then
                sColor = sTempColor3
                If sColor = "Bright White" Or sColor = "Ultra Pure White" Then
                    sWhiteNearSash = "white"
                    sWhiteFarSash = "white"
                End If
            End If

            ' Loose frame or loose sash units copy the one white side to the other, and two white
            ' sides make the frame white. sWhiteFrame is the only flag the final multiplier reads.
            ' Example: a loose frame with a white frame color sets near, then far, then frame.
            If bIsLooseFrame = True And sWhiteNearSash = "white" Then
                sWhiteFarSash = "white"
            ElseIf bIsLooseSash = True And sWhiteFarSash = "white" Then
                sWhiteNearSash = "white"
            End If
            If sWhiteNearSash = "white" And sWhiteFarSash = "white" Then
                sWhiteFrame = "white"
            End If
        End If

        ' The white multiplier is always looked up, but it is applied at the end only when
        ' sWhiteFrame is "white".
        dWhiteFlag = oWindow.LookupPricingAttr(sFinish, "1766", "White", "-", iPriceBookID)

        ' bCaseNew means over the family's size limit and bCaseUnder means within it. When a
        ' family matches, exactly one is set. A unit in no listed family leaves both False, so it
        ' gets neither the oversize multiplier nor the Primed Latex flat rate.
        bCaseNew = False
        bCaseUnder = False
        ' 80-3-3 [5926]
        If (bIsCasement = True) _
        Or (bIsCasementBay = True) _
        Or (bIsCasementBow = True) _
        Or (bIsFrenchCasement = True) _
        Or (bIsInSwingCasement = True) _
        Or (bIsInSwingFrenchCasement = True) _
        Or (bIsTiltTurn = True) _
        Or (bIsDirectSet = True) _
        Or (bIsVistaLuxeDirectSet = True) _
        Or (bIsVistaLuxeCasementAwningDirectSet = True) Then
            ' Either dimension alone can exceed the limit. For example, 36 by 84 is under, while
            ' 36.5 by 60 is over.
            If dBaseWidth > 36 Or dBaseHeight > 84 Then
                bCaseNew = True
            End If
            If dBaseWidth <= 36 And dBaseHeight <= 84 Then
                bCaseUnder = True
            End If
        ElseIf bIsAwning = True Then
            If dBaseWidth > 48 Or dBaseHeight > 48 Then
                bCaseNew = True
            End If
            If dBaseWidth <= 48 And dBaseHeight <= 48 Then
                bCaseUnder = True
            End If

        ElseIf bIsTransomPicture = True Or bIsSlidingDoorTransom = True Or bIsSwingingDoorTransom = True Or bIsDoubleSingleHungStudio = True Or bIsDoubleSingleHungTransom = True Then
            If dBaseWidth > 101.5 Or dBaseHeight > 80.5 Then
                bCaseNew = True
            End If
            If dBaseWidth <= 101.5 And dBaseHeight <= 80.5 Then
                bCaseUnder = True
            End If
        ElseIf bIsDoubleHung = True _
        Or bIsSingleHung = True _
        Or bIsSashKit = True _
        Or bIsPocketWindow = True _
        Or bIsDoubleHungBay = True _
        Or bIsSingleHungBay = True Then
            If dBaseWidth > 45.5 Or dBaseHeight > 80.5 Then
                bCaseNew = True
            End If
            If dBaseWidth <= 45.5 And dBaseHeight <= 80.5 Then
                bCaseUnder = True
            End If
        ElseIf bIsSingleSliding = True _
        Or bIsDoubleSliding = True _
        Or bIsDoubleSlider = True Then
            If dBaseWidth > 95.5 Or dBaseHeight > 71.5 Then
                bCaseNew = True
            End If
            If dBaseWidth <= 95.5 And dBaseHeight <= 71.5 Then
                bCaseUnder = True
            End If
        ElseIf bIsTripleSliding = True Or bIsTripleSlider = True Then
            If dBaseWidth > 119.5 Or dBaseHeight > 71.5 Then
                bCaseNew = True
            End If
            If dBaseWidth <= 119.5 And dBaseHeight <= 71.5 Then
                bCaseUnder = True
            End If
        ElseIf bIsQuadSliding = True Then
            If dBaseWidth > 167.5 Or dBaseHeight > 71.5 Then
                bCaseNew = True
            End If
            If dBaseWidth <= 167.5 And dBaseHeight <= 71.5 Then
                bCaseUnder = True
            End If
        End If

        ' Windows whose frame and sash finishes are equal, and all direct set or sash kit windows,
        ' are priced once from a single finish. Other windows price frame and sash separately.
        If bIsWindow = True Then
            If sTempFinish3 = sTempFinish2 Or bIsDirectSet = True Or bIsVistaLuxeDirectSet = True Or bIsVistaLuxeCasementAwningDirectSet = True Or bIsSashKit = True Then
                ' Uses the frame finish, except that sash kits take the sash finish. This replaces
                ' the general finish answer read earlier, which no later lookup uses.
                sTempFinish = sTempFinish3
                If bIsSashKit = True Then
                    sTempFinish = sTempFinish2
                End If

                ' Each finish row supplies the Separate, Oversized, Direct Set and Shape
                ' multipliers, plus the per-inch rate in the "-" column.
                dFlatRate = oWindow.LookupPricingAttr(sTempFinish, "1766", "Separate", "-", iPriceBookID)
                dOversizeCalc = oWindow.LookupPricingAttr(sTempFinish, "1766", "Oversized", "-", iPriceBookID)
                dDirectSetCalc = oWindow.LookupPricingAttr(sTempFinish, "1766", "Direct Set", "-", iPriceBookID)
                dShapeCalc = oWindow.LookupPricingAttr(sTempFinish, "1766", "Shape", "-", iPriceBookID)
                dRatePerInch = oWindow.LookupPricingAttr(sTempFinish, "1766", "-", "-", iPriceBookID)

                dTotalFinishPrice1 = dWindowPerim * dRatePerInch

                ' Rectangles get the oversize multiplier only when bCaseNew is set. Any
                ' non-rectangle gets the shape multiplier whatever its size. A unit never gets
                ' both.
                If bCaseNew = True And bIsRectangle = True Then
                    dTotalFinishPrice1 = dTotalFinishPrice1 * dOversizeCalc
                Else
                    If bIsRectangle = False Then
                        dTotalFinishPrice1 = (dTotalFinishPrice1 * dShapeCalc)

                    End If
                End If
                ' The direct set multiplier stacks on the oversize or shape result.
                If bIsDirectSet = True Or bIsVistaLuxeDirectSet = True Or bIsVistaLuxeCasementAwningDirectSet = True Then
                    dTotalFinishPrice1 = dTotalFinishPrice1 * dDirectSetCalc
                End If

                ' In this combined branch, only sash kits get the Separate multiplier. Example: a
                ' result of 100 with Separate 1.2 becomes 120 for a complete unit or all location,
                ' and 60 for any other location.
                If bIsSashKit = True Then
                    '//[BAL-451] when sash location is all/kit or complete unit the Interior Finish adder is calculated for the full unit,
                    'otherwise for half of it.
                    If bIsCompleteUnit = True Or bIsSUAll = True Then
                        dTotalFinishPrice1 = dTotalFinishPrice1 * dFlatRate
                    Else

                        dTotalFinishPrice1 = (dTotalFinishPrice1 * dFlatRate) / 2

                    End If
                End If

                ' Primed Latex units within the size limit replace the whole computed amount with
                ' a fixed flat rate, discarding any shape, direct set or sash kit adjustment.
                If sTempFinish = "Primed Latex" Then
                    If bCaseUnder = True Then
                        dTotalFinishPrice1 = oWindow.LookupPricingAttr(sTempFinish, "1766", "Flat Rate", "-", iPriceBookID)
                    End If
                End If
            ElseIf sTempFinish3 <> sTempFinish2 Then

                dFlatRate = oWindow.LookupPricingAttr(sTempFinish3, "1766", "Separate", "-", iPriceBookID)
                dOversizeCalc = oWindow.LookupPricingAttr(sTempFinish3, "1766", "Oversized", "-", iPriceBookID)
                dDirectSetCalc = oWindow.LookupPricingAttr(sTempFinish3, "1766", "Direct Set", "-", iPriceBookID)
                dShapeCalc = oWindow.LookupPricingAttr(sTempFinish3, "1766", "Shape", "-", iPriceBookID)

                dRatePerInch = oWindow.LookupPricingAttr(sTempFinish3, "1766", "-", "-", iPriceBookID)

                ' Example: 90 inches at 0.5 per inch with Separate 1.1 gives 49.5 before any
                ' oversize or shape multiplier.
                dFrameFinishPrice = dWindowPerim * dRatePerInch * dFlatRate

                If bCaseNew = True And bIsRectangle = True Then
                    dFrameFinishPrice = dFrameFinishPrice * dOversizeCalc
                Else
                    If bIsRectangle = False Then
                        dFrameFinishPrice = (dFrameFinishPrice * dShapeCalc)
                    End If
                End If

                If bIsDirectSet = True Or bIsVistaLuxeDirectSet = True Or bIsVistaLuxeCasementAwningDirectSet = True Then
                Else
                    ' The sash lookups reuse the frame variables, so the frame price must be
                    ' finished above before these assignments replace the frame's values.
                    dFlatRate = oWindow.LookupPricingAttr(sTempFinish2, "1766", "Separate", "-", iPriceBookID)
                    dOversizeCalc = oWindow.LookupPricingAttr(sTempFinish2, "1766", "Oversized", "-", iPriceBookID)
                    dDirectSetCalc = oWindow.LookupPricingAttr(sTempFinish2, "1766", "Direct Set", "-", iPriceBookID)
                    dShapeCalc = oWindow.LookupPricingAttr(sTempFinish2, "1766", "Shape", "-", iPriceBookID)

                    dRatePerInch = oWindow.LookupPricingAttr(sTempFinish2, "1766", "-", "-", iPriceBookID)

                    dSashFinishPrice = dWindowPerim * dRatePerInch * dFlatRate

                    If bCaseNew = True And bIsRectangle = True Then
                        dSashFinishPrice = dSashFinishPrice * dOversizeCalc
                    Else
                        If bIsRectangle = False Then
                            dSashFinishPrice = (dSashFinishPrice * dShapeCalc)
                        End If
                    End If
                End If
                ' A loose frame takes only the frame part. A loose sash takes only the sash part,
                ' halved for any single or partial sash location. All other units add both parts.
                If bIsLooseFrame = True Then
                    dTotalFinishPrice1 = dFrameFinishPrice
                Else
                    If bIsLooseSash = True Then
                        'PP-360 AXH-634 Half price when only part of the sashes is included

                        If bIsSUBottom = True Or bIsSUCenter = True Or bIsSULeft = True _
                               Or bIsSULeftCenter = True Or bIsSURight = True _
                                Or bIsSURightCenter = True Or bIsSUTop = True Then
                            dTotalFinishPrice1 = dSashFinishPrice / 2
                        Else
                            dTotalFinishPrice1 = dSashFinishPrice
                        End If

                    Else
                        dTotalFinishPrice1 = dFrameFinishPrice + dSashFinishPrice
                    End If
                End If
            End If

        ElseIf bIsDoor = True Then
            ' The door adder is added once to each part that gets priced, so a complete unit with
            ' both finishes carries it twice.
            dCategoryCalc = oWindow.LookupPricingAttr(sFinish, "1767", "DoorAdder", "-", iPriceBookID)
            ' The door frame uses oWindow's own width plus height.
            dTotalPerim = dBaseWidth + dBaseHeight

            If bIsCompleteUnit = True Then

                ' PP-360 (AXH-588) adding sub unit width and height for door sash sub units
                For Each oTempSubUnit As AWindow In oWindow.SubUnits.GetByType(SubUnitTypes.Sash)
                    dSubWidth = oTempSubUnit.Width
                    dsubHeight = oTempSubUnit.Height

                    dTotalSub += dSubWidth + dsubHeight
                Next
                ' For fiberglass units flagged by bIsNewKDoorPanels, the sum is replaced by the
                ' computed sash size times the panel count. For example, (36 + 80) * 2 gives 232.
                If bIsNewKDoorPanels = True Then
                    If sSashMaterial = "Fiberglass" Then
                        dTotalSub = (dSashWidth + dSashHeight) * dPanelWideAnswer
                    End If
                End If

            ElseIf bIsLooseSash = True Then
                ' A loose sash counts only the sub-units that CC_IsSubUnitIncludedSash accepts.
                For Each oTempSubUnit As AWindow In oWindow.SubUnits.GetByType(SubUnitTypes.Sash)

                    If CSSharedFunctions.CC_IsSubUnitIncludedSash(oTempSubUnit) Then

                        dSubWidth = oTempSubUnit.Width
                        dsubHeight = oTempSubUnit.Height

                        dTotalSub += dSubWidth + dsubHeight
                    End If
                Next

                ' Fiberglass bIsNewKDoorPanels units again use the computed sash size. It is
                ' multiplied by the panel count only for the all location, so a partial location
                ' prices one panel's size.
                If bIsNewKDoorPanels = True Then
                    If sSashMaterial = "Fiberglass" Then
                        dTotalSub = dSashWidth + dSashHeight

                        If bIsSUAll = True Then
                            dTotalSub = dTotalSub * dPanelWideAnswer
                        End If
                    End If

                End If
            End If
            dSashPerim = dTotalSub

            ' Frame pricing needs a frame finish. The rate column depends on the panel count: 1,
            ' 2, 3, or 4 and up. Any other count, including 0 when the question is missing, leaves
            ' the frame price 0. Example: 2 wide at rate 0.4, perimeter 150 and adder 10 gives 70.
            If (bIsCompleteUnit = True Or bIsLooseFrame = True) And Not sTempFinish3 = "" Then
                If dPanelWideAnswer = 1 Then
                    dFrameFinishPrice = oWindow.LookupPricingAttr(sTempFinish3, "1767", "1wide", "-", iPriceBookID)
                    dFrameInteriorPrice = (dFrameFinishPrice * dTotalPerim) + dCategoryCalc
                ElseIf dPanelWideAnswer = 2 Then
                    dFrameFinishPrice = oWindow.LookupPricingAttr(sTempFinish3, "1767", "2wide", "-", iPriceBookID)
                    dFrameInteriorPrice = (dFrameFinishPrice * dTotalPerim) + dCategoryCalc
                ElseIf dPanelWideAnswer = 3 Then
                    dFrameFinishPrice = oWindow.LookupPricingAttr(sTempFinish3, "1767", "3wide", "-", iPriceBookID)
                    dFrameInteriorPrice = (dFrameFinishPrice * dTotalPerim) + dCategoryCalc
                ElseIf dPanelWideAnswer >= 4 Then
                    dFrameFinishPrice = oWindow.LookupPricingAttr(sTempFinish3, "1767", "4wide", "-", iPriceBookID)
                    dFrameInteriorPrice = (dFrameFinishPrice * dTotalPerim) + dCategoryCalc
                End If

            End If

            ' The sash column is chosen by panel style first, then by model, so a Full Lite style
            ' uses the Full column even when the model is SDLT.
            If (bIsCompleteUnit = True Or bIsLooseSash = True) And Not sTempFinish2 = "" Then
                'Case 2754
                If sPanelType = "Full Lite" Then
                    dSashFinishPrice = oWindow.LookupPricingAttr(sTempFinish2, "1767", "Full", "-", iPriceBookID)
                    dSashInteriorPrice = (dSashFinishPrice * dSashPerim) + dCategoryCalc
                ElseIf sProdNo = "SDLT" Then
                    dSashFinishPrice = oWindow.LookupPricingAttr(sTempFinish2, "1767", "SDLT", "-", iPriceBookID)
                    dSashInteriorPrice = (dSashFinishPrice * dSashPerim) + dCategoryCalc
                Else
                    dSashFinishPrice = oWindow.LookupPricingAttr(sTempFinish2, "1767", "Panel", "-", iPriceBookID)
                    dSashInteriorPrice = (dSashFinishPrice * dSashPerim) + dCategoryCalc
                End If

                ' PP-5315 Update 2020 M&M interior finish pricing
                If bIsNewKDoorPanels = True Then
                    If sSashMaterial = "Fiberglass" Then
                        If sTempFinish2 = "Stained" Then
                            If (bIsCompleteUnit = True Or bIsLooseSash = True) And Not sSubUnitPanelStyle = "SDLT" Then
                                dTotalPanelFinishPrice = oWindow.LookupPricingAttr("Panel Stain", "637", "-", "-", iPriceBookID)
                                dPanelDiscount = oMainWindow.LookupPricingAttr("Discount", "635", "-", "-", iPriceBookID)
                                dSashInteriorPrice = dTotalPanelFinishPrice / dPanelDiscount
                            ElseIf (bIsCompleteUnit = True Or bIsLooseSash = True) And sSubUnitPanelStyle = "SDLT" Then
                                dTotalSLPanelFinishPrice = oWindow.LookupPricingAttr("SL Panel Stain", "637", "-", "-", iPriceBookID)
                                dSLPanelDiscount = oMainWindow.LookupPricingAttr("Discount", "635", "-", "-", iPriceBookID)
                                dSashInteriorPrice = dTotalSLPanelFinishPrice / dSLPanelDiscount

                            End If
                            ' And binds tighter than Or, so this multiplies by the panel count for
                            ' every complete unit, but for a loose sash only at the all location.
                            ' Example: a stain price of 300 over a discount of 0.5 gives 600, and
                            ' 2 panels make it 1200.
                            If bIsCompleteUnit = True Or bIsLooseSash = True And bIsSUAll = True Then
                                dSashInteriorPrice = dSashInteriorPrice * dPanelWideAnswer
                            End If
                        End If
                    End If
                End If

            End If
            ' Frame and sash parts are added. A part whose finish answer is empty, or whose unit
            ' type excludes it, stays 0.
            dTotalFinishPrice1 = dFrameInteriorPrice + dSashInteriorPrice
        End If
        ' A unit that is neither window nor door reaches here with a total of 0.
        If sWhiteFrame = "white" Then
            dTotalFinishPrice1 = dTotalFinishPrice1 * dWhiteFlag
        End If
        ' Rounded by the shared helper with a step of 1 in the nearest direction before being
        ' returned.
        dTotalFinishPrice1 = SharedLibrary.MathHelpers.Round(dTotalFinishPrice1, 1.0!, RoundDirection.Nearest)
        InteriorFinishPrice2020 = dTotalFinishPrice1
    End Function


#End Region

End Class
