' Prices component-part add-ons for a unit inside this pricing library class. OtherComponentAddon
' adds two list add-on prices from the Unit property object. ComponentPartsXJMBPrice gathers
' question answers, product-type flags and custom length values from the window, and gathers jamb
' answers from the first window's wrapping. For non-vinyl units it picks a per-foot rate from a
' numbered price table keyed on jamb size and multiplies it by a length in feet, which is either
' the single part length or a box-size length for a complete set. It then rounds the result up.
' Only the first window of a sub mull group carries the charge.
Partial Public Class TaldaNix_2021
    Inherits WeltaRia.VSAPKLibrary

    ''' <summary>
    ''' Reads both prices with the last argument False, so neither add-on is requested as required.
    ''' When both are zero, totalPrice is returned; it is never assigned, so it is the Single
    ''' default 0. Otherwise the result is the plain sum, for example 12.5 + 3 = 15.5.
    ''' </summary>
    Private Function OtherComponentAddon(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim totalPrice As Single
        Dim unitPrice, shippingAndSetup As Single
        Dim propertyObjName, propertyName As String

        propertyObjName = "Unit"
        propertyName = "Other Component List Add-on"
        unitPrice = CSSharedFunctions.ReturnWindowAddonPrice(oWindow, propertyObjName, propertyName, False)
        shippingAndSetup = CSSharedFunctions.ReturnWindowAddonPrice(oWindow, propertyObjName, "Other Component Shipping/Setup List Add-on", False)

        If unitPrice = 0 And shippingAndSetup = 0 Then
            Return totalPrice
        Else
            Return unitPrice + shippingAndSetup
        End If
    End Function

    ''' <summary>
    ''' Returns the extension jamb charge for the unit, or 0 for vinyl units and for windows that
    ''' are not first in their sub mull group. When a non-vinyl window has no sub mull group, or the
    ''' group is empty, it returns 999998. Later branches can overwrite the value set by earlier
    ''' ones, so the last matching branch wins, and a folding door overrides everything before it.
    ''' </summary>
    Private Function ComponentPartsXJMBPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim bIsComponentPartsStopsOperatorCover As Boolean
        Dim bIsComponentPartsSashComponents As Boolean
        Dim bIsComponentPartsFrameComponents As Boolean
        Dim bComponentPartsIntCasing As Boolean
        Dim bComponentPartsExtCasing As Boolean
        Dim bComponentPartsExtensionJambs As Boolean
        Dim bIsVinyl As Boolean
        Dim bIsClassic As Boolean
        Dim bIsUltra As Boolean
        Dim bIsHeritage As Boolean
        Dim bIsGAVPSlidingDoor As Boolean
        Dim bIsSlidingDoor As Boolean
        Dim bIsCasementProduct As Boolean
        Dim bIsCasementBay As Boolean
        Dim bIsCasementBow As Boolean
        Dim bIsInswingCasement As Boolean
        Dim bIsInswingFrenchCasement As Boolean
        Dim bIsRectangle As Boolean
        Dim bIsCasementAwningTransom As Boolean
        Dim bIsOversize As Boolean
        Dim bIsStandardRoundTop As Boolean
        Dim bMultiWideCasementPricing As Boolean
        Dim bIsFoldingDoor As Boolean
        Dim bMullFlag As Boolean
        Dim bIsVistaLuxeOrLegacyDirectSet As Object
        Dim nPricingBookID As Integer
        Dim pricingCode As Data.PricingReturnCodes
        Dim NextLargestBoxSizePerFt3Sides, NextLargestOverallBSPerFt, NextLargestBSPerFt As Single
        Dim MultiWideBoxSizePerFt As Single
        Dim pdfBoxSizePerFt, unitPrice As Single
        Dim totalUnits As Object
        Dim componentPartLengths, componentPartLength1 As Single
        Dim componentPartPrice, answer As Single
        Dim additionalPricing As Single
        Dim lookupAmt, dimAmt2, dimAmt1 As Single
        Dim roughOpeningWidth As Single
        Dim overallWidth, overallHeight, overallHeightSg2 As Single
        Dim price1, price3, totalPrice As Single
        Dim roughOpeningHeight, roughOpeningHeightSg2, rOFtHeight As Single
        Dim framePerimeter, rOFtWidth As Single
        Dim floorTrack As Object
        Dim row As String
        Dim jampBase, jambDepth, extCasingAndAccessories As String
        Dim cladType, clientProfile As String
        Dim jambBaseSize, jambDepthSize As Single

        ' Running result of the method; it stays 0 when no branch below assigns a price.
        Dim componentPartLimitCheck As Single = 0
        componentPartPrice = 0
        answer = 0
        ' Every price table lookup below is made against this price book ID, which is taken from
        ' the window's library object.
        nPricingBookID = GetPriceBookID(oWindow.LibraryObject)
        Dim ComponentPartsNeeded1 As String = ""
        '*******QUESTIONS**********
        Dim sInteriorFinish, sInteriorFrameFinish, sInteriorSashFinish As String
        Dim sExteriorCoating, sExteriorFrameFinish, sExteriorSashFinish, sExteriorFinishType As String
        Dim pResult2 As String
        Dim sWindowType, sProductSubCat, sFoldingDoor, sIsComplete As String
        Dim FrameGroundGroup1 As String
        Dim RipJambGroup As String
        Dim NominalSize As String
        sWindowType = "-"
        sProductSubCat = "-"
        ' An answer of "Complete Set" makes the code use an overall box-size length per foot
        ' instead of the single component part length.
        sIsComplete = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Which Piece", True)
        FrameGroundGroup1 = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Component Part", True)
        RipJambGroup = "Yes"
        '***********************
        sInteriorFinish = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Finish", True)
        sInteriorFrameFinish = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Frame Finish", True)
        sInteriorSashFinish = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Sash Finish", True)
        sExteriorCoating = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Coating", True)
        sExteriorFrameFinish = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Frame Finish", True)
        sExteriorSashFinish = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Sash Finish", True)
        sExteriorFinishType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Finish Type", True)
        cladType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Clad Profile", True)
        sFoldingDoor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Type", True)
        overallWidth = CSSharedFunctions.CustomValue("GetSMGOverallROWidth", oCommon, oWindow)
        overallHeight = CSSharedFunctions.CustomValue("GetSMGOverallROHeight", oCommon, oWindow)
        price1 = CSSharedFunctions.CustomValue("CalculateSMGOverallRoughOpeningPerFt3Sides", oCommon, oWindow)
        price3 = CSSharedFunctions.CustomValue("CalculateSMGOverallRoughOpeningPerFt4Sides", oCommon, oWindow)
        totalPrice = 0
        bIsComponentPartsStopsOperatorCover = CSSharedFunctions.CC_IsComponentPartsStopsOperatorCover(oWindow)
        bIsComponentPartsSashComponents = CSSharedFunctions.CC_IsComponentPartsSashComponents(oWindow)
        bIsComponentPartsFrameComponents = CSSharedFunctions.CC_IsComponentPartsFrameComponents(oWindow)
        bComponentPartsIntCasing = CSSharedFunctions.CC_IsComponentPartsIntCasing(oWindow)
        bComponentPartsExtCasing = CSSharedFunctions.CC_IsComponentPartsExtCasing(oWindow)
        bComponentPartsExtensionJambs = CSSharedFunctions.CC_IsComponentPartsExtensionJambs(oWindow)
        bIsVinyl = CSSharedFunctions.CC_IsVinyl(oWindow)
        bIsClassic = CSSharedFunctions.CC_IsClassic(oWindow)
        bIsUltra = CSSharedFunctions.CC_IsUltra(oWindow)
        bIsHeritage = CSSharedFunctions.CC_IsHeritage(oWindow)
        bIsGAVPSlidingDoor = CSSharedFunctions.CC_IsGAVPSlidingDoor(oWindow)
        bIsSlidingDoor = CSSharedFunctions.CC_IsSlidingDoor(oWindow)
        bIsCasementProduct = CSSharedFunctions.CC_IsCasementProduct(oWindow)
        bIsCasementBay = CSSharedFunctions.CC_IsCasementBay(oWindow)
        bIsCasementBow = CSSharedFunctions.CC_IsCasementBow(oWindow)
        bIsInswingCasement = CSSharedFunctions.CC_IsInswingCasement(oWindow)
        bIsInswingFrenchCasement = CSSharedFunctions.CC_IsInswingFrenchCasement(oWindow)
        bIsRectangle = CSSharedFunctions.CC_IsRectangle(oWindow)
        bIsCasementAwningTransom = CSSharedFunctions.CC_IsCasementAwningTransom(oWindow)
        bIsOversize = CSSharedFunctions.CC_IsOversized(oWindow)
        bIsStandardRoundTop = CSSharedFunctions.CC_IsStandardRoundTop(oWindow)
        bMultiWideCasementPricing = CSSharedFunctions.CC_MultiWideCasementPricing(oWindow)
        bIsFoldingDoor = CSSharedFunctions.CC_IsFoldingDoorOrWindow(oWindow)
        bMullFlag = CSSharedFunctions.CC_SMGContainsMullflag(oWindow)
        bIsVistaLuxeOrLegacyDirectSet = CSSharedFunctions.CC_IsVistaLuxeDirectSet(oWindow)
        ' Candidate lengths in feet for complete sets; which one is used depends on the product
        ' branch, for example three sides for GAVP sliding doors and the multi-wide overall size
        ' for multi-wide casements.
        NextLargestBoxSizePerFt3Sides = CSSharedFunctions.CustomValue("CalculateNextLargestBoxSizePerFt3Sides", oCommon, oWindow)
        NextLargestOverallBSPerFt = CSSharedFunctions.CustomValue("CalculateNextLargestOverallBSPerFt", oCommon, oWindow)
        NextLargestBSPerFt = CSSharedFunctions.CustomValue("CalculateNextLargestBSPerFt", oCommon, oWindow)
        MultiWideBoxSizePerFt = CSSharedFunctions.CustomValue("CalculateOverallMultiWideBoxSizePerFt", oCommon, oWindow)
        pdfBoxSizePerFt = CSSharedFunctions.CustomValue("CalculateBoxSizePerFt", oCommon, oWindow)
        Dim ComponentLookup As String = CSSharedFunctions.CustomString("ReturnComponentLookup", oCommon, oWindow)
        ' UBound must be above 0, so at least two pipe-separated fields are needed. A lookup
        ' string without a pipe leaves ComponentPartsNeeded1 empty.
        Dim ArrComponentLookup As String() = Split(ComponentLookup, "|")
        Dim ComponentDimensionMatch As Single
        ComponentDimensionMatch = 0
        unitPrice = 0
        If UBound(ArrComponentLookup) > 0 Then
            ComponentPartsNeeded1 = ArrComponentLookup(0)
        End If
        rOFtHeight = CSSharedFunctions.CustomValue("GetRoughOpeningHeight", oCommon, oWindow)
        rOFtWidth = CSSharedFunctions.CustomValue("GetRoughOpeningWidth", oCommon, oWindow)
        componentPartLengths = 0
        componentPartLength1 = 0
        dimAmt1 = 0
        dimAmt2 = 0
        overallHeightSg2 = 0
        roughOpeningHeight = 0
        ' Divides the rough opening values by 12, so 60 becomes 5.
        totalUnits = rOFtHeight / 12
        floorTrack = rOFtWidth / 12
        roughOpeningWidth = 0
        framePerimeter = 0
        roughOpeningHeightSg2 = 0
        lookupAmt = 0
        row = sWindowType
        additionalPricing = 0
        Dim RipJamb As String = ""
        ' The four Casing-Jambs-Trim answers come from the wrapping of the first window in the
        ' parent common, not from oWindow. Every window in that common therefore shares them, and
        ' Windows must hold at least one item.
        jampBase = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(oWindow.ParentCommon.Windows.Item(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Jamb Base", False)
        jambDepth = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(oWindow.ParentCommon.Windows.Item(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Jamb Depth", True)
        extCasingAndAccessories = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(oWindow.ParentCommon.Windows.Item(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Exterior Casing/Accessories", True)
        clientProfile = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(oWindow.ParentCommon.Windows.Item(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Clad Profile", True)
        NominalSize = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Nominal Size", True)
        jambBaseSize = 0
        ' jambBaseSize is parsed from the Jamb Depth answer and jambDepthSize from the Jamb Base
        ' answer. An empty answer leaves the size at 0.
        If jambDepth <> "" Then
            jambBaseSize = CommonConstants.Frac2Num(jambDepth)
        End If
        jambDepthSize = 0
        If jampBase <> "" Then
            jambDepthSize = CommonConstants.Frac2Num(jampBase)
        End If
        ' For a Heritage sliding door whose clad profile is not "Yes", the base value grows by a
        ' quarter inch, which makes diffSize below smaller by 0.25.
        If bIsSlidingDoor And clientProfile <> "Yes" And bIsHeritage Then
            jambDepthSize += 0.25
        End If
        ' Vinyl units skip all pricing and return the initial 0.
        If Not bIsVinyl Then
            Dim sizedSMG As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(oWindow)
            ' Only the first window listed in the group's WIDs is priced; every other window in
            ' the group returns 0, so the charge is counted once per group.
            If Not sizedSMG Is Nothing AndAlso sizedSMG.WIDs.Count > 0 Then
                If oWindow Is sizedSMG.WIDs.Item(0) Then
                Else
                    Return 0
                End If
            Else
                Return 999998
            End If
            overallWidth = CSSharedFunctions.CustomValue("GetSMGOverallROWidth", oCommon, oWindow)
            Dim propertyName = "Length1"
            componentPartLength1 = CSSharedFunctions.CustomValue("ReturnComponentPartLength1", oCommon, oWindow)
            propertyName = "Part1"
            ' row is replaced with "-" when it matches the first field of the component lookup
            ' string.
            row = CSSharedFunctions.CustomString("ReturnComponentPartsNeeded1", oCommon, oWindow)
            If ComponentPartsNeeded1 = row Then
                row = "-"
            End If
            Dim diffSize As Single = 0
            ' diffSize is the depth left over after the base; for example 6.5625 - 4.5625 = 2.0,
            ' and this value is the key for table 75.
            diffSize = jambBaseSize - jambDepthSize
            Dim companyStandards As String = ""
            ' Sliding doors look up table 75 under group "GA"; all other products use an empty
            ' group.
            If bIsSlidingDoor Then companyStandards = "GA"

            ' For products that are neither GAVP sliding doors nor casements, the rate comes from
            ' table 75 keyed on diffSize. The product of length and rate is not rounded here; only
            ' the final 0.05 rounding applies.
            If bIsGAVPSlidingDoor = False And bIsCasementProduct = False Then
                If sIsComplete = "Complete Set" Then
                    componentPartLengths = NextLargestBSPerFt
                Else
                    componentPartLengths = componentPartLength1
                End If
                componentPartPrice = DataAccess.LookupPricingDim(companyStandards, "75", diffSize, 0, pricingCode, nPricingBookID)
                componentPartLimitCheck = componentPartLengths * componentPartPrice
            ElseIf bIsGAVPSlidingDoor Then
                If sIsComplete = "Complete Set" Then
                    componentPartLengths = NextLargestBoxSizePerFt3Sides
                Else
                    componentPartLengths = componentPartLength1
                End If
                ' In Visual Basic And binds tighter than Or, so three cases qualify: Classic or
                ' clad "Yes" with a jamb of at least 4.75; Ultra with at least 4.75; and unclad
                ' Heritage with at least 4.75 but not exactly 5. For example, an unclad Heritage
                ' jamb of 5 gets no charge from this branch.
                If (bIsClassic Or cladType = "Yes") And jambBaseSize >= 4.75 Or bIsUltra And jambBaseSize >= 4.75 Or bIsHeritage And Not cladType = "Yes" And (jambBaseSize >= 4.75 And Not jambBaseSize = 5) Then
                    ' Non-oversized units use table 5 and oversized units use table 18. Both round
                    ' up to 0.1, so 17.3 ft times 2.14 gives 37.022, which becomes 37.1.
                    If NominalSize <> "Oversized" Then
                        componentPartPrice = DataAccess.LookupPricingDim(RipJambGroup, "5", jambBaseSize, 0, pricingCode, nPricingBookID)
                        componentPartLimitCheck = componentPartLengths * componentPartPrice
                        componentPartLimitCheck = SharedLibrary.MathHelpers.Round(componentPartLimitCheck, 0.1, TormeVex.GeneralMath.RoundDirection.Up)
                    ElseIf NominalSize = "Oversized" Then
                        componentPartPrice = DataAccess.LookupPricingDim(RipJambGroup, "18", jambBaseSize, 0, pricingCode, nPricingBookID)
                        componentPartLimitCheck = componentPartLengths * componentPartPrice
                        componentPartLimitCheck = SharedLibrary.MathHelpers.Round(componentPartLimitCheck, 0.1, TormeVex.GeneralMath.RoundDirection.Up)
                    End If
                End If
            End If
            ' This casement block runs after the blocks above and replaces their result when it
            ' assigns a price. It also runs for any unit flagged as a VistaLuxe direct set.
            If (bIsCasementProduct = True And bIsCasementBay = False And bIsCasementBow = "False") Or bIsVistaLuxeOrLegacyDirectSet Then
                If bIsRectangle Then
                    ' Rectangular casement awning transoms whose frame type contains "Direct Set"
                    ' get no charge from this block.
                    If Not (bIsCasementAwningTransom = True And sFoldingDoor.Contains("Direct Set")) Then
                        If bIsOversize = False Then
                            ' Outswing casements use table 5 and inswing or inswing French
                            ' casements use table 25. Both are keyed on jambBaseSize.
                            If bIsInswingCasement = False And bIsInswingFrenchCasement = False Then
                                componentPartPrice = DataAccess.LookupPricingDim(RipJambGroup, "5", jambBaseSize, 0, pricingCode, nPricingBookID)
                            Else
                                componentPartPrice = DataAccess.LookupPricingDim(RipJambGroup, "25", jambBaseSize, 0, pricingCode, nPricingBookID)
                            End If
                            ' Both multi-wide settings choose the length the same way. A complete
                            ' set without a mull flag uses NextLargestOverallBSPerFt; every other
                            ' case uses the part length. The result then rounds up to 0.05.
                            If bMultiWideCasementPricing = True Then
                                If sIsComplete = "Complete Set" And bMullFlag = False Then
                                    componentPartLengths = NextLargestOverallBSPerFt
                                Else
                                    componentPartLengths = componentPartLength1
                                End If
                                componentPartLimitCheck = componentPartLengths * componentPartPrice
                                componentPartLimitCheck = SharedLibrary.MathHelpers.Round(componentPartLimitCheck, 0.05, TormeVex.GeneralMath.RoundDirection.Up)
                            ElseIf bMultiWideCasementPricing = False Then
                                If sIsComplete = "Complete Set" And bMullFlag = False Then
                                    componentPartLengths = NextLargestOverallBSPerFt
                                ElseIf sIsComplete = "Complete Set" And bMullFlag = True Then
                                    componentPartLengths = componentPartLength1
                                Else
                                    componentPartLengths = componentPartLength1
                                End If
                                componentPartLimitCheck = componentPartLengths * componentPartPrice
                                componentPartLimitCheck = SharedLibrary.MathHelpers.Round(componentPartLimitCheck, 0.05, TormeVex.GeneralMath.RoundDirection.Up)
                            End If
                        ElseIf bIsOversize = True And jambBaseSize >= 5.25 Then
                            componentPartPrice = DataAccess.LookupPricingDim(RipJambGroup, "9", jambBaseSize, 0, pricingCode, nPricingBookID)
                            If bMultiWideCasementPricing = True Then
                                If sIsComplete = "Complete Set" Then
                                    componentPartLengths = MultiWideBoxSizePerFt
                                Else
                                    componentPartLengths = componentPartLength1
                                End If
                                componentPartLimitCheck = componentPartLengths * componentPartPrice
                            ElseIf bMultiWideCasementPricing = False Then
                                If sIsComplete = "Complete Set" Then
                                    ' The single-wide complete set uses the unit's own box size
                                    ' per foot instead of the multi-wide overall size.
                                    componentPartLimitCheck = pdfBoxSizePerFt * componentPartPrice
                                Else
                                    componentPartLimitCheck = componentPartLength1 * componentPartPrice
                                End If
                            End If
                            componentPartLimitCheck = SharedLibrary.MathHelpers.Round(componentPartLimitCheck, 0.05, TormeVex.GeneralMath.RoundDirection.Up)
                        End If
                    End If
                ElseIf bIsRectangle = False And bIsStandardRoundTop = False And bIsCasementAwningTransom = False Then
                    ' Non-rectangular shapes, except standard round tops and transoms, pay a flat
                    ' radius base charge plus length times the table 7 rate. For example, 40 +
                    ' 12.3 × 3.5 = 83.05.
                    componentPartPrice = DataAccess.LookupPricingAttr("Ext Jambs - Radius Base Charge Non-Vinyl 2017", "0", RipJambGroup, "", nPricingBookID)
                    answer = DataAccess.LookupPricingDim(RipJambGroup, "7", jambBaseSize, 0, pricingCode, nPricingBookID)
                    If bMultiWideCasementPricing = True Then
                        If sIsComplete = "Complete Set" Then
                            componentPartLengths = MultiWideBoxSizePerFt
                        Else
                            componentPartLengths = componentPartLength1
                        End If
                        componentPartLimitCheck = componentPartPrice + (componentPartLengths * answer)
                    ElseIf bMultiWideCasementPricing = False Then
                        If sIsComplete = "Complete Set" Then
                            componentPartLengths = pdfBoxSizePerFt
                        Else
                            componentPartLengths = componentPartLength1
                        End If
                        componentPartLimitCheck = componentPartPrice + (componentPartLengths * answer)
                    End If
                    ' Non-oversized radius units round up to a whole unit, so 83.05 becomes 84.
                    ' Oversized units round up to 0.05 instead.
                    If bIsOversize = False Then
                        componentPartLimitCheck = SharedLibrary.MathHelpers.Round(componentPartLimitCheck, 1.0F, TormeVex.GeneralMath.RoundDirection.Up)
                    End If
                    If bIsOversize Then
                        componentPartLimitCheck = SharedLibrary.MathHelpers.Round(componentPartLimitCheck, 0.05, TormeVex.GeneralMath.RoundDirection.Up)
                    End If
                End If
            End If
            ' Folding doors override any price set above. A complete set takes the precomputed
            ' ReturnExtensionJambPrice value; otherwise the part length is multiplied by the table
            ' 58 rate.
            If bIsFoldingDoor Then
                If sIsComplete = "Complete Set" Then
                    componentPartLimitCheck = CSSharedFunctions.CustomValue("ReturnExtensionJambPrice", oCommon, oWindow)
                Else
                    componentPartLengths = componentPartLength1
                    pResult2 = ""
                    ' Sorts the jamb into bands: 4.75 to 5.1875 gives "5-3/16", up to 7 gives "7",
                    ' up to 10 gives "10", and above 10 gives "12". Jambs below 4.75 leave
                    ' pResult2 empty. The table 58 lookup below is keyed on jambBaseSize itself.
                    If jambBaseSize >= 4.75 And jambBaseSize <= 5.1875 Then
                        pResult2 = "5-3/16"
                    ElseIf jambBaseSize > 5.1875 And jambBaseSize <= 7 Then
                        pResult2 = "7"
                    ElseIf jambBaseSize > 7 And jambBaseSize <= 10 Then
                        pResult2 = "10"
                    ElseIf jambBaseSize > 10 Then
                        pResult2 = "12"
                    End If
                    componentPartLimitCheck = componentPartLengths * DataAccess.LookupPricingDim(RipJambGroup, "58", jambBaseSize, 0, pricingCode, nPricingBookID)
                End If
            End If
            ' Every non-vinyl path ends with a round up to 0.05. Results already rounded to 0.1 or
            ' to whole units are multiples of 0.05, so this step does not raise them further.
            componentPartLimitCheck = SharedLibrary.MathHelpers.Round(componentPartLimitCheck, 0.05, TormeVex.GeneralMath.RoundDirection.Up)
        End If
        Return componentPartLimitCheck
    End Function

End Class
