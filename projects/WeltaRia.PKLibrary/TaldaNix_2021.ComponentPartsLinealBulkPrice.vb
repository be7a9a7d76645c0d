' Prices one lineal or bulk component part on a window and returns the price as a Single, with a
' small helper that reads a stand-alone part quantity. The price function first reads category
' flags and question answers from the window and its parent wrapping, then picks lookup keys for
' each part category. For most categories the found per-foot cost is multiplied by the part length
' in feet. Every category block sits inside the vinyl check, so for other windows LinealPrice
' stays 0 until the common tail. That tail multiplies by part quantity, rounds to five cents and
' raises the result so the group total is at least 10.
#Region "Imports"

Imports WeltaRia
Imports WeltaRia.PKLibrary.PricingStackShared
Imports WeltaRia.SharedLibrary.StringParsing
Imports TormeVex
Imports WeltaRia.Data.DataAccess
Imports WeltaRia.PKLibrary.SharedLibrary
#End Region '"Imports"

Partial Public Class TaldaNix_2021
    Inherits VSAPKLibrary

#Region "RG 2021 METHODS"

#Region "ZALDETIA_RG_2021 METHODS"

#Region "Bulk/Lineal Parts Pricing - Lineal & Unit Pricing - Lookup Lineal or Unit"
    ''' <summary>
    ''' Each category block below assigns LinealPrice rather than adding to it, so if several flags
    ''' are true the last matching block decides the price.
    ''' </summary>
    Private Function ComponentPartsLinealBulkPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        Dim bisVinyl As Boolean
        Dim bIsLinealExteriorCasing As Boolean
        Dim bIsLinealExtensionJambs As Boolean
        Dim bIsLinealInteriorCasing As Boolean
        Dim bIsLinealWeatherstrip As Boolean
        Dim bIsLinealGlazingBead As Boolean
        Dim bIsBulkFastenersAdhesives As Boolean
        Dim bIsBulkPaint As Boolean
        Dim bIsLinealFieldMullKit As Boolean
        Dim bEvaluatePart As Boolean
        Dim blnCaseJambs As Boolean
        Dim PriceBookID As Integer
        Dim oFunctionWindow As Window
        Dim ReturnCode As Data.PricingReturnCodes
        Dim SeriesName As String
        Dim oParentWrapping As AVSAWrapping
        Dim Finish As String
        Dim LinealPrice As Single
        Dim intPartLength As Single
        Dim DimQuantity As Single
        Dim PartQuantity As Object
        Dim StrType As Object
        Dim DimKey As Object
        Dim StrExtJambs As Object
        Dim oPartType As Object
        Dim dblQuestionCostLf As Single
        Dim dblQuestionCostEA As Single
        Dim intGroupQuantity As Single
        Dim dblCaseJambMax As Single
        Dim ExtJambSpeciesBackEnd As String
        Dim MeasurementStringValue As String
        Dim dblFractionalMeasurementValue As Single
        Dim dblLegHeadRoom As Single
        Dim strCaseJambs As String
        Dim strIntCaseJambs As String
        Dim strTypePart As String
        Dim strComponentPart As String
        Dim strPaintCaseJamb As String
        Dim rtnArray() As String
        Dim Unit As String
        Dim ExtCoating As String
        Dim dblStryophamCost As Single

        'Initialized variables
        LinealPrice = 0.0F
        DimQuantity = 0.0F
        StrExtJambs = "-"
        DimKey = "-"
        intPartLength = 0
        ' Unit is a String, so this stores "0"; it later holds the rounded foam cost and is added
        ' with CDbl, which contributes zero when no foam is priced.
        Unit = 0
        dblQuestionCostLf = 0
        dblCaseJambMax = 0
        dblLegHeadRoom = 0
        oFunctionWindow = oWindow
        oParentWrapping = oFunctionWindow.ParentWrapping
        SeriesName = oWindow.SeriesName

        'Get data and set up flags
        bisVinyl = CSSharedFunctions.CC_IsVinyl(oWindow)
        bEvaluatePart = False
        blnCaseJambs = False
        bIsLinealExteriorCasing = CSSharedFunctions.CC_IsLinealExteriorCasing(oWindow)
        bIsLinealInteriorCasing = CSSharedFunctions.CC_IsLinealInteriorCasing(oWindow)
        bIsLinealExtensionJambs = CSSharedFunctions.CC_IsLinealExtensionJambs(oWindow)
        bIsLinealWeatherstrip = CSSharedFunctions.CC_IsLinealWeatherstrip(oWindow)
        bIsLinealGlazingBead = CSSharedFunctions.CC_IsLinealGlazingBead(oWindow)
        bIsBulkFastenersAdhesives = CSSharedFunctions.CC_IsBulkFastenersAdhesives(oWindow)
        bIsBulkPaint = CSSharedFunctions.CC_IsBulkPaint(oWindow) 'flr80418
        bIsLinealFieldMullKit = CSSharedFunctions.CC_IsLinealFieldMullKit(oWindow)

        ' Casing answers come from the parent wrapping, not the window, so all windows in one
        ' wrapping share them.
        strCaseJambs = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(oParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Exterior Casing/Accessories", True, "")

        strIntCaseJambs = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(oParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Interior Casing/Accessories", True, "")

        Finish = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Pricing Lookup", False, "")
        ExtCoating = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Coating", True, "")
        strComponentPart = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Lineal-Bulk Parts", "Component Part Number", True, "")
        strTypePart = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Lineal-Bulk Parts", "Type of Part", True, "")
        strPaintCaseJamb = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Lineal-Bulk Parts", "Paint Color", True, "")

        PartQuantity = oWindow.QuestionGroups("Lineal-Bulk Parts").Questions("Part Quantity").CurrentFloatValue
        PriceBookID = GetPriceBookID(oWindow.LibraryObject)

        'Bug#387 fixing
        intGroupQuantity = oWindow.ParentCommon.WindowSets(0).ParentWindowGroup.Quantity

        ''MAY 14, 2008 Bug 290
        StrType = ""
        ' Exterior casing wins if both casing flags are set; with neither, StrType stays "" and no
        ' attribute-299 lookup happens.
        If bIsLinealExteriorCasing Then
            StrType = strCaseJambs
        ElseIf bIsLinealInteriorCasing Then
            StrType = strIntCaseJambs
        End If

        'Case and Jambs
        If (bIsLinealExteriorCasing And Not strCaseJambs.Contains("Plug")) Or bIsLinealInteriorCasing Then

            dblCaseJambMax = CommonConstants.PK_LookupAttribute(oWindow, "299", StrType, SeriesName, "Max")

        ElseIf bIsLinealExtensionJambs Then
            ' Extension jambs use a fixed 120 maximum instead of a table value.
            dblCaseJambMax = 120
        End If

        intPartLength = oWindow.QuestionGroups("Lineal-Bulk Parts").Questions("Part Length").CurrentFloatValue

        ' A part cut exactly to its maximum stock length is priced as a whole piece; for example
        ' max 120 and length 120 sets the flag, while length 119.5 leaves it False.
        If dblCaseJambMax = intPartLength Then
            bEvaluatePart = True
        End If

        If strCaseJambs.Contains("Plug") Then
            bEvaluatePart = True
        End If

        'Check Rebar
        If StrType = "Rebar" AndAlso (intPartLength = 96 Or intPartLength = 73) Then
            bEvaluatePart = CBool("True")
        End If

        ' Length is in inches, so 96 gives 8 feet, and the per-foot costs below are multiplied by
        ' this.
        DimQuantity = intPartLength / 12

        'TTS #831 Vinyl Accessory
        If bisVinyl Then
            'Vinyl Exterior Casing
            If bIsLinealExteriorCasing Then

                DimKey = "-"
                StrExtJambs = "-"

                ' Windquest Series uses separate lookup keys for these two exterior accessories.
                If StrType = "Drip Cap" And SeriesName = "Windquest Series" Then
                    StrType = "Drip Cap WQ"
                End If

                If StrType = "Standard Sill Nosing" And SeriesName = "Windquest Series" Then
                    StrType = "Standard Sill Nosing WQ"
                End If

                'Case and Jamb Accessories
                'TTS #831 Vinyl Accessory
                If bEvaluatePart = False Then
                    dblQuestionCostLf = oWindow.LookupPricingAttr(StrType, "27", SeriesName, StrExtJambs, PriceBookID)
                    blnCaseJambs = True
                Else
                    LinealPrice = oWindow.LookupPricingAttr(StrType, "551", SeriesName, StrExtJambs, PriceBookID)
                End If

                If blnCaseJambs = True Then
                    'Calculate Case Variables
                    LinealPrice = dblQuestionCostLf * DimQuantity
                End If
            End If

            'Interior Casing
            'TTS #831 Vinyl Accessory
            If bIsLinealInteriorCasing Then
                ' Drywall Receptor and Frame Expander use attribute 106 when cut and attribute 551
                ' unscaled when whole. Every other interior type uses the fixed KVW key with
                ' attribute 102, whether or not it is a whole piece.
                If Not bEvaluatePart And (StrType = "Drywall Receptor" Or StrType = "Frame Expander") Then
                    dblQuestionCostLf = oWindow.LookupPricingAttr(StrType, "106", False, StrExtJambs, PriceBookID)
                    blnCaseJambs = True
                ElseIf (StrType <> "Drywall Receptor" And StrType <> "Frame Expander") Then 'tts#30-00-4566
                    dblQuestionCostLf = oWindow.LookupPricingAttr("KVW", "102", DimKey, StrExtJambs, PriceBookID)
                    blnCaseJambs = True
                Else
                    LinealPrice = oWindow.LookupPricingAttr(StrType, "551", SeriesName, StrExtJambs, PriceBookID)
                End If

                If blnCaseJambs = True Then
                    'Calculate Case Variables
                    LinealPrice = dblQuestionCostLf * DimQuantity
                End If
            End If

            'Case & Jambs
            If bIsLinealExtensionJambs Then

                ExtJambSpeciesBackEnd = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Extension Jamb Species", True, "")
                dblQuestionCostEA = 0
                dblFractionalMeasurementValue = 0

                ' The shortened series name is the key for the jamb tables below and stays
                ' shortened for the rest of this call.
                If SeriesName = "Latitude Series" Then
                    SeriesName = "Latitude"
                ElseIf SeriesName = "Windquest Series" Then
                    SeriesName = "Windquest"
                End If

                ' Jamb depth is read from the parent wrapping of the first window in the common
                ' object, not from this window.
                MeasurementStringValue = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(oWindow.ParentCommon.Windows(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Jamb Depth", True, "")

                'Get the numeric value for the qc
                If MeasurementStringValue <> "" Then
                    ' An empty jamb depth leaves the numeric value at 0, which is then passed to
                    ' the dimension lookup as is.
                    dblFractionalMeasurementValue = CommonConstants.Frac2Num(MeasurementStringValue)
                End If

                'Get Species span
                If ExtJambSpeciesBackEnd = "Pine" Or ExtJambSpeciesBackEnd = "Oak" Or ExtJambSpeciesBackEnd = "White Laminate" Then
                    'pink ticket 30-00-0000397
                    dblQuestionCostEA = DataAccess.LookupPricingDim(SeriesName, "24", dblFractionalMeasurementValue, 0, ReturnCode, PriceBookID)
                    If bEvaluatePart Then
                        dblLegHeadRoom = oWindow.LookupPricingAttr(SeriesName, "552", "-", "-", PriceBookID)
                        dblQuestionCostEA = dblQuestionCostEA - dblLegHeadRoom
                    End If
                Else
                    dblQuestionCostEA = DataAccess.LookupPricingDim(ExtJambSpeciesBackEnd, "73", dblFractionalMeasurementValue, 0, ReturnCode, PriceBookID)
                End If

                'Calculate the price of extension jambs
                LinealPrice = dblQuestionCostEA * DimQuantity
            End If

            'Weatherstrip
            If bIsLinealWeatherstrip Then

                'Determine Component Description and ID#
                rtnArray = Split(CSSharedFunctions.CustomString("ReturnComponentLookup", oCommon, oWindow), "|")

                If UBound(rtnArray) > 0 Then
                    StrType = rtnArray(0)
                End If
                If UBound(rtnArray) > 1 Then
                    DimKey = rtnArray(1)
                End If
                If UBound(rtnArray) >= 2 Then
                    StrExtJambs = rtnArray(2)
                End If

                LinealPrice = oWindow.LookupPricingAttr(StrType, "544", DimKey, StrExtJambs, PriceBookID)
                LinealPrice = LinealPrice * DimQuantity

            End If

            'Glazing Bead
            If bIsLinealGlazingBead Then

                ' Glazing bead is keyed by the component part number answer, and its per-foot
                ' price is scaled by length.
                LinealPrice = oWindow.LookupPricingAttr(strComponentPart, "549", "-", "-", PriceBookID)
                LinealPrice = LinealPrice * DimQuantity

                'Glazing Bead Foam Cost
                'If Glazing Bead has foam tape then pull price for foam tape
                If ExtCoating = "Yes" Then
                    dblStryophamCost = oWindow.LookupPricingAttr(Finish, "530", "-", "-", PriceBookID)
                    'Calculate Foam Cost by qty of foam tape * by qty of glazing beads
                    'Round to Nearest Five Cents
                    Unit = SharedLibrary.MathHelpers.Round(DimQuantity * dblStryophamCost, 0.05, GeneralMath.RoundDirection.Nearest)
                End If
                ' Without foam, Unit still holds "0", so this adds nothing.
                LinealPrice += CDbl(Unit)
            End If

            'Fasteners - Adhesives - Rebar
            If bIsBulkFastenersAdhesives Then

                ' The Type of Part answer, not the split result, is the lookup key here; the split
                ' only fills the two secondary keys.
                oPartType = strTypePart
                rtnArray = Split(CSSharedFunctions.CustomString("ReturnComponentLookup", oCommon, oWindow), "|")

                If UBound(rtnArray) > 0 Then
                    StrType = rtnArray(0)
                End If
                If UBound(rtnArray) > 1 Then
                    DimKey = rtnArray(1)
                End If
                If UBound(rtnArray) >= 2 Then
                    StrExtJambs = rtnArray(2)
                End If

                LinealPrice = oWindow.LookupPricingAttr(oPartType, "544", DimKey, StrExtJambs, PriceBookID)
                'Rebar
                'Determine $CostPerLineal x Linealqty
                If oPartType = "RebarPF" Then
                    LinealPrice = LinealPrice * DimQuantity
                End If
            End If

            'Bulk Paint - Case Paint Color
            If bIsBulkPaint = True Then
                rtnArray = Split(CSSharedFunctions.CustomString("ReturnComponentLookup", oCommon, oWindow), "|")

                If UBound(rtnArray) > 0 Then
                    StrType = rtnArray(0)
                End If
                If UBound(rtnArray) > 1 Then
                    DimKey = rtnArray(1)
                End If
                If UBound(rtnArray) >= 2 Then
                    StrExtJambs = rtnArray(2)
                End If

                ' Bulk paint is priced per unit and is not scaled by length.
                LinealPrice = oWindow.LookupPricingAttr(StrType, "544", DimKey, StrExtJambs, PriceBookID)
            End If

            ' A field mull kit is set to 1 whatever the length, before quantity, rounding and the
            ' minimum are applied.
            If bIsLinealFieldMullKit Then
                'Do not matter what size
                LinealPrice = 1
            End If
        End If

        'FLR 2327
        'Bug 387 fixed
        'Rule 42: When using Multiple Parts LookupResult = Lookup * Quantity
        If PartQuantity > 0 Then
            LinealPrice = LinealPrice * PartQuantity
        End If

        'Fix Bug 387
        'Rounding Price to Nearest 5 cents
        LinealPrice = SharedLibrary.MathHelpers.Round(LinealPrice, 0.05, GeneralMath.RoundDirection.Nearest)

        ' The minimum charge is 10 across the whole group. For example group quantity 1 at 7.35
        ' becomes 10, and group quantity 4 at 2.00 totals 8.00, so each becomes 10 / 4 = 2.50. A
        ' group quantity of 0 or less matches neither branch and keeps the rounded price.
        If intGroupQuantity = 1 And (LinealPrice < 10) Then
            LinealPrice = 10
        ElseIf (intGroupQuantity > 1) AndAlso (LinealPrice * intGroupQuantity < 10) Then
            LinealPrice = 10 / intGroupQuantity
        End If

        Return LinealPrice
    End Function
    ''' <summary>
    ''' Returns the Component Parts Quantity answer as a Single. No return type is declared, so
    ''' callers receive it typed as Object.
    ''' </summary>
    Private Function StandAloneComponentPartsQuantity(ByVal oCommon As VSACommon, ByVal oWindow As Window)

        Dim intBulkQty As Single = oWindow.QuestionGroups("Component Parts").Questions("Quantity").CurrentFloatValue

        Return intBulkQty
    End Function
#End Region

#End Region '"ZALDETIA_RG_2021 METHODS"

#End Region '"RG 2021 METHODS"

End Class
