' Prices the finish on a window's component parts and returns a single amount. It reads answers
' from the window's question groups and its wrapping, picks a finish type and size code, looks up
' a per-length rate for each part in the price book and multiplies by the part lengths. Non-vinyl
' build-out parts and standalone parts follow separate branches, and both share the final rounding
' to the nearest 0.05. Standalone parts are then multiplied by the ordered quantity; vinyl units
' outside the Forgent jamb and casing case price at zero.
Partial Public Class TaldaNix_2021
    Inherits WeltaRia.VSAPKLibrary

#Region "Component Parts"
    Private Function ComponentPartsFinishPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
#Region "Variable Declarations"
        ' The function name holds the running result, so the early Exit Function further down
        ' returns this zero.
        ComponentPartsFinishPrice = 0
        Dim Which_Piece As String
        Dim FinType As String
        Dim SubPart As String
        Dim FinColor As String
        Dim Length1 As Single
        Dim Length2 As Single = 0
        Dim Length3 As Single = 0
        Dim Length4 As Single = 0
        Dim Part1 As String = "-"
        Dim Part2 As String = "-"
        Dim Part3 As String = "-"
        Dim Part4 As String = "-"
        Dim SQLPriceBookID As Integer
        Dim Part1Price As Single
        Dim Part2Price As Single = 0
        Dim Part3Price As Single = 0
        Dim Part4Price As Single = 0
        Dim oMW As MullHelpers.SubMullGroup
        Dim oWin As Window
        Dim ComponentPartLength As Single
        Dim PartName As String
        Dim BackFinish_Width As Single = 0
        Dim BackFinish_Height As Single
        Dim FlatArea As Single = 0
        Dim ProfileArea As Single = 0
        Dim PartQuantity As Single = 0
        Dim CompPartSeries As String
        Dim OuterFinType As String
        Dim OuterFinTypeMW As String
        Dim SpeciesType As String
        Dim tmpStr As String = ""
        Dim ComponentPartsFinishSize As String
        Dim ComponentPartsSubPart As String
        Dim ExtCasingFinType As String
        Dim Run_Height As Single
        Dim Run_Width As Single

        Dim WindowWidth As Single
        Dim WindowHeight As Single
        Dim vsaWrap As AVSAWrapping
        Dim strColor As String
        Dim strInteriorFinish As String
        Dim strInteriorSashFinish As String
        Dim strInteriorFrameFinish As String
        Dim strInteriorFrameColor As String
        Dim strInteriorSashColor As String
        Dim strExtensionJambFinish As String
        Dim strExteriorFinishType As String
        Dim strExteriorSashFinish As String
        Dim strExteriorFrameFinish As String
        Dim RadiusHead As Boolean
        Dim oMullWindow As Window
        Dim strProfileWidth As String
        Dim dblProfileWidth As Single
        Dim DoubleBack As Boolean
        Dim GrowProfile As Boolean
#End Region
        ' Every LookupPricingAttr call below passes this price book id, so all rates come from the
        ' book tied to the window's library object.
        SQLPriceBookID = GetPriceBookID(oWindow.LibraryObject)
#Region "Initialize Variables"
        oMullWindow = oWindow
        vsaWrap = oMullWindow.ParentWrapping
        Dim strComponentPartName As String = ""
        Dim strPartZero As String = "-"
        OuterFinType = "-"
        Which_Piece = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Which Piece")
        PartName = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Component Part")
        SubPart = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Component Profile")

        strInteriorFinish = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Finish")
        strInteriorFrameFinish = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Frame Finish")
        strInteriorSashFinish = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Sash Finish")
        strExtensionJambFinish = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Extension Jamb Finish")


        SpeciesType = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Color")
        strInteriorFrameColor = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Frame Color")
        strInteriorSashColor = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Sash Color")

        OuterFinTypeMW = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Coating")
        strExteriorFrameFinish = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Frame Finish")
        strExteriorSashFinish = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Sash Finish")
        strExteriorFinishType = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Finish Type")
        ' The exterior casing answer is read from the parent wrapping rather than from the window,
        ' because casing choices sit on the wrapping.
        ExtCasingFinType = GetQuestionCurrentBackEndValue(vsaWrap, "Casing-Jambs-Trim", "Exterior Casing/Accessories")

        CompPartSeries = oWindow.SeriesName
        WindowWidth = CSSharedFunctions.CustomValue("GetSMGOverallROWidth", oCommon, oWindow)
        WindowHeight = CSSharedFunctions.CustomValue("GetSMGOverallROHeight", oCommon, oWindow)
        FlatArea = CSSharedFunctions.CustomValue("CalculateSMGOverallRoughOpeningPerFt3Sides", oCommon, oWindow)
        ProfileArea = CSSharedFunctions.CustomValue("CalculateSMGOverallRoughOpeningPerFt4Sides", oCommon, oWindow)
        BackFinish_Height = 0

        Dim StopsOperatorCover As Boolean = CC_IsComponentPartsStopsOperatorCover(oWindow)
        Dim StopsBull As Boolean = CC_IsComponentPartsStops(oWindow)
        Dim SashComps As Boolean = CC_IsComponentPartsSashComponents(oWindow)
        Dim FrameComps As Boolean = CC_IsComponentPartsFrameComponents(oWindow)
        Dim IntCasings As Boolean = CC_IsComponentPartsIntCasing(oWindow)
        Dim ExtCasings As Boolean = CC_IsComponentPartsExtCasing(oWindow)
        Dim ExtensionJambs As Boolean = CC_IsComponentPartsExtensionJambs(oWindow)
        Dim GlazeBead As Boolean = CC_IsComponentPartsGlazingBead(oWindow)
        Dim VinylHod As Boolean = CC_IsVinyl(oWindow)
        Dim ForgentWFG As Boolean = CC_IsForgent(oWindow)
        Dim StandAloneComponentPart As Boolean = CC_IsStandAloneComponentPartsWoodPart(oWindow)
        RadiusHead = CC_IsRadiusHead(oWindow)
        Dim isSMGRoundtop As Boolean = CC_IsStandardRoundTop(oWindow)
        strProfileWidth = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Profile Width")
        dblProfileWidth = oWindow.QuestionGroups("Component Parts").Questions("Profile Width").CurrentFloatValue
        GrowProfile = CC_IsGrowProfileWoodPart(oWindow)
        ' The lookup string is split on "|". Its first field is kept as the component part name
        ' only when there are at least two fields: "Casing|x" gives "Casing", while a lone
        ' "Casing" leaves the name empty.
        ComponentPartsFinishSize = CustomString("ReturnComponentLookup", oCommon, oWindow)
        Dim arrComponentPartsFinishSize() As String = Split(ComponentPartsFinishSize, "|")
        Run_Height = 0
        Run_Width = 0

        If UBound(arrComponentPartsFinishSize) > 0 Then strComponentPartName = arrComponentPartsFinishSize(0)
#End Region
#Region "Mull_SMG Lookups"
        ' The mull box width and height feed the Run_Width used for Forgent build-out pricing.
        BackFinish_Width = CSSharedFunctions.CustomValue("CalculateSMGMullBoxWidth", oCommon, oMullWindow)
        BackFinish_Height = CSSharedFunctions.CustomValue("CalculateSMGMullBoxHeight", oCommon, oMullWindow)
#End Region
#Region "Standalone_SMG Look Ups"
        Dim dblWindowHeight As Single = CSSharedFunctions.CustomValue("GetRoughOpeningHeight", oCommon, oWindow)
        Dim dblWindowWidth As Single = CSSharedFunctions.CustomValue("GetRoughOpeningWidth", oCommon, oWindow)
        Dim VinylRunWidth As Single = 0
        Dim Length1BackFinish As Single = 0
        Dim Length2BackFinish As Single = 0
        Dim Length3BackFinish As Single = 0
        Dim VinylPerimeter As Single = 0
        Dim VinylPerimeterSpecial As Single = 0

#End Region

        ' Part1 starts as "-" and Parts 2 to 4 start empty. A part is priced only when its name
        ' and FinType are both non-empty.
        Length1 = 0
        Part1 = strPartZero
        Part2 = ""
        Part3 = ""
        Part4 = ""
        Part1Price = 0
        Part2Price = 0
        Part3Price = 0
        Part4Price = 0
        FinType = ""
        Dim FinishColor As String = ""
        FinishColor = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Color")
#Region "SMG and Vinyl ComponentParts"
        ' Pricing runs for non-vinyl units, or for vinyl extension jambs or interior casings whose
        ' series name contains "Forgent". Otherwise the price stays zero and the quantity step at
        ' the end is skipped, because it needs a positive price.
        If VinylHod = False Or ((ExtensionJambs Or IntCasings) And CompPartSeries.Contains("Forgent")) Then
            If StandAloneComponentPart = False Then
#Region "Standard Build-outs - SMG, Low-E3, Accessory and Service Parts"
                WindowWidth = CSSharedFunctions.CustomValue("GetSMGOverallROWidth", oCommon, oWindow)

                Run_Width = 0
                ' Run_Width defaults to the whole perimeter plus an allowance on each of two
                ' sides, e.g. width 36 and height 48 give 36 + 0.5 + 48 + 0.5 = 85. Head or Sill
                ' uses only the width (36.5); Left or Right uses only the height (48.5).
                Run_Width = BackFinish_Width + 0.5 + BackFinish_Height + 0.5
                If Which_Piece = "Head" Or Which_Piece = "Sill" Then
                    Run_Width = BackFinish_Width + 0.5
                ElseIf Which_Piece = "Left" Or Which_Piece = "Right" Then
                    Run_Width = BackFinish_Height + 0.5
                End If

                Dim PartLengthStr As String = "Length1"
                Length1 = CustomValue("ReturnComponentPartLength1", oCommon, oWindow)
                PartLengthStr = "Length2"
                Length2 = CustomValue("ReturnComponentPartLength2", oCommon, oWindow)
                PartLengthStr = "Length3"
                Length3 = CustomValue("ReturnComponentPartLength3", oCommon, oWindow)

                ' Exterior casings and extension jambs are priced once per sub-mull group, on its
                ' first window only. Every other window in the group exits returning zero.
                If ExtCasings Or ExtensionJambs Then
                    Dim oMW1 As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(oWindow)
                    If Not oMW1 Is Nothing AndAlso oMW1.WIDs.Count > 0 Then
                        If Not oWindow Is oMW1.WIDs(0) Then
                            Exit Function
                        End If
                    Else
                        ' Returned when the window has no sub-mull group or the group lists no
                        ' windows.
                        Return 999998 'ERROR GETTING SMG WID
                    End If
                End If
                PartLengthStr = "Part1"
                Part1 = CustomString("ReturnComponentPartsNeeded1", oCommon, oWindow)
                ' A first part whose name equals the component part from the lookup is replaced by
                ' strPartZero, which is still "-" here.
                If strComponentPartName = Part1 Then Part1 = strPartZero
                If GlazeBead Then Part1 = "Glazing Bead"
                PartLengthStr = "Part2"
                Part2 = CustomString("ReturnComponentPartsNeeded2", oCommon, oWindow)
                PartLengthStr = "Part3"
                Part3 = CustomString("ReturnComponentPartsNeeded3", oCommon, oWindow)
                PartLengthStr = "Part4"
                Part4 = CustomString("ReturnComponentPartsNeeded4", oCommon, oWindow)

                ' FinType is chosen by part category in priority order. Interior casings and stops
                ' take the interior finish when it is one of the listed finishes, and otherwise
                ' fall back to the interior frame finish.
                If IntCasings Or StopsOperatorCover Or StopsBull Then
                    If strInteriorFinish = "Primed Latex" Or strInteriorFinish = "KP2 Primed" Or strInteriorFinish = "Colored Prefinish" Or strInteriorFinish.Contains("Stain") Or strInteriorFinish.Contains("Clear") Then
                        FinType = strInteriorFinish
                    End If

                    If FinType = "" And (IntCasings Or StopsOperatorCover Or StopsBull) Then
                        FinType = strInteriorFrameFinish
                    End If
                ElseIf ExtensionJambs Then
                    FinType = strInteriorFrameFinish
                    If ForgentWFG Then
                        FinType = strExtensionJambFinish
                    End If
                ElseIf FrameComps Then
                    FinType = strInteriorFrameFinish
                ElseIf SashComps Or GlazeBead Then
                    FinType = strInteriorSashFinish
                    ' A panel astragal with no interior sash finish is priced with the exterior
                    ' sash finish instead.
                    If PartName = "Panel Astragal" AndAlso strInteriorSashFinish = "" Then FinType = strExteriorSashFinish
                End If

                ' For exterior casings and frame components, a primed or K-Kron2 exterior finish
                ' type takes precedence over the exterior frame finish. When neither matches,
                ' FinType keeps the value chosen above.
                If ExtCasings Or FrameComps Then
                    If strExteriorFinishType = "Primed Latex" Or strExteriorFinishType = "KP2 Primed" Or strExteriorFinishType = "K-Kron2" Then
                        FinType = strExteriorFinishType
                    ElseIf strExteriorFrameFinish = "Primed Latex" Or strExteriorFrameFinish = "KP2 Primed" Or strExteriorFrameFinish = "K-Kron2" Then
                        FinType = strExteriorFrameFinish
                    End If
                    ' A parting stop cap gets an empty FinType, so none of its parts is priced.
                    If PartName = "Parting Stop Cap" Then FinType = ""
                End If

                ' "Unfinished" becomes empty, so nothing is priced and the result stays zero.
                If FinType = "Unfinished" Then FinType = ""
                ' OuterFinType stays "-" unless the finish is Colored Prefinish and any of the
                ' interior, frame or sash colors is one of the two whites.
                If FinType = "Colored Prefinish" AndAlso (SpeciesType = "Bright White" Or SpeciesType = "Ultra Pure White" Or strInteriorFrameColor = "Bright White" Or strInteriorFrameColor = "Ultra Pure White" Or strInteriorSashColor = "Bright White" Or strInteriorSashColor = "Ultra Pure White") Then OuterFinType = "white"

                If Not Part1 = "" And Not FinType = "" Then
                    If ExtCasings And CompPartSeries = "Heritage Series" And ExtCasingFinType <> "No Casing" Then
                        ' Chr(34) is a double quote, so this compares against the 5 1/2-inch flat
                        ' casing label. That casing always takes the "Wide" rate.
                        If ExtCasingFinType = "5 1/2" & Chr(34) & " Flat Casing" Or ExtCasingFinType = "Special Width Flat Casing" Then
                            If ExtCasingFinType = "5 1/2" & Chr(34) & " Flat Casing" Then
                                strPartZero = "Wide"
                            ElseIf ExtCasingFinType = "Special Width Flat Casing" Then
                                Dim CasingWidth As String = GetQuestionCurrentBackEndValue(vsaWrap, "Casing-Jambs-Trim", "Flat Casing Width")
                                Dim strCasingWidth As Single = 0
                                ' The fractional width text is converted to a number. For example,
                                ' "4 1/2" becomes 4.5, which is above 4 and so takes the "Wide"
                                ' code; exactly 4 stays "-".
                                If Not CasingWidth = "" Then strCasingWidth = CommonConstants.Frac2Num(CasingWidth)


                                If strCasingWidth > 4 Then
                                    strPartZero = "Wide"
                                Else
                                    strPartZero = "-"

                                End If
                            End If

                        Else
                            strPartZero = "-"
                        End If
                    End If

                    ' Primed latex interior casings on a radius head override any earlier size
                    ' code with "Radius".
                    If IntCasings And FinType = "Primed Latex" And RadiusHead Then strPartZero = "Radius"

                    ' Forgent units are priced from a different attribute with the "Frame Only"
                    ' code, scaled by Run_Width instead of Length1.
                    If ForgentWFG Then
                        Dim VinylCompPartSizeCode As Single = oWindow.LookupPricingAttr(FinType, "1680", "Frame Only", "-", SQLPriceBookID)
                        Part1Price = VinylCompPartSizeCode * (Run_Width)
                    Else
                        Part1Price = oWindow.LookupPricingAttr(FinType, "579", strPartZero, OuterFinType, SQLPriceBookID)

                        Part1Price = Part1Price * Length1
                    End If

                End If
                If Not Part2 = "" And Not FinType = "" Then
                    ' Parts 2 and 3 always use the "-" size code, even when Part1 used "Wide" or
                    ' "Radius".
                    strPartZero = "-"
                    Part2Price = oWindow.LookupPricingAttr(FinType, "579", strPartZero, OuterFinType, SQLPriceBookID)
                    Part2Price = Part2Price * Length2
                End If
                If Not Part3 = "" And Not FinType = "" Then
                    strPartZero = "-"
                    Part3Price = oWindow.LookupPricingAttr(FinType, "579", strPartZero, OuterFinType, SQLPriceBookID)
                    Part3Price = Part3Price * Length3
                End If

#End Region
            ElseIf StandAloneComponentPart Then
#Region "Standalone Vinyl(HOP) - for now Vinyl"
                ' Standalone parts take their finish and category directly from the Component
                ' Parts group instead of deriving them from the unit's finishes.
                Dim ComponentPartsFinish As String = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Finish Type")
                Dim ComponentPartsType As String = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Part Category")

                FinType = ComponentPartsFinish
                Length1 = oWindow.QuestionGroups("Component Parts").Questions("Component Part Length").CurrentFloatValue
                ' Length1 divided by 12, e.g. 96 becomes 8. PartQuantity keeps the undivided
                ' length.
                VinylRunWidth = Length1 / 12
                PartQuantity = Length1


                If ComponentPartsFinish = "Colored Prefinish" AndAlso (FinishColor = "Bright White" Or FinishColor = "Ultra Pure White") Then OuterFinType = "white"

                If Not ComponentPartsFinish = "Unfinished" Then
                    ' And binds tighter than Or, so this reads as (exterior or mull casing with a
                    ' grow profile) or any OG LUG subpart.
                    If (ComponentPartsType = "Exterior Casing" Or ComponentPartsType.Contains("Mull Casing")) And GrowProfile Or SubPart.Contains("OG LUG") Then
                        ' Only widths strictly between 4 and 999 take the "Wide" code.
                        If dblProfileWidth > 4 And dblProfileWidth < 999 Then
                            strPartZero = "Wide"
                        End If
                        ' K-Kron2 OG LUG parts override "Wide" with their own code.
                        If SubPart.Contains("OG LUG") And ComponentPartsFinish = "K-Kron2" Then
                            strPartZero = "OG LUG"
                        End If
                    End If

                    Part1Price = oWindow.LookupPricingAttr(FinType, "579", strPartZero, OuterFinType, SQLPriceBookID)

                    ' OG LUG parts keep the looked-up rate as a flat price, not scaled by length.
                    If SubPart.Contains("OG LUG") Then
                        Part1Price = Part1Price
                    Else
                        Part1Price = Part1Price * VinylRunWidth
                    End If

                    ' FORGENT subparts that are not primed latex replace the price with a
                    ' "Forgent" rate times the full undivided length. OuterFinType then stays
                    ' "Forgent".
                    If SubPart.Contains("FORGENT") Then
                        If Not ComponentPartsFinish = "Primed Latex" Then
                            OuterFinType = "Forgent"
                            Part1Price = oWindow.LookupPricingAttr(FinType, "579", strPartZero, OuterFinType, SQLPriceBookID)
                            Part1Price = Part1Price * PartQuantity
                        End If
                    End If

                    If ComponentPartsFinish = "K-Kron2" Then
                        Dim kkron2flag As Boolean = False
                        ' Custom colors and the ten named colors flag the K-Kron2 color upcharge.
                        If FinishColor.Contains("Custom") Then kkron2flag = True
                        If FinishColor = "Antique Red" Or FinishColor = "Butterscotch" Or FinishColor = "Cape Cod" Or FinishColor = "Frosted Jade" Or FinishColor = "Kiwi" Or _
                            FinishColor = "Manchester" Or FinishColor = "Merlot" Or FinishColor = "Patriotic Blue" Or FinishColor = "Pumpkin Spice" Or FinishColor = "Sand" Then
                            kkron2flag = True
                        End If

                        If kkron2flag = True Then
                            Dim kkron2Cost As Single = oWindow.LookupPricingAttr(ComponentPartsFinish, "31", "-", "-", SQLPriceBookID) 'per SF
                            ' The part price is multiplied by the per-square-foot color cost and
                            ' rounded to the nearest 0.05.
                            Dim Part1PriceTotal As Single = SharedLibrary.MathHelpers.Round(Part1Price * kkron2Cost, 0.05, TormeVex.GeneralMath.RoundDirection.Nearest)
                            Part1Price = Part1PriceTotal
                        End If
                    End If
                End If

#End Region
            End If
#End Region

            ' Part4 keeps its reset value of zero in both branches, so the sum is effectively
            ' Parts 1 to 3.
            ComponentPartsFinishPrice = Part1Price + Part2Price + Part3Price + Part4Price

            ' Rounding to the nearest 0.05 turns, for example, 12.43 into 12.45.
            ComponentPartsFinishPrice = SharedLibrary.MathHelpers.Round(ComponentPartsFinishPrice, 0.05, TormeVex.GeneralMath.RoundDirection.Nearest)
        End If

        ' The quantity multiplier is applied after rounding, so the product is not rounded again:
        ' 12.45 × 3 = 37.35. A zero or sentinel price never reaches this step, because the check
        ' needs a standalone part with a positive price, and the 999998 return leaves the function
        ' earlier.
        If StandAloneComponentPart = True AndAlso ComponentPartsFinishPrice > 0 Then
            Dim PartQty As Single = oWindow.QuestionGroups("Component Parts").Questions("Quantity").CurrentFloatValue


            ComponentPartsFinishPrice = ComponentPartsFinishPrice * PartQty
        End If

        Return ComponentPartsFinishPrice

    End Function
#End Region

End Class
