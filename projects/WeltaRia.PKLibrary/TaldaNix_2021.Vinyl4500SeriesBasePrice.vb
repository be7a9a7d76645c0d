' Computes a base unit price for one window or door configuration. It reads question answers and
' classification flags from the window, turns them into lookup keys, and multiplies size-derived
' quantities by rates from oWindow.LookupPricingAttr. A general pass prices complete units, loose
' frames and loose sashes as rounded area times a list rate. Two later blocks then reprice sliding
' doors and transoms from scratch: commercial-performance units use key 1684, and the zone-priced
' cases use key 1685, each as UI times a UI rate plus glass square footage times a square-foot
' rate, with oversize and frame/sash multipliers. Each block reassigns dUIPrice, so the last block
' whose condition holds sets the result, and a final step divides loose tilt-slide sash prices by
' the panel count.
Imports System.Math
Imports WeltaRia.VSACommon
Imports WeltaRia.PKLibrary.CSSharedFunctions

Partial Public Class TaldaNix_2021
    Inherits VSAPKLibrary

#Region "Forgent Functions"
#Region "Forgent Prices"

    ''' <summary>
    ''' Returns a Single, and the only exit is the assignment to the function name at the end, so a
    ''' configuration that matches no pricing branch returns 0 rather than raising an error. oWindow
    ''' is dereferenced at once without a check, so it must not be null; oCommon is only forwarded
    ''' to the zone lookup on the root window.
    ''' </summary>
    Private Function Vinyl4500SeriesBasePrice(ByVal oCommon As WeltaRia.VSACommon, ByVal oWindow As WeltaRia.Window) As Single
        ' dUIPrice is the running result that each pricing block below overwrites or scales.
        ' dListPrice holds the most recent per-square-foot rate from the general lookup and stays
        ' 0 if no general branch runs.
        Dim dUIPrice As Single = 0
        Dim dListPrice As Single = 0
        Dim iPriceBookID As Integer

        ' Follows ParentWindow links until reaching a window with no parent, so oParent is the
        ' root of the window tree, or oWindow itself when it has no parent. The zone custom lookup
        ' below runs against this root, while every question answer and dimension is read from
        ' oWindow.
        Dim oParent As Window = oWindow
        While Not oParent.ParentWindow Is Nothing
            oParent = oParent.ParentWindow
        End While

        ' One price book ID, taken from the window's library object, is passed to every
        ' LookupPricingAttr call, so all rates and factors in this method come from the same book.
        iPriceBookID = GetPriceBookID(oWindow.LibraryObject)

        ' Five answers drive key selection. Performance decides between commercial and zone
        ' pricing and sets the IP or Blast suffix. Glass picks the glass key and can zero the
        ' glass cost. The PTAC louver answer can force the no-glass key, and Hinging picks the
        ' active or fixed suffix for exterior doors.
        Dim gasType As String = GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance")
        Dim argon As String = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass")
        Dim LiteCut As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model")
        Dim ptacLouver As String = GetQuestionCurrentBackEndValue(oWindow, "PTAC", "PTAC Louver")
        Dim hinging As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging")

        ' Resolved on the root window. The zone-priced sliding-door block compares this value with
        ' FORGENT-IP10, -IP15, -IP20, -IP25 and -IP30 to choose the SqftList10 to SqftList30 rate
        ' column. Any other value leaves both price components of that block at 0.
        Dim WidthList As String = CustomString("ReturnForgentImpactPriceZone", oCommon, oParent)
        Dim SeriesName As String = oWindow.SeriesName

        ' Each classification flag is computed once here and reused by the branching below.
        ' Changing the keys later does not recompute any of them.
        Dim is4500Fixed As Boolean = CC_Is4500Fixed(oWindow)
        Dim isForgent As Boolean = CC_IsForgent(oWindow)
        Dim isSlidingDoor As Boolean = CC_IsSlidingDoor(oWindow)
        Dim isSlidingDoorTransom As Boolean = CC_IsSlidingDoorTransom(oWindow)
        Dim isExteriorDoor As Boolean = CC_IsExteriorDoor(oWindow)
        Dim isTiltSlideDoor As Boolean = CC_IsTiltSlideDoor(oWindow)
        Dim isFSCSlidingDoor As Boolean = CC_IsFSCSlidingDoor(oWindow)
        Dim isFSCSlidingDoorTransom As Boolean = CC_IsFSCSlidingDoorTransom(oWindow)
        Dim isRadiusHead As Boolean = CC_IsRadiusHead(oWindow)
        Dim isGeometric As Boolean = CC_IsGeometric(oWindow)
        Dim isTwoWide As Boolean = CC_IsTwoWide(oWindow)
        Dim isThreeWide As Boolean = CC_IsThreeWide(oWindow)
        Dim isFourWide As Boolean = CC_IsFourWide(oWindow)
        Dim isCompleteUnit As Boolean = CC_IsCompleteUnit(oWindow)
        Dim isLooseFrame As Boolean = CC_IsLooseFrame(oWindow)
        Dim isLooseSash As Boolean = CC_IsLooseSash(oWindow)
        Dim isSUAll As Boolean = CC_IsSUAll(oWindow)
        Dim isSULeft As Boolean = CC_IsSULeft(oWindow)
        Dim isSURight As Boolean = CC_IsSURight(oWindow)
        Dim isSUCenter As Boolean = CC_IsSUCenter(oWindow)
        Dim isSULeftCenter As Boolean = CC_IsSULeftCenter(oWindow)
        Dim isSURightCenter As Boolean = CC_IsSURightCenter(oWindow)
        Dim isOversized As Boolean = CC_IsOversized(oWindow)

        ' glassOrHardware stays as a dash unless the Performance answer names impact, hurricane
        ' zone or blast. needsGlass is always replaced below. productLine stays a single space if
        ' no product-line branch matches, and that space is then used as a lookup key.
        Dim glassOrHardware As String = "-"
        Dim needsGlass As String = " "
        Dim productLine As String = " "

        ' Stays 0 when the window has no parent windowset or no Number of Panels Wide question.
        ' With 0, none of the 1, 2, 3 or 4 panel branches in the sliding-door blocks match, so
        ' those blocks keep the earlier price except for the commercial transom step and the frame
        ' and sash multipliers.
        Dim numPanelsWide As Single
        If oWindow.ParentWindowset IsNot Nothing AndAlso oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing Then
            numPanelsWide = oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
        End If

        Dim callWidth As String = ""
        If oWindow.Dimensions("Call Width") IsNot Nothing AndAlso oWindow.Dimensions("Call Width").CurrentAnswer IsNot Nothing Then
            callWidth = oWindow.Dimensions("Call Width").CurrentAnswer.DisplayName
        End If
        Dim callHeight As String = ""
        If oWindow.Dimensions("Call Height") IsNot Nothing AndAlso oWindow.Dimensions("Call Height").CurrentAnswer IsNot Nothing Then
            callHeight = oWindow.Dimensions("Call Height").CurrentAnswer.DisplayName
        End If

        ' Area in square feet from the nominal size. For example, 35.5 x 79.5 gives 2822.25 / 144
        ' = 19.599, which is passed with a 0.01 increment and becomes 19.60. The general complete,
        ' frame and sash pricing multiplies this value by its list rate.
        Dim area As Single = 0
        area = oWindow.Width * oWindow.Height / 144
        area = SharedLibrary.MathHelpers.Round(area, 0.01)

        ' UI adds half an inch to each of width and height before summing them, so a 35.5 x 79.5
        ' unit gives 36 + 80 = 116. Both sliding-door blocks multiply this by their UIList rates.
        Dim UI As Single = 0
        UI = oWindow.Width + 0.5 + oWindow.Height + 0.5
        Dim widthMarkup As Single = 0
        Dim heightMarkup As Single = 0
        If (isFSCSlidingDoor Or isFSCSlidingDoorTransom) And LiteCut = "Complementary Forgent - Glastra" Then
            widthMarkup = oWindow.Width + 0.5
            heightMarkup = oWindow.Height + 0.5
        End If

        ' Glass square footage uses the same half-inch allowances and is not rounded. For the 35.5
        ' x 79.5 example it is 36 x 80 / 144 = 20.0. The sliding-door blocks multiply it by their
        ' SqftList rates.
        Dim sqft As Single = 0
        sqft = (oWindow.Width + 0.5) * (oWindow.Height + 0.5) / 144.0

        Dim bsWidth = CSSharedFunctions.CustomValue("GetNextLargestBSWidth", Nothing, oParent)
        Dim bsHeight = CSSharedFunctions.CustomValue("GetNextLargestBSHeight", Nothing, oParent)
        ' Insulated, Single Glazed or any loose frame gives INS, and everything else gives HK. The
        ' two checks below then override either value with NO, so a Glass answer containing No
        ' Glass, or a louver answer containing With, wins regardless of frame type. Because these
        ' are Contains tests, partial matches also count.
        If argon = "Insulated" Or argon = "Single Glazed" Or isLooseFrame Then
            needsGlass = "INS"
        Else
            needsGlass = "HK"
        End If

        If argon.Contains("No Glass") Then
            needsGlass = "NO"
        End If

        If ptacLouver.Contains("With") Then
            needsGlass = "NO"
        End If

        Dim md As String = needsGlass
        Dim gasMD As String = glassOrHardware
        ' The ElseIf chain stops at the first true test, so order sets precedence. A 4500 fixed
        ' unit that is neither radius nor geometric becomes Fixed. Any non-fixed unit that is not
        ' an exterior, tilt-slide or sliding door becomes TT, even if it is radius or geometric.
        ' Radius and Geo are reached only by 4500 fixed units of those shapes that are not doors.
        If is4500Fixed And Not isRadiusHead And Not isGeometric Then
            productLine = "Fixed"
        ElseIf Not is4500Fixed And Not isExteriorDoor And Not isTiltSlideDoor And Not isSlidingDoor Then
            productLine = "TT"
        ElseIf isExteriorDoor Then
            productLine = "XD"
        ElseIf isSlidingDoor Then
            productLine = "SlidingDoor"
        ElseIf isTiltSlideDoor Then
            productLine = "TiltSlide"
        ElseIf isRadiusHead Then
            productLine = "Radius"
        ElseIf isGeometric Then
            productLine = "Geo"
        End If

        ' Any Performance answer mentioning Impact or Hurricane Zone gets IP. Blast applies only
        ' when neither of those appears, and all other answers keep the dash.
        If gasType.Contains("Impact") Or gasType.Contains("Hurricane Zone") Then
            glassOrHardware = "IP"
        ElseIf gasType.Contains("Blast") Then
            glassOrHardware = "Blast"
        End If


        ' When glass is excluded, the suffix returns to a dash, so impact and blast answers do not
        ' change the key of a no-glass unit.
        If needsGlass = "NO" Then
            glassOrHardware = "-"
        End If

        ' Only exterior-door units that are loose sash or have no glass get a suffix. A unit that
        ' is not two-wide uses the Hinging code: S gives -FIXED, L or R gives -ACTIVE, and any
        ' other code adds nothing. A two-wide unit matches the primary side with the selected
        ' sash. For example, Primary Left with the left sash selected gives -ACTIVE, and Primary
        ' Left with the right sash selected gives -FIXED.
        If (isLooseSash Or needsGlass = "NO") And productLine = "XD" Then
            If isExteriorDoor Then
                If (Not isTwoWide) Then
                    If (hinging = "S") Then
                        productLine &= "-FIXED"
                    ElseIf (hinging = "L" Or hinging = "R") Then
                        productLine &= "-ACTIVE"
                    End If
                ElseIf (isTwoWide) Then
                    If (hinging.Contains("Primary Left") And isSULeft) Then
                        productLine &= "-ACTIVE"
                    ElseIf (hinging.Contains("Primary Right") And isSURight) Then
                        productLine &= "-ACTIVE"
                    ElseIf (hinging.Contains("Primary Left") And isSURight) Then
                        productLine &= "-FIXED"
                    ElseIf (hinging.Contains("Primary Right") And isSULeft) Then
                        productLine &= "-FIXED"
                    End If
                End If
            End If
        End If


        ' At most one of three list-rate lookups runs, tested in this order: complete units other
        ' than sliding doors, then loose frames, then loose sashes. The second argument is the
        ' pricing key for that unit type. A loose sash whose product line is exactly XD with all
        ' sashes selected is left out here, because it is priced as an active-plus-fixed pair
        ' below. When no branch matches, dListPrice stays 0.
        If isCompleteUnit And Not isSlidingDoor Then
            dListPrice = oWindow.LookupPricingAttr(needsGlass, "589", productLine, glassOrHardware, iPriceBookID)

        ElseIf isLooseFrame Then
            dListPrice = oWindow.LookupPricingAttr(needsGlass, "600", productLine, glassOrHardware, iPriceBookID)

        ElseIf isLooseSash And Not (isSUAll And productLine = "XD") Then
            dListPrice = oWindow.LookupPricingAttr(needsGlass, "601", productLine, glassOrHardware, iPriceBookID)

        End If


        ' General price is area times rate. For example, 19.60 square feet at a rate of 25 gives
        ' 490. The sliding-door blocks below can replace this value entirely.
        dUIPrice = area * dListPrice
        dUIPrice = SharedLibrary.MathHelpers.Round(dUIPrice)

        ' Runs only while productLine is still exactly XD, meaning no -ACTIVE or -FIXED suffix was
        ' added above. The pair reuses key 601, first with XD-ACTIVE and then with XD-FIXED in the
        ' glass/hardware slot. The two area-times-rate results are added, and the sum is rounded
        ' once. glassOrHardware stays XD-FIXED afterwards but is not read again.
        If (isLooseSash And isSUAll And productLine = "XD") Then
            'Active
            glassOrHardware = "XD-ACTIVE"
            dListPrice = oWindow.LookupPricingAttr(needsGlass, "601", productLine, glassOrHardware, iPriceBookID)
            dUIPrice = area * dListPrice
            'Fixed
            glassOrHardware = "XD-FIXED"
            dListPrice = oWindow.LookupPricingAttr(needsGlass, "601", productLine, glassOrHardware, iPriceBookID)
            Dim dFixedPrice = area * dListPrice
            dUIPrice += dFixedPrice
            dUIPrice = SharedLibrary.MathHelpers.Round(dUIPrice)
        End If


        ' Commercial Performance sliding doors and transoms are repriced from scratch with key
        ' 1684. The price is UI times a UIList rate plus glass square footage times a SqftList
        ' rate, with an Oversized multiplier past the size limits. The panel-count steps run one
        ' after another and each reassigns dUIPrice. For a transom with two or more panels, the
        ' later panel step therefore replaces the transom result.
        If (isSlidingDoor Or isSlidingDoorTransom) And gasType = "Commercial Performance" Then

            ' All three values are reset to 0 on each entry. A panel step whose size branch does
            ' not match contributes 0 until its oversize step reassigns the price.
            Dim dfinalPrice As Single = 0
            Dim dfinalLitePrice As Single = 0
            Dim dPrice As Single = 0

            ' Transoms and single panels start from the 1Wide UI and square-foot rates. With the
            ' 116 UI and 20 square-foot example, this is 116 x UI rate + 20 x square-foot rate.
            If (isSlidingDoorTransom Or numPanelsWide = 1) Then
                'each sash is like the arch 1684KITT
                dfinalPrice = UI * oWindow.LookupPricingAttr("UIList", "1684", "-", "1Wide", iPriceBookID)
                dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList", "1684", "-", "1Wide", iPriceBookID)
                ' This is an equality test, unlike the Contains used for needsGlass, so the glass
                ' cost is dropped only when the Glass answer is exactly No Glass.
                If (argon = "No Glass") Then
                    dfinalLitePrice = 0
                End If
                dUIPrice = dfinalPrice + dfinalLitePrice
                ' A transom wider than 95.5 or taller than 29.5 is recomputed with the same rates
                ' times the Oversized factor. For example, a base of 500 with a factor of 1.1
                ' gives 550.
                If (isSlidingDoorTransom AndAlso (oWindow.Width > 95.5 Or oWindow.Height > 29.5)) Then
                    dfinalPrice = UI * oWindow.LookupPricingAttr("UIList", "1684", "-", "1Wide", iPriceBookID)
                    dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList", "1684", "-", "1Wide", iPriceBookID)
                    dPrice = oWindow.LookupPricingAttr("Oversized", "1684", "-", "-", iPriceBookID)
                    If (argon = "No Glass") Then
                        dfinalLitePrice = 0
                    End If
                    dUIPrice = (dfinalPrice + dfinalLitePrice) * dPrice
                End If

                ' A single panel wider than 47.5 or taller than 95.5 gets the same oversize
                ' recomputation. If a one-panel transom trips both checks, this one runs second
                ' and writes the same value.
                If (numPanelsWide = 1 AndAlso (oWindow.Width > 47.5 Or oWindow.Height > 95.5)) Then
                    dfinalPrice = UI * oWindow.LookupPricingAttr("UIList", "1684", "-", "1Wide", iPriceBookID)
                    dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList", "1684", "-", "1Wide", iPriceBookID)
                    dPrice = oWindow.LookupPricingAttr("Oversized", "1684", "-", "-", iPriceBookID)
                    If (argon = "No Glass") Then
                        dfinalLitePrice = 0
                    End If
                    dUIPrice = (dfinalPrice + dfinalLitePrice) * dPrice
                End If
                ' Rounds the transom or single-panel result. A later panel step can still replace
                ' it when the transom has more panels.
                dUIPrice = SharedLibrary.MathHelpers.Round(dUIPrice)

            End If

            ' Two panels choose a size key by width: up to 59.5 uses 5-0, up to 71.5 uses 6-0, and
            ' up to 95.5 uses 8-0, so a width of 65 falls in 6-0. A width over 95.5 matches none
            ' of these, so its base is 0 until the oversize step prices it at 8-0 rates times the
            ' Oversized factor. That step also applies to any height over 95.5.
            If (numPanelsWide = 2) Then
                'non 4500 uiprice if GT6ft are over 59.5 uiprice then the next size up
                If (oWindow.Width <= 59.5) Then
                    dfinalPrice = UI * oWindow.LookupPricingAttr("UIList", "1684", "5-0", "2Wide", iPriceBookID)
                    dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList", "1684", "5-0", "2Wide", iPriceBookID)
                ElseIf (oWindow.Width <= 71.5) Then
                    dfinalPrice = UI * oWindow.LookupPricingAttr("UIList", "1684", "6-0", "2Wide", iPriceBookID)
                    dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList", "1684", "6-0", "2Wide", iPriceBookID)
                ElseIf (oWindow.Width <= 95.5) Then
                    dfinalPrice = UI * oWindow.LookupPricingAttr("UIList", "1684", "8-0", "2Wide", iPriceBookID)
                    dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList", "1684", "8-0", "2Wide", iPriceBookID)
                End If
                If (argon = "No Glass") Then
                    dfinalLitePrice = 0
                End If
                dUIPrice = dfinalPrice + dfinalLitePrice
                If (oWindow.Width > 95.5 Or oWindow.Height > 95.5) Then
                    dfinalPrice = UI * oWindow.LookupPricingAttr("UIList", "1684", "8-0", "2Wide", iPriceBookID)
                    dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList", "1684", "8-0", "2Wide", iPriceBookID)
                    dPrice = oWindow.LookupPricingAttr("Oversized", "1684", "-", "-", iPriceBookID)
                    If (argon = "No Glass") Then
                        dfinalLitePrice = 0
                    End If
                    dUIPrice = (dfinalPrice + dfinalLitePrice) * dPrice
                End If
                dUIPrice = SharedLibrary.MathHelpers.Round(dUIPrice)
            End If

            ' Three panels have a single 9-0 key. Widths up to 107.5 use 9-0 rates, and a width
            ' over 107.5 or a height over 95.5 repeats those rates times the Oversized factor. A
            ' wider unit's base stays 0 until that step.
            If numPanelsWide = 3 Then
                'non-4500 is a custom width, if GT 9ft then it is oversized
                If (oWindow.Width <= 107.5) Then
                    dfinalPrice = UI * oWindow.LookupPricingAttr("UIList", "1684", "9-0", "3Wide", iPriceBookID)
                    dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList", "1684", "9-0", "3Wide", iPriceBookID)
                End If
                If (argon = "No Glass") Then
                    dfinalLitePrice = 0
                End If
                dUIPrice = dfinalPrice + dfinalLitePrice
                If (oWindow.Width > 107.5 Or oWindow.Height > 95.5) Then
                    dfinalPrice = UI * oWindow.LookupPricingAttr("UIList", "1684", "9-0", "3Wide", iPriceBookID)
                    dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList", "1684", "9-0", "3Wide", iPriceBookID)
                    dPrice = oWindow.LookupPricingAttr("Oversized", "1684", "-", "-", iPriceBookID)
                    If (argon = "No Glass") Then
                        dfinalLitePrice = 0
                    End If
                    dUIPrice = (dfinalPrice + dfinalLitePrice) * dPrice
                End If
                dUIPrice = SharedLibrary.MathHelpers.Round(dUIPrice)
            End If

            ' Four panels use the 12-0 key, with limits of 143.5 wide and 95.5 high, in the same
            ' pattern as three panels. This step does not round its own result and relies on the
            ' rounding after the multipliers below.
            If numPanelsWide = 4 Then
                'non-4500 is a custom width, if GT12ft or GT 8ft high then it is oversized
                If (oWindow.Width <= 143.5) Then
                    dfinalPrice = UI * oWindow.LookupPricingAttr("UIList", "1684", "12-0", "4Wide", iPriceBookID)
                    dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList", "1684", "12-0", "4Wide", iPriceBookID)
                End If
                If (argon = "No Glass") Then
                    dfinalLitePrice = 0
                End If
                dUIPrice = dfinalPrice + dfinalLitePrice

                If (oWindow.Width > 143.5 Or oWindow.Height > 95.5) Then
                    dfinalPrice = UI * oWindow.LookupPricingAttr("UIList", "1684", "12-0", "4Wide", iPriceBookID)
                    dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList", "1684", "12-0", "4Wide", iPriceBookID)
                    dPrice = oWindow.LookupPricingAttr("Oversized", "1684", "-", "-", iPriceBookID)
                    If (argon = "No Glass") Then
                        dfinalLitePrice = 0
                    End If
                    dUIPrice = (dfinalPrice + dfinalLitePrice) * dPrice
                End If
            End If

            'frame sash add ons
            If (isLooseFrame) Then
                ' These add-ons scale the whole unit price rather than adding an amount. A loose
                ' frame is multiplied by FrameOnly, a loose sash with any single or
                ' paired-position selection by SashOnly, and a loose sash with all positions by
                ' SashPairOnly. The tests are independent, so overlapping flags would apply more
                ' than one factor.
                dUIPrice = dUIPrice * oWindow.LookupPricingAttr("FrameOnly", "1684", "-", "-", iPriceBookID)
            End If
            If (isLooseSash And (isSULeft Or isSURight Or isSUCenter Or isSULeftCenter Or isSURightCenter)) Then
                dUIPrice = dUIPrice * oWindow.LookupPricingAttr("SashOnly", "1684", "-", "-", iPriceBookID)
            End If
            If (isLooseSash And isSUAll) Then
                dUIPrice = dUIPrice * oWindow.LookupPricingAttr("SashPairOnly", "1684", "-", "-", iPriceBookID)
            End If
            ' Rounds again after the multipliers, which also covers the unrounded four-panel
            ' result.
            dUIPrice = SharedLibrary.MathHelpers.Round(dUIPrice)

        End If

        'rest of the non-4500 slider are not oversized unitprice and the rest of the lites are sqft price + a oversize markup	
        '4500 Forgent sidelite	
        If (isFSCSlidingDoor Or isFSCSlidingDoorTransom Or SeriesName = "Teutonic Series" And (isSlidingDoor Or isSlidingDoorTransom)) And Not gasType = "Commercial Performance" Then
            Dim dfinalSidePrice As Single = 0
            Dim dfinalLitePrice As Single = 0
            ' The 1685 Oversized factor is fetched once for all panel branches. It applies only
            ' when isOversized is set, independently of the width and height breaks used to pick
            ' rate branches.
            Dim dOversizeMarkup As Single = oWindow.LookupPricingAttr("Oversized", "1685", "-", "-", iPriceBookID)

            ' For one panel, the zone picks the SqftList column and width picks the size key: 2-6
            ' up to 29.5, 3-0 up to 35.5, and 4-0 up to 47.5, each only while height is at most
            ' 95.5. The UIList rate is the same 1Wide value in every branch. Anything wider or
            ' taller falls to the last branch at 4-0, so a 33 x 100 unit uses the 4-0 glass rate
            ' rather than 3-0.
            If (numPanelsWide = 1) Then
                If (WidthList = "FORGENT-IP10") Then
                    If (oWindow.Width <= 29.5 And oWindow.Height <= 95.5) Then
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList10", "1685", "2-6", "1Wide", iPriceBookID)
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "-", "1Wide", iPriceBookID)
                    ElseIf (oWindow.Width <= 35.5 And oWindow.Height <= 95.5) Then
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList10", "1685", "3-0", "1Wide", iPriceBookID)
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "-", "1Wide", iPriceBookID)
                    ElseIf (oWindow.Width <= 47.5 And oWindow.Height <= 95.5) Then
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList10", "1685", "4-0", "1Wide", iPriceBookID)
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "-", "1Wide", iPriceBookID)
                    ElseIf (oWindow.Width > 47.5 Or oWindow.Height > 95.5) Then
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "-", "1Wide", iPriceBookID)
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList10", "1685", "4-0", "1Wide", iPriceBookID)
                    End If
                End If

                If (WidthList = "FORGENT-IP15") Then
                    If (oWindow.Width <= 29.5 And oWindow.Height <= 95.5) Then
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList15", "1685", "2-6", "1Wide", iPriceBookID)
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "-", "1Wide", iPriceBookID)
                    ElseIf (oWindow.Width <= 35.5 And oWindow.Height <= 95.5) Then
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList15", "1685", "3-0", "1Wide", iPriceBookID)
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "-", "1Wide", iPriceBookID)
                    ElseIf (oWindow.Width <= 47.5 And oWindow.Height <= 95.5) Then
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList15", "1685", "4-0", "1Wide", iPriceBookID)
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "-", "1Wide", iPriceBookID)
                    ElseIf (oWindow.Width > 47.5 Or oWindow.Height > 95.5) Then
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "-", "1Wide", iPriceBookID)
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList15", "1685", "4-0", "1Wide", iPriceBookID)
                    End If
                End If

                If (WidthList = "FORGENT-IP20") Then
                    If (oWindow.Width <= 29.5 And oWindow.Height <= 95.5) Then
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList20", "1685", "2-6", "1Wide", iPriceBookID)
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "-", "1Wide", iPriceBookID)
                    ElseIf (oWindow.Width <= 35.5 And oWindow.Height <= 95.5) Then
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList20", "1685", "3-0", "1Wide", iPriceBookID)
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "-", "1Wide", iPriceBookID)
                    ElseIf (oWindow.Width <= 47.5 And oWindow.Height <= 95.5) Then
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList20", "1685", "4-0", "1Wide", iPriceBookID)
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "-", "1Wide", iPriceBookID)
                    ElseIf (oWindow.Width > 47.5 Or oWindow.Height > 95.5) Then
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "-", "1Wide", iPriceBookID)
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList20", "1685", "4-0", "1Wide", iPriceBookID)
                    End If
                End If

                If (WidthList = "FORGENT-IP25") Then
                    If (oWindow.Width <= 29.5 And oWindow.Height <= 95.5) Then
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList25", "1685", "2-6", "1Wide", iPriceBookID)
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "-", "1Wide", iPriceBookID)
                    ElseIf (oWindow.Width <= 35.5 And oWindow.Height <= 95.5) Then
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList25", "1685", "3-0", "1Wide", iPriceBookID)
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "-", "1Wide", iPriceBookID)
                    ElseIf (oWindow.Width <= 47.5 And oWindow.Height <= 95.5) Then
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList25", "1685", "4-0", "1Wide", iPriceBookID)
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "-", "1Wide", iPriceBookID)
                    ElseIf (oWindow.Width > 47.5 Or oWindow.Height > 95.5) Then
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "-", "1Wide", iPriceBookID)
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList25", "1685", "4-0", "1Wide", iPriceBookID)
                    End If
                End If

                If (WidthList = "FORGENT-IP30") Then
                    If (oWindow.Width <= 29.5 And oWindow.Height <= 95.5) Then
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList30", "1685", "2-6", "1Wide", iPriceBookID)
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "-", "1Wide", iPriceBookID)
                    ElseIf (oWindow.Width <= 35.5 And oWindow.Height <= 95.5) Then
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList30", "1685", "3-0", "1Wide", iPriceBookID)
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "-", "1Wide", iPriceBookID)
                    ElseIf (oWindow.Width <= 47.5 And oWindow.Height <= 95.5) Then
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList30", "1685", "4-0", "1Wide", iPriceBookID)
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "-", "1Wide", iPriceBookID)
                    ElseIf (oWindow.Width > 47.5 Or oWindow.Height > 95.5) Then
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "-", "1Wide", iPriceBookID)
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList30", "1685", "4-0", "1Wide", iPriceBookID)
                    End If
                End If
                ' The UI and glass parts are summed and scaled only when isOversized is set. For
                ' example, 300 + 200 = 500, and a factor of 1.15 gives 575.
                If isOversized Then
                    dUIPrice = (dfinalSidePrice + dfinalLitePrice) * dOversizeMarkup
                Else
                    dUIPrice = dfinalSidePrice + dfinalLitePrice
                End If
                dUIPrice = SharedLibrary.MathHelpers.Round(dUIPrice)

            End If

            ' Two panels use the same width breaks as the commercial case, but here the UIList
            ' rate is also keyed by size. The last branch is reached only when width exceeds 95.5
            ' and prices at 8-0, so height alone never changes the branch.
            If (numPanelsWide = 2) Then
                If (WidthList = "FORGENT-IP10") Then
                    'if GT6ft are over 59.5 uiprice then the next size up
                    If (oWindow.Width <= 59.5) Then
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList10", "1685", "5-0", "2Wide", iPriceBookID)
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "5-0", "2Wide", iPriceBookID)
                    ElseIf (oWindow.Width <= 71.5) Then
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList10", "1685", "6-0", "2Wide", iPriceBookID)
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "6-0", "2Wide", iPriceBookID)
                    ElseIf (oWindow.Width <= 95.5) Then
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList10", "1685", "8-0", "2Wide", iPriceBookID)
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "8-0", "2Wide", iPriceBookID)
                    ElseIf (oWindow.Width > 95.5 Or oWindow.Height > 95.5) Then
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "8-0", "2Wide", iPriceBookID)
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList10", "1685", "8-0", "2Wide", iPriceBookID)
                    End If
                End If

                If (WidthList = "FORGENT-IP15") Then
                    If (oWindow.Width <= 59.5) Then
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList15", "1685", "5-0", "2Wide", iPriceBookID)
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "5-0", "2Wide", iPriceBookID)
                    ElseIf (oWindow.Width <= 71.5) Then
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList15", "1685", "6-0", "2Wide", iPriceBookID)
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "6-0", "2Wide", iPriceBookID)
                    ElseIf (oWindow.Width <= 95.5) Then
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList15", "1685", "8-0", "2Wide", iPriceBookID)
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "8-0", "2Wide", iPriceBookID)
                    ElseIf (oWindow.Width > 95.5 Or oWindow.Height > 95.5) Then
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "8-0", "2Wide", iPriceBookID)
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList15", "1685", "8-0", "2Wide", iPriceBookID)
                    End If
                End If

                If (WidthList = "FORGENT-IP20") Then
                    If (oWindow.Width <= 59.5) Then
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList20", "1685", "5-0", "2Wide", iPriceBookID)
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "5-0", "2Wide", iPriceBookID)
                    ElseIf (oWindow.Width <= 71.5) Then
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList20", "1685", "6-0", "2Wide", iPriceBookID)
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "6-0", "2Wide", iPriceBookID)
                    ElseIf (oWindow.Width <= 95.5) Then
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList20", "1685", "8-0", "2Wide", iPriceBookID)
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "8-0", "2Wide", iPriceBookID)
                    ElseIf (oWindow.Width > 95.5 Or oWindow.Height > 95.5) Then
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "8-0", "2Wide", iPriceBookID)
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList20", "1685", "8-0", "2Wide", iPriceBookID)
                    End If
                End If

                If (WidthList = "FORGENT-IP25") Then
                    If (oWindow.Width <= 59.5) Then
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList25", "1685", "5-0", "2Wide", iPriceBookID)
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "5-0", "2Wide", iPriceBookID)
                    ElseIf (oWindow.Width <= 71.5) Then
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList25", "1685", "6-0", "2Wide", iPriceBookID)
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "6-0", "2Wide", iPriceBookID)
                    ElseIf (oWindow.Width <= 95.5) Then
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList25", "1685", "8-0", "2Wide", iPriceBookID)
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "8-0", "2Wide", iPriceBookID)
                    ElseIf (oWindow.Width > 95.5 Or oWindow.Height > 95.5) Then
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "8-0", "2Wide", iPriceBookID)
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList25", "1685", "8-0", "2Wide", iPriceBookID)
                    End If
                End If

                If (WidthList = "FORGENT-IP30") Then
                    If (oWindow.Width <= 59.5) Then
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList30", "1685", "5-0", "2Wide", iPriceBookID)
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "5-0", "2Wide", iPriceBookID)
                    ElseIf (oWindow.Width <= 71.5) Then
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList30", "1685", "6-0", "2Wide", iPriceBookID)
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "6-0", "2Wide", iPriceBookID)
                    ElseIf (oWindow.Width <= 95.5) Then
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList30", "1685", "8-0", "2Wide", iPriceBookID)
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "8-0", "2Wide", iPriceBookID)
                    ElseIf (oWindow.Width > 95.5 Or oWindow.Height > 95.5) Then
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "8-0", "2Wide", iPriceBookID)
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList30", "1685", "8-0", "2Wide", iPriceBookID)
                    End If
                End If
                If isOversized Then
                    dUIPrice = (dfinalSidePrice + dfinalLitePrice) * dOversizeMarkup
                Else
                    dUIPrice = dfinalSidePrice + dfinalLitePrice
                End If
                dUIPrice = SharedLibrary.MathHelpers.Round(dUIPrice)

            End If

            ' Three panels use the 9-0 key in both branches, so the rates are the same whether or
            ' not width exceeds 107.5. Only isOversized adds the markup.
            If (numPanelsWide = 3) Then
                If (WidthList = "FORGENT-IP10") Then
                    If (oWindow.Width <= 107.5) Then
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList10", "1685", "9-0", "3Wide", iPriceBookID)
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "9-0", "3Wide", iPriceBookID)
                    ElseIf (oWindow.Width > 107.5 Or oWindow.Height > 95.5) Then
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "9-0", "3Wide", iPriceBookID)
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList10", "1685", "9-0", "3Wide", iPriceBookID)
                    End If
                End If

                If (WidthList = "FORGENT-IP15") Then
                    If (oWindow.Width <= 107.5) Then
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList15", "1685", "9-0", "3Wide", iPriceBookID)
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "9-0", "3Wide", iPriceBookID)
                    ElseIf (oWindow.Width > 107.5 Or oWindow.Height > 95.5) Then
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "9-0", "3Wide", iPriceBookID)
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList15", "1685", "9-0", "3Wide", iPriceBookID)
                    End If
                End If

                If (WidthList = "FORGENT-IP20") Then
                    If (oWindow.Width <= 107.5) Then
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList20", "1685", "9-0", "3Wide", iPriceBookID)
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "9-0", "3Wide", iPriceBookID)
                    ElseIf (oWindow.Width > 107.5 Or oWindow.Height > 95.5) Then
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "9-0", "3Wide", iPriceBookID)
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList20", "1685", "9-0", "3Wide", iPriceBookID)
                    End If
                End If

                If (WidthList = "FORGENT-IP25") Then
                    If (oWindow.Width <= 107.5) Then
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList25", "1685", "9-0", "3Wide", iPriceBookID)
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "9-0", "3Wide", iPriceBookID)
                    ElseIf (oWindow.Width > 107.5 Or oWindow.Height > 95.5) Then
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "9-0", "3Wide", iPriceBookID)
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList25", "1685", "9-0", "3Wide", iPriceBookID)
                    End If
                End If

                If (WidthList = "FORGENT-IP30") Then
                    If (oWindow.Width <= 107.5) Then
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList30", "1685", "9-0", "3Wide", iPriceBookID)
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "9-0", "3Wide", iPriceBookID)
                    ElseIf (oWindow.Width > 107.5 Or oWindow.Height > 95.5) Then
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "9-0", "3Wide", iPriceBookID)
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList30", "1685", "9-0", "3Wide", iPriceBookID)
                    End If
                End If
                If isOversized Then
                    dUIPrice = (dfinalSidePrice + dfinalLitePrice) * dOversizeMarkup
                Else
                    dUIPrice = dfinalSidePrice + dfinalLitePrice
                End If
                dUIPrice = SharedLibrary.MathHelpers.Round(dUIPrice)

            End If

            ' Four panels follow the three-panel pattern, with the 12-0 key and a 143.5 width
            ' break.
            If (numPanelsWide = 4) Then
                If (WidthList = "FORGENT-IP10") Then
                    If (oWindow.Width <= 143.5) Then
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList10", "1685", "12-0", "4Wide", iPriceBookID)
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "12-0", "4Wide", iPriceBookID)
                    ElseIf (oWindow.Width > 143.5 Or oWindow.Height > 95.5) Then
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "12-0", "4Wide", iPriceBookID)
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList10", "1685", "12-0", "4Wide", iPriceBookID)
                    End If
                End If

                If (WidthList = "FORGENT-IP15") Then
                    If (oWindow.Width <= 143.5) Then
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList15", "1685", "12-0", "4Wide", iPriceBookID)
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "12-0", "4Wide", iPriceBookID)
                    ElseIf (oWindow.Width > 143.5 Or oWindow.Height > 95.5) Then
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "12-0", "4Wide", iPriceBookID)
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList15", "1685", "12-0", "4Wide", iPriceBookID)
                    End If
                End If

                If (WidthList = "FORGENT-IP20") Then
                    If (oWindow.Width <= 143.5) Then
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList20", "1685", "12-0", "4Wide", iPriceBookID)
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "12-0", "4Wide", iPriceBookID)
                    ElseIf (oWindow.Width > 143.5 Or oWindow.Height > 95.5) Then
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "12-0", "4Wide", iPriceBookID)
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList20", "1685", "12-0", "4Wide", iPriceBookID)
                    End If
                End If

                If (WidthList = "FORGENT-IP25") Then
                    If (oWindow.Width <= 143.5) Then
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList25", "1685", "12-0", "4Wide", iPriceBookID)
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "12-0", "4Wide", iPriceBookID)
                    ElseIf (oWindow.Width > 143.5 Or oWindow.Height > 95.5) Then
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "12-0", "4Wide", iPriceBookID)
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList25", "1685", "12-0", "4Wide", iPriceBookID)
                    End If
                End If

                If (WidthList = "FORGENT-IP30") Then
                    If (oWindow.Width <= 143.5) Then
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList30", "1685", "12-0", "4Wide", iPriceBookID)
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "12-0", "4Wide", iPriceBookID)
                    ElseIf (oWindow.Width > 143.5 Or oWindow.Height > 95.5) Then
                        dfinalSidePrice = UI * oWindow.LookupPricingAttr("UIList", "1685", "12-0", "4Wide", iPriceBookID)
                        dfinalLitePrice = sqft * oWindow.LookupPricingAttr("SqftList30", "1685", "12-0", "4Wide", iPriceBookID)
                    End If
                End If
                If isOversized Then
                    dUIPrice = (dfinalSidePrice + dfinalLitePrice) * dOversizeMarkup
                Else
                    dUIPrice = dfinalSidePrice + dfinalLitePrice
                End If
                dUIPrice = SharedLibrary.MathHelpers.Round(dUIPrice)
            End If

            'frame sash add ons
            If (isLooseFrame) Then
                ' The frame and sash multipliers reuse the 1684 keys even in this 1685 block. Only
                ' left or right single-sash selections take SashOnly here. The center selections
                ' that the commercial block scales get no sash factor in this block.
                dUIPrice = dUIPrice * oWindow.LookupPricingAttr("FrameOnly", "1684", "-", "-", iPriceBookID)
            End If
            If (isLooseSash And (isSULeft Or isSURight)) Then
                dUIPrice = dUIPrice * oWindow.LookupPricingAttr("SashOnly", "1684", "-", "-", iPriceBookID)
            End If
            If (isLooseSash And isSUAll) Then
                dUIPrice = dUIPrice * oWindow.LookupPricingAttr("SashPairOnly", "1684", "-", "-", iPriceBookID)
            End If
            ' Final rounding for this block, applied after the multipliers.
            dUIPrice = SharedLibrary.MathHelpers.Round(dUIPrice)

        End If
        ' Loose tilt-slide sash prices, other than the all-sash selection, are divided by the
        ' panel count from the width flags. For example, 300 for a two-wide unit becomes 150. A
        ' unit with none of the two, three or four-wide flags keeps its whole price. The quotient
        ' is returned without another rounding.
        If productLine = "TiltSlide" And isLooseSash And Not isSUAll Then
            If (isTwoWide) Then
                dUIPrice = dUIPrice / 2
            ElseIf (isThreeWide) Then
                dUIPrice = dUIPrice / 3
            ElseIf isFourWide Then
                dUIPrice = dUIPrice / 4
            End If
        End If


        ' Assigning to the function name sets the return value. This is the only exit, so every
        ' branch above reaches this line.
        Vinyl4500SeriesBasePrice = dUIPrice

    End Function

#End Region
#End Region
End Class
