' Prices a window unit's screen using cubic formulas over the screen's outside size, with the
' coefficients read from the unit's price book. NewScreenPrice starts from a base lookup and can
' add a color surcharge and a mesh surcharge; between those steps it rounds and may scale by a
' screen-type factor. ScreenPriceByFormula classifies the unit through CC_ flag checks and then
' takes one of two paths: it delegates to the custom value ReturnNewScreenPrice, or it evaluates
' its own formula over a size derived from the perimeter. After either path it rounds the result
' and may double it for paired or tripled units. Both methods climb ParentWindow links to the
' top-level unit, so that unit-level questions and lookups don't depend on which sub unit made the
' call.
Imports System.Math
Imports WeltaRia

Partial Public Class TaldaNix_2021
    Inherits VSAPKLibrary

#Region "Part 400 - Screens"
    ''' <summary>
    ''' Returns the screen price for the sub unit, or 0 when CC_IsSubUnitIncludedScreen rejects it.
    ''' Each priced term has the form A*P^3 + B*P^2 + C*P + D, where P is the screen's outside width
    ''' plus height. For example, with OSMW 30 and OSMH 50, P is 80, P^2 is 6400 and P^3 is 512000.
    ''' </summary>
    Private Function NewScreenPrice(
        ByVal oCommon As VSACommon,
        ByVal oWindow As Window) As Single
        ' ======================================================================
        ' PK1015.683
        ' ======================================================================
        Dim bIsSubUnit As Boolean
        Dim db1, db2 As Double
        Dim dVolume, dSize As Double
        Dim nBookID As Integer
        Dim sSQL As String
        Dim dtPriceAttributes As DataTable
        Dim sBasePriceGlass As String
        Dim sBasePriceScreen As String
        Dim sProductCode As String
        Dim dOSMW, dOSMH, dOSMP As Single
        Dim dPrice, dScreenFactor As Single
        Dim dA, dB, dC As Single
        Dim dF As Single
        Dim sSeriesID As String
        Dim rPriceRow As DataRow
        Dim sProductCat As String
        Dim sMilenixScreenProductCode As String
        Dim sMilenixScreenColor As String
        Dim sMilenixScreenStockColor As String

        ' ----------------------------------------------------------------------
        ' Find the unit independent of the calling sub unit
        ' ----------------------------------------------------------------------
        Dim oUnit As Window = oWindow
        ' Walks up until ParentWindow is Nothing, so oUnit ends at the outermost window whatever
        ' the nesting depth. Only the stock-color lookups below use it.
        Do While Not oUnit.ParentWindow Is Nothing
            oUnit = oUnit.ParentWindow
        Loop

        ' ----------------------------------------------------------------------
        ' Is this windows sub unit apply
        ' ----------------------------------------------------------------------
        bIsSubUnit = CC_IsSubUnitIncludedScreen(oWindow)
        ' The early return comes before any question, custom value or database lookup, so screens
        ' that are not included cost nothing to evaluate.
        If Not bIsSubUnit Then Return 0.0#

        ' -----------------------------------------------------------------------------
        ' Set The Variables
        ' -----------------------------------------------------------------------------
        nBookID = GetPriceBookID(oWindow.LibraryObject)
        ' These literals are the group ID for the attribute query and the second key of every
        ' coefficient lookup in this method. They do not change with the window.
        sSeriesID = "231"
        sBasePriceGlass = "1718"
        dtPriceAttributes = Nothing
        dOSMP = 0.0
        dPrice = 0.0
        dScreenFactor = 0.0
        dA = 0.0
        dB = 0.0
        dC = 0.0
        dF = 0.0

        sProductCat = ""

        ' "Standard" is the default base-price column. Any screen-color value that stays
        ' "Standard" skips the color surcharge further down.
        sBasePriceScreen = "Standard"
        sMilenixScreenColor = "Standard"

        ' Wood wrap is tested before the Brass color when choosing the base column, so a wood-wrap
        ' screen is keyed by its screen type even when its color is Brass.
        Dim bIsWoodWrapScreen As Boolean = CC_IsWoodWrapScreen(oWindow)
        Dim sWindowUnit As String = ""
        Dim sScreenType As String = ""
        Dim sUltraScreen As String = ""
        Dim sScreenColor As String = ""
        Dim sMeshType As String = ""

        ' Every question read passes "" as the fallback, so a missing answer leaves that string
        ' empty instead of Nothing.
        sWindowUnit = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
        sScreenType = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen", True, "")
        sUltraScreen = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Ultra Screen", True, "")
        sScreenColor = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Screen Color", True, "")
        sMeshType = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Mesh Type", True, "")


        ' -----------------------------------------------------------------------------
        ' Get OSMP,OSMW, OSMH
        ' ----------------------------------------------------------------------------
        dOSMW = CSSharedFunctions.CustomValue("ReturnScreenOSMW", oCommon, oWindow)
        ' Width and height come from separate custom values. Their sum is the P used in every
        ' formula below.
        dOSMH = CSSharedFunctions.CustomValue("ReturnScreenOSMH", oCommon, oWindow)
        ' dOSMW and dOSMH are Single, so P is summed in single precision before it is widened to
        ' Double for the powers.
        dOSMP = dOSMW + dOSMH

        ' The full product code keys the attribute query. The stock-color lookups receive a
        ' shortened copy.
        sProductCode = CustomString("ReturnScreenProductCode", oCommon, oWindow)
        sMilenixScreenProductCode = ""
        ' The length guard matters because Remove(0, 1) on an empty string would throw. An empty
        ' code leaves the shortened code empty.
        If sProductCode.Length > 0 Then
            sMilenixScreenProductCode = sProductCode.Remove(0, 1) ' removes the leading character of the product code
        End If
        ' -------------------------------------------------------------------------------------
        ' Determine the stock status of the finish
        ' -------------------------------------------------------------------------------------
        sMilenixScreenStockColor = ""
        ' The purchase-source check picks which stock-color routine runs. Both routines receive
        ' the top-level unit, the shortened code and the raw screen color.
        If CC_ScreenPurchasedFromQuanex(oWindow) Then
            sMilenixScreenStockColor = QuanexScreenStockColor(oUnit, sMilenixScreenProductCode, sScreenColor)
        Else
            sMilenixScreenStockColor = RiteScreenStockColor(oUnit, sMilenixScreenProductCode, sScreenColor) '20250120 Switching from Quanex Qualicoat to Rite Coating Dark Silver
        End If

        ' ---------------------------------------------------------------------------------------
        ' IDENTIFY BASE COST OF THE SCREEN
        ' ---------------------------------------------------------------------------------------
        Select Case sScreenColor
            ' Named colors keep their own column name. The three bronze shades share one column,
            ' and the listed metallic-style colors share the "Mica" column.
            Case "Auburn", "Black", "Champagne", "Clear"
                sMilenixScreenColor = sScreenColor

            Case "Light Bronze", "Medium Bronze", "Dark Bronze"
                sMilenixScreenColor = "Bronze"

            Case "Autumn Spice", "Cafe Noir", "Cashmere Pearl", "Cosmic Gray", "Driftwood", "Espresso", "Galaxy Silver", "Golden Harvest", "Hazelnut", "Night Sky", "Pearlescent White", "Pesto", "Silverstorm"
                sMilenixScreenColor = "Mica"

            Case Else
                ' Any other color is charged the "Special" column only when the stock status
                ' equals the tested literal and a color was actually chosen. Otherwise the color
                ' stays "Standard" and no surcharge is added.
                If sMilenixScreenStockColor = "Milenix Supplied" And sScreenColor <> "" Then
                    sMilenixScreenColor = "Special"
                End If
        End Select

        ' ----------------------------------------------------------------------------------------
        ' Base Price for all the Screens
        ' -----------------------------------------------------------------------------------------
        If bIsWoodWrapScreen Then
            ' The screen type replaces "Standard" as the base column for wood-wrap screens.
            sBasePriceScreen = sScreenType
        ElseIf sScreenColor = "Brass" Then
            sBasePriceScreen = sScreenColor
        End If

        ' -------------------------------------------------------------------------
        ' Use OSMP Value to Pull on Price Attributes
        ' -------------------------------------------------------------------------
        sSQL = "SELECT fldDesc FROM Attributes " &
                      "WHERE GroupID = '" & sSeriesID & "' " &
                        "AND AttrValue = '" & sProductCode.Replace("'", "''") & "'"
        ' Doubling single quotes in the product code keeps an apostrophe inside the SQL literal.
        FillAttributeDataset(sSQL, dtPriceAttributes)

        ' When several rows match, the description of the last non-null row wins. When no row
        ' matches, the category stays "" for every lookup below.
        For Each rPriceRow In dtPriceAttributes.Rows
            If Not rPriceRow Is Nothing Then
                sProductCat = CStr(rPriceRow.Item("fldDesc"))
            End If
        Next

        ' Exponents for the cubic and squared terms of the formula.
        db1 = 3.0
        db2 = 2.0

        ' For P = 80 this gives dVolume 512000 and dSize 6400.
        dVolume = dOSMP ^ db1
        dSize = dOSMP ^ db2 ' Price attributes are pulled straight from the price book window
        ' Column "D" is stored in dF and serves as the formula's constant term.
        dA = oWindow.LookupPricingAttr(sProductCat, sBasePriceGlass, "A", sBasePriceScreen, nBookID)
        dB = oWindow.LookupPricingAttr(sProductCat, sBasePriceGlass, "B", sBasePriceScreen, nBookID)
        dC = oWindow.LookupPricingAttr(sProductCat, sBasePriceGlass, "C", sBasePriceScreen, nBookID)
        dF = oWindow.LookupPricingAttr(sProductCat, sBasePriceGlass, "D", sBasePriceScreen, nBookID)

        ' ----------------------------------------------------------------------
        ' Compute Price
        ' ---------------------------------------------------------------------
        dPrice = dA * dVolume + dB * dSize + dC * dOSMP + dF

        ' The surcharge reuses the same category and group with the mapped color as the column,
        ' and its result is added to the base price. The coefficient variables are overwritten, so
        ' any later use of dA to dF sees these values.
        If sMilenixScreenColor <> "Standard" Then
            dA = oWindow.LookupPricingAttr(sProductCat, sBasePriceGlass, "A", sMilenixScreenColor, nBookID)
            dB = oWindow.LookupPricingAttr(sProductCat, sBasePriceGlass, "B", sMilenixScreenColor, nBookID)
            dC = oWindow.LookupPricingAttr(sProductCat, sBasePriceGlass, "C", sMilenixScreenColor, nBookID)
            dF = oWindow.LookupPricingAttr(sProductCat, sBasePriceGlass, "D", sMilenixScreenColor, nBookID)

            ' ----------------------------------------------------------------------
            ' Compute Spl Color Charge Price
            ' ----------------------------------------------------------------------
            dPrice += (dA * dVolume + dB * dSize + dC * dOSMP + dF)
        End If

        ' ----------------------------------------------------------------------
        ' Round Price Before Adjust
        ' ----------------------------------------------------------------------
        dPrice = SharedLibrary.MathHelpers.Round(dPrice, 0.05, TormeVex.GeneralMath.RoundDirection.UpOrClosest)

        ' --------------------------------------------------------------------------
        ' Adjust Price - Screen Price
        ' --------------------------------------------------------------------------
        If (sScreenType = "Retractable Screen" Or sScreenType = "Swinging Screen") And sProductCat = "CS" Then
            ' The factor is keyed by the screen type itself with "-" placeholders. It multiplies
            ' the rounded price, including any color surcharge, and applies only to category "CS".
            dScreenFactor = oWindow.LookupPricingAttr(sScreenType, sBasePriceGlass, "-", "-", nBookID)
            ' The product is not rounded again, so the returned value can fall off the 0.05 steps
            ' set above.
            dPrice *= dScreenFactor
        End If

        ' -----------------------------------------------------------------------
        ' Mesh Type Upgrade to UltraVue Mesh(Fiberglass Upgrade)
        ' -------------------------------------------------------------------------
        If sMeshType = "UltraVue Fiberglass" Or sMeshType = "Charcoal Aluminum" Or sMeshType = "Brite Coat Aluminum" Then

            ' "UltraVue Fiberglass" uses the fiberglass column. The other two accepted mesh values
            ' share the aluminum column.
            If sMeshType = "UltraVue Fiberglass" Then
                dA = oWindow.LookupPricingAttr(sProductCat, sBasePriceGlass, "A", "Fiberglass Mesh", nBookID)
                dB = oWindow.LookupPricingAttr(sProductCat, sBasePriceGlass, "B", "Fiberglass Mesh", nBookID)
                dC = oWindow.LookupPricingAttr(sProductCat, sBasePriceGlass, "C", "Fiberglass Mesh", nBookID)
                dF = oWindow.LookupPricingAttr(sProductCat, sBasePriceGlass, "D", "Fiberglass Mesh", nBookID)

            Else

                dA = oWindow.LookupPricingAttr(sProductCat, sBasePriceGlass, "A", "Aluminum Mesh", nBookID)
                dB = oWindow.LookupPricingAttr(sProductCat, sBasePriceGlass, "B", "Aluminum Mesh", nBookID)
                dC = oWindow.LookupPricingAttr(sProductCat, sBasePriceGlass, "C", "Aluminum Mesh", nBookID)
                dF = oWindow.LookupPricingAttr(sProductCat, sBasePriceGlass, "D", "Aluminum Mesh", nBookID)

            End If

            ' The mesh surcharge is added after rounding and after the screen factor, so it is
            ' neither rounded nor scaled.
            dPrice += (dA * dVolume + dB * dSize + dC * dOSMP + dF)

        End If


        ' -----------------------------------------------------------------------
        ' Assign Price
        ' ----------------------------------------------------------------------
        NewScreenPrice = dPrice

    End Function
    ''' <summary>
    ''' Prices the screen of oGlassSU. Flags and subunits come from oGlassSU itself, while the price
    ''' book and most questions come from its top-level unit. The result is rounded to whole units
    ''' and may be doubled for paired, tripled or quad units.
    ''' </summary>
    Private Function ScreenPriceByFormula(ByVal ocommon As VSACommon,
                                          ByVal oGlassSU As Window) As Single
        ' ----------------------------------------------------------------------
        ' Historical VSA Part:  150.100/440/450.683
        ' ----------------------------------------------------------------------
        Dim bAwn, bCasement, bCsFrnch, bCspc, bCasementBow, bCasementBay As Boolean
        Dim bFrench, bCustom, bCasAwnPic, bCasAwnTransom As Boolean
        Dim bSwingTransom, bDBH, bDBHBay, bSLH, bDS, bTS, bDouble, bSingle As Boolean
        Dim bAllStat, bExtDoor, bSLHBay, bStack, bTriple, bTripDouble, bRemod As Boolean
        Dim bMultStdWideScreen As Boolean

        Dim iBookID As Integer
        Dim oUnit As Window
        Dim oParent As Window

        ' include specific subunit questions only from subunits on window
        Dim iThisUnit As WindowList
        Dim oThisSubUnit As Window
        Dim dblVol As Double
        Dim dbl2Vol As Double
        Dim sSeriesName As String
        Dim strVentOrientation As String
        Dim strQty As String
        Dim ScreenPrice As Single = 0.0

        Dim subunitList As WindowList

        Dim dpih As Single = 0.0

        Dim sWindowUnit, sScreenType, sFrameType, sScreenColor As String
        Dim bIsStandAloneComponentPartsScreen As Boolean

        Dim scPartReal As Single = 0.0
        Dim scPartCred As Single = 0.0
        Dim scPartNet As Single = 0.0
        Dim scPartSurcharge1 As Single = 0.0
        Dim scPartSurcharge2 As Single = 0.0
        Dim scprtAdj As Single = 0.0

        Dim sUnitSeriesID As String
        Dim sSeriesID As String
        Dim sBaseFormula As String
        Dim sBaseUnitPrice As String
        Dim dUnit As Single = 0.0
        Dim dSize As Single = 0.0
        Dim dVolume As Single = 0.0
        Dim dBaseUnitPrice As Single = 0.0
        Dim sProductType As String
        Dim sScreenCategory As String
        Dim dScreenPerimeterDim As Double

        ' ----------------------------------------------------------------------
        ' Set the Variables
        ' ----------------------------------------------------------------------
        ScreenPriceByFormula = 0.0
        dUnit = 0.0
        dVolume = 0.0
        dSize = 0.0

        ' -----------------------------------------------------------------------
        ' FIND UNIT INDEPENDENT OF CALLING SUBUNIT
        ' -----------------------------------------------------------------------
        oUnit = oGlassSU

        ' Same climb as in NewScreenPrice. It stops at the first window with no parent.
        Do While Not oUnit.ParentWindow Is Nothing
            oUnit = oUnit.ParentWindow
        Loop

        ' -----------------------------------------------------------------------
        ' Set the Variables
        ' -----------------------------------------------------------------------
        iBookID = GetPriceBookID(oUnit.LibraryObject)
        ' Holds every subunit of the top-level unit whose name contains "Glass".
        iThisUnit = New WindowList

        For Each oThisSubUnit In oUnit.SubUnits
            If oThisSubUnit.SubUnitName.Contains("Glass") Then
                iThisUnit.Add(oThisSubUnit)
            End If
        Next

        ' -----------------------------------------------------------------------
        ' Is Screen
        ' -----------------------------------------------------------------------
        oParent = oGlassSU
        ' Only subunits of type Screen count here. The count checks below keep index access within
        ' the list, and missing entries leave their dimensions at 0.
        subunitList = oParent.SubUnits.GetByType(SubUnitTypes.Screen)

        Dim dScreenHeightTop As Single = 0.0
        Dim dScreenHeight As Single = 0.0
        Dim dScreenWidthBottomSlash As Single = 0.0
        Dim dScreenHeightBottom As Single = 0.0
        Dim dScreenWidthBottom As Single = 0.0

        If subunitList.Count > 0 Then
            dScreenHeightTop = subunitList.Item(0).Width
            dScreenHeight = subunitList.Item(0).Height
        End If

        If subunitList.Count > 1 Then
            dScreenHeightBottom = subunitList.Item(1).Height
        End If

        If subunitList.Count > 2 Then
            dScreenWidthBottom = subunitList.Item(2).Width
        End If

        ' oParent is the passed subunit itself, not an ancestor, so series and all CC_ flags
        ' describe that subunit.
        sSeriesName = oParent.SeriesName
        sUnitSeriesID = CStr(oParent.SeriesID)

        ' Each flag is computed independently, so several can be True at once. The Else-If chains
        ' below decide which one prevails.
        bAwn = CC_IsAwning(oParent)
        bFrench = CC_IsFrenchCasement(oParent)
        bCsFrnch = CC_IsFrenchCSpricedAsCS(oParent)
        bCspc = CC_IsInswgCSpricedAsCS(oParent)
        bSwingTransom = CC_IsSwingingDoorTransom(oParent)
        bCustom = CC_IsCustomSizeUnit(oParent)
        bCasAwnPic = CC_IsCasementAwningPicture(oParent)
        bCasAwnTransom = CC_IsCasementAwningTransom(oParent)
        bCasement = CC_IsCasement(oParent)
        bCasementBow = CC_IsCasementBow(oParent)
        bCasementBay = CC_IsCasementBay(oParent)
        bDBH = CC_IsDoubleHung(oParent)
        bSLH = CC_IsSingleHung(oParent)
        bDS = CC_IsDoubleSlider(oParent)
        bTS = CC_IsTripleSlider(oParent)
        bDBHBay = CC_IsDoubleHungBay(oParent)
        bSLHBay = CC_IsSingleHungBay(oParent)
        bStack = CC_IsPocketWindow(oParent)
        bSingle = CC_IsSingleSliding(oParent)
        bDouble = CC_IsDoubleSliding(oParent)
        bTriple = CC_IsTripleSliding(oParent)
        bTripDouble = CC_IsQuadSliding(oParent)
        bExtDoor = CC_IsExteriorDoor(oParent)
        bAllStat = CC_IsAllStat(oParent)
        bMultStdWideScreen = CC_MultiWideCasementPricing(oParent)
        bRemod = CC_IsRemodSize(oParent)
        ' A stand-alone component-parts screen can have its product family forced below from the
        ' Component Product answer.
        bIsStandAloneComponentPartsScreen = CC_IsStandAloneComponentPartsScreen(oParent)

        '-----------------------------------------------------------------
        ' Set extra variables
        '--------------------------------------------------------------------
        Dim CalculatedScreenSize As Single

        ' ----------------------------------------------------------------------
        ' V15 screen pricing based on quantity of screens on a unit
        ' ----------------------------------------------------------------------
        sWindowUnit = CSSharedFunctions.GetQuestionCurrentBackEndValue(oUnit, "Unit", "Hinging", True, "")
        ' Every question here is read from the top-level unit. The screen color comes from the
        ' Color_QA field of the Species-Finish-Color description for "Screen".
        sFrameType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oUnit, "Unit", "Frame Type", True, "")
        sScreenType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oUnit, "Hardware-Accessories", "Screen", True, "")
        sScreenColor = GetSpeciesFinishColorDescription(oUnit, "Screen", "", False).Color_QA

        ' replace screen field with vent count
        strQty = ""
        ' The panel count comes from the "Component Parts" question when the series is "Parts".
        ' Otherwise it comes from the window set's layout question, which is read only when that
        ' question exists, so strQty can stay "".
        If sSeriesName = "Parts" Then
            strQty = CSSharedFunctions.GetQuestionCurrentBackEndValue(oUnit, "Component Parts", "Number of Panels Wide", True, "")
        Else
            If Not oParent.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
                strQty = CStr(oParent.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue)
            End If
        End If

        strVentOrientation = "YES"

        ' When the new-screen check passes, the price comes entirely from the ReturnNewScreenPrice
        ' custom value and the formula branch is skipped. That price still goes through the
        ' rounding and doubling at the end.
        If CC_RunNewScreen(oParent) Then
            ScreenPrice = CustomValue("ReturnNewScreenPrice", ocommon, oParent)
        Else
            sBaseFormula = ""
            sScreenCategory = ""
            sProductType = ""
            sBaseUnitPrice = ""
            sSeriesID = ""

            ' Read from oParent, unlike the unit-level questions above.
            Dim sComponentParts As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParent, "Component Parts", "Component Product", True, "")

            If bIsStandAloneComponentPartsScreen Then

                ' These tests run in order and set exactly one flag on top of those already
                ' computed. Names containing "Awning" are kept out of the casement branch, so
                ' "Crank Out Awning" style products set bAwn instead.
                If (sComponentParts.Contains("Crank Out") Or sComponentParts = "Inswing Casement Screen" Or sComponentParts = "Inswing French Casement Screen" Or sComponentParts = "Casement Push Out Swinging Screen" Or sComponentParts = "Casement Push Out Retractable Screen") And Not (sComponentParts.Contains("Awning")) Then
                    bCasement = True
                ElseIf sComponentParts.Contains("Awning") Then
                    bAwn = True
                ElseIf sComponentParts.Contains("French Casement") Then
                    bFrench = True
                ElseIf sComponentParts.Contains("Double Hung") Or sComponentParts.Contains("Single Hung") Then
                    bDBH = True
                ElseIf sComponentParts.Contains("Sliding Window") Then
                    bDS = True
                ElseIf sComponentParts = "Exterior Door Swinging Screen" Then
                    bExtDoor = True
                End If
            End If

            ' Perimeter in feet, rounded to the nearest 0.01 before use.
            CalculatedScreenSize = CSSharedFunctions.CustomValue("CalculateScreenOSMPerimeterFt", ocommon, oParent)
            CalculatedScreenSize = SharedLibrary.MathHelpers.Round(CalculatedScreenSize, 0.01, TormeVex.GeneralMath.RoundDirection.Closest)

            ' Every path through these branches assigns (perimeter / 2) * 12, so dSize is the same
            ' for any flag combination. A 20.00 ft perimeter gives 120.
            If Not bFrench And Not bTS And Not bTriple And Not bTripDouble Then
                dSize = (CalculatedScreenSize / 2) * 12
                If bSingle And (sScreenType = "Half Screen" Or sScreenType = "Retractable Screen") Then
                    dSize = (CalculatedScreenSize / 2) * 12
                End If
            ElseIf Not (bTS Or bTriple) And Not bTripDouble Then
                dSize = (CalculatedScreenSize / 2) * 12
            ElseIf (bTS Or bTriple) Then
                dSize = (CalculatedScreenSize / 2) * 12
                If bTriple And sScreenType = "Full Screen" Then
                    dSize = (CalculatedScreenSize / 2) * 12
                End If
            ElseIf bTripDouble Then
                If sWindowUnit = "SAAS" Then
                    dSize = (CalculatedScreenSize / 2) * 12
                Else
                    dSize = (CalculatedScreenSize / 2) * 12
                End If

            End If

            ' Screen Pricing takes OSMP/2 * 12 for all lengths
            If bRemod And bDS Then
                dSize = (CalculatedScreenSize / 2) * 12
            End If

            ' The perimeter dimension feeds the cubic and squared terms, while dSize feeds the
            ' linear term. Both hold the same value.
            dScreenPerimeterDim = dSize

            sScreenCategory = "Screen"

            ' ======================================================================
            ' Base Prices
            ' ======================================================================
            If bCasement Or bAwn Or bFrench Or bCsFrnch Or bCasementBay Or bCasementBow Or bCspc Then
                ' Casement-style flags are checked first, so a unit that also carries a hung or
                ' sliding flag is priced as "CS".
                sProductType = "CS"
                sSeriesID = "623"

            ElseIf (bDBH Or bSLH Or bSingle Or bDS Or bDouble Or bTS Or bDBHBay Or bSLHBay Or bStack) And Not ((bSingle Or bDouble) And sScreenType = "Retractable Screen") Then
                ' Single or double sliders with a "Retractable Screen" are left out of "DH" so
                ' they reach the slider branch below.
                sProductType = "DH"
                sSeriesID = "624"
            ElseIf (bSingle Or bDouble Or bTriple Or bTripDouble) And sScreenType = "Retractable Screen" Then ' Moving double slider screens to slider port code
                ' A screen color containing "Custom" selects the "SLcstm" row. Both slider rows
                ' use the same series key as "DH".
                If sScreenColor.Contains("Custom") Then
                    sProductType = "SLcstm"
                    sSeriesID = "624"
                Else
                    sProductType = "SLstd"
                    sSeriesID = "624"
                End If
            ElseIf bExtDoor Then
                ' Exterior doors choose a row by panel count and by the top-level unit's size. One
                ' panel up to 36 by 84 is "1wide", two panels up to 72 by 84 is "2wide", and
                ' anything larger is oversized. Any other count leaves the product type empty.
                sSeriesID = "45"
                If strQty = "1" Then
                    If oUnit.Width <= 36 And oUnit.Height <= 84 Then
                        sProductType = "1wide"
                    Else
                        sProductType = "Oversized1"
                    End If
                ElseIf strQty = "2" Then
                    If oUnit.Width <= 72 And oUnit.Height <= 84 Then
                        sProductType = "2wide"
                    Else
                        sProductType = "Oversized2"
                    End If
                End If

            End If

            ' Declared as Object, so the formula below multiplies and adds whatever
            ' LookupPricingAttr returns through late binding.
            Dim UIcharge1 As Object
            Dim UIcharge2 As Object
            Dim UIcharge3 As Object
            Dim adjustment As Object

            ' Exponents for the cubic and squared terms.
            dblVol = 3.0
            dbl2Vol = 2.0

            sBaseUnitPrice = "UIcharge1"
            ' All four lookups share category, series and product type and differ only in the
            ' column name held in sBaseUnitPrice.
            UIcharge1 = oUnit.LookupPricingAttr(sScreenCategory, sSeriesID, sProductType, sBaseUnitPrice, iBookID)

            sBaseUnitPrice = "UIcharge2"
            UIcharge2 = oUnit.LookupPricingAttr(sScreenCategory, sSeriesID, sProductType, sBaseUnitPrice, iBookID)

            sBaseUnitPrice = "UIcharge3"
            UIcharge3 = oUnit.LookupPricingAttr(sScreenCategory, sSeriesID, sProductType, sBaseUnitPrice, iBookID)

            sBaseUnitPrice = "Adjustment"
            adjustment = oUnit.LookupPricingAttr(sScreenCategory, sSeriesID, sProductType, sBaseUnitPrice, iBookID)

            Dim dSizeCubed, dSizeSquared As Double

            ' For a size of 120 this gives 1728000 cubed and 14400 squared.
            dSizeCubed = dScreenPerimeterDim ^ dblVol
            dSizeSquared = dScreenPerimeterDim ^ dbl2Vol

            ' Same cubic shape as NewScreenPrice, but with P taken as the half perimeter in inches
            ' instead of width plus height.
            ScreenPrice = ((UIcharge1 * dSizeCubed) + (UIcharge2 * dSizeSquared) + (UIcharge3 * dSize) + adjustment)
            ' Rounds to a step of 1 with UpOrClosest before the price leaves the formula branch.
            ScreenPrice = SharedLibrary.MathHelpers.Round(ScreenPrice, 1, TormeVex.GeneralMath.RoundDirection.UpOrClosest)
        End If

        ' This rounding applies to both paths, so the delegated new-screen price is also brought
        ' to whole steps here.
        ScreenPrice = SharedLibrary.MathHelpers.Round(ScreenPrice, 1, TormeVex.GeneralMath.RoundDirection.UpOrClosest)

        '================================================================
        'Issue #2392 - screen cost multiplied by 2 for pairs and triples
        '================================================================
        If bCsFrnch Or bTS Or bTriple Or bFrench And sScreenType = "Swinging Screen" Then
            ' VB's And binds tighter than Or, so the "Swinging Screen" test qualifies only
            ' bFrench. bCsFrnch, bTS and bTriple double the price for any screen type.
            ScreenPrice = ScreenPrice * 2
        End If
        ' Quad sliding units double unless the hinging answer is "SAAS". This check is separate
        ' from the one above, so a unit flagged both ways is multiplied by 4.
        If bTripDouble Then
            If sWindowUnit <> "SAAS" Then
                ScreenPrice = (ScreenPrice * 2)
            End If

        End If
        ' Returns the local value. The function-name assignment at the top only sets an initial 0.
        Return ScreenPrice

    End Function

#End Region

End Class
