' Prices one component-parts line (casing, sill nosing, backband and glass stop) by turning the
' unit's question answers into price-attribute lookups in the window's price book. Answers about
' the unit and its colours are read from the window, and casing and trim answers from its parent
' wrapping. The pipe-delimited component lookup string supplies the first lookup keys, and the
' three custom part lengths scale the per-length rates. The casing price is worked out first, then
' each optional part adds its own lookup, length scaling and colour multiplier. Several branches
' overwrite the shared key variables (vComponentParts, vLiteOption, vZone), so later parts see the
' values that earlier ones left behind.
Option Strict Off
Option Explicit On

Imports WeltaRia
Imports TormeVex
Imports WeltaRia.PKLibrary.SharedLibrary

Partial Public Class TaldaNix_2021
    Inherits VSAPKLibrary

#Region "generated code"

#Region "helper methods - ComponentPartsNonVinylPrice"

    ''' <summary>Returns the Material Price for the ComponentParts product</summary>
    Private Function ComponentPartsNonVinylPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        'Obtain the pricebook
        Dim iPriceBookID As Integer = GetPriceBookID(oWindow.LibraryObject)

        ' These three keys come from the split lookup string further down; a default survives when
        ' that string has too few fields, and "-" is the filler this function passes for any
        ' unused lookup key.
        Dim vComponentParts As Object = ""
        Dim vLiteOption As Object = "-"
        Dim vZone As Object = "-"
        Dim ePricingReturns As Data.PricingReturnCodes

        Dim sSeries As String = oWindow.SeriesName
        ' Used only to pick the "KVW" key over "Milenix" in the interior casing fallback lookup.
        Dim blnVinyl As Boolean = CSSharedFunctions.CC_IsVinyl(oWindow)
        ' Casing, sill nosing, backband and approval answers are read from this wrapping rather
        ' than from the window.
        Dim WW As AVSAWrapping = oWindow.ParentWrapping
        Dim sComponentParts As String
        sComponentParts = CSSharedFunctions.CustomString("ReturnComponentLookup", oCommon, oWindow)
        Dim sWhichPiece As String
        Dim sExtFrameColor As String
        Dim sIntFrameColor As String
        Dim sStopSize As String
        Dim sSpeciesFinColor_Int As String
        Dim sSpeciesFinColor_Ext As String
        Dim sFrameMaterial_Int As String
        Dim sFrameMaterial_Ext As String
        Dim sSillNosing As String
        Dim sAll4 As String
        Dim sBackBevel As String
        Dim sBackband As String
        Dim sCustIntCasingApp As String
        Dim sCustExtCasingApp As String
        Dim sCustSillNosingApp As String
        Dim sFlatCasingThick As String
        Dim sFlatCasingWidth As String
        Dim strPriceLook As String
        Dim sVintage As String
        Dim sTempName As String

        ' Used only for the round-top interior casing "Sill" rule and the radius-head stops rule.
        sWhichPiece = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Which Piece", True, "")

        sSpeciesFinColor_Int = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Finish", True, "")
        sSpeciesFinColor_Ext = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Color", True, "")
        sExtFrameColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Frame Color", True, "")
        ' Reads the exterior casing/accessories colour; its only use is in the Champagne/Auburn
        ' multiplier tests.
        sIntFrameColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Casing/Accessories Color", True, "")
        ' A "Stepped" answer forces the "CS Stops 1" key for both stops and sill nosing.
        sStopSize = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Stop Profile", True, "")

        sFrameMaterial_Ext = CSSharedFunctions.GetQuestionCurrentBackEndValue(WW, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True, "")
        sFrameMaterial_Int = CSSharedFunctions.GetQuestionCurrentBackEndValue(WW, "Casing-Jambs-Trim", "Interior Casing/Accessories", True, "")
        sSillNosing = CSSharedFunctions.GetQuestionCurrentBackEndValue(WW, "Casing-Jambs-Trim", "Sill Nosing", True, "")
        sAll4 = CSSharedFunctions.GetQuestionCurrentBackEndValue(WW, "Casing-Jambs-Trim", "Casing All 4 Sides", True, "")
        sBackBevel = CSSharedFunctions.GetQuestionCurrentBackEndValue(WW, "Casing-Jambs-Trim", "Back Bevel", True, "")
        sBackband = CSSharedFunctions.GetQuestionCurrentBackEndValue(WW, "Casing-Jambs-Trim", "Back Band", True, "")
        ' Any approval answer containing "Yes" later zeroes the price of its own part.
        sCustIntCasingApp = CSSharedFunctions.GetQuestionCurrentBackEndValue(WW, "Casing-Jambs-Trim", "Custom Interior Casing Approval", False, "")
        sCustExtCasingApp = CSSharedFunctions.GetQuestionCurrentBackEndValue(WW, "Casing-Jambs-Trim", "Custom Exterior Casing Approval", False, "")
        sCustSillNosingApp = CSSharedFunctions.GetQuestionCurrentBackEndValue(WW, "Casing-Jambs-Trim", "Custom Sill Nosing Approval", False, "")
        sFlatCasingThick = CSSharedFunctions.GetQuestionCurrentBackEndValue(WW, "Casing-Jambs-Trim", "Flat Casing Thickness", True, "")
        Dim gdbl12CasingThickness As Single = 0

        ' A blank answer leaves the thickness at 0, which falls into band "A" below.
        If sFlatCasingThick <> "" Then gdbl12CasingThickness = CommonConstants.Frac2Num(sFlatCasingThick)

        Dim sThicknessCode As String = ""

        ' Bands the flat casing thickness into a code: 1.5 gives "B", 1.9 gives "C", and anything
        ' above 2 leaves an empty code. The code is used only for the special width flat casing
        ' thickness factor.
        If gdbl12CasingThickness <= 1.25 Then
            sThicknessCode = "A"

        ElseIf gdbl12CasingThickness <= 1.75 Then
            sThicknessCode = "B"

        ElseIf gdbl12CasingThickness <= 2 Then
            sThicknessCode = "C"
        End If

        ' Key for attribute "548", which is added only in the round-top irregular radius interior
        ' casing case.
        strPriceLook = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Pricing Lookup", False, "")

        Dim pricingMult As String = ""
        sVintage = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Vintage", True, "")

        Dim blnIsSingleSlider As Boolean = CSSharedFunctions.CC_IsSingleSlider(oWindow)
        Dim blnIsDoubleSlider As Boolean = CSSharedFunctions.CC_IsDoubleSlider(oWindow)
        Dim blnIsTripleSlider As Boolean = CSSharedFunctions.CC_IsTripleSlider(oWindow)
        Dim blnIsSlidingPatio As Boolean = CSSharedFunctions.CC_IsSlidingDoor(oWindow)
        Dim blnIsLatitude As Boolean = CSSharedFunctions.CC_IsLatitude(oWindow)
        Dim blnIsWQ As Boolean = CSSharedFunctions.CC_IsWindquest(oWindow)
        Dim blnIsStandardRoundTop As Boolean = CSSharedFunctions.CC_IsStandardRoundTop(oWindow)
        Dim blnIsOneWide As Boolean = CSSharedFunctions.CC_IsOneWide(oWindow)
        Dim blnIsTwoWide As Boolean = CSSharedFunctions.CC_IsTwoWide(oWindow)
        Dim blnIsThreeWide As Boolean = CSSharedFunctions.CC_IsThreeWide(oWindow)
        Dim blnIsFourWide As Boolean = CSSharedFunctions.CC_IsFourWide(oWindow)
        Dim blnCompPartExtCasing As Boolean = CSSharedFunctions.CC_IsComponentPartsExtCasing(oWindow)
        Dim blnCompPartIntCasing As Boolean = CSSharedFunctions.CC_IsComponentPartsIntCasing(oWindow)
        Dim blnIsCompPartsStopOperCover As Boolean = CSSharedFunctions.CC_IsComponentPartsStopsOperatorCover(oWindow)
        Dim blnIsCompPartsStops As Boolean = CSSharedFunctions.CC_IsComponentPartsStops(oWindow)
        Dim blnIsWindow As Boolean = CSSharedFunctions.CC_IsWindow(oWindow)
        Dim blnIsExteriorDoor As Boolean = CSSharedFunctions.CC_IsExteriorDoor(oWindow)
        Dim blnIsFullCircleOval As Boolean = CSSharedFunctions.CC_IsFullCircleOval(oWindow)
        Dim blnIsFoldingDoorOrWindow As Boolean = CSSharedFunctions.CC_IsFoldingDoorOrWindow(oWindow)
        Dim blnIsSpringScreenConversionKit As Boolean = CSSharedFunctions.CC_IsSpringScreenConversionKit(oWindow)
        Dim blnIsRadiusHead As Boolean = CSSharedFunctions.CC_IsRadiusHead(oWindow)
        Dim bDefaultedAlso As Boolean = False
        Dim blnUseUltraFriction As Boolean = "False"

        Dim arVintageNDef() As String

        ' Field 0 is taken only when there are at least two fields, and field 1 only when there
        ' are at least three. So "A" leaves vComponentParts empty, "A|B" sets only
        ' vComponentParts, and "A|B|C" sets all three keys.
        arVintageNDef = Split(sComponentParts, "|")
        Dim dblLabor As Single = 0
        Dim dblMaterialPrice As Single = 0
        Dim iQty As Single

        If UBound(arVintageNDef) > 0 Then
            vComponentParts = arVintageNDef(0)
        End If

        If UBound(arVintageNDef) > 1 Then
            vLiteOption = arVintageNDef(1)
        End If

        If UBound(arVintageNDef) >= 2 Then
            vZone = arVintageNDef(2)
        End If

        '5332 Need the Window Quantity not the WindowSet quantity
        iQty = oWindow.ParentCommon.WindowSets(0).ParentWindowGroup.Quantity

        Dim dblHt As Single = CSSharedFunctions.CustomValue("GetRoughOpeningHeight", oCommon, oWindow)
        Dim dblWi As Single = CSSharedFunctions.CustomValue("GetRoughOpeningWidth", oCommon, oWindow)

        Dim dblExtCasingHt As Single = 0
        Dim dblIntCasingHt As Single = 0
        Dim dblSillNosingHt As Single = 0
        Dim dblBackBandHt As Single = 0
        Dim dblStopLabor As Single = 0

        Dim strHt As Object = dblHt / 12
        Dim strWi As Object = dblWi / 12
        Dim dblExtCasingQty As Single = 0
        Dim dblIntCasingQty As Single = 0
        Dim dblSillNosingQty As Single = 0
        Dim dblBackBandQty As Single = 0
        Dim sPart1 As String
        Dim sPart2 As String
        Dim sPart3 As String
        Dim sPart4 As String

        sPart1 = vLiteOption
        sPart2 = ""
        sPart3 = ""
        sPart4 = ""
        Dim dblCasingPrice As Single = 0
        Dim dblSillNosingPrice As Single = 0
        Dim dblBackBandPrice As Single = 0
        Dim dblGlassStopPrice As Single = 0
        Dim gdblFlatCasingWidth As Single = 0

        ' The width stays 0 for every other exterior material; it is the dimension passed to the
        ' special width flat casing lookup.
        If sFrameMaterial_Ext = "Special Width Flat Casing" Then
            sFlatCasingWidth = CSSharedFunctions.GetQuestionCurrentBackEndValue(WW, "Casing-Jambs-Trim", "Flat Casing Width", True, "")

            If sFlatCasingWidth <> "" Then gdblFlatCasingWidth = CommonConstants.Frac2Num(sFlatCasingWidth)
        End If

        Dim dblExtCasingPrice As Single = 0
        Dim dblRB As Single

        dblRB = CSSharedFunctions.CustomValue("GetSMGOverallROWidth", oCommon, oWindow)

        sTempName = "Length1"
        ' Length1 scales the casing and glass stop prices, Length2 scales the sill nosing and
        ' Length3 scales the backband, unless the exterior casing backband rule replaces Length3
        ' with Length1.
        dblExtCasingHt = CSSharedFunctions.CustomValue("ReturnComponentPartLength1", oCommon, oWindow)

        sTempName = "Length2"
        dblSillNosingHt = CSSharedFunctions.CustomValue("ReturnComponentPartLength2", oCommon, oWindow)

        sTempName = "Length3"
        dblBackBandHt = CSSharedFunctions.CustomValue("ReturnComponentPartLength3", oCommon, oWindow)

        sTempName = "Part1"
        ' When part 1 repeats the component key, either alone or followed by the vintage, it
        ' becomes "-" so the same value is not sent twice. For example, with vintage "V", part "X"
        ' and component "XV", sPart1 becomes "-".
        sPart1 = CSSharedFunctions.CustomString("ReturnComponentPartsNeeded1", oCommon, oWindow)
        If vComponentParts = sPart1 Then
            sPart1 = "-"
        ElseIf vComponentParts = sPart1 & sVintage Then
            sPart1 = "-"
        End If

        sTempName = "Part2"
        sPart2 = CSSharedFunctions.CustomString("ReturnComponentPartsNeeded2", oCommon, oWindow)

        sTempName = "Part3"
        sPart3 = CSSharedFunctions.CustomString("ReturnComponentPartsNeeded3", oCommon, oWindow)

        sTempName = "Part4"
        sPart4 = CSSharedFunctions.CustomString("ReturnComponentPartsNeeded4", oCommon, oWindow)

        ' Exterior casing is priced once per sub-mull group, on its first window, and every other
        ' window returns 0. Without a group, or with an empty one, the function returns 999998
        ' before any lookup.
        If (blnCompPartExtCasing) Then
            Dim sms As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(oWindow)
            'If windowset has a submull
            If sms IsNot Nothing AndAlso sms.WIDs.Count > 0 Then
                If oWindow IsNot sms.WIDs.Item(0) Then
                    Return 0
                End If
            Else
                Return 999998
            End If

        End If

        'Code Changes for 2413-Ext Casing 05/05/2016
        Dim blnWeCalcExtCasing As Boolean = False
        Dim blnNoStandardPricing As Boolean = False
        Dim dblFlatCasingSizePrice As Single
        ' Only the sign of this radius price matters here; its amount is never added to the
        ' result.
        dblFlatCasingSizePrice = CSSharedFunctions.CustomValue("ReturnComponentPartsRadiusPrice", oCommon, oWindow) '4682 Used to pull in the Radius price for Ext Casing
        ' These rules run in order and the last match wins. On a standard round top with interior
        ' casing, earlier lines set the flag, but a "Sill" piece clears it again.
        If dblFlatCasingSizePrice > 0 And blnCompPartIntCasing Then blnWeCalcExtCasing = True
        If (Not blnIsStandardRoundTop) And (blnCompPartExtCasing) And dblFlatCasingSizePrice > 0 Then blnNoStandardPricing = True
        If blnIsStandardRoundTop And blnCompPartIntCasing Then blnWeCalcExtCasing = True
        If blnIsStandardRoundTop And Not (sFrameMaterial_Int.Contains("Colonial") Or sFrameMaterial_Int.Contains("Ranch")) Then blnWeCalcExtCasing = True
        If blnIsStandardRoundTop And blnCompPartIntCasing And sWhichPiece = "Sill" Then blnWeCalcExtCasing = False


        ' Changing vLiteOption here also changes the keys of the later attribute "547" and "577"
        ' casing and sill nosing lookups.
        If sBackband = "Yes" And Not sPart3 = "Backband" Then vLiteOption = "Backband"
        '5498-Stops
        If Not blnCompPartExtCasing And Not blnCompPartIntCasing Then
            If (blnIsCompPartsStopOperCover Or blnIsCompPartsStops) And Not sPart1 = "" Then
                ' Listed part codes, a spring screen conversion kit or stepped stops select the
                ' "CS Stops 1" key, and any other part selects "CS Stops 2". The part and zone
                ' keys are then reset to "-".
                If sPart1 = "4057" Or sPart1 = "4058" Or sPart1 = "4060" Or sPart1 = "4074" _
                        Or sPart1 = "4083" Or sPart1 = "4089" Or sPart1 = "4090" Or sPart1 = "4144" Or sPart1 = "4146" _
                        Or sPart1 = "4631" Or sPart1 = "4678" Or blnIsSpringScreenConversionKit _
                        Or sStopSize = "Stepped" Then
                    vComponentParts = "CS Stops 1"
                Else
                    vComponentParts = "CS Stops 2"
                End If
                sPart1 = "-"
                vZone = "-"
                ' A radius head priced as the head or a complete set is looked up with the
                ' "Radius" part key instead.
                If (sWhichPiece = "Head" Or sWhichPiece = "Complete Set") And blnIsRadiusHead Then sPart1 = "Radius"
            End If
            ' Folding doors and windows use attribute "604" and leave bDefaultedAlso False, so
            ' their price is not scaled by Length1.
            If Not blnIsFoldingDoorOrWindow Then


                dblCasingPrice = oWindow.LookupPricingAttr(CStr(vComponentParts), "576", sPart1, CStr(vZone), iPriceBookID)
                bDefaultedAlso = True
            Else
                dblCasingPrice = oWindow.LookupPricingAttr(CStr(vComponentParts), "604", sPart1, CStr(vZone), iPriceBookID)
            End If
        ElseIf blnCompPartIntCasing Then
            ' Interior casing takes one of three paths: the standard "547" rate, a sash-size
            ' lookup for round-top Colonial or Ranch casing, or a flat key rate.
            If Not blnWeCalcExtCasing Then
                dblCasingPrice = oWindow.LookupPricingAttr(sPart1, "547", CStr(vLiteOption), CStr(vZone), iPriceBookID)
                bDefaultedAlso = True
            ElseIf blnIsStandardRoundTop And Not blnIsFullCircleOval And (sFrameMaterial_Int.Contains("Colonial") Or sFrameMaterial_Int.Contains("Ranch")) Then
                Dim strSashSize As String
                strSashSize = CSSharedFunctions.CustomString("ReturnSashSize", oCommon, oWindow)
                dblCasingPrice = oCommon.LookupPricingAttr("CASING", "174", strSashSize, "-", iPriceBookID)
            Else
                ' This flat rate sets bDefaultedAlso, so Length1 scales it like the standard rate.
                Dim strMilenix As String = "Milenix"
                ' Vinyl units use the "KVW" key, and all others use "Milenix".
                If blnVinyl Then
                    strMilenix = "KVW"
                End If
                dblCasingPrice = oCommon.LookupPricingAttr(strMilenix, "102", "-", "-", iPriceBookID)
                bDefaultedAlso = True
            End If
            'Irregular Radius
            If blnIsStandardRoundTop And Not (sFrameMaterial_Int.Contains("Colonial") Or sFrameMaterial_Int.Contains("Ranch") Or sFrameMaterial_Int.Contains("Custom")) Then
                dblCasingPrice = oWindow.LookupPricingAttr(sPart1, "547", CStr(vLiteOption), CStr(vZone), iPriceBookID)
                bDefaultedAlso = True
                dblExtCasingPrice = oCommon.LookupPricingAttr(strPriceLook, "548", "-", "-", iPriceBookID) 'Lookup former split and add'l labor per jamb.
            End If
            ' Only the looked-up rate is zeroed here; any "548" amount is still added when the
            ' casing price is totalled.
            If sCustIntCasingApp.Contains("Yes") Then
                dblCasingPrice = 0
            End If
        ElseIf blnCompPartExtCasing Then
            'Standard
            If Not sSeries = "Ultra Series" And (sFrameMaterial_Ext = "Standard Brickmould" Or sFrameMaterial_Ext = "1 15/16"" Flat Casing") Then
                dblCasingPrice = oWindow.LookupPricingAttr(sPart1, "577", CStr(vLiteOption), CStr(vZone), iPriceBookID)
                bDefaultedAlso = True
                'Irregular
            ElseIf Not sFrameMaterial_Ext = "Special Width Flat Casing" And Not sFrameMaterial_Ext = "Custom Casing" And Not blnNoStandardPricing And Not sSeries = "Ultra Series" Then
                dblCasingPrice = oWindow.LookupPricingAttr(sPart1, "20", "False", "-", iPriceBookID) 'lookup Custom Calculation (Casing) price
                bDefaultedAlso = True
            ElseIf Not sFrameMaterial_Ext = "Special Width Flat Casing" And Not blnNoStandardPricing And sSeries = "Ultra Series" Then
                dblCasingPrice = oWindow.LookupPricingAttr(sPart1, "20", "False", "-", iPriceBookID)
                bDefaultedAlso = True

            ElseIf blnNoStandardPricing And Not sFrameMaterial_Ext = "Special Width Flat Casing" And sSeries = "Ultra Series" Then
                dblCasingPrice = oWindow.LookupPricingAttr(sPart1, "20", "False", "-", iPriceBookID)
                bDefaultedAlso = True

            ElseIf blnNoStandardPricing And Not sFrameMaterial_Ext = "Special Width Flat Casing" And Not sSeries = "Ultra Series" Then
                dblCasingPrice = oWindow.LookupPricingAttr(sPart1, "20", "False", "-", iPriceBookID)
                bDefaultedAlso = True
            ElseIf sFrameMaterial_Ext = "Special Width Flat Casing" Then
                ' Special width flat casing is priced by dimension lookup on the casing width
                ' instead of by part key.
                dblCasingPrice = DataAccess.LookupPricingDim("Yes", "2", gdblFlatCasingWidth, 0, ePricingReturns, iPriceBookID)
                bDefaultedAlso = True
            End If
            ' An approved custom exterior casing is zeroed before length scaling, so its result is
            ' 0.
            If sCustExtCasingApp.Contains("Yes") Then
                dblCasingPrice = 0
            End If
        End If

        ' For example, a rate of 2.5 with Length1 at 10 gives 25. A special width flat casing 1.5
        ' thick then multiplies this by the band "B" factor, and a thickness of 1.0625 or less
        ' skips the factor.
        If bDefaultedAlso = True Then
            dblCasingPrice = dblCasingPrice * dblExtCasingHt
            If sFrameMaterial_Ext = "Special Width Flat Casing" Then
                If gdbl12CasingThickness > 1.0625 Then
                    dblCasingPrice = dblCasingPrice * oCommon.LookupPricingDim(sThicknessCode, "2", gdbl12CasingThickness, 0, ePricingReturns, iPriceBookID)
                End If
            End If
        End If
        ' Adds the unscaled round-top "548" amount, which is otherwise 0.
        dblCasingPrice = dblCasingPrice + dblExtCasingPrice

        '3391
        If (sSpeciesFinColor_Ext = "Champagne" Or sSpeciesFinColor_Ext = "Auburn") Or (sExtFrameColor = "Auburn" Or sExtFrameColor = "Champagne") Or (sIntFrameColor = "Champagne" Or sIntFrameColor = "Auburn") Then
            If (sSpeciesFinColor_Ext = "Champagne" Or sExtFrameColor = "Champagne" Or sIntFrameColor = "Champagne") Then
                pricingMult = "Champagne"
            ElseIf (sSpeciesFinColor_Ext = "Auburn" Or sExtFrameColor = "Auburn" Or sIntFrameColor = "Auburn") Then
                pricingMult = "Auburn"


            End If
            Dim dblFCI As Single
            dblFCI = oWindow.LookupPricingAttr(pricingMult, "22", "-", "-", iPriceBookID)
            dblCasingPrice = MathHelpers.Round(dblCasingPrice * dblFCI, 0.05, GeneralMath.RoundDirection.Nearest)
        End If

        ' Sill nosing is priced only when part 2 is not empty.
        If sPart2 <> "" Then
            'Sill Nosing
            If (Not blnCompPartExtCasing) And (Not blnCompPartIntCasing) Then
                ' This list matches the casing list without 4146 and without the spring screen kit
                ' test. The remap also needs a positive Length2, and otherwise the key left by the
                ' casing step is used.
                If (blnIsCompPartsStopOperCover Or blnIsCompPartsStops) And Not (sPart2 = "") And dblSillNosingHt > 0 Then
                    If sPart2 = "4057" Or sPart2 = "4058" Or sPart2 = "4060" Or sPart2 = "4074" _
                        Or sPart2 = "4083" Or sPart2 = "4089" Or sPart2 = "4090" Or sPart2 = "4144" _
                        Or sPart2 = "4631" Or sPart2 = "4678" Or sStopSize = "Stepped" Then
                        vComponentParts = "CS Stops 1"
                    Else
                        vComponentParts = "CS Stops 2"
                    End If
                    sPart2 = "-"
                    vZone = "-"
                End If
                ' vComponentParts may still hold the "CS Stops" key chosen for the casing, and
                ' whatever is set here carries on into the backband and glass stop lookups.
                dblSillNosingPrice = oWindow.LookupPricingAttr(CStr(vComponentParts), "576", sPart2, CStr(vZone), iPriceBookID) 'Lookup Sill Nosing price
            Else
                If blnCompPartExtCasing Then
                    ' For exterior casing the sill nosing answer becomes the key and the lite
                    ' option is cleared; interior casing keeps the split-string keys.
                    vComponentParts = sSillNosing
                    vLiteOption = "-"
                End If
                If (Not sSeries = "Ultra Series" And vComponentParts = "Standard Sill Nosing") Then
                    dblSillNosingPrice = oWindow.LookupPricingAttr(CStr(vComponentParts), "577", CStr(vLiteOption), CStr(vZone), iPriceBookID) 'Lookup Sill Nosing price
                Else
                    dblSillNosingPrice = oWindow.LookupPricingAttr(CStr(vComponentParts), "40", "False", "-", iPriceBookID)
                End If
                ' Approval zeroes the sill nosing before scaling, so it adds nothing to the total.
                If (sCustSillNosingApp.Contains("Yes")) Then
                    dblSillNosingPrice = 0
                End If
            End If

            ' A zero length leaves the unscaled rate in place, whereas the casing price becomes 0
            ' under the same condition.
            If dblSillNosingHt <> 0 Then
                dblSillNosingPrice = dblSillNosingPrice * dblSillNosingHt
            End If
            '3391
            'Add in specific frame color multiplier
            If (sSpeciesFinColor_Ext = "Champagne" Or sSpeciesFinColor_Ext = "Auburn") Or (sExtFrameColor = "Auburn" Or sExtFrameColor = "Champagne") Or (sIntFrameColor = "Champagne" Or sIntFrameColor = "Auburn") Then
                If (sSpeciesFinColor_Ext = "Champagne" Or sExtFrameColor = "Champagne" Or sIntFrameColor = "Champagne") Then
                    pricingMult = "Champagne"
                ElseIf (sSpeciesFinColor_Ext = "Auburn" Or sExtFrameColor = "Auburn" Or sIntFrameColor = "Auburn") Then
                    pricingMult = "Auburn"
                End If
                Dim dblFCI As Single
                dblFCI = oWindow.LookupPricingAttr(pricingMult, "22", "-", "-", iPriceBookID)
                dblSillNosingPrice = MathHelpers.Round(dblSillNosingPrice * dblFCI, 0.05, GeneralMath.RoundDirection.Nearest)
            End If

        End If

        'Backband
        If sPart3 <> "" Then
            If (Not blnCompPartExtCasing) And (Not blnCompPartIntCasing) Then
                dblBackBandPrice = oWindow.LookupPricingAttr(CStr(vComponentParts), "576", sPart3, CStr(vZone), iPriceBookID) 'Lookup Backband price
            ElseIf blnCompPartExtCasing Then
                ' A "Backband" part follows the exterior casing length and is keyed by series,
                ' with zone "BU905" when part 1 is beaded.
                If sPart3 = "Backband" Then
                    dblBackBandHt = dblExtCasingHt
                    vLiteOption = sSeries

                    If sPart1.Contains("Beaded") Then
                        vZone = "BU905"
                    End If
                End If

                dblBackBandPrice = oWindow.LookupPricingAttr(sPart3, "577", CStr(vLiteOption), CStr(vZone), iPriceBookID)

            End If
            ' As with sill nosing, a zero length keeps the unscaled rate.
            If dblBackBandHt <> 0 Then dblBackBandPrice = dblBackBandPrice * dblBackBandHt

            '3391
            'Add in specific frame color multiplier
            If (sSpeciesFinColor_Ext = "Champagne" Or sSpeciesFinColor_Ext = "Auburn") Or (sExtFrameColor = "Auburn" Or sExtFrameColor = "Champagne") Or (sIntFrameColor = "Champagne" Or sIntFrameColor = "Auburn") Then
                If (sSpeciesFinColor_Ext = "Champagne" Or sExtFrameColor = "Champagne" Or sIntFrameColor = "Champagne") Then
                    pricingMult = "Champagne"
                ElseIf (sSpeciesFinColor_Ext = "Auburn" Or sExtFrameColor = "Auburn" Or sIntFrameColor = "Auburn") Then
                    pricingMult = "Auburn"
                End If
                Dim dblFCI As Single
                dblFCI = oWindow.LookupPricingAttr(pricingMult, "22", "-", "-", iPriceBookID)
                dblBackBandPrice = MathHelpers.Round(dblBackBandPrice * dblFCI, 0.05, GeneralMath.RoundDirection.Nearest)
            End If

        End If
        '5498 - Ext Casing - Labor is incorrect Comp Parts Non Vinyl 09/02/2020
        If sPart4 <> "" Then

            If (Not blnCompPartExtCasing) And (Not blnCompPartIntCasing) Then
                dblGlassStopPrice = oWindow.LookupPricingAttr(CStr(vComponentParts), "576", sPart4, CStr(vZone), iPriceBookID) 'Lookup Glass Stop price
            End If
            'Glass stop height
            If dblExtCasingHt <> 0 Then dblGlassStopPrice = dblGlassStopPrice * dblExtCasingHt

            '3391
            'Add in specific frame color multiplier
            If (sSpeciesFinColor_Ext = "Champagne" Or sSpeciesFinColor_Ext = "Auburn") Or (sExtFrameColor = "Auburn" Or sExtFrameColor = "Champagne") Or (sIntFrameColor = "Champagne" Or sIntFrameColor = "Auburn") Then
                If (sSpeciesFinColor_Ext = "Champagne" Or sExtFrameColor = "Champagne" Or sIntFrameColor = "Champagne") Then
                    pricingMult = "Champagne"
                ElseIf (sSpeciesFinColor_Ext = "Auburn" Or sExtFrameColor = "Auburn" Or sIntFrameColor = "Auburn") Then
                    pricingMult = "Auburn"
                End If
                Dim dblFCI As Single
                dblFCI = oWindow.LookupPricingAttr(pricingMult, "22", "-", "-", iPriceBookID)
                dblGlassStopPrice = MathHelpers.Round(dblGlassStopPrice * dblFCI, 0.05, GeneralMath.RoundDirection.Nearest)
            End If
        End If

        ' Each part has already been colour-adjusted and rounded on its own, and the total is
        ' rounded once more below.
        ComponentPartsNonVinylPrice = dblCasingPrice

        ' The other parts are added only when at least one of them is positive. For example,
        ' casing 20 with sill nosing 5 gives 25, while casing 20 with the other parts at 0 returns
        ' 20.
        If (dblSillNosingPrice) > 0 Or dblBackBandPrice > 0 Or dblGlassStopPrice > 0 Then
            ComponentPartsNonVinylPrice = dblCasingPrice + dblSillNosingPrice + dblBackBandPrice + dblGlassStopPrice
        End If

        ' Rounds the result to the nearest 0.05, so 24.98 becomes 25.00.
        ComponentPartsNonVinylPrice = MathHelpers.Round(ComponentPartsNonVinylPrice, 0.05, GeneralMath.RoundDirection.Nearest)

    End Function

#End Region

#End Region

End Class
