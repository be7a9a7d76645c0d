' Computes prices for aluminum and vinyl extrusion components and for custom hardware add-ons on a
' configured window. The extrusion routines read answers from their question group and take the
' profile from either the list choice or the typed entry. They check that profile against profile
' data and price it from attribute lookups keyed by the window's price book. Results are rounded
' in 0.05 steps and multiplied by the quantity answer. An aluminum profile that cannot be priced
' this way falls back to a part-list add-on price, while vinyl adds that add-on on every path that
' reaches its end. The remaining functions each return a list add-on plus its shipping/setup
' add-on from the "Hardware-Accessories" group, and all of them leave the default Single 0 when
' nothing applies.
Imports ZALDETIA.DataServices
Imports WeltaRia.VerificationRules
Imports WeltaRia.Data
Imports WeltaRia.PKLibrary.SharedLibrary
Imports CommonConstants = WeltaRia.CommonLibrary.CommonConstants

Imports WeltaRia.Contracts
Imports TaxTypeConstants = WeltaRia.Contracts.Constants.TaxTypeConstants
Imports PricingServices = WeltaRia.Data.PricingServices

Partial Public Class Pricing_JK_2021
    Inherits WeltaRia.VSAPKLibrary

#Region " Aluminum Extrusions Price "

    ''' <summary>
    ''' Returns the aluminum extrusion price for oWindow. It first decides whether the profile can
    ''' be priced from attribute data (bCalcPrice). If it can, it uses a per-foot or flat base price
    ''' chosen by door/non-door, finish and length mode, then multiplies by quantity. Otherwise it
    ''' returns the "Component Profile Part List Price" add-on times quantity, or 0.
    ''' </summary>
    Private Function AluminumExtrusionsPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        '************************************
        '*  ALUMINUM EXTRUSIONS             *
        '*    Material & Base Price         *
        '************************************

        '-oCommon           The VSACommon object.
        '-oWindow           The window object.

        '(1.1.1) Set chosen window
        Dim chosenWindow As Window

        ' Price book resolved from the window's library object; every DataAccess.LookupPricingAttr
        ' call below passes it, so one window is always priced against a single book.
        Dim iPriceBookID As Integer
        Dim sAttr As String

        '(1.1.1) Set chosen window
        chosenWindow = oWindow
        ' Follows ParentWindow links upward until it reaches a window with no parent.
        Do Until chosenWindow.ParentWindow Is Nothing
            chosenWindow = chosenWindow.ParentWindow
        Loop

        'Call Product Pricebook function
        iPriceBookID = GetPriceBookID(oWindow.LibraryObject)

        ' defining variables
        Dim sFinishType As String = ""
        ' Fixed lookup key for the attribute 1656 factor, which is applied only when a non-door
        ' part has Length = "Specify".
        Dim sGroup As String = "Yes"
        Dim sExtrusionTypeCode As String = ""

        Dim sCompPrflEntryType As String
        Dim sComponentProfile As Object
        Dim sComponentProfileNo As String
        Dim fLength As Single = 0.0
        Dim sLength As String
        Dim finishtype As String
        Dim dZones As Single
        Dim sColor As String
        Dim dQuantity As Single = 1.0
        Dim sProfile As String = ""

        ' Length value that drives dZones. It stays 0 when the Length answer is Nothing, which
        ' makes dZones 0 for every code except the six fixed codes.
        Dim fOverwriteLengthValue As Double = 0.0

        '(1.1.1g) Get the length of the aluminum component.
        fLength = 0.0

        'Get values defining length, zones, etc.
        With oWindow.QuestionGroups("Extrusion Component Parts")

            'Get the CPE type
            sCompPrflEntryType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Extrusion Component Parts", "Component Profile Entry Type", True)
            ' Back-end value of the list choice; it is used as the profile only when the entry
            ' type is "Select Profile from List".
            sComponentProfileNo = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Extrusion Component Parts", "Component Profile", True)
            ' Free text typed by the user; it is used as the profile only when the entry type is
            ' "Enter Profile".
            sComponentProfile = .Questions("Component Profile Entry").CurrentStringValue()

            'Get the length
            sLength = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Extrusion Component Parts", "Length", True)
            ' Cut length, used instead of the Length answer only when Length is "Specify".
            fLength = CDbl(.Questions("Cut Length").CurrentFloatValue)

            'Get the finish
            finishtype = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Extrusion Component Parts", "Finish Type", True)

            'Get the Color.
            sColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Extrusion Component Parts", "Color", True)

            dQuantity = 1.0
            ' The quantity answer replaces the 1.0 default, so a quantity of 0 makes the final
            ' price 0 on both the priced and the fallback paths.
            dQuantity = .Questions("Quantity").CurrentFloatValue

        End With

        'Must determine the profile to pass to the Profile xml'S
        If sCompPrflEntryType = "Select Profile from List" Then
            ' If the entry type is neither recognised value, sProfile stays "", the profile check
            ' below is skipped, and the fallback add-on branch is taken.
            sProfile = sComponentProfileNo
        ElseIf sCompPrflEntryType = "Enter Profile" Then
            sProfile = sComponentProfile
        End If

        'Must determine if any roofing falls under this Profile # to continue or not
        Dim bCalcPrice As String
        Dim sPNCompare As String
        Dim sPNCompare2 As String
        Dim PNString As String

        ' bCalcPrice is a "Yes"/"No" string rather than a Boolean; every later test compares
        ' against these literals.
        PNString = sProfile
        bCalcPrice = "No"
        If (PNString <> "") Then

            sPNCompare = ""
            Dim vPNArray() As String

            ' Profile data comes back pipe-delimited, and only its second field is examined.
            ' Example: "x|ABCDE-FGH" has a dash at position 6, so sPNCompare2 becomes "ABCD". For
            ' "x|ABCDEF-GHI" the dash is at position 7 and sPNCompare2 becomes "ABCDE".
            vPNArray = Split(CSSharedFunctions.PKProfileData(oWindow, PNString), "|")

            ' Fewer than two fields (for example, no '|' in the result) leaves bCalcPrice "No".
            If UBound(vPNArray) > 0 Then

                sPNCompare = Trim(vPNArray(1))
                sPNCompare2 = Trim(vPNArray(1))

                If Not (sPNCompare = "UNKNOWN" Or sPNCompare = "") Then

                    ' When neither position 6 nor 7 holds a dash, sPNCompare2 keeps the whole
                    ' trimmed field, so the profile must equal it exactly.
                    If (Mid(sPNCompare, 6, 1) = "-") Then
                        sPNCompare = Mid(sPNCompare, 8)
                        sPNCompare2 = Mid(sPNCompare2, 1, 4)
                    ElseIf (Mid(sPNCompare, 7, 1) = "-") Then
                        sPNCompare = Mid(sPNCompare, 9)
                        sPNCompare2 = Mid(sPNCompare2, 1, 5)
                    End If

                    ' A typed profile is priceable only when it equals the leading prefix of the
                    ' profile data's second field.
                    If (sProfile = sPNCompare2) Then
                        bCalcPrice = "Yes"
                    End If

                End If 'sCompare unknown or ""

            End If 'vPNArray has something 

        End If ' PNstring not ""

        ' A profile chosen from the list is always treated as priceable, whatever the profile-data
        ' check decided.
        If (sCompPrflEntryType = "Select Profile from List") Then
            bCalcPrice = "Yes"
        End If

        PNString = ""
        If bCalcPrice = "Yes" Then
            ' Attribute 396 for the profile must be non-empty as well, or the fallback add-on
            ' branch is used even for list selections.
            PNString = CommonConstants.PK_LookupAttribute(oWindow, "396", sProfile, "-", "-")
        End If

        If (bCalcPrice = "Yes") And (PNString <> "") Then
            sAttr = ""

            sExtrusionTypeCode = ""
            ' Only the part before the first "::" is kept as the extrusion type code. "X1::Y2"
            ' gives "X1"; a value without "::" is used whole.
            sAttr = CommonConstants.PK_LookupAttribute(oWindow, "396", sProfile, "-", "-")
            If sAttr <> "" Then
                Dim vPK_Attr() As String
                vPK_Attr = Split(sAttr, "::")
                If UBound(vPK_Attr) > 0 Then
                    sExtrusionTypeCode = vPK_Attr(0)
                Else
                    sExtrusionTypeCode = sAttr
                End If
            End If

            'Now check if Length Specified, use the Cut Length or the entered value
            If (Not (sLength Is Nothing)) Then
                If sLength <> "Specify" Then
                    fOverwriteLengthValue = CommonConstants.Frac2Num(sLength)
                Else
                    fOverwriteLengthValue = fLength
                End If
            End If

            ' The six listed type codes are priced as one unit (dZones = 1). Any other code is
            ' priced per length / 12: a length of 96 gives dZones = 8, so the attribute price is
            ' multiplied by 8.
            If Not (sExtrusionTypeCode = "BU828" Or sExtrusionTypeCode = "BU859" Or sExtrusionTypeCode = "B0105" Or sExtrusionTypeCode = "B0106" Or sExtrusionTypeCode = "B8335" Or sExtrusionTypeCode = "B8336") Then
                dZones = fOverwriteLengthValue / 12
            Else
                dZones = 1
            End If

            Dim sAnodizedFinish As String
            sAnodizedFinish = "N"

            sFinishType = finishtype
            Dim sIsMICA As String
            ' Attribute 448 keyed by colour; only the exact string "True" marks the colour, and
            ' that makes the finish count as anodized.
            sIsMICA = CommonConstants.PK_LookupAttribute(oWindow, "448", sColor, "-", "-")

            ' Any of the three conditions switches the base price from attribute 1652 to 1653.
            If (sFinishType = "Anodized" Or sFinishType = "Mica 70% Fluoropolymer" Or sIsMICA = "True") Then
                sAnodizedFinish = "Y"
            End If

            Dim sIsDoorPn As String
            sIsDoorPn = "N"
            ' Attribute 403 keyed by the extrusion type code; "True" routes the part through the
            ' door-part pricing below.
            If (CommonConstants.PK_LookupAttribute(oWindow, "403", sExtrusionTypeCode, "-", "-") = "True") Then
                sIsDoorPn = "Y"
            End If

            If (sIsDoorPn = "N") Then
                If (sAnodizedFinish = "N") Then
                    ' The base price is rounded in 0.05 steps before any multiplier is applied.
                    AluminumExtrusionsPrice = dZones * DataAccess.LookupPricingAttr(sExtrusionTypeCode, "1652", "-", "-", iPriceBookID)
                    AluminumExtrusionsPrice = MathHelpers.Round(AluminumExtrusionsPrice, 0.05, TormeVex.GeneralMath.RoundDirection.AwayFromZero)

                ElseIf (sAnodizedFinish = "Y") Then
                    AluminumExtrusionsPrice = dZones * DataAccess.LookupPricingAttr(sExtrusionTypeCode, "1653", "-", "-", iPriceBookID)
                    AluminumExtrusionsPrice = MathHelpers.Round(AluminumExtrusionsPrice, 0.05, TormeVex.GeneralMath.RoundDirection.AwayFromZero)
                    ' The colour multiplier (attribute 1657 keyed by colour) applies only when the
                    ' finish is literally "Anodized". It is applied after rounding and is not
                    ' rounded again. A "Mica 70% Fluoropolymer" finish without a flagged colour
                    ' gets no multiplier.
                    If (sFinishType = "Anodized" And (sColor = "Champagne" Or sColor = "Auburn" Or sIsMICA = "True")) Then
                        AluminumExtrusionsPrice = AluminumExtrusionsPrice * DataAccess.LookupPricingAttr(sColor, "1657", "-", "-", iPriceBookID)
                    End If
                End If

                ' For non-door parts, "Specify" lengths get a further factor from attribute 1656
                ' and a second rounding. When sLength is Nothing this comparison is False, because
                ' VB treats Nothing as "" in string comparison.
                If (sLength = "Specify") Then
                    AluminumExtrusionsPrice = AluminumExtrusionsPrice * DataAccess.LookupPricingAttr(sGroup, "1656", "-", "-", iPriceBookID)
                    AluminumExtrusionsPrice = MathHelpers.Round(AluminumExtrusionsPrice, 0.05, TormeVex.GeneralMath.RoundDirection.AwayFromZero)
                End If

            ElseIf (sIsDoorPn = "Y") Then
                ' Door parts with a stock length use the same attributes as non-door parts
                ' (1652/1653) but never get the 1656 factor.
                If (sLength <> "Specify") Then
                    'Lookup attributes for door kits
                    If (sAnodizedFinish = "N") Then
                        AluminumExtrusionsPrice = dZones * DataAccess.LookupPricingAttr(sExtrusionTypeCode, "1652", "-", "-", iPriceBookID)
                        AluminumExtrusionsPrice = MathHelpers.Round(AluminumExtrusionsPrice, 0.05, TormeVex.GeneralMath.RoundDirection.AwayFromZero)

                    ElseIf (sAnodizedFinish = "Y") Then
                        AluminumExtrusionsPrice = dZones * DataAccess.LookupPricingAttr(sExtrusionTypeCode, "1653", "-", "-", iPriceBookID)
                        AluminumExtrusionsPrice = MathHelpers.Round(AluminumExtrusionsPrice, 0.05, TormeVex.GeneralMath.RoundDirection.AwayFromZero)
                        If (sFinishType = "Anodized" And (sColor = "Champagne" Or sColor = "Auburn" Or sIsMICA = "True")) Then
                            AluminumExtrusionsPrice = AluminumExtrusionsPrice * DataAccess.LookupPricingAttr(sColor, "1657", "-", "-", iPriceBookID)
                        End If
                    End If

                    'Pricing for door kits with a specified length
                ElseIf (sLength = "Specify") Then
                    If (sAnodizedFinish = "N") Then
                        AluminumExtrusionsPrice = dZones * DataAccess.LookupPricingAttr(sExtrusionTypeCode, "1654", "-", "-", iPriceBookID)
                        AluminumExtrusionsPrice = MathHelpers.Round(AluminumExtrusionsPrice, 0.05, TormeVex.GeneralMath.RoundDirection.AwayFromZero)

                    ElseIf (sAnodizedFinish = "Y") Then
                        AluminumExtrusionsPrice = dZones * DataAccess.LookupPricingAttr(sExtrusionTypeCode, "1655", "-", "-", iPriceBookID)
                        AluminumExtrusionsPrice = MathHelpers.Round(AluminumExtrusionsPrice, 0.05, TormeVex.GeneralMath.RoundDirection.AwayFromZero)
                        If (sFinishType = "Anodized" And (sColor = "Champagne" Or sColor = "Auburn" Or sIsMICA = "True")) Then
                            AluminumExtrusionsPrice = AluminumExtrusionsPrice * DataAccess.LookupPricingAttr(sColor, "1657", "-", "-", iPriceBookID)
                        End If
                    End If
                End If

            End If

            ' Quantity multiplies the rounded, colour-adjusted price, and the product is not
            ' rounded again.
            If (AluminumExtrusionsPrice <> 0) Then
                AluminumExtrusionsPrice = AluminumExtrusionsPrice * dQuantity
            End If
        ElseIf (bCalcPrice = "No" Or PNString = "") Then

            ' Fallback path for unpriceable profiles. It is also reached when bCalcPrice is "Yes"
            ' but attribute 396 was empty.
            Dim sPL_ADDON_Grp As String
            Dim sPL_ADDON_Name As String
            Dim fPartListPrice As Single

            sPL_ADDON_Grp = "Extrusion Component Parts"
            sPL_ADDON_Name = "Component Profile Part List Price"
            fPartListPrice = CSSharedFunctions.ReturnWindowAddonPrice(oWindow, sPL_ADDON_Grp, sPL_ADDON_Name, False)

            ' A zero add-on price returns the default 0 without multiplying by quantity.
            If (fPartListPrice = 0) Then
                Exit Function
            End If

            AluminumExtrusionsPrice = fPartListPrice * dQuantity

            Exit Function
        End If

        ' Reached only after the priced branch, because the fallback branch always exits itself;
        ' the value already assigned is returned.
        If Not (AluminumExtrusionsPrice = 0) Then
            Exit Function
        End If

Do_Nothing:
        Exit Function

    End Function


#End Region

#Region " AluminumExtrusionRadiusListAddon "

    ''' <summary>
    ''' Returns the "Aluminum Extrusion Radius List Add-on" price times the extrusion quantity, or 0
    ''' when the add-on is 0.
    ''' </summary>
    Private Function AluminumExtrusionRadiusListAddon(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        '************************************
        '*  ALUMINUM EXTRUSIONS             *
        '*    RADIUS LIST PRICE             *
        '************************************

        '-oCommon           The VSACommon object.
        '-oWindow           The window object.

        'Calls Addon Functions to retrieve Part List Prices from the Add-On Sheet.
        Dim fRadiusListPrice As Single
        Dim sPL_ADDON_Grp As String
        Dim sPL_ADDON_Name As String
        Dim dQuantity As Single = 1.0


        sPL_ADDON_Grp = "Extrusion Component Parts"
        sPL_ADDON_Name = "Aluminum Extrusion Radius List Add-on"

        fRadiusListPrice = CSSharedFunctions.ReturnWindowAddonPrice(oWindow, sPL_ADDON_Grp, sPL_ADDON_Name, False)

        dQuantity = 1.0
        ' The quantity answer overrides the 1.0 default, so a quantity of 0 yields 0 even when an
        ' add-on price exists.
        dQuantity = oWindow.QuestionGroups("Extrusion Component Parts").Questions("Quantity").CurrentFloatValue

        If (fRadiusListPrice = 0.0) Then
            Exit Function
        Else
            ' Example: add-on 12.50 with quantity 4 returns 50.00; no rounding is applied.
            AluminumExtrusionRadiusListAddon = fRadiusListPrice * dQuantity
            Exit Function
        End If

    End Function

#End Region

    ''' <summary>
    ''' Returns the vinyl extrusion price for oWindow. If the profile passes the same prefix check
    ''' as the aluminum routine, or was chosen from the list, it is priced by one of three paths:
    ''' profile attributes for existing parts, a part-number price, or a cost-based computation for
    ''' new parts. A finish adder follows where the finish calls for one. The part-list add-on is
    ''' then added and the total multiplied by quantity.
    ''' </summary>
    Private Function VinylExtrusionsPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        ' Receives the status from the table 84 dimension lookup; it is passed there by reference.
        Dim retval As PricingReturnCodes

        '************************************
        '*  VINYL EXTRUSIONS                *
        '*    Material & Base Price         *
        '************************************

        '-oCommon           The VSACommon object.
        '-oWindow           The window object.

        Dim iPriceBookID As Integer

        '(1.1.1) Set chosen window
        Dim chosenWindow As Window

        '(1.1.1) Set chosen window
        chosenWindow = oWindow
        ' Same upward walk through ParentWindow as in AluminumExtrusionsPrice.
        Do Until chosenWindow.ParentWindow Is Nothing
            chosenWindow = chosenWindow.ParentWindow
        Loop

        'Call Product Pricebook function
        iPriceBookID = GetPriceBookID(oWindow.LibraryObject)

        '(1.1) Default Vinyl price to 0.
        VinylExtrusionsPrice = 0.0

        '(1.1.7) Defaulting variables.
        Dim sCompPrflEntryType As String
        Dim sComponentProfile As Object
        Dim sComponentProfileno As String
        Dim sFinishType As String
        ' "Yes"/"No" gate for attribute pricing, reset to "No" before the profile check below.
        Dim sSaveType As String = "Yes"
        Dim sLength As String
        ' Cut length, used both as the "Specify" length and as the target length when prorating a
        ' new part's price.
        Dim fLength2 As Double = 0.0
        Dim sColor As String
        Dim sProfile As String = ""
        Dim sPartNo As String
        Dim fMaterialPrice As Single
        ' Set to "Yes" only for the four colours tested below; it selects attribute 1701 instead
        ' of 1700 for existing non-CV profiles.
        Dim sProductType As String = "No"
        Dim dQuantity As Single = 1.0

        '(1.1.7a) Get the product Component Prfl Entry method (entering the number or choosing from a list).
        sCompPrflEntryType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Vinyl Extrusion Component Parts", "Component Profile Entry Type", True)
        sComponentProfileno = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Vinyl Extrusion Component Parts", "Component Profile", True)
        sComponentProfile = oWindow.QuestionGroups("Vinyl Extrusion Component Parts").Questions("Component Profile Entry").CurrentStringValue()
        sLength = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Vinyl Extrusion Component Parts", "Length", True)
        fLength2 = oWindow.QuestionGroups("Vinyl Extrusion Component Parts").Questions("Cut Length").CurrentFloatValue()

        sFinishType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Vinyl Extrusion Component Parts", "Finish Type", True)
        sColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Vinyl Extrusion Component Parts", "Color", True)
        ' A non-empty part number sends pricing down the "New" item path instead of the profile
        ' attribute lookups.
        sPartNo = oWindow.QuestionGroups("Vinyl Extrusion Component Parts").Questions("Part Number").CurrentStringValue
        fMaterialPrice = 20
        dQuantity = 1.0
        dQuantity = oWindow.QuestionGroups("Vinyl Extrusion Component Parts").Questions("Quantity").CurrentFloatValue

        'Must determine whether to pass Profile # or Profile entry field to the Profile xml's
        If (sCompPrflEntryType = "Select Profile from List") Then
            sProfile = sComponentProfileno
        ElseIf (sCompPrflEntryType = "Enter Profile") Then
            sProfile = sComponentProfile
        End If

        ' Exact, case-sensitive match on the four colour back-end values.
        If (sColor = "Cloud-Bronze" Or sColor = "Cloud-Midnight" Or _
            sColor = "Sahara-Bronze" Or sColor = "Sahara-Midnight") Then
            sProductType = "Yes"
        Else
            sProductType = "No"
        End If

        'Must determine if any roofing falls under this Profile #
        Dim sPNCompare As String
        Dim sPNCompare2 As String
        Dim PNString As String

        sSaveType = "No"
        PNString = sProfile
        If (PNString <> "") Then

            sPNCompare = ""
            Dim vPNArray() As String

            ' Same pipe split, dash-position trimming and prefix comparison as in
            ' AluminumExtrusionsPrice; only a match or a list selection sets sSaveType to "Yes".
            vPNArray = Split(CSSharedFunctions.PKProfileData(oWindow, PNString), "|")

            If UBound(vPNArray) > 0 Then

                sPNCompare = Trim(vPNArray(1))
                sPNCompare2 = Trim(vPNArray(1))

                If Not (sPNCompare = "UNKNOWN" Or sPNCompare = "") Then

                    If (Mid(sPNCompare, 6, 1) = "-") Then
                        sPNCompare = Mid(sPNCompare, 8)
                        sPNCompare2 = Mid(sPNCompare2, 1, 4)
                    ElseIf (Mid(sPNCompare, 7, 1) = "-") Then
                        sPNCompare = Mid(sPNCompare, 9)
                        sPNCompare2 = Mid(sPNCompare2, 1, 5)
                    End If

                    If (sProfile = sPNCompare2) Then
                        sSaveType = "Yes"
                    End If

                End If 'sCompare unknown or ""

            End If 'vPNArray has something 

        End If ' PNstring not ""

        If (sCompPrflEntryType = "Select Profile from List") Then
            sSaveType = "Yes"
        End If

        ' When sSaveType is "No", no attribute or cost pricing happens and only the part-list
        ' add-on times quantity is returned.
        If (sSaveType = "Yes") Then
            '(1.1.5) Define variables specific to Vinyl Extrusion pricing.
            Dim fOverwriteLengthValue As Double
            Dim fConversionFactor As Single
            Dim fCalculatedLength As Single
            Dim fFinishSAPriceAdder As Single
            Dim sFixedProfile As String

            ' Unlike the aluminum routine, the six fixed codes and the "CV" prefix are tested
            ' against the profile itself rather than a looked-up type code.
            sFixedProfile = sProfile
            '(1.1.7g) Get the length of the vinyl component.
            If (Not (sLength Is Nothing)) Then
                If (sLength <> "Specify") Then
                    fOverwriteLengthValue = CommonConstants.Frac2Num(sLength)
                Else
                    fOverwriteLengthValue = fLength2
                End If
            End If

            ' Example: a length of 144 gives 12, and that multiplies the per-unit attribute price.
            fCalculatedLength = fOverwriteLengthValue / 12

            If Not (sFixedProfile = "BU828" Or sFixedProfile = "BU859" Or sFixedProfile = "B0105" Or sFixedProfile = "B0106" Or sFixedProfile = "B8335" Or sFixedProfile = "B8336") Then
                fConversionFactor = fCalculatedLength
            Else
                fConversionFactor = 1
            End If

            Dim sCVProf As Boolean

            sCVProf = False
            ' Profiles starting with "CV" are looked up in attribute 1700 with sVC0500 as an extra
            ' criterion.
            If (Mid(sFixedProfile, 1, 2) = "CV") Then
                sCVProf = True
            Else
                sCVProf = False
            End If

            Dim sVC0500 As String

            ' "Y" (stock length) takes a flat CV price that is neither scaled by length nor
            ' rounded; "N" ("Specify") scales and rounds it.
            sVC0500 = "Y"
            If (sLength = "Specify") Then
                sVC0500 = "N"
            End If

            Dim sNewItem As String

            sNewItem = "Current"
            If (sPartNo <> "") Then
                sNewItem = "New"
            End If

            ' Branch order matters. A CV profile in one of the four colours takes the CV branch,
            ' because sCVProf is tested before sProductType.
            If (sNewItem = "Current") Then
                If (sProductType = "No" And sCVProf = False) Then
                    VinylExtrusionsPrice = fConversionFactor * DataAccess.LookupPricingAttr(sFixedProfile, "1700", "-", "-", iPriceBookID)
                    VinylExtrusionsPrice = MathHelpers.Round(VinylExtrusionsPrice, 0.05, TormeVex.GeneralMath.RoundDirection.AwayFromZero)
                ElseIf sCVProf = True Then

                    If sVC0500 = "Y" Then
                        VinylExtrusionsPrice = DataAccess.LookupPricingAttr(sFixedProfile, "1700", sVC0500, "-", iPriceBookID)
                    ElseIf sVC0500 = "N" Then
                        VinylExtrusionsPrice = fConversionFactor * DataAccess.LookupPricingAttr(sFixedProfile, "1700", sVC0500, "-", iPriceBookID)
                        VinylExtrusionsPrice = MathHelpers.Round(VinylExtrusionsPrice, 0.05, TormeVex.GeneralMath.RoundDirection.AwayFromZero)
                    End If
                ElseIf sProductType = "Yes" Then
                    VinylExtrusionsPrice = fConversionFactor * DataAccess.LookupPricingAttr(sFixedProfile, "1701", "-", "-", iPriceBookID)
                    VinylExtrusionsPrice = MathHelpers.Round(VinylExtrusionsPrice, 0.05, TormeVex.GeneralMath.RoundDirection.AwayFromZero)
                End If

            ElseIf (sNewItem = "New") Then
                ' Cost-calculation locals; fChargelenwin is the 0.5 fraction used as (1 - 0.5)
                ' when prorating a specified length.
                Dim fNewPrice As Single = 0.0
                Dim fMaterialCost As Single = 0.0
                Dim fOverheadCost As Single = 0.0
                Dim fOverheadMultiple As Single = 0.0
                Dim fTotalCost As Single = 0.0
                Dim sTotalCost As String = 0.0
                Dim fCostMultiplier As Single = 0.0
                Dim fChargelenwin As Single = 0.5
                Dim fCalcPriceFactor As Single = 0.0
                Dim bFoundNewPrice As Boolean = False

                Dim sCriteria5 As String
                Dim sCriteria2 As String
                Dim sLengthVal As String
                Dim fCutLengthVal1 As Single
                Dim sSQLOverhead As String
                Dim dtOverhead As DataTable
                Dim rowOverhead As DataRow


                sLengthVal = ""
                sCriteria5 = ""
                sCriteria2 = ""

                sSQLOverhead = ""
                dtOverhead = Nothing
                rowOverhead = Nothing

                'Check if New part needs to by calculated
                sCriteria5 = "-"
                sCriteria2 = "-"
                ' First tries a direct price for the part number from attribute 1699 through the
                ' window's own lookup. A value strictly between 0 and 999998 is accepted as the
                ' new price and skips the cost computation.
                VinylExtrusionsPrice = oWindow.LookupPricingAttr(sPartNo, "1699", sCriteria5, sCriteria2, iPriceBookID)

                'Get the cut length of the part
                sSQLOverhead = "SELECT [Length] FROM [Milenix_ItemMasters]"
                sSQLOverhead = sSQLOverhead & " WHERE [Code] = '" & CSSharedFunctions.EscapeForSQL(sPartNo) & "'"
                'Retrieving data rows.
                Call FillAttributeDataset(sSQLOverhead, dtOverhead)

                ' With no row or a null Length, sLengthVal stays empty. Proration below runs only
                ' when the converted cut length is greater than 0.
                If Not dtOverhead Is Nothing AndAlso dtOverhead.Rows.Count > 0 AndAlso _
                        Not IsDBNull(dtOverhead.Rows(0)("Length")) Then
                    sLengthVal = CStr(dtOverhead.Rows(0)("Length"))
                End If

                fCutLengthVal1 = CommonConstants.Frac2Num(sLengthVal)
                If (VinylExtrusionsPrice > 0.0 And VinylExtrusionsPrice < 999998.0) Then
                    bFoundNewPrice = True
                    fNewPrice = VinylExtrusionsPrice
                End If

                'Set storage variables to 0 for each part to be calculated
                fMaterialCost = 0.0
                fOverheadCost = 0.0
                fOverheadMultiple = 0.0
                fTotalCost = 0.0
                fCostMultiplier = 0.0
                fCalcPriceFactor = 0.0
                fChargelenwin = 0.5

                ' With no accepted direct price, the price is built as (material cost + overhead
                ' cost) times a cost multiplier.
                If (Not (bFoundNewPrice)) Then
                    'Get Material Cost
                    sSQLOverhead = "SELECT [MaterialCost] FROM [Milenix_ItemMasters]"
                    sSQLOverhead = sSQLOverhead & " WHERE [Code] = '" & CSSharedFunctions.EscapeForSQL(sPartNo) & "'"
                    'Retrieving data rows.
                    Call FillAttributeDataset(sSQLOverhead, dtOverhead)

                    If Not dtOverhead Is Nothing AndAlso dtOverhead.Rows.Count > 0 AndAlso _
                            Not IsDBNull(dtOverhead.Rows(0)("MaterialCost")) Then
                        ' MaterialCost is assigned from the row with implicit conversion to
                        ' Single; with no row or a null value it stays 0.
                        fMaterialCost = dtOverhead.Rows(0)("MaterialCost")
                    End If
                    rowOverhead = Nothing
                    sSQLOverhead = ""
                    dtOverhead = Nothing

                    'Get the Overhead cost directly from the OverheadCost column.
                    sSQLOverhead = "SELECT [OverheadCost] FROM [Milenix_ItemMasters]"
                    sSQLOverhead = sSQLOverhead & " WHERE [Code] = '" & CSSharedFunctions.EscapeForSQL(sPartNo) & "'"
                    'Retrieving data rows.
                    Call FillAttributeDataset(sSQLOverhead, dtOverhead)

                    If Not dtOverhead Is Nothing AndAlso dtOverhead.Rows.Count > 0 AndAlso _
                            Not IsDBNull(dtOverhead.Rows(0)("OverheadCost")) Then
                        ' A non-null OverheadCost column value is used as is; 0 or missing
                        ' triggers the multiplier fallback below.
                        fOverheadCost = dtOverhead.Rows(0)("OverheadCost")
                    End If

                    'If no overhead cost is found, then
                    'calculate the overhead part by multiplying the material price
                    'by the overhead factor.

                    If (fOverheadCost = Nothing Or fOverheadCost = 0) Then
                        sTotalCost = "OverheadMultiplier"
                        sCriteria5 = "-"
                        sCriteria2 = "-"
                        ' Overhead multiplier from attribute 351 keyed "OverheadMultiplier".
                        ' Example: material 4.00 × multiplier 0.5 gives overhead 2.00 and a total
                        ' cost of 6.00.
                        fOverheadMultiple = CommonConstants.PK_LookupAttribute(oWindow, "351", sTotalCost, sCriteria5, sCriteria2)

                        'No overhead cost is found in the overhead cost table, so need to calculate it
                        fOverheadCost = CSng(fMaterialCost * fOverheadMultiple)
                    End If

                    'Calculate the total cost by adding overhead cost and material cost (un-rounded values) together.
                    fTotalCost = CSng(fMaterialCost + fOverheadCost)

                    'Do not re-price if total cost is a large number
                    If fTotalCost < 999999.0 Then

                        'Calculate the Cost Multiplier from table 84.
                        sTotalCost = "Cost"
                        ' Cost multiplier from a dimension lookup on table 84 using the total cost
                        ' as the dimension. The new price is total cost × multiplier, with both
                        ' left unrounded until later.
                        fCostMultiplier = DataAccess.LookupPricingDim(sTotalCost, "84", 0.0, fTotalCost, retval, iPriceBookID)
                        'Total Price = Total Cost (un-rounded value) * Cost Multiplier
                        fNewPrice = fTotalCost * fCostMultiplier

                    Else
                        ' A total cost of 999999 or more sets the price to 0 and jumps to
                        ' Do_Nothing. This skips the finish adder, the part-list add-on and the
                        ' quantity multiply, so the function returns 0.
                        VinylExtrusionsPrice = 0.0
                        GoTo Do_Nothing
                    End If

                End If

                If (sLength = "Specify" AndAlso fCutLengthVal1 > 0.0) Then
                    ' Prorates the stock-length price to the specified cut length. Example: price
                    ' 30, stock length 144, cut length 60 gives 30 / 144 / 0.5 × 60 = 25.
                    VinylExtrusionsPrice = (fNewPrice / fCutLengthVal1 / (1 - fChargelenwin)) * fLength2
                    ' Stock lengths of 500 or more are priced per foot instead: the new price
                    ' times fConversionFactor.
                    If (fCutLengthVal1 >= 500.0) Then
                        VinylExtrusionsPrice = fNewPrice * fConversionFactor
                    End If
                Else
                    ' Stock-length requests, and parts whose item-master length is not positive,
                    ' take the new price unchanged.
                    VinylExtrusionsPrice = fNewPrice
                End If

                VinylExtrusionsPrice = MathHelpers.Round(VinylExtrusionsPrice, 0.05, TormeVex.GeneralMath.RoundDirection.AwayFromZero)

            End If

            ' The finish adder (attribute 579 keyed by finish type) is per foot: it is multiplied
            ' by fConversionFactor, added, and rounded again. It is skipped for "Unfinished" or an
            ' empty finish.
            If Not (sFinishType = "Unfinished" Or sFinishType = "") Then
                fFinishSAPriceAdder = DataAccess.LookupPricingAttr(sFinishType, "579", "-", "-", iPriceBookID)
                VinylExtrusionsPrice = VinylExtrusionsPrice + (fFinishSAPriceAdder * fConversionFactor)
                VinylExtrusionsPrice = MathHelpers.Round(VinylExtrusionsPrice, 0.05, TormeVex.GeneralMath.RoundDirection.AwayFromZero)

            End If

        End If

        ' The part-list add-on is added on every path that reaches here, including when sSaveType
        ' was "No". Quantity then multiplies the add-on as well as the computed price, without
        ' further rounding.
        VinylExtrusionsPrice += CSSharedFunctions.ReturnWindowAddonPrice(oWindow, "Vinyl Extrusion Component Parts", "Component Profile Part List Price", False)
        VinylExtrusionsPrice = VinylExtrusionsPrice * dQuantity

        ' Both exits return the value already assigned.
        If Not (VinylExtrusionsPrice = 0) Then
            Exit Function
        End If

Do_Nothing:
        Exit Function

    End Function

#Region " CustomLockAddon "

    ''' <summary>
    ''' Returns the custom prep list add-on plus its shipping/setup add-on from
    ''' "Hardware-Accessories". When both are 0 the default 0 is returned, which equals their sum
    ''' anyway. No quantity is applied.
    ''' </summary>
    Private Function CustomLockAddon(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        '************************************
        '*  CUSTOM LOCK PRICE               *
        '************************************

        '-oCommon           The VSACommon object.
        '-oWindow           The window object.

        'Calls Addon Functions to retrieve Part List Prices from the Add-On Sheet.
        Dim fCustomLockListPrice As Single
        Dim fShippingPrice As Single
        Dim sPL_ADDON_Grp As String
        Dim sPL_ADDON_Name As String
        Dim sPL_ADDON_Shipping As String

        sPL_ADDON_Grp = "Hardware-Accessories"
        sPL_ADDON_Name = "Custom Prep List Add-on"
        sPL_ADDON_Shipping = "Custom Prep Shipping/Setup List Add-on"

        fCustomLockListPrice = CSSharedFunctions.ReturnWindowAddonPrice(oWindow, sPL_ADDON_Grp, sPL_ADDON_Name, False)
        fShippingPrice = CSSharedFunctions.ReturnWindowAddonPrice(oWindow, sPL_ADDON_Grp, sPL_ADDON_Shipping, False)

        If fCustomLockListPrice = 0.0 And fShippingPrice = 0.0 Then
            Exit Function
        Else
            CustomLockAddon = fCustomLockListPrice + fShippingPrice
            Exit Function
        End If

    End Function

#End Region

#Region " CustomDoorHandleTypeAddon "

    ''' <summary>
    ''' Same two-add-on sum as CustomLockAddon, using the custom door handle type list and
    ''' shipping/setup add-on names.
    ''' </summary>
    Private Function CustomDoorHandleTypeAddon(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        '************************************
        '*  CUSTOM DOOR HANDLE TYPE PRICE   *
        '************************************

        '-oCommon           The VSACommon object.
        '-oWindow           The window object.

        'Calls Addon Functions to retrieve Part List Prices from the Add-On Sheet.
        Dim fCustomDoorHandleTypeListPrice As Single
        Dim fShippingPrice As Single
        Dim sPL_ADDON_Grp As String
        Dim sPL_ADDON_Name As String
        Dim sPL_ADDON_Shipping As String

        sPL_ADDON_Grp = "Hardware-Accessories"
        sPL_ADDON_Name = "Custom Door Handle Type List Add-on"
        sPL_ADDON_Shipping = "Custom Door Handle Type Shipping/Setup List Add-on"

        fCustomDoorHandleTypeListPrice = CSSharedFunctions.ReturnWindowAddonPrice(oWindow, sPL_ADDON_Grp, sPL_ADDON_Name, False)
        fShippingPrice = CSSharedFunctions.ReturnWindowAddonPrice(oWindow, sPL_ADDON_Grp, sPL_ADDON_Shipping, False)

        ' The And here is non-short-circuiting, but both operands are already computed values, so
        ' only the result matters: 0 unless either add-on is non-zero.
        If fCustomDoorHandleTypeListPrice = 0.0 And fShippingPrice = 0.0 Then
            Exit Function
        Else
            CustomDoorHandleTypeAddon = fCustomDoorHandleTypeListPrice + fShippingPrice
            Exit Function
        End If

    End Function

#End Region

#Region " CustomBoreAddon "

    ''' <summary>
    ''' Same two-add-on sum as CustomLockAddon, using the custom bore list and shipping/setup add-on
    ''' names; the result is not scaled by any quantity.
    ''' </summary>
    Private Function CustomBoreAddon(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        '************************************
        '*  CUSTOM BORE PRICE               *
        '************************************

        '-oCommon           The VSACommon object.
        '-oWindow           The window object.

        'Calls Addon Functions to retrieve Part List Prices from the Add-On Sheet.
        Dim fCustomBoreListPrice As Single
        Dim fShippingPrice As Single
        Dim sPL_ADDON_Grp As String
        Dim sPL_ADDON_Name As String
        Dim sPL_ADDON_Shipping As String

        sPL_ADDON_Grp = "Hardware-Accessories"
        sPL_ADDON_Name = "Custom Bore List Add-on"
        sPL_ADDON_Shipping = "Custom Bore Shipping/Setup List Add-on"

        fCustomBoreListPrice = CSSharedFunctions.ReturnWindowAddonPrice(oWindow, sPL_ADDON_Grp, sPL_ADDON_Name, False)
        fShippingPrice = CSSharedFunctions.ReturnWindowAddonPrice(oWindow, sPL_ADDON_Grp, sPL_ADDON_Shipping, False)

        If fCustomBoreListPrice = 0.0 And fShippingPrice = 0.0 Then
            Exit Function
        Else
            CustomBoreAddon = fCustomBoreListPrice + fShippingPrice
            Exit Function
        End If

    End Function

#End Region

#Region " CustomDeadlockBoreAddon "

    ''' <summary>
    ''' Same two-add-on sum as CustomLockAddon, using the custom deadlock bore list and
    ''' shipping/setup add-on names. Example: list 40.00 plus shipping 15.00 returns 55.00.
    ''' </summary>
    Private Function CustomDeadlockBoreAddon(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        '************************************
        '*  CUSTOM DEADLOCK BORE PRICE      *
        '************************************

        '-oCommon           The VSACommon object.
        '-oWindow           The window object.

        'Calls Addon Functions to retrieve Part List Prices from the Add-On Sheet.
        Dim fCustomDeadlockBoreListPrice As Single
        Dim fShippingPrice As Single
        Dim sPL_ADDON_Grp As String
        Dim sPL_ADDON_Name As String
        Dim sPL_ADDON_Shipping As String

        sPL_ADDON_Grp = "Hardware-Accessories"
        sPL_ADDON_Name = "Custom Deadlock Bore List Add-on"
        sPL_ADDON_Shipping = "Custom Deadlock Bore Shipping/Setup List Add-on"

        fCustomDeadlockBoreListPrice = CSSharedFunctions.ReturnWindowAddonPrice(oWindow, sPL_ADDON_Grp, sPL_ADDON_Name, False)
        fShippingPrice = CSSharedFunctions.ReturnWindowAddonPrice(oWindow, sPL_ADDON_Grp, sPL_ADDON_Shipping, False)

        If fCustomDeadlockBoreListPrice = 0.0 And fShippingPrice = 0.0 Then
            Exit Function
        Else
            CustomDeadlockBoreAddon = fCustomDeadlockBoreListPrice + fShippingPrice
            Exit Function
        End If

    End Function

#End Region


End Class
