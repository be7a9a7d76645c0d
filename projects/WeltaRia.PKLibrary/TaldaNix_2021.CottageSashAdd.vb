Imports WeltaRia.CoreClasses
Imports WeltaRia.VSAFunctionLibrary
Imports TormeVex
Imports ZALDETIA.ParadigmHelperLibrary
Imports WeltaRia.PKLibrary.SharedLibrary
Imports System.Math
Imports WeltaRia
Imports PKLibrary.DataAccess

Partial Public Class TaldaNix_2021
    Inherits VSAPKLibrary

    '5-13-22

    Private Function CottageSashAdd(ByVal oCommon As WeltaRia.VSACommon, ByVal oWindow As WeltaRia.Window) As Single
        ' The result is rounded to the nearest whole unit, and a negative rounded value is
        ' replaced by 999999. A Return Nothing exit yields 0 because the function returns Single.
        ' The sash totals start at 0, so any path that skips a pricing branch contributes nothing.
        Dim oCurrentWindow As Window
        Dim iPricebookId As Integer
        Dim bIsCustomSizeUnitCal As Boolean : Dim bIsCustomHeightUnit As Boolean
        Dim bIsVinyl As Boolean : Dim bIsCompleteUnit As Boolean : Dim bIsSashKit As Boolean : Dim bIsPocketWindow As Boolean
        Dim bSUAll As Boolean : Dim bSUTop As Boolean : Dim bSUBottom As Boolean
        Dim oWindowList As WindowList
        Dim TotalAmount As Single : Dim SashTotal As Single : Dim SashBottomTotal As Single : Dim SashTopTotal As Single
        Dim dFrameAmount As Single : Dim dFrameAmountOver As Single
        Dim Squarefoot As Single : Dim SquarefootBtm As Single
        Dim BSHeightLimit As Single
        Dim BtmSashNextLargestWidth As Single
        Dim BtmSashNextLargestHeight As Single
        Dim TopSashNextLargestWidth As Single
        Dim TopSashNextLargestHeight As Single
        Dim SashType As String
        Dim SquareFootBoxSizeTop As Object = "-"
        Dim SashFunctionality As String
        Dim SashCharge As Single
        Dim SashSplitCharge As Single
        Dim SashSplitChargeBtm As Single
        Dim totalLF As Single
        oCurrentWindow = oWindow
        ' The price book ID is passed as the last argument to every lookup in this function, so
        ' all charges come from the same book.
        iPricebookId = GetPriceBookID(oWindow.LibraryObject)

        bIsCustomSizeUnitCal = CC_IsCustomSizeUnit(oWindow)
        bIsCustomHeightUnit = CC_IsCustomHeightUnit(oWindow)

        bIsVinyl = CC_IsVinyl(oWindow)
        bIsSashKit = CC_IsSashKit(oWindow)
        bIsPocketWindow = CC_IsPocketWindow(oWindow)
        bIsCompleteUnit = CC_IsCompleteUnit(oWindow)

        bSUAll = CC_IsSUAll(oWindow)
        bSUTop = CC_IsSUTop(oWindow)
        bSUBottom = CC_IsSUBottom(oWindow)

        BSHeightLimit = CSSharedFunctions.CustomValue("GetNextLargestBSHeight", oCommon, oWindow)

        TopSashNextLargestWidth = CSSharedFunctions.CustomValue("GetNextLargestTopGSWidth", oCommon, oWindow)
        TopSashNextLargestHeight = CSSharedFunctions.CustomValue("GetNextLargestTopGSHeight", oCommon, oWindow)
        BtmSashNextLargestWidth = CSSharedFunctions.CustomValue("GetNextLargestBottomGSWidth", oCommon, oWindow)
        BtmSashNextLargestHeight = CSSharedFunctions.CustomValue("GetNextLargestBottomGSHeight", oCommon, oWindow)
        'Frame Charge input
        Dim dWindowHeight As Single
        Dim sSeries As String

        dWindowHeight = oWindow.Height
        sSeries = oWindow.SeriesName

        Dim totalCount As Single
        totalCount = 0
        Dim oBottomSashSize As Object = " "
        Dim oTopSashSize As Object = " "
        Dim dLeftTopHeight As Single
        Dim dLeftTopwidth As Single
        Dim dBtmSashHeight As Single
        Dim dBtmSashWidth As Single

        Dim amount As Single

        Dim Class5Deduct As Single
        Dim XLAdd As Single
        Dim oversizedAmount As Single


        totalAmount = 0
        SashTotal = 0
        dFrameAmount = 0

        ' ZA holds the Model back-end value and picks key prefixes and branches by exact
        ' comparison with "Traditional", "Sterling", "EP Sterling" and "XL Sterling". [Operator]
        ' serves only as the key of the sash-kit half-pair charge.
        Dim ZA As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True)
        Dim [Operator] As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Pricing Lookup", False)
        ' The Sash Split answer is dereferenced without a null check, so the window must carry
        ' that dimension with a current answer. Its text is compared with "Even" when the pricing
        ' branch is chosen.
        Dim SashSplit As Object = oWindow.Dimensions("Sash Split").CurrentAnswer.ToString()
        Dim SashGlass As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass", True)
        Dim IsUnitOF24To36 As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Nominal Size", False)

        Dim CottageSash As Object = " "

        ' 9999999 marks a missing sash. With fewer than two SashHorizontal sub-units, the absent
        ' sash keeps these sizes and fails every size test below. For example, a window with one
        ' sash gets oBottomSashSize = "Oversized".
        Dim SashWidth As Single = 9999999
        Dim SashHeight As Single = 9999999
        Dim SashWidth2 As Single = 9999999
        Dim SashHeight2 As Single = 9999999
        Dim CallHeight As String = ""
        ' Unlike Sash Split, Call Height is optional. When the dimension or its answer is missing,
        ' CallHeight stays "" and the early exit below is not taken.
        If (oWindow.Dimensions("Call Height") IsNot Nothing AndAlso oWindow.Dimensions("Call Height").CurrentAnswer IsNot Nothing) Then
            CallHeight = oWindow.Dimensions("Call Height").CurrentAnswer.DisplayName
        End If

        SashType = "-"
        Dim attrAddtlCtrl As String = "-"
        SashFunctionality = "-"
        Dim UIcharge1 As Single = 0
        Dim UIcharge2 As Single = 0
        Dim UIcharge3 As Single = 0
        Dim Adjustment As Single = 0
        Dim bNextLargest As Boolean = False
        ' A 24/36 call height exits with 0 unless the Nominal Size back-end value is exactly
        ' "Oversized". For example, "24/36" with "Standard" returns Nothing before any lookup is
        ' made.
        If CallHeight = "24/36" And Not IsUnitOF24To36 = "Oversized" Then
            Return Nothing
        Else
            ' CottageSash is the first key of the per-square-foot lookup for oversized sashes.
            ' Only the exact value "Single Glazed" gives "SGL"; every other glass answer gives
            ' "HK".
            If SashGlass = "Single Glazed" Then
                CottageSash = "SGL"
            Else
                CottageSash = "HK"
            End If

            ' Position in this list decides the role: index 0 is treated as the top sash
            ' (SashWidth, SashHeight) and index 1 as the bottom sash (SashWidth2, SashHeight2).
            oWindowList = oWindow.SubUnits.GetByType(SubUnitTypes.SashHorizontal)

            If (oWindowList.Count > 0) Then
                SashWidth = oWindowList(0).Width
                SashHeight = oWindowList(0).Height
            End If

            If (oWindowList.Count > 1) Then
                SashWidth2 = oWindowList(1).Width
                SashHeight2 = oWindowList(1).Height
            End If

            ' A top sash escapes Oversized only if it fits a 40 wide by 36 high or a 36 wide by 42
            ' high envelope and is not both at least 36 wide and over 36 high. For example, 38 x
            ' 36 stays standard, while 36 x 40 fits the second envelope but is caught by the third
            ' test.
            If Not ((SashWidth <= 40 And SashHeight <= 36) Or (SashWidth <= 36 And SashHeight <= 42)) Then
                oTopSashSize = "Oversized"
            ElseIf (SashWidth > 40 Or SashHeight > 42) Then
                oTopSashSize = "Oversized"
            ElseIf (SashWidth >= 36 And SashHeight > 36) Then
                oTopSashSize = "Oversized"
            End If
            ' The bottom sash uses the same envelopes with a narrower third test: width from 36 up
            ' to under 40 and height over 36 and under 40. So a 36 x 41 bottom sash stays standard
            ' where the same top sash would be Oversized. Pocket windows skip the envelopes and
            ' use only width over 36 or height over 40, so a 38 x 30 bottom sash there is
            ' Oversized.
            If bIsPocketWindow = False Then
                If Not ((SashWidth2 <= 40 And SashHeight2 <= 36) Or (SashWidth2 <= 36 And SashHeight2 <= 42)) Then
                    oBottomSashSize = "Oversized"
                ElseIf (SashWidth2 > 40 Or SashHeight2 > 42) Then
                    oBottomSashSize = "Oversized"
                ElseIf (SashWidth2 >= 36 And SashWidth2 < 40 And SashHeight2 > 36 And SashHeight2 < 40) Then
                    oBottomSashSize = "Oversized"
                End If
            ElseIf (SashWidth2 > 36 Or SashHeight2 > 40) Then
                oBottomSashSize = "Oversized"
            End If

            ' Square footage adds 4 to the width and 3 to the height before dividing by 144 square
            ' inches; a 30 x 36 sash gives 34 x 39 / 144 ≈ 9.21. Squarefoot and squarefoot name
            ' the same variable, since Visual Basic ignores case.
            squarefoot = (SashWidth + 4) * (SashHeight + 3) / 144
            SquarefootBtm = (SashWidth2 + 4) * (SashHeight2 + 3) / 144

            'BUG-7537
            'BUG-7780
            'BUG-7810
            If (oTopSashSize = "Oversized" And oBottomSashSize <> "Oversized") Or (oTopSashSize <> "Oversized" And oBottomSashSize = "Oversized") Or (bIsSashKit = True And bIsCustomHeightUnit = True And SashSplit <> "Even" And Not bIsVinyl = True) Then
                ' The enclosing branch is entered when exactly one sash is Oversized, or for a
                ' non-vinyl custom-height sash kit with an uneven split. In that kit case this
                ' test fails, so SashTopTotal stays 0 and the oversized-top pricing further down
                ' is not reached either.
                If bIsSashKit = False Then
                    dBtmSashHeight = 0
                    dBtmSashWidth = 0
                    If bIsPocketWindow = False Then
                        dBtmSashWidth = oWindow.Width - 1.5
                        dBtmSashHeight = oWindow.Height - 2.4375
                    Else
                        dBtmSashWidth = oWindow.Width - 1.5
                        dBtmSashHeight = oWindow.Height - 2.4375
                    End If
                    totalLF = oWindow.Width + oWindow.Height

                    Dim dImpliedSashwidth As Single
                    dLeftTopwidth = 0
                    dLeftTopHeight = 0
                    If (oWindowList.Count > 0) Then
                        dLeftTopwidth = oWindowList(0).Width
                        dLeftTopHeight = oWindowList(0).Height
                    End If
                    If (oWindowList.Count > 1) Then
                        SashHeight2 = oWindowList(1).Height
                    End If
                    ' The implied value is the mean of the two sash heights plus 3, and totalLF is
                    ' the top width plus 4 plus both heights plus 6. With a 30-wide top sash and
                    ' heights 20 and 22, the implied value is (20 + 22 + 6) / 2 = 24 and totalLF
                    ' is 30 + 4 + 48 = 82. This totalLF replaces the width-plus-height value
                    ' assigned just above.
                    dImpliedSashwidth = (dLeftTopHeight + SashHeight2 + 6) / 2
                    totalLF = dLeftTopwidth + 4 + (SashHeight2 + SashHeight + 6)
                    SashType = "Sash"
                    'Sash Charge
                    If ZA = "Traditional" Then
                        SashType = "Sash Traditional::"
                    Else
                        SashType = "Sash Sterling::"
                    End If
                    ' The bucket key is the prefix plus a suffix chosen from the top width band
                    ' (24, 32, 36 or over 36) and the implied value. Under 40 (40 or less when
                    ' wider than 36) gives the width bucket, 40 up to under 42 gives Height40, and
                    ' larger values give Height42. Width 30 with implied 24 gives "Sash
                    ' Sterling::Width32" for any model other than Traditional.
                    If (dLeftTopwidth <= 24 And dImpliedSashwidth < 40) Then
                        SashType = SashType + "Width24"
                    ElseIf (dLeftTopwidth <= 24 And dImpliedSashwidth >= 40 And dImpliedSashwidth < 42) Then
                        SashType = SashType + "Height40"
                    ElseIf (dLeftTopwidth <= 24 And dImpliedSashwidth > 40) Then
                        SashType = SashType + "Height42"
                    ElseIf (dLeftTopwidth <= 32 And dImpliedSashwidth < 40) Then
                        SashType = SashType + "Width32"
                    ElseIf (dLeftTopwidth <= 32 And dImpliedSashwidth >= 40 And dImpliedSashwidth < 42) Then
                        SashType = SashType + "Height40"
                    ElseIf (dLeftTopwidth <= 32 And dImpliedSashwidth > 40) Then
                        SashType = SashType + "Height42"
                    ElseIf (dLeftTopwidth <= 36 And dImpliedSashwidth < 40) Then
                        SashType = SashType + "Width36"
                    ElseIf (dLeftTopwidth <= 36 And dImpliedSashwidth >= 40 And dImpliedSashwidth < 42) Then
                        SashType = SashType + "Height40"
                    ElseIf (dLeftTopwidth <= 36 And dImpliedSashwidth > 40) Then
                        SashType = SashType + "Height42"
                        'BUG-7342
                    ElseIf (dLeftTopwidth > 36 And dImpliedSashwidth <= 40) Then
                        SashType = SashType + "Width40"
                    Else
                        If (dImpliedSashwidth <= 40) Then
                            SashType = SashType + "Height40"
                        Else
                            SashType = SashType + "Height42"
                        End If
                    End If

                    ' The four lookups share every key except the attribute name and return the
                    ' coefficients of the formula described below for the chosen bucket. The
                    ' series name set here in sashFunctionality is reused by the top-sash lookups
                    ' further down.
                    sashFunctionality = sSeries
                    attrAddtlCtrl = "UIcharge1"
                    UIcharge1 = oCurrentWindow.LookupPricingAttr(sashFunctionality, "624", SashType, attrAddtlCtrl, iPricebookId)
                    attrAddtlCtrl = "UIcharge2"
                    UIcharge2 = oCurrentWindow.LookupPricingAttr(sashFunctionality, "624", SashType, attrAddtlCtrl, iPricebookId)
                    attrAddtlCtrl = "UIcharge3"
                    UIcharge3 = oCurrentWindow.LookupPricingAttr(sashFunctionality, "624", SashType, attrAddtlCtrl, iPricebookId)
                    attrAddtlCtrl = "Adjustment"
                    Adjustment = oCurrentWindow.LookupPricingAttr(sashFunctionality, "624", SashType, attrAddtlCtrl, iPricebookId)

                    Dim A As Double
                    Dim n As Double
                    Dim m As Double
                    Dim bTop As Double = 0
                    Dim bBottom As Double = 0

                    ' A is a Double, so the cube and square are taken in double precision before
                    ' being mixed with the Single coefficients. x = 82 gives bTop = 551368 and
                    ' bBottom = 6724.
                    A = totalLF : n = 3 : m = 2
                    bTop = A ^ n
                    bBottom = A ^ m
                    'Code below is for formula : y = (UIcharge1 * x^n) + (UIcharge2 * x^m) + (UIcharge3 * x) + Adjustment
                    'Value of the formula is SashTotal variable
                    'Value of x is from totalLF variable
                    'Class 5
                    'BUG-7810
                    'BUG-7830
                    If Not ZA = "XL Sterling" Or (ZA = "XL Sterling" And ((oTopSashSize = "Oversized" And oBottomSashSize <> "Oversized") Or (oTopSashSize <> "Oversized" And oBottomSashSize = "Oversized"))) Then
                        ' Only the three named series assign SashTotal. Any other series leaves it
                        ' at 0, and the final combination then skips the complete-unit sum. For
                        ' example, coefficients 0.001, 0.01, 1 and 5 with x = 10 give 1 + 1 + 10 +
                        ' 5 = 17.
                        If sSeries = "Ultra Series" Then
                            '                                  UIcharge1 *  x 3 + UIcharge2 * x2    +  UIcharge3 * x   +    Adjustment
                            SashTotal = (UIcharge1 * bTop) + (UIcharge2 * bBottom) + (UIcharge3 * totalLF) + Adjustment
                        ElseIf sSeries = "Heritage Series" Then
                            If (SashType = "Sash Traditional::Height40" Or SashType = "Sash Traditional::Height42") Then
                                SashTotal = (UIcharge1 * bTop) + (UIcharge2 * bBottom) + (UIcharge3 * totalLF) + Adjustment
                            Else
                                SashTotal = (UIcharge1 * bTop) + (UIcharge2 * bBottom) + (UIcharge3 * totalLF) + Adjustment
                            End If

                        ElseIf sSeries = "Classic Series" Then

                            SashTotal = (UIcharge1 * bTop) + (UIcharge2 * bBottom) + (UIcharge3 * totalLF) + Adjustment
                        End If
                        ' A whole-pair total above 999990 abandons the calculation and returns 0
                        ' through Return Nothing.
                        If SashTotal > 999990 Then Return Nothing
                    End If

                    ' A top sash that is not Oversized is bucketed from its own width and height,
                    ' and its own coefficients are looked up. bTop and bBottom are recomputed from
                    ' the same A, so its polynomial is still evaluated at the pair's totalLF.
                    If oTopSashSize <> "Oversized" Then

                        If ZA = "Traditional" Then
                            SashType = "Sash Traditional::"
                        Else
                            SashType = "Sash Sterling::"
                        End If
                        ' The boundaries match the whole-pair step, with SashHeight in place of
                        ' the implied value. A 30 x 41 top sash falls in the 40 to under 42 band
                        ' and gets Height40, while 30 x 42 gets Height42.
                        If (SashWidth <= 24 And SashHeight < 40) Then
                            SashType = SashType + "Width24"
                        ElseIf (SashWidth <= 24 And SashHeight >= 40 And SashHeight < 42) Then
                            SashType = SashType + "Height40"
                        ElseIf (SashWidth <= 24 And SashHeight > 40) Then
                            SashType = SashType + "Height42"
                        ElseIf (SashWidth <= 32 And SashHeight < 40) Then
                            SashType = SashType + "Width32"
                        ElseIf (SashWidth <= 32 And SashHeight >= 40 And SashHeight < 42) Then
                            SashType = SashType + "Height40"
                        ElseIf (SashWidth <= 32 And SashHeight > 40) Then
                            SashType = SashType + "Height42"
                        ElseIf (SashWidth <= 36 And SashHeight < 40) Then
                            SashType = SashType + "Width36"
                        ElseIf (SashWidth <= 36 And SashHeight >= 40 And SashHeight < 42) Then
                            SashType = SashType + "Height40"
                        ElseIf (SashWidth <= 36 And SashHeight > 40) Then
                            SashType = SashType + "Height42"
                            'BUG-7342
                        ElseIf (SashWidth > 36 And SashHeight <= 40) Then
                            SashType = SashType + "Width40"
                        Else
                            If (SashHeight <= 40) Then
                                SashType = SashType + "Height40"
                            Else
                                SashType = SashType + "Height42"
                            End If

                        End If

                        attrAddtlCtrl = "UIcharge1"
                        UIcharge1 = oCurrentWindow.LookupPricingAttr(sashFunctionality, "624", SashType, attrAddtlCtrl, iPricebookId)
                        attrAddtlCtrl = "UIcharge2"
                        UIcharge2 = oCurrentWindow.LookupPricingAttr(sashFunctionality, "624", SashType, attrAddtlCtrl, iPricebookId)
                        attrAddtlCtrl = "UIcharge3"
                        UIcharge3 = oCurrentWindow.LookupPricingAttr(sashFunctionality, "624", SashType, attrAddtlCtrl, iPricebookId)
                        attrAddtlCtrl = "Adjustment"
                        Adjustment = oCurrentWindow.LookupPricingAttr(sashFunctionality, "624", SashType, attrAddtlCtrl, iPricebookId)

                        bTop = A ^ n
                        bBottom = A ^ m
                        'Class 5
                        If sSeries = "Ultra Series" Then
                            '                                  UIcharge1 *  x 3 + UIcharge2 * x2    +  UIcharge3 * x   +    Adjustment
                            SashTopTotal = (UIcharge1 * bTop) + (UIcharge2 * bBottom) + (UIcharge3 * totalLF) + Adjustment
                        ElseIf sSeries = "Heritage Series" Then
                            If (SashType = "Sash Traditional::Height40" Or SashType = "Sash Traditional::Height42") Then
                                SashTopTotal = (UIcharge1 * bTop) + (UIcharge2 * bBottom) + (UIcharge3 * totalLF) + Adjustment
                            Else
                                SashTopTotal = (UIcharge1 * bTop) + (UIcharge2 * bBottom) + (UIcharge3 * totalLF) + Adjustment
                            End If
                        ElseIf sSeries = "Classic Series" Then
                            SashTopTotal = (UIcharge1 * bTop) + (UIcharge2 * bBottom) + (UIcharge3 * totalLF) + Adjustment

                        End If
                    ElseIf ZA = "XL Sterling" Then
                        ' Reached for an Oversized top sash on an XL Sterling model. The
                        ' coefficients still come from the whole-pair lookup, and SashType still
                        ' holds that step's bucket key. The total uses UIcharge1·x² and
                        ' UIcharge2·x plus Adjustment. When the Nominal Size value is "Oversized"
                        ' nothing is assigned, and SashTopTotal stays 0.
                        If IsUnitOF24To36 <> "Oversized" Then
                            If SashType = "XL Sterling" Then
                                SashTopTotal = (UIcharge1 * bBottom) - (UIcharge2 * totalLF) + Adjustment
                            Else
                                SashTopTotal = (UIcharge1 * bBottom) + (UIcharge2 * totalLF) + Adjustment
                            End If
                            ' The Class 5 Deduct and XL lookups reset SashType to "-", so they key
                            ' on series and attribute name alone. Both results are added to the
                            ' top total.
                            If ZA = "XL Sterling" Then
                                Class5Deduct = 0
                                SashType = "-"
                                attrAddtlCtrl = "Class 5 Deduct"
                                Class5Deduct = oCurrentWindow.LookupPricingAttr(sashFunctionality, "624", SashType, attrAddtlCtrl, iPricebookId)
                                SashTopTotal = SashTopTotal + Class5Deduct
                            End If
                            If ZA = "XL Sterling" Then
                                XLAdd = 0
                                SashType = "-"
                                attrAddtlCtrl = "XL"
                                XLAdd = oCurrentWindow.LookupPricingAttr(sashFunctionality, "624", SashType, attrAddtlCtrl, iPricebookId)
                                SashTopTotal = SashTopTotal + XLAdd
                            End If
                        End If
                    ElseIf oTopSashSize = "Oversized" Then
                        ' For an Oversized top sash on any other model, the coefficients are
                        ' looked up with SashType "XL Sterling". The total is UIcharge1·x² −
                        ' UIcharge2·x + Adjustment at the pair's totalLF.
                        sashFunctionality = sSeries
                        SashType = "XL Sterling"
                        attrAddtlCtrl = "UIcharge1"
                        UIcharge1 = oCurrentWindow.LookupPricingAttr(sashFunctionality, "624", SashType, attrAddtlCtrl, iPricebookId)
                        attrAddtlCtrl = "UIcharge2"
                        UIcharge2 = oCurrentWindow.LookupPricingAttr(sashFunctionality, "624", SashType, attrAddtlCtrl, iPricebookId)
                        attrAddtlCtrl = "UIcharge3"
                        UIcharge3 = oCurrentWindow.LookupPricingAttr(sashFunctionality, "624", SashType, attrAddtlCtrl, iPricebookId)
                        attrAddtlCtrl = "Adjustment"
                        Adjustment = oCurrentWindow.LookupPricingAttr(sashFunctionality, "624", SashType, attrAddtlCtrl, iPricebookId)
                        SashTopTotal = (UIcharge1 * bBottom) - (UIcharge2 * totalLF) + Adjustment
                        bNextLargest = False
                        If ZA = "XL Sterling" Then
                            Class5Deduct = 0
                            attrAddtlCtrl = "Class 5 Deduct"
                            Class5Deduct = oCurrentWindow.LookupPricingAttr(sashFunctionality, "624", SashType, attrAddtlCtrl, iPricebookId)
                            SashTopTotal = SashTopTotal - Class5Deduct
                        End If
                    End If
                    ' With bNextLargest False, the top total from this branch is halved; for
                    ' example, 120 becomes 60.
                    If bNextLargest = False Then
                        SashTopTotal = SashTopTotal / 2
                    End If
                End If
            ElseIf oTopSashSize = "Oversized" Then
                ' Reached only when both sashes are Oversized, since the one-sided cases took the
                ' branch above. The rate looked up by CottageSash and series is multiplied by the
                ' top square footage and rounded to the nearest 0.1. A rate of 12.5 on 9.2083
                ' square feet gives 115.104, stored as 115.1.
                oversizedAmount = oWindow.LookupPricingAttr(CStr(CottageSash), "131", sSeries, "-", iPricebookId)

                dFrameAmountOver = oversizedAmount * Squarefoot
                dFrameAmountOver = SharedLibrary.MathHelpers.Round(CDbl(dFrameAmountOver), 0.1, GeneralMath.RoundDirection.Nearest)
                'BUG-7424
                If ZA = "Sterling" Or ZA = "EP Sterling" Or bIsPocketWindow = True Then

                    ' The box size comes from a named custom value: up to 13.44 is A, up to 15.33
                    ' is B, and anything larger is C, so 14.0 selects B. The split charge for that
                    ' letter is halved and added only when Nominal Size is not "Oversized";
                    ' otherwise SashSplitCharge stays 0.
                    Dim dTopSashSqaurefootBoxsize As Single
                    dTopSashSqaurefootBoxsize = CSSharedFunctions.CustomValue("CalculateSquareFootBoxsizeTopSash", oCommon, oWindow)
                    Dim boxsizeTop As Object = " "

                    If dTopSashSqaurefootBoxsize <= 13.44 Then
                        boxsizeTop = "A"
                    ElseIf dTopSashSqaurefootBoxsize <= 15.33 Then
                        boxsizeTop = "B"
                    Else
                        boxsizeTop = "C"
                    End If

                    If IsUnitOF24To36 <> "Oversized" Then
                        'BUG-7391
                        SashSplitCharge = oWindow.LookupPricingAttr(CStr(boxsizeTop), "149", "-", "-", iPricebookId)
                        SashSplitCharge = SashSplitCharge / 2
                    End If

                    SashTopTotal = dFrameAmountOver + SashSplitCharge
                Else
                    ' Other models on non-pocket windows get the rounded area charge alone, with
                    ' no split charge.
                    SashTopTotal = dFrameAmountOver
                End If

            End If

            ' Bottom lookups key on sashFunctionality, which holds the series name.
            If oBottomSashSize <> "Oversized" Then

                ' Bottom pricing runs whichever top branch ran. Its width buckets use 40 or less
                ' where the top tests use under 40. So a 30 x 40 bottom sash gets Width32, while a
                ' 30 x 40 top sash gets Height40.
                If ZA = "Traditional" Then
                    SashType = "Sash Traditional::"
                Else
                    SashType = "Sash Sterling::"
                End If
                If (SashWidth2 <= 24 And SashHeight2 <= 40) Then
                    SashType = SashType + "Width24"
                ElseIf (SashWidth2 <= 24 And SashHeight2 >= 40 And SashHeight2 < 42) Then
                    SashType = SashType + "Height40"
                ElseIf (SashWidth2 <= 24 And SashHeight2 > 40) Then
                    SashType = SashType + "Height42"
                ElseIf (SashWidth2 <= 32 And SashHeight2 <= 40) Then
                    SashType = SashType + "Width32"
                ElseIf (SashWidth2 <= 32 And SashHeight2 >= 40 And SashHeight2 < 42) Then
                    SashType = SashType + "Height40"
                ElseIf (SashWidth2 <= 32 And SashHeight2 > 40) Then
                    SashType = SashType + "Height42"
                ElseIf (SashWidth2 <= 36 And SashHeight2 <= 40) Then
                    SashType = SashType + "Width36"
                ElseIf (SashWidth2 <= 36 And SashHeight2 >= 40 And SashHeight2 < 42) Then
                    SashType = SashType + "Height40"
                ElseIf (SashWidth2 <= 36 And SashHeight2 > 40) Then
                    SashType = SashType + "Height42"
                    'BUG-7342
                ElseIf (SashWidth2 > 36 And SashHeight2 <= 40) Then
                    SashType = SashType + "Width40"
                Else
                    If (SashHeight2 <= 40) Then
                        SashType = SashType + "Height40"
                    Else
                        SashType = SashType + "Height42"
                    End If
                End If
                Dim totalLFBtm As Single
                ' The bottom lineal value is half the widened width plus twice the height plus 3.
                ' A 30 x 36 bottom sash gives 34 / 2 + 75 = 92, and this x feeds the bottom
                ' polynomial.
                totalLFBtm = (SashWidth2 + 4) / 2 + (SashHeight2 + SashHeight2 + 3)

                ' Reassigned here because sashFunctionality is otherwise still "-" when the
                ' whole-pair branch was skipped.
                sashFunctionality = sSeries

                attrAddtlCtrl = "UIcharge1"
                UIcharge1 = oCurrentWindow.LookupPricingAttr(sashFunctionality, "624", SashType, attrAddtlCtrl, iPricebookId)
                attrAddtlCtrl = "UIcharge2"
                UIcharge2 = oCurrentWindow.LookupPricingAttr(sashFunctionality, "624", SashType, attrAddtlCtrl, iPricebookId)
                attrAddtlCtrl = "UIcharge3"
                UIcharge3 = oCurrentWindow.LookupPricingAttr(sashFunctionality, "624", SashType, attrAddtlCtrl, iPricebookId)
                attrAddtlCtrl = "Adjustment"
                Adjustment = oCurrentWindow.LookupPricingAttr(sashFunctionality, "624", SashType, attrAddtlCtrl, iPricebookId)

                Dim A As Double
                Dim n As Double
                Dim m As Double
                Dim bTop As Double = 0
                Dim bBottom As Double = 0
                A = totalLFBtm : n = 3 : m = 2

                bTop = A ^ n
                bBottom = A ^ m
                'Class 5
                If sSeries = "Ultra Series" Then
                    '                                  UIcharge1 *  x 3 + UIcharge2 * x2    +  UIcharge3 * x   +    Adjustment
                    SashBottomTotal = (UIcharge1 * bTop) + (UIcharge2 * bBottom) + (UIcharge3 * totalLFBtm) + Adjustment
                ElseIf sSeries = "Heritage Series" Then

                    If (SashType = "Sash Traditional::Height40" Or SashType = "Sash Traditional::Height42") Then
                        SashBottomTotal = (UIcharge1 * bTop) + (UIcharge2 * bBottom) + (UIcharge3 * totalLFBtm) + Adjustment
                    Else
                        SashBottomTotal = (UIcharge1 * bTop) + (UIcharge2 * bBottom) + (UIcharge3 * totalLFBtm) + Adjustment
                    End If
                ElseIf sSeries = "Classic Series" Then

                    SashBottomTotal = (UIcharge1 * bTop) + (UIcharge2 * bBottom) + (UIcharge3 * totalLFBtm) + Adjustment
                End If
                ' The bottom polynomial result is halved, as the top one is; for example, 90
                ' becomes 45.
                SashBottomTotal = SashBottomTotal / 2

            ElseIf oBottomSashSize = "Oversized" Then
                ' Same area pricing as the top, using the bottom square footage and the same 0.1
                ' rounding.
                oversizedAmount = oWindow.LookupPricingAttr(CStr(CottageSash), "131", sSeries, "-", iPricebookId)
                dFrameAmountOver = oversizedAmount * SquarefootBtm
                dFrameAmountOver = SharedLibrary.MathHelpers.Round(CDbl(dFrameAmountOver), 0.1, GeneralMath.RoundDirection.Nearest)

                'BUG-7391
                'BUG-7497
                If ZA = "Sterling" Or ZA = "EP Sterling" Or bIsPocketWindow = True Or (ZA = "XL Sterling" And ((oTopSashSize = "Oversized" And oBottomSashSize <> "Oversized") Or (oTopSashSize <> "Oversized" And oBottomSashSize = "Oversized"))) Then

                    ' The split charge applies for Sterling, EP Sterling or pocket windows, and
                    ' for XL Sterling only when exactly one sash is Oversized. The box letters use
                    ' the same 13.44 and 15.33 limits, and the looked-up charge is halved.
                    Dim dBtmSashSqaurefootBoxsize As Single
                    dBtmSashSqaurefootBoxsize = CSSharedFunctions.CustomValue("CalculateSquareFootBoxsizeBtmSash", oCommon, oWindow)
                    Dim boxsizeBottom As Object = " "
                    If dBtmSashSqaurefootBoxsize <= 13.44 Then
                        boxsizeBottom = "A"
                    ElseIf dBtmSashSqaurefootBoxsize <= 15.33 Then
                        boxsizeBottom = "B"
                    Else
                        boxsizeBottom = "C"
                    End If

                    SashSplitChargeBtm = oWindow.LookupPricingAttr(CStr(boxsizeBottom), "149", "-", "-", iPricebookId)
                    SashSplitChargeBtm = SashSplitChargeBtm / 2
                End If
                ' With a Nominal Size of "Oversized" the bottom total is not assigned and stays 0,
                ' even when a split charge was looked up. Unlike the top path, the nominal size
                ' here gates the area charge as well.
                If IsUnitOF24To36 <> "Oversized" Then
                    SashBottomTotal = dFrameAmountOver + SashSplitChargeBtm
                End If

            End If

            ' For sash kits, the half-pair charge keyed on the Pricing Lookup answer is fetched
            ' unless both sashes are Oversized. It enters the result only through the
            ' complete-unit sum below.
            If bIsSashKit = True Then
                'BUG-7391
                If oBottomSashSize <> "Oversized" Or oTopSashSize <> "Oversized" Then
                    SashCharge = DataAccess.LookupPricingAttr("DH Sash Half Pair Charge 2017", "0", [Operator], "", iPricebookId)
                End If
            End If
            ' The flags are checked in order: SU-all or complete unit wins over SU-top, which wins
            ' over SU-bottom, and with none set the total stays 0. The combined sum is formed only
            ' when SashTotal is positive and subtracts the whole-pair total. For example, top 60,
            ' bottom 55, kit charge 10 and SashTotal 100 give 25.
            If (bSUAll Or bIsCompleteUnit) Then
                If SashTotal > 0 Then
                    totalamount = SashTopTotal + SashBottomTotal + amount + SashCharge - SashTotal
                End If
            ElseIf bSUTop Then
                totalamount = SashTopTotal
            ElseIf bSUBottom Then
                totalamount = SashBottomTotal
            End If
            ' Rounded to the nearest whole unit. A negative result such as −3 is replaced by
            ' 999999, so callers never get a negative charge from this function.
            totalamount = SharedLibrary.MathHelpers.Round(totalamount, 1, GeneralMath.RoundDirection.Nearest)
            If (totalamount < 0) Then
                totalamount = 999999
            End If
            Return totalamount
        End If
    End Function

    ''' <summary>
    ''' Returns the non-standard height frame charge looked up for the window's series ID, or 0. It
    ''' applies only to custom-height, non-vinyl units whose Nominal Size is not "Oversized" and
    ''' whose height differs from the next-largest BS height custom value. Height 50 against a
    ''' next-largest height of 52 triggers the lookup, while 52 against 52 returns 0.
    ''' </summary>
    Private Function CottageStyleNonStdFrameAdd(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim bIsCustomSizeUnitCal As Boolean
        Dim bIsCustomHeightUnit As Boolean
        Dim bIsVinyl As Boolean
        Dim iPricebookId As Integer
        Dim oCurrentWindow As Window
        Dim Gasket As Single = 0
        Dim TotalGasket As Single = 0
        Dim seriesid As String

        oCurrentWindow = oWindow
        iPricebookId = GetPriceBookID(oWindow.LibraryObject)

        bIsCustomSizeUnitCal = CC_IsCustomSizeUnit(oWindow)
        bIsCustomHeightUnit = CC_IsCustomHeightUnit(oWindow)
        bIsVinyl = CC_IsVinyl(oWindow)
        seriesid = oWindow.SeriesID
        Dim BSHeightLimit As Single

        BSHeightLimit = CSSharedFunctions.CustomValue("GetNextLargestBSHeight", oCommon, oWindow)

        Dim ZA As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True)
        ' As in CottageSashAdd, the Sash Split answer is read without a null check, so a window
        ' without that dimension answer fails here before any pricing.
        Dim SashSplit As Object = oWindow.Dimensions("Sash Split").CurrentAnswer.ToString()
        Dim IsUnitOF24To36 As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Nominal Size", False)

        If (bIsCustomHeightUnit = True And bIsVinyl = False And Not IsUnitOF24To36 = "Oversized") Then
            ' The comparison is exact Single equality, so any fractional difference between the
            ' custom value and the window height triggers the charge.
            If BSHeightLimit <> oWindow.Height Then
                Gasket = DataAccess.LookupPricingAttr("Non-std Height DH Frame 2017", "0", seriesid, "", iPricebookId)
            End If

        End If

        totalgasket = Gasket

        Return totalgasket

    End Function

    ''' <summary>
    ''' Returns 1 for a custom-height unit that is not a sash kit when its height differs from the
    ''' next-largest BS height. For sash kits it returns a glass-dependent non-standard height sash
    ''' charge, and every other case returns 0.
    ''' </summary>
    Private Function OversizedCottageNonStdHeight(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim bIsCustomHeightUnit As Boolean
        Dim bIsVinyl As Boolean
        Dim bIsSashKit As Boolean
        Dim iPricebookId As Integer
        Dim oCurrentWindow As Window
        Dim Gasket As Single = 0
        Dim TotalGasket As Single = 0
        Dim SashCharge As Single = 0
        Dim SashGlass As String
        Dim SashNextLargestHeight As Single

        oCurrentWindow = oWindow
        iPricebookId = GetPriceBookID(oWindow.LibraryObject)

        bIsCustomHeightUnit = CC_IsCustomHeightUnit(oWindow)
        bIsVinyl = CC_IsVinyl(oWindow)
        bIsSashKit = CC_IsSashKit(oWindow)

        SashNextLargestHeight = CSSharedFunctions.CustomValue("GetNextLargestBSHeight", oCommon, oWindow)

        SashGlass = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass", False)
        Dim oBottomSash As WindowList

        ' Sash kits take the second branch whatever the custom-height flag says, so their charge
        ' does not depend on the height comparison.
        If (bIsCustomHeightUnit = True And bIsSashKit = False) Then
            If SashNextLargestHeight <> oWindow.Height Then

                TotalGasket = 1

            End If

        ElseIf bIsSashKit = True Then

            Dim SashWidth1 As Single
            Dim SashHeight1 As Single 'heritage top sash height
            Dim SashWidth2 As Single
            Dim SashHeight2 As Single 'heritage bottom sash height
            Dim topsashmessage As String = " "
            Dim bottomsashmessage As String = " "
            Dim COTTAGE As String
            ' COTTAGE holds the series ID and is the key of both sash charge lookups below.
            COTTAGE = oWindow.SeriesID

            ' Sizes start at 0, so a missing sash counts as not Oversized here, unlike the 9999999
            ' marker in CottageSashAdd. A kit with a single 41 x 30 sash has an Oversized top and
            ' a standard bottom.
            SashWidth1 = 0 : SashHeight1 = 0 : SashWidth2 = 0 : SashHeight2 = 0
            oBottomSash = oWindow.SubUnits.GetByType(SubUnitTypes.SashHorizontal)
            If oBottomSash.Count > 0 Then
                SashWidth1 = oBottomSash(0).Width
                SashHeight1 = oBottomSash(0).Height
            End If
            If oBottomSash.Count > 1 Then
                SashWidth2 = oBottomSash(1).Width
                SashHeight2 = oBottomSash(1).Height
            End If

            'BUG-7342
            If SashWidth1 > 40 Or SashHeight1 > 42 Then topsashmessage = "Oversized"

            ' Both sashes are tested only for width over 40 or height over 42. So a 36 x 40 sash
            ' that CottageSashAdd classes as Oversized counts as standard here.
            If SashWidth2 > 40 Or SashHeight2 > 42 Then bottomsashmessage = "Oversized"

            ' String.Contains is case-sensitive, so only glass answers containing "Single" or "No
            ' Glass" exactly as written select the SGL charge; every other answer uses the INS
            ' charge.
            If (SashGlass.Contains("Single") Or SashGlass.Contains("No Glass")) Then
                SashCharge = DataAccess.LookupPricingAttr("Non-std Height DH Sash SGL 2017", "0", COTTAGE, "", iPricebookId)
            Else
                SashCharge = DataAccess.LookupPricingAttr("Non-std Height DH Sash INS 2017", "0", COTTAGE, "", iPricebookId)
            End If

            ' The charge is halved when exactly one sash is Oversized and charged in full when
            ' neither or both are. A charge of 80 with only the top Oversized gives 40.
            If topsashmessage <> "Oversized" And bottomsashmessage <> "Oversized" Then
                TotalGasket = SashCharge
            ElseIf topsashmessage = "Oversized" And bottomsashmessage <> "Oversized" Then
                TotalGasket = SashCharge / 2
            ElseIf topsashmessage <> "Oversized" And bottomsashmessage = "Oversized" Then
                TotalGasket = SashCharge / 2
            Else
                TotalGasket = SashCharge
            End If

        End If

        Return TotalGasket

    End Function

End Class
