' Prices a window's component parts, standalone wood parts and their applied extras, each as a
' Single worked out from the window's question answers. ComponentPartsNoFJPrice picks a pricing
' code for up to four parts and looks each one up under pricing attribute 581 in the window's
' price book. It scales each price by a length in feet, rounds the total to a 0.05 step and
' multiplies by Quantity unless the unit is vinyl. The kerf jamb, applied backband and backbevel
' functions each look up one fixed key under their own attribute (222, 57 and 41) and scale it by
' Component Part Length converted from inches to feet. The functions share no state, and any path
' that reaches End Function without a Return yields the Single default of 0.
Partial Public Class TaldaNix_2021
    Inherits WeltaRia.VSAPKLibrary

    ''' <summary>
    ''' Returns 0 when no priced path applies. For non-standalone exterior casing it returns 0 for
    ''' every window but the first of its sub mull group, or 999998 before any lookup when that
    ''' group is missing or empty. Otherwise the result is rounded and, for non-vinyl units with a
    ''' positive price, multiplied by Quantity.
    ''' </summary>
    Private Function ComponentPartsNoFJPrice(ByVal oCommon As WeltaRia.VSACommon, ByVal oWindow As WeltaRia.Window) As Single
        'Purpose: Price Standalone Component Parts

        Dim bIsVinyl As Boolean

        Dim bIsSingleSlider As Boolean
        Dim bIsDoubleSlider As Boolean
        Dim bIsTripleSlider As Boolean
        Dim bIsSlidingDoor As Boolean
        Dim bIsLatitude As Boolean
        Dim bIsWindquest As Boolean

        Dim bIsOneWide As Boolean
        Dim bIsTwoWide As Boolean
        Dim bIsThreeWide As Boolean
        Dim bIsFourWide As Boolean

        Dim bIsComponentPartsExtCasing As Boolean
        Dim bIsComponentPartsIntCasing As Boolean
        Dim bIsWindow As Boolean
        Dim bIsExteriorDoor As Boolean
        Dim bIsStandardPart As Boolean
        Dim bIsStandaloneCP As Boolean
        Dim bNeedCasingPart As Boolean
        Dim bSetSpeciesAndFjSizes As Boolean

        Dim dPrice As Single = 0
        ' This price book is passed to every attribute lookup in this method.
        Dim lPriceBookID As Integer = GetPriceBookID(oWindow.LibraryObject)
        Dim CurrentObject As WeltaRia.Window
        Dim CurrentWrapping As WeltaRia.AVSAWrapping

        Dim dPricePart1 As Single
        Dim dPricePart2 As Single
        Dim dPricePart3 As Single
        Dim dPricePart4 As Single
        Dim dComponentLength As Single
        Dim dComponentLengthFt As Single
        Dim dLength2 As Single
        Dim dLength3 As Single
        Dim dCoreHeight As Single
        Dim dCoreWidth As Single
        Dim dGlassHeight As Single
        Dim dGlassWidth As Single
        Dim dHSashWidth As Single
        Dim dHWidth As Single
        Dim dHeight As Object
        Dim dWidth As Object
        Dim dRoughOpeningHeight As Single
        Dim dRoughOpeningWidth As Single
        Dim iPartLengthFt As Single

        Dim sPrevPaint As Object
        Dim sPrevStock As Object

        Dim sBackband As String
        Dim sBackbevel As String
        Dim Casing As String
        Dim sPart1 As String
        Dim sPart2 As String
        Dim sPart3 As String
        Dim sPart4 As String
        Dim sComponentPartLookup As String
        Dim sComponentPartType As String
        Dim sCPProfile As String
        Dim sCasingExt As String
        Dim sExteriorColor As String
        Dim sFingerjointAstragal As String
        Dim sFingerjointBlindstop As String
        Dim sFingerjointExteriorCasingAndAccessories As String
        Dim sFingerjointExteriorMullCasing As String
        Dim sFingerjointFrame As String
        Dim sFingerjointHeadJamb As String
        Dim sFingerjointOutsideFiller As String
        Dim sFingerjoint As String
        Dim sFingerjointSash As String
        Dim sFingerjointSideJamb As String
        Dim sFingerjointSill As String
        Dim sFingerjointSillNosing As String
        Dim sFingerjointStiles As String
        Dim sCasing As String
        Dim sInteriorFinish As String
        Dim sLongLocation As String
        Dim sPart11 As String
        Dim sPart21 As String
        Dim sPart31 As String
        Dim sPart41 As String
        Dim sPartCategory As String
        Dim sSeriesName As String
        Dim sSillNos As String
        Dim sArray() As String
        Dim sTempComponentLookup As Object = ""

        ' Both stay "-" throughout and are passed as the paint and stock arguments of every
        ' LookupPricingAttr call below; sPart11 also starts as "-" until the non-standalone path
        ' overwrites it.
        sPrevPaint = "-"
        sPrevStock = "-"

        Dim sWhichPiece As String
        Dim dUnit As Single
        Dim sQuestion As String
        Dim oTempSMG As MullHelpers.SubMullGroup
        Dim dTempFlatWidth As Single
        Dim sFlatWidth As String
        Dim dQuantity As Single

        'Get Window Properties
        sSeriesName = oWindow.SeriesName
        ' Vinyl status is used only at the end, to decide whether Quantity is applied.
        bIsVinyl = CC_IsVinyl(oWindow)
        CurrentObject = oWindow
        CurrentWrapping = CurrentObject.ParentWrapping
        ' This is a "|"-delimited string whose first segment becomes the lookup key for part 4
        ' further down.
        sComponentPartLookup = CustomString("ReturnComponentLookup", oCommon, oWindow)

        sWhichPiece = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Which Piece", True)
        sInteriorFinish = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Finish", True)
        sExteriorColor = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Color", True)
        sCasingExt = GetQuestionCurrentBackEndValue(CurrentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True)
        sCasing = GetQuestionCurrentBackEndValue(CurrentWrapping, "Casing-Jambs-Trim", "Interior Casing/Accessories", True)
        sSillNos = GetQuestionCurrentBackEndValue(CurrentWrapping, "Casing-Jambs-Trim", "Sill Nosing", True)
        Casing = GetQuestionCurrentBackEndValue(CurrentWrapping, "Casing-Jambs-Trim", "Casing All 4 Sides", True)
        sBackbevel = GetQuestionCurrentBackEndValue(CurrentWrapping, "Casing-Jambs-Trim", "Back Bevel", True)
        sBackband = GetQuestionCurrentBackEndValue(CurrentWrapping, "Casing-Jambs-Trim", "Back Band", True)
        sFingerjointExteriorCasingAndAccessories = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Fingerjoint Exterior Casing/Accessories", True)
        sFingerjointSillNosing = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Fingerjoint Sill Nosing", True)
        sFingerjointSash = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Fingerjoint Sash", True)
        sFingerjointFrame = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Fingerjoint Frame", True)
        sFingerjointStiles = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Fingerjoint Stiles", True)
        sFingerjointHeadJamb = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Fingerjoint Head Jamb", True)
        sFingerjointSideJamb = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Fingerjoint Side Jamb", True)
        sFingerjointSill = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Fingerjoint Sill", True)
        sFingerjointBlindstop = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Fingerjoint Blindstop", True)
        sFingerjointOutsideFiller = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Fingerjoint Outside Filler", True)
        sFingerjointExteriorMullCasing = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Fingerjoint Exterior Mull Casing", True)
        sFingerjointAstragal = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Fingerjoint Astragal", True)

        sPart1 = ""
        sPart2 = ""
        sPart3 = ""
        sPart4 = ""

        bIsSingleSlider = CC_IsSingleSlider(oWindow)
        bIsDoubleSlider = CC_IsDoubleSlider(oWindow)
        bIsTripleSlider = CC_IsTripleSlider(oWindow)
        bIsSlidingDoor = CC_IsSlidingDoor(oWindow)
        bIsLatitude = CC_IsLatitude(oWindow)
        bIsWindquest = CC_IsWindquest(oWindow)
        bIsOneWide = CC_IsOneWide(oWindow)
        bIsTwoWide = CC_IsTwoWide(oWindow)
        bIsThreeWide = CC_IsThreeWide(oWindow)
        bIsFourWide = CC_IsFourWide(oWindow)
        bIsComponentPartsExtCasing = CC_IsComponentPartsExtCasing(oWindow)
        bIsComponentPartsIntCasing = CC_IsComponentPartsIntCasing(oWindow)
        bIsWindow = CC_IsWindow(oWindow)
        bIsExteriorDoor = CC_IsExteriorDoor(oWindow)
        bIsStandardPart = CBool("False")
        bIsStandaloneCP = CC_IsStandAloneComponentPartsWoodPart(oWindow)

        'Get Data off of the Component Parts Tab
        sFingerjoint = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Fingerjoints", True)
        sPartCategory = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Part Category", True)
        sCPProfile = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Component Profile", True)
        sLongLocation = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Location", True)
        sComponentPartType = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Component Part Type", True)

        ' Non-standalone units answer these two questions on other tabs, so the Component Parts
        ' tab values read just above are replaced.
        If bIsStandaloneCP = False Then
            sFingerjoint = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Fingerjoints", True)
            sComponentPartType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Component Part Type", True)
        End If

        ' The first segment is kept only when there are at least two, e.g. "ABC|DEF" has UBound 1
        ' and yields "ABC", while "ABC" alone has UBound 0 and leaves the key as "".
        sArray = Split(sComponentPartLookup, "|")

        iPartLengthFt = 0
        dComponentLength = 0
        If UBound(sArray) > 0 Then
            sTempComponentLookup = sArray(0)
        End If

        dRoughOpeningHeight = CSSharedFunctions.CustomValue("GetRoughOpeningHeight", oCommon, oWindow)
        dRoughOpeningWidth = CSSharedFunctions.CustomValue("GetRoughOpeningWidth", oCommon, oWindow)

        dComponentLengthFt = 0
        dCoreHeight = 0
        dLength2 = 0
        dLength3 = 0
        dCoreWidth = 0
        dHeight = dRoughOpeningHeight / 12
        dWidth = dRoughOpeningWidth / 12
        dGlassHeight = 0
        dGlassWidth = 0
        dHSashWidth = 0
        dHWidth = 0

        sPart11 = sPrevPaint
        sPart21 = ""
        sPart31 = ""
        sPart41 = ""

        dPricePart1 = 0
        dPricePart2 = 0
        dPricePart3 = 0
        dPricePart4 = 0

        bNeedCasingPart = False
        bSetSpeciesAndFjSizes = False

        'Setup the boolean so we dont price parts that contain no fj
        If (bIsStandaloneCP = False) Then
            ' One "No" among the twelve per-piece fingerjoint answers is enough. Only when none is
            ' "No" does the Entire Unit choice matter, and then only for an Exterior Casing part
            ' type, which also sets bSetSpeciesAndFjSizes for the sill nosing check further down.
            If sFingerjointAstragal = "No" Or sFingerjointBlindstop = "No" Or sFingerjointExteriorCasingAndAccessories = "No" _
            Or sFingerjointExteriorMullCasing = "No" Or sFingerjointFrame = "No" Or sFingerjointHeadJamb = "No" _
            Or sFingerjointOutsideFiller = "No" Or sFingerjointSash = "No" Or sFingerjointSideJamb = "No" _
            Or sFingerjointSill = "No" Or sFingerjointSillNosing = "No" Or sFingerjointStiles = "No" Then
                bNeedCasingPart = True
            Else
                If sFingerjoint.Contains("Entire Unit") Then
                    If sComponentPartType.Contains("Exterior Casing") Then
                        bNeedCasingPart = True
                        bSetSpeciesAndFjSizes = True
                    End If
                End If
            End If
        Else
            ' Standalone parts qualify only with "No Fingerjoints" and a category outside the five
            ' listed; Not applies to the whole parenthesised Or group, so a category such as Stops
            ' never sets the flag.
            If bIsStandaloneCP = True And Not (sPartCategory = "Extension Jambs" _
            Or sPartCategory = "Stops" Or sPartCategory = "Operator Covers" Or sPartCategory = "PDL Bars" _
            Or sPartCategory = "Glazing Bead") AndAlso sFingerjoint = "No Fingerjoints" Then
                bNeedCasingPart = True
            End If
        End If

        ' A standalone Exterior Casing whose profile mentions sill nosing takes this branch, skips
        ' all pricing below and so returns 0.
        If sPartCategory = "Exterior Casing" And bIsStandaloneCP = True AndAlso (sCPProfile.Contains("SILL NOSING") Or sCPProfile.Contains("SILL NSG")) Then
            bNeedCasingPart = False
        Else

            'Price Standalone Mulls - No Pricing for internal mulls of CP windows
            If ((sPartCategory = "Mull Covers/Mull Casing" Or sPartCategory.Contains("Sliding Window Parts")) And sLongLocation = "Interior Part") Then
                bNeedCasingPart = False
            End If

            If bIsStandaloneCP = True And sCPProfile.Contains("Custom") Then
                bNeedCasingPart = False
            End If

            If bNeedCasingPart = True Then

                ' Four-part pricing runs only for non-standalone units; standalone parts fall
                ' through to the profile block below with dPrice still 0.
                If bIsStandaloneCP = False Then
                    dUnit = CSSharedFunctions.CustomValue("GetSMGOverallROWidth", oCommon, oWindow)
                    sQuestion = "Length1"
                    dComponentLengthFt = CustomValue("ReturnComponentPartLength1", oCommon, oWindow)
                    sQuestion = "Length2"
                    dLength2 = CustomValue("ReturnComponentPartLength2", oCommon, oWindow)
                    sQuestion = "Length3"
                    dLength3 = CustomValue("ReturnComponentPartLength3", oCommon, oWindow)

                    ' Exterior casing is priced once per sub mull group: only the window at
                    ' WIDs(0) gets a price, and both early Returns skip rounding and the Quantity
                    ' step.
                    If bIsComponentPartsExtCasing = True Then
                        'Get the SMG from whatever window is on the formula page at runtime
                        oTempSMG = MullHelpers.GetSMGFromWindow(oWindow)

                        If Not oTempSMG Is Nothing AndAlso oTempSMG.WIDs.Count > 0 Then
                            If Not oWindow Is oTempSMG.WIDs(0) Then
                                'Only the first window of the SMG is priced
                                Return 0
                            End If
                        Else
                            'EXIT FUNCTION AS SMG HASN'T BEEN CREATED YET
                            Return 999998
                        End If
                    End If

                    sQuestion = "Part1"
                    sPart11 = CustomString("ReturnComponentPartsNeeded1", oCommon, oWindow)
                    sQuestion = "Part2"
                    sPart21 = CustomString("ReturnComponentPartsNeeded2", oCommon, oWindow)
                    sQuestion = "Part3"
                    sPart31 = CustomString("ReturnComponentPartsNeeded3", oCommon, oWindow)
                    sQuestion = "Part4"
                    sPart41 = CustomString("ReturnComponentPartsNeeded4", oCommon, oWindow)

                    ' A zero Length1 is treated as one foot, so the per-foot Part1 and Part4
                    ' prices are kept instead of being multiplied to 0; Length2 and Length3 have
                    ' no such floor and are simply not applied when 0.
                    If dComponentLengthFt = 0 Then
                        dComponentLengthFt = 1
                    End If

                    'Determine casing size
                    If bIsComponentPartsExtCasing And sSeriesName = "Heritage Series" And Not (sCasingExt = "No Casing") AndAlso (sFingerjointExteriorCasingAndAccessories = "No" Or bNeedCasingPart) Then
                        ' Named widths map directly, e.g. 4" Flat Casing to CASING2 and 5 1/2"
                        ' Flat Casing to CASING3, while any casing outside the five listed takes
                        ' CASING1.
                        If Not (sCasingExt = "5 1/2"" Flat Casing") _
                        And Not (sCasingExt = "4"" Flat Casing") _
                        And Not (sCasingExt = "3 1/2"" Flat Casing") _
                        And Not (sCasingExt = "3 1/2"" Brickmould") _
                        And Not (sCasingExt = "Special Width Flat Casing") Then
                            sPart1 = "CASING1"
                        ElseIf sCasingExt = "4"" Flat Casing" _
                        Or sCasingExt = "3 1/2"" Flat Casing" _
                        Or sCasingExt = "3 1/2"" Brickmould" Then
                            sPart1 = "CASING2"
                        ElseIf sCasingExt = "5 1/2"" Flat Casing" Then
                            sPart1 = "CASING3"
                        ElseIf sCasingExt = "Special Width Flat Casing" Then
                            ' A special width is sized from Flat Casing Width via Frac2Num: up to
                            ' 2.5 gives CASING1, above 2.5 and below 4 gives CASING2, and 4 or
                            ' more gives CASING3, so 3.25 gives CASING2. An empty or non-positive
                            ' width leaves sPart1 empty.
                            sFlatWidth = GetQuestionCurrentBackEndValue(CurrentWrapping, "Casing-Jambs-Trim", "Flat Casing Width", True)

                            dTempFlatWidth = 0
                            If sFlatWidth <> "" Then dTempFlatWidth = Frac2Num(sFlatWidth)
                            If dTempFlatWidth <= 2.5 And dTempFlatWidth > 0 Then
                                sPart1 = "CASING1"
                            ElseIf dTempFlatWidth < 4 And dTempFlatWidth > 0 Then
                                sPart1 = "CASING2"
                            ElseIf dTempFlatWidth > 0 Then
                                sPart1 = "CASING3"
                            End If
                        Else
                            sPart1 = "MISC1"
                        End If
                    End If

                    ' The part code picks a per-foot price, e.g. a Length1 of 3 triples it; an
                    ' empty sPart1 leaves 0, and the multiplication keeps it at 0.
                    If sPart1 <> "" Then
                        'Get the Part Price based on the Part
                        dPricePart1 = oWindow.LookupPricingAttr(sPart1, "581", sPrevPaint, sPrevStock, lPriceBookID)
                    End If

                    'Price the Part by its length
                    dPricePart1 = dPricePart1 * dComponentLengthFt

                    If sPart21 <> "" Then
                        ' SILLNOSING is priced only for Heritage exterior casing when sill nosing
                        ' is not fingerjointed, or the Entire Unit case set bSetSpeciesAndFjSizes,
                        ' and the wrapping has sill nosing. Otherwise sPart2 stays empty and part
                        ' 2 stays 0.
                        If bIsComponentPartsExtCasing And sSeriesName = "Heritage Series" AndAlso (sFingerjointSillNosing = "No" Or bSetSpeciesAndFjSizes) Then
                            If bIsComponentPartsExtCasing AndAlso sSillNos <> "No Sill Nosing" Then
                                sPart2 = "SILLNOSING"
                            End If
                        End If
                        If sPart2 <> "" Then
                            'Get the Part Price based on the Part
                            dPricePart2 = oWindow.LookupPricingAttr(sPart2, "581", sPrevPaint, sPrevStock, lPriceBookID)
                        End If

                        'Set the length of the Part2
                        If dLength2 <> 0 Then
                            ' Without a Length2, the looked-up price is used as it is rather than
                            ' set to 0.
                            dPricePart2 = dPricePart2 * dLength2
                        End If
                    End If

                    ' Any non-empty Part3 answer is priced with the single MISC code and scaled by
                    ' Length3 when that is set.
                    If sPart31 <> "" Then
                        sPart3 = "MISC"
                        'Get the Part Price based on the Part
                        dPricePart3 = oWindow.LookupPricingAttr(sPart3, "581", sPrevPaint, sPrevStock, lPriceBookID)
                        'Set the length of the Part3
                        If dLength3 <> 0 Then
                            dPricePart3 = dPricePart3 * dLength3
                        End If
                    End If

                    If sPart41 <> "" Then
                        If bIsComponentPartsExtCasing And sSeriesName = "Heritage Series" AndAlso sFingerjointExteriorCasingAndAccessories = "No" Then
                            sPart4 = "CASING1"
                        End If
                        ' The Part4 price is keyed by the first segment of the component lookup
                        ' string, or by "" when that string has no "|". It is scaled by
                        ' dComponentLengthFt, which is nonzero here after the floor above.
                        dPricePart4 = oWindow.LookupPricingAttr(sTempComponentLookup, "581", sPrevPaint, sPrevStock, lPriceBookID)
                        'Set the length of the Part4
                        If dComponentLengthFt <> 0 Then
                            dPricePart4 = dPricePart4 * dComponentLengthFt
                        End If
                    End If

                    dPrice = dPricePart1

                    'Determine price 
                    If dPricePart2 > 0 Or dPricePart3 > 0 Or dPricePart4 > 0 Then
                        dPrice = dPricePart1 + dPricePart2 + dPricePart3 + dPricePart4
                    End If
                End If

                'Component part windows priced by their own profile
                If bIsStandaloneCP = True Then
                    sPart1 = "MISC"
                    If sPartCategory = "Exterior Casing" Then
                        sPart1 = "CASING1"
                        If sCPProfile.Contains("FC 4") Or sCPProfile.Contains("FC 3-1/2") Or sCPProfile.Contains("3-1/2 BM") Then
                            sPart1 = "CASING2"
                        ElseIf sCPProfile.Contains("FC 5-1/2") Then
                            sPart1 = "CASING3"
                        ElseIf sCPProfile.Contains("SILL") Then
                            sPart1 = "SILLNOSING"
                        End If
                    Else
                        sPart1 = "MISC"
                    End If

                    ' Component Part Length is in inches, e.g. 30 becomes 2.5 feet; a zero length
                    ' leaves dPrice at 0.
                    dComponentLength = oWindow.QuestionGroups("Component Parts").Questions("Component Part Length").CurrentFloatValue
                    dComponentLengthFt = dComponentLength / 12

                    dPricePart1 = oWindow.LookupPricingAttr(sPart1, "581", sPrevPaint, sPrevStock, lPriceBookID)
                    If dComponentLengthFt <> 0 Then
                        dPrice = dPricePart1 * dComponentLengthFt
                    End If
                End If

                ' Rounding happens before the Quantity step, so the final figure is the rounded
                ' unit price times Quantity. A non-standalone unit that needed no casing part
                ' reaches this point with 0.
                dPrice = SharedLibrary.MathHelpers.Round(dPrice, 0.05, TormeVex.GeneralMath.RoundDirection.Nearest)

                'Multiply by the quantity unless the unit is vinyl
                If Not bIsVinyl AndAlso dPrice > 0 Then
                    dQuantity = oWindow.QuestionGroups("Component Parts").Questions("Quantity").CurrentFloatValue
                    dPrice = dPrice * dQuantity
                End If

                Return dPrice
            End If
        End If

    End Function

    ''' <summary>
    ''' Returns 0 unless Kerf Jamb is "Yes" and the profile contains none of the four listed IDs.
    ''' The price is the attribute 222 value for "Yes" times the length in feet, so 48 inches gives
    ''' 4 times that value, then times Quantity for non-vinyl units.
    ''' </summary>
    Private Function ComponentPartsKerfJambPrice(ByVal oCommon As WeltaRia.VSACommon, ByVal oWindow As WeltaRia.Window) As Single

        Dim bIsVinyl As Boolean

        Dim lPriceBookID As Integer
        Dim iPartLengthFt As Single

        Dim sKerfJamb As String
        Dim sCPProfileID As String
        Dim sYes As String

        Dim dPrice As Single = 0
        Dim dPricePart As Single = 0
        Dim dCPLengthFt As Single

        Dim dQuantity As Single

        sYes = "Yes"

        lPriceBookID = GetPriceBookID(oWindow.LibraryObject)

        iPartLengthFt = oWindow.QuestionGroups("Component Parts").Questions("Component Part Length").CurrentFloatValue

        sKerfJamb = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Kerf Jamb", True)

        sCPProfileID = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Component Profile", True)

        bIsVinyl = CC_IsVinyl(oWindow)
        ' Length is in inches; a zero length leaves dPrice at 0, which also skips the Quantity
        ' step because that step needs a positive price.
        dCPLengthFt = iPartLengthFt / 12

        If sKerfJamb = "Yes" AndAlso Not (sCPProfileID.Contains("4276") Or sCPProfileID.Contains("4553") Or sCPProfileID.Contains("4299") Or sCPProfileID.Contains("4483")) Then
            dPricePart = DataAccess.LookupPricingAttr(sYes, "222", "-", "-", lPriceBookID)
            'Set This value if nothing is there
            If dCPLengthFt <> 0 Then
                'This price needed to be Multiplied by Length
                dPrice = dPricePart * dCPLengthFt
            End If
            '***************************************************************************
            'IF VINYL PRODUCT IS ON THEN DON'T MULTIPLY THE QUANTITY
            '***************************************************************************
            If Not bIsVinyl AndAlso dPrice > 0 Then
                'Reset Price for any additional Pieces
                dQuantity = oWindow.QuestionGroups("Component Parts").Questions("Quantity").CurrentFloatValue
                dPrice = dPrice * dQuantity
            End If
            Return dPrice
        End If

    End Function

    ''' <summary>
    ''' Returns 0 unless Backband Applied is "Yes". The attribute 57 value for "B" is then scaled
    ''' only by length in feet, with no Quantity or vinyl step, unlike the kerf jamb and backbevel
    ''' prices.
    ''' </summary>
    Private Function ComponentPartsBackbandAppliedPrice(ByVal oCommon As WeltaRia.VSACommon, ByVal oWindow As WeltaRia.Window) As Single

        Dim lPriceBookID As Integer
        Dim iPartLengthFt As Single

        Dim sBackbandApplied As String
        Dim sB As String

        Dim dPrice As Single = 0
        Dim dPricePart As Single = 0
        Dim dCPLengthFt As Single

        sB = "B"

        lPriceBookID = GetPriceBookID(oWindow.LibraryObject)

        iPartLengthFt = oWindow.QuestionGroups("Component Parts").Questions("Component Part Length").CurrentFloatValue

        '** BACKBAND APPLIED TO WOODPARTS - THE CHECK BOX IS ON THE CP INPUT TEMPLATE 
        sBackbandApplied = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Backband Applied", True)

        ' A length of 24 inches gives 2 feet; a zero length returns 0 even when the backband is
        ' applied.
        dCPLengthFt = iPartLengthFt / 12

        If sBackbandApplied = "Yes" Then
            dPricePart = DataAccess.LookupPricingAttr(sB, "57", "-", "-", lPriceBookID)
            'Set This value if nothing is there
            If dCPLengthFt <> 0 Then
                'This price needed to be Multiplied by Length
                dPrice = dPricePart * dCPLengthFt
            End If
            Return dPrice
        End If

    End Function

    ''' <summary>
    ''' Returns 0 unless Backbevel Casing is "Yes". The attribute 41 value for "Yes" is scaled by
    ''' length in feet and then by Quantity, with no vinyl check, so 36 inches and a Quantity of 2
    ''' give 6 times the looked-up value.
    ''' </summary>
    Private Function ComponentPartsWoodpartBackbevelPrice(ByVal oCommon As WeltaRia.VSACommon, ByVal oWindow As WeltaRia.Window) As Single

        Dim lPriceBookID As Integer
        Dim iPartLengthFt As Single
        Dim dPrice As Single = 0
        Dim dPricePart As Single = 0
        Dim dCPLengthFt As Single

        Dim sBackbevelCasing As String
        Dim sYes As String

        Dim dQuantity As Single

        sYes = "Yes"

        lPriceBookID = GetPriceBookID(oWindow.LibraryObject)

        iPartLengthFt = oWindow.QuestionGroups("Component Parts").Questions("Component Part Length").CurrentFloatValue

        sBackbevelCasing = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Backbevel Casing", True)

        dCPLengthFt = iPartLengthFt / 12

        ' Quantity is read before the Yes check but applied only when the length is nonzero; a
        ' Quantity of 0 gives 0.
        dQuantity = oWindow.QuestionGroups("Component Parts").Questions("Quantity").CurrentFloatValue

        If sBackbevelCasing = "Yes" Then
            dPricePart = DataAccess.LookupPricingAttr(sYes, "41", "-", "-", lPriceBookID)
            'Set This value if nothing is there
            If dCPLengthFt <> 0 Then
                'This price needed to be Multiplied by Length
                dPrice = dPricePart * dCPLengthFt
                'Reset Price for any additional Pieces
                dPrice = dPrice * dQuantity
            End If
            Return dPrice
        End If

    End Function

End Class
