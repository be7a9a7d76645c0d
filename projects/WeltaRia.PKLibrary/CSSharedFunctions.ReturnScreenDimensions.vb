' Turns a window's screen dimension into a short billing code and works out a screen's price.
' ReturnScreenDimensions rounds the size down and writes it as two whole-number digits followed by
' one character for sixteenths, where 10 to 15 become A to F. CalculateScreenCost first sends
' screens bought from the outside vendor to CalculateScreenCostByVendor. Otherwise it builds a
' part number, a mesh key and a color column, and reads a per-inch rate from lookup table "241".
' It multiplies that rate by the rounded-up width plus height, then adds astragal, roller, box and
' color upcharges. The vendor path uses table "453" instead, adding a frame rate and a mesh rate
' on the same width-plus-height basis.
Imports System.Math
Imports WeltaRia.ClassPlus
Imports TormeVex

Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Converts a screen dimension to the appropriate value. Unique function used primarily for billing.
    ''' </summary>
    ''' <param name="oWindow">Window object</param>
    ''' <param name="sDimension">Dimension to convert</param>
    ''' <returns>Converted screen dimension</returns>
    Public Shared Function ReturnScreenDimensions(ByVal oWindow As Window, ByVal sDimension As Single) As String
        Dim strWholeNumber As String
        Dim strFraction As String
        Dim strDimension As String = "-"
        Dim strFullDimension As String = "0"

        ' Snaps the value down to a multiple of 1/64 before the fraction conversion, so small
        ' float noise cannot push it up into the next sixteenth.
        sDimension = SharedLibrary.MathHelpers.Round(sDimension, 0.015625, GeneralMath.RoundDirection.Down)
        ' Builds text with a whole part and, when needed, a fraction in sixteenths or coarser,
        ' rounding down; the parsing below expects a form such as "9 1/2".
        strWholeNumber = GeneralMath.ConvertDecimalToFraction(sDimension, 0.0625F, GeneralMath.RoundDirection.Down)

        ' Pads single-digit sizes so the whole part is always two characters, e.g. "9 1/2" gives
        ' "09" and 12.0 gives "12".
        If sDimension < 10 Then
            strFullDimension = "0" & New String(strWholeNumber.ToCharArray(0, 1))
        Else
            strFullDimension = New String(strWholeNumber.ToCharArray(0, 2))
        End If

        ' A whole-number size has no "/" and keeps this "0", so 12.0 becomes "120".
        strFraction = "0"

        If strWholeNumber.Contains("/") Then
            Dim vntDimParts As String()
            Dim sFractionNumerator As Single
            Dim sFractionDenominator As Single
            Dim sFraction16 As Single
            Dim strDenominator As String
            Dim strNumerator As String

            ' Splits "9 1/2" into "9 1" and "2", then the next split keeps only the "1" as the
            ' numerator.
            vntDimParts = Split(strWholeNumber, "/")
            strDenominator = Trim(vntDimParts(1))
            strNumerator = Trim(vntDimParts(0))

            vntDimParts = Split(strNumerator, " ")
            strNumerator = Trim(vntDimParts(1))

            sFractionNumerator = CSng(strNumerator)
            sFractionDenominator = CSng(strDenominator)
            sFraction16 = 0

            ' Convert this value to sixteenths...
            If strDenominator <> "16" Then
                ' Rescales coarser fractions to sixteenths: 1/2 gives (16 / 2) * 1 = 8, and 3/4
                ' gives 12.
                sFraction16 = (16 / sFractionDenominator) * sFractionNumerator
            Else
                sFraction16 = sFractionNumerator
            End If

            ' If it's higher than 10, we'll convert the number to a letter (A-F)
            If sFraction16 >= 10 Then

                ' Only whole values 10 to 15 match here; any other text leaves strFraction at "0".
                Select Case CStr(sFraction16)
                    Case "10"
                        strFraction = "A"
                    Case "11"
                        strFraction = "B"
                    Case "12"
                        strFraction = "C"
                    Case "13"
                        strFraction = "D"
                    Case "14"
                        strFraction = "E"
                    Case "15"
                        strFraction = "F"
                End Select
            Else
                ' Values below ten are written as a single digit, so "9 1/2" ends as "098".
                strFraction = CStr(sFraction16)
            End If
        End If

        strDimension = strFullDimension & strFraction

        Return strDimension
    End Function

    ''' <summary>
    ''' Calculates screen cost
    ''' </summary>
    Private Shared Function CalculateScreenCost(ByVal oWindow As AWindow, ByVal strWhichScreen As String) As Single

        ' Vendor-bought screens are priced only by the vendor table, and none of the rules below
        ' apply to them.
        If CC_ScreenPurchasedFromQuanex(oWindow) Then
            Return CalculateScreenCostByVendor(oWindow, strWhichScreen)
        End If

        Dim bIsVinyl, bIsPW, bIs4500, bIsUserOnDevServer As Boolean

        Dim strScreenPartNumber As String
        Dim strScreenColor As String
        Dim strMeshType As String
        Dim strMeshTypeLookup As String
        Dim sScreenCost As Single
        Dim sMultiplier As Single
        Dim sScreenOSMH, sScreenOSMW As Single
        Dim strHinging, strJobSize, strScreenStockColor As String
        Dim strProductCode As String
        Dim strScreen As String
        Dim strScreenPartNumberSubstring As String
        Dim strColorVColumn As String
        Dim strPrice As String
        Dim strAstragalInch, strAstragalApplied As String
        Dim strSteelRoller, strBoxCharge As String

        sScreenCost = 0
        sMultiplier = 1

        strProductCode = CustomString("ReturnCreatedProductType", Nothing, oWindow)
        strJobSize = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Nominal Size", False, "")
        strScreen = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen", True, "")
        strScreenColor = CustomString("ReturnScreenColor", Nothing, oWindow)
        strMeshType = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Mesh Type", True, "")
        strHinging = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")

        strScreenStockColor = "Stock Color"

        bIsVinyl = CC_IsVinyl(oWindow)
        bIsPW = CC_IsForgent(oWindow)
        bIs4500 = CC_Is4500(oWindow)
        bIsUserOnDevServer = CC_IsUserOnDevServer(oWindow)

        ' Prep and no-screen choices cost nothing, and the method returns before any table
        ' lookups.
        If (strScreen.Contains("Prep") Or strScreen.Contains("No Screen")) Then
            ' No prices for Prep or For PD/Integrated Components
            Return 0
        End If

        ' Clean the product code...for interior windows ("r Bay" should just be ignored for prices)
        If strProductCode.Contains(" Bay") Then
            strProductCode = strProductCode.Replace(" Bay", "")
        End If

        ' Set the lookup for the product code
        strScreenPartNumber = strProductCode

        ' Set the lookup for mesh type
        strMeshTypeLookup = strMeshType

        strColorVColumn = ""

        ' The tilt-turn product with a "VH" hinging choice and a plain screen gets its own
        ' part-number row. The non-vinyl branch below replaces the part number, so the suffix only
        ' survives on the vinyl path.
        If strProductCode = "Teutonic Series-Tilt-Turn" And strScreen = "Screen" And strHinging = "VH" Then
            strScreenPartNumber &= "-VH"
        End If

        ' Laminate and custom colors have their own price column; every other color uses the "-"
        ' column.
        If strScreenColor.Contains("Laminate") Or strScreenColor = "Custom" Then
            strColorVColumn = strScreenColor
        Else
            strColorVColumn = "-"
        End If

        ' A half screen on double hung or double slider units overrides the color column.
        If strProductCode.Contains("Double Hung") Or strProductCode.Contains("Double Slider") Then
            If strScreen = "Half Screen" Then
                strColorVColumn = "Half Screen"
            End If
        End If

        ' In VB, And binds tighter than Or. This branch therefore runs for non-vinyl, for the
        ' other product flag, or for a 4500 unit with a sliding screen; all other cases take the
        ' vinyl "-RS" path.
        If bIsVinyl = False Or bIsPW = True Or bIs4500 = True And strScreen = "Sliding Screen" Then
            strScreenPartNumberSubstring = ""

            If strWhichScreen = "Screen2" Then
                strScreenPartNumberSubstring = CustomString("ReturnScreenProductCode2", oWindow.ParentCommon, oWindow)
            Else
                strScreenPartNumberSubstring = CustomString("ReturnScreenProductCode", oWindow.ParentCommon, oWindow)
            End If

            ' Only the last two characters of the screen product code are kept, and they become
            ' the whole lookup part number, such as "51" or "5L".
            strScreenPartNumberSubstring = Right(strScreenPartNumberSubstring, 2)
            strScreenPartNumber = strScreenPartNumberSubstring

            ' The stock color found here also decides which color upcharge is added after the
            ' price lookup.
            strScreenStockColor = RiteScreenStockColor(oWindow, strScreenPartNumberSubstring, strScreenColor)

            ' Wrap screens use the screen choice itself as the column. Brass, clear and dark
            ' bronze share the "Brass" column unless the screen is sliding, swinging, full or
            ' half.
            If strScreen.Contains("Wrap Screen") Then
                strColorVColumn = strScreen
            ElseIf (strScreenColor = "Brass" Or strScreenColor = "Clear" Or strScreenColor = "Dark Bronze") _
               And (strScreen <> "Sliding Screen") _
               And (strScreen <> "Swinging Screen") _
               And (strScreen <> "Full Screen") _
               And (strScreen <> "Half Screen") Then
                strColorVColumn = "Brass"
            Else
                strColorVColumn = strScreenStockColor
            End If

        Else
            ' This is vinyl so that adds "-RS" to the product code
            strScreenPartNumber &= "-RS"

            ' Coated screens are priced from the fiberglass mesh row, whatever mesh was chosen.
            If CC_IsScreenCoatedInManawa(oWindow) Then
                strMeshTypeLookup = "Fiberglass"
            End If

        End If

        ' A non-numeric result, such as no matching row, skips every size-based and astragal or
        ' roller charge. The color and wrap upcharges at the end are still added.
        strPrice = CommonConstants.PK_LookupAttribute(oWindow, "241", strScreenPartNumber, strMeshTypeLookup, strColorVColumn)

        If IsNumeric(strPrice) Then

            sScreenOSMW = CustomValue("ReturnScreenOSMW", oWindow.ParentCommon, oWindow)
            ' With a multiplier of 1 each side rounds up to a whole unit. With rate 0.5, W 23.2
            ' and H 35.9 this gives 0.5 * (24 + 36) = 30.
            sScreenOSMW = GeneralMath.Round(sScreenOSMW, sMultiplier, GeneralMath.RoundDirection.Up)

            sScreenOSMH = CustomValue("ReturnScreenOSMH", oWindow.ParentCommon, oWindow)
            sScreenOSMH = GeneralMath.Round(sScreenOSMH, sMultiplier, GeneralMath.RoundDirection.Up)

            sScreenCost = CDbl(strPrice) * (sScreenOSMW + sScreenOSMH)

            Select Case strScreenPartNumber
                ' Cannot apply 'M' columns to Mags
                ' Cannot apply 'L' columns to Reinforced Hinged
                ' do not add astragal if P.D screen or if integrated component

                Case "4A", "47", "48", "64", "65", "66", "67", "54", "55", "56", "57", "5L", "5M", "51", "52", "6W", "6X", "6Y", "6Z", "5W", "5X", "5Y", "5Z"

                    ' These part numbers add a per-inch astragal charge on the height plus a flat
                    ' applied charge. Each is added only when its lookup is numeric.
                    strAstragalInch = CommonConstants.PK_LookupAttribute(oWindow, "241", "AstragalInch", "-", "-")

                    strAstragalApplied = CommonConstants.PK_LookupAttribute(oWindow, "241", "AstragalApplied", "-", "-")

                    If IsNumeric(strAstragalInch) Then
                        sScreenCost += CDbl(strAstragalInch) * sScreenOSMH
                    End If

                    If IsNumeric(strAstragalApplied) Then
                        sScreenCost += CDbl(strAstragalApplied)
                    End If

            End Select

            ' Roller and box charges are added in a separate Select. Codes in both lists, such as
            ' "51" or "5L", get the astragal and the roller charges.
            Select Case strScreenPartNumber
                ' For pricing column L and M to account for roller
                Case "51", "52", "5L", "5M", "5W", "5X", "5Y", "5Z", "U1", "U2", "UL", "UX", "UY", "UZ"
                    strSteelRoller = CommonConstants.PK_LookupAttribute(oWindow, "241", "SteelRoller", "-", "-")
                    strBoxCharge = CommonConstants.PK_LookupAttribute(oWindow, "241", "BoxCharge", "-", "-")

                    If IsNumeric(strSteelRoller) Then
                        sScreenCost += CDbl(strSteelRoller)
                    End If
                    If IsNumeric(strBoxCharge) Then
                        sScreenCost += CDbl(strBoxCharge)
                    End If
            End Select
        End If

        If strScreen.Contains("Wrap Screen") Then
            ' The wood-wrap charge is added whether or not the main price was found, and its
            ' lookup text is converted to Single implicitly.
            sScreenCost += CommonConstants.PK_LookupAttribute(oWindow, "241", "WoodWrap", "-", "-")
        Else
            If strScreenStockColor = "Stock Color" Then
                ' Is it a medium? If it is so, add the upcharge...
                If strScreenColor = "Rustic" Or strScreenColor = "Truffle" Or strScreenColor = "Bronze" And bIsVinyl = True Then
                    sScreenCost += CommonConstants.PK_LookupAttribute(oWindow, "241", "MerrillColor", "-", "-")
                End If
            ElseIf strScreenStockColor = "Milenix Supplied" Then
                ' The other supplied stock color has its own flat upcharge. Any other stock color
                ' adds nothing here.
                sScreenCost += CommonConstants.PK_LookupAttribute(oWindow, "241", "MilenixColor", "-", "-")
            End If
        End If

        Return sScreenCost

    End Function

    ''' <summary>
    ''' Calculate screen cost
    ''' </summary>
    ''' <param name="oWindow">Window object</param>
    ''' <param name="strWhichScreen">Screens screen type</param>
    Private Shared Function CalculateScreenCostByVendor(ByVal oWindow As AWindow, ByVal strWhichScreen As String) As Single

        ' Repeats the no-charge rule for prep and no-screen choices, because this method also
        ' prices screens on its own.
        Dim strScreen As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen", True, "")
        If strScreen.Contains("Prep") Or strScreen.Contains("No Screen") Then
            Return 0
        End If

        Dim sScreenCost As Single = 0
        Dim sMultiplier As Single = 1

        Dim sScreenOSMW As Single
        Dim sScreenOSMH As Single

        Dim strScreenColor As String = CustomString("ReturnScreenColor", Nothing, oWindow)
        Dim strMeshType As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Mesh Type", True, "")
        Dim strScreenStockColor As String = "Stock Color"
        Dim strScreenPartNumber As String = ""
        Dim vendor As String = ""
        Dim strPrice As String

        sScreenOSMW = CustomValue("ReturnScreenOSMW", oWindow.ParentCommon, oWindow)
        sScreenOSMH = CustomValue("ReturnScreenOSMH", oWindow.ParentCommon, oWindow)

        ' Both sides round up to whole units, the same as the non-vendor path, so both paths price
        ' on the same perimeter basis.
        sScreenOSMW = GeneralMath.Round(sScreenOSMW, sMultiplier, GeneralMath.RoundDirection.Up)
        sScreenOSMH = GeneralMath.Round(sScreenOSMH, sMultiplier, GeneralMath.RoundDirection.Up)

        If strWhichScreen = "Screen2" Then
            strScreenPartNumber = CustomString("ReturnScreenProductCode2", oWindow.ParentCommon, oWindow)
        Else
            strScreenPartNumber = CustomString("ReturnScreenProductCode", oWindow.ParentCommon, oWindow)
        End If

        ' Keeps the last two characters of the product code as the table row key.
        strScreenPartNumber = Right(strScreenPartNumber, 2)

        ' Without a vendor match, the vendor stays empty and the color stays "Stock Color", so the
        ' lookups below use those keys.
        If CC_ScreenPurchasedFromQuanex(oWindow) Then
            vendor = "Quanex"
            strScreenStockColor = QuanexScreenStockColor(oWindow, strScreenPartNumber, strScreenColor)
        End If

        ' The frame rate is keyed by vendor, part number and stock color. With rate 0.4, W 24 and
        ' H 36 it adds 0.4 * 60 = 24.
        strPrice = CommonConstants.PK_LookupAttribute(oWindow, "453", vendor, strScreenPartNumber, strScreenStockColor)

        If IsNumeric(strPrice) Then
            sScreenCost = CDbl(strPrice) * (sScreenOSMW + sScreenOSMH)
        End If

        ' The mesh rate is a separate row keyed by mesh type and is added on the same
        ' width-plus-height basis. With 0.1 per inch the example above totals 24 + 6 = 30.
        strPrice = CommonConstants.PK_LookupAttribute(oWindow, "453", vendor, strMeshType, "-")

        If IsNumeric(strPrice) Then
            sScreenCost += CDbl(strPrice) * (sScreenOSMW + sScreenOSMH)
        End If

        Return sScreenCost

    End Function

End Class
