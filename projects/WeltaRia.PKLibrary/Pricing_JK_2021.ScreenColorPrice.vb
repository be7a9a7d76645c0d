' Prices seven optional add-ons for one configured window or door as private members of the
' pricing class: screen color, wood screen finish, storm combination, combination screen mesh,
' mantel, unit package and wide blind stop. Each function takes the shared VSACommon and the
' Window being priced and returns a Single. Each reads answers through
' GetQuestionCurrentBackEndValue and CC_ flag helpers, gets the price book ID from the window's
' library object, and looks prices up with LookupPricingAttr or LookupPricingDim. The functions
' share no fields and need no call order, and each has an early exit that leaves the default
' result of 0.
Imports ZALDETIA.DataServices.BaseServices
Imports WeltaRia.PK200.PricingCalculationsPK200
Imports WeltaRia.PK1000.PricingCalculationsPK1000
Imports WeltaRia.PK1000.SharedFunctions_JK2021

Imports WeltaRia.Connect
Imports WeltaRia.PK1000.JKConst_Namespace
Imports WeltaRia.PK1000.UOMClass
Imports WeltaRia.PK3000.PricingOMPs

Partial Public Class Pricing_JK_2021
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Returns the surcharge for a special screen color; it is 0 when no screen is chosen or no
    ''' color price applies. Flags from the topmost window pick which price line applies. The result
    ''' is then adjusted for multi-panel sliders and loose sub-unit screens. For tilt-turn
    ''' retractable screens it is replaced by a perimeter-based cost.
    ''' </summary>
    Private Function ScreenColorPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        Dim oWindowset As Window
        Dim sColor As String
        Dim lPBID As Integer
        Dim fQTY As Single
        Dim bIsCasementProduct As Boolean
        Dim bIsAnodizedScreen As Boolean
        Dim bIsDoor As Boolean
        Dim bIsExteriorDoor As Boolean
        Dim bIsScreenOnExterior As Boolean
        Dim bIsSlidingDoor As Boolean
        Dim bIsVinyl As Boolean
        Dim bIsHeritage As Boolean
        Dim bIsClassic As Boolean
        Dim bIsUltra As Boolean
        Dim bIsTripleSlider As Boolean
        Dim bIsFourWide As Boolean
        Dim fScreenOSMPerimeter As Single
        Dim bScreenColorPriceExists As Boolean
        Dim sColorLookup As String
        Dim bOversizedBrass As Boolean
        Dim sScreen As String
        Dim bIsInswingCasement As Boolean
        Dim bIsInswingFrenchCasement As Boolean
        Dim bIsTiltTurn As Boolean
        Dim bIsTripleSliding As Boolean
        Dim bIsQuadSliding As Boolean
        Dim s_CT_ID As String
        Dim s_CON_AttrInd As String = "Yes"
        Dim s_LookupColorType As String
        Dim bIsFSCExteriorDoor As Boolean
        Dim bIsFSCSlidingDoor As Boolean
        Dim bIsStandAloneComponentPartsScreen As Boolean
        Dim bIsLooseScreen As Boolean
        Dim sSearchString As String
        Dim sScreenType As String
        Dim sUnitProductType As String
        Dim bIsSULeft As Boolean
        Dim bIsSURight As Boolean


        Dim iPrice As Single = 0


        Dim s_EXT_Color As String
        Dim s_MatchExtColors As String
        Dim s_ProductType As String

        Dim s_Series As String


        ' Climbs to the topmost parent so that answers given at the unit level are read the same
        ' way whichever sub-window is being priced; the price book ID below still comes from the
        ' window passed in.
        Dim oNoBiasWindow As Window = oWindow


        While Not oNoBiasWindow.ParentWindow Is Nothing
            oNoBiasWindow = oNoBiasWindow.ParentWindow
        End While

        lPBID = GetPriceBookID(oWindow.LibraryObject)

        ' Assigning Nothing to a Single gives 0, so when no panel count is found the
        ' swinging-screen lookup key below becomes the text "0".
        fQTY = Nothing

        '*****INT/EXT COLOR VALUES
        sScreen = GetQuestionCurrentBackEndValue(oNoBiasWindow, "Hardware-Accessories", "Screen")
        sColor = CustomString("ReturnScreenColor", Nothing, oNoBiasWindow)
        s_MatchExtColors = GetQuestionCurrentBackEndValue(oNoBiasWindow, "Species-Finish-Color", "Match All Exterior Colors")
        s_EXT_Color = GetQuestionCurrentBackEndValue(oNoBiasWindow, "Species-Finish-Color", "Exterior Color")
        s_ProductType = GetQuestionCurrentBackEndValue(oNoBiasWindow, "Unit", "Hinging")
        sSearchString = GetQuestionCurrentBackEndValue(oNoBiasWindow, "Component Parts", "Component Product")
        sUnitProductType = GetQuestionCurrentBackEndValue(oNoBiasWindow, "Component Parts", "Number of Panels Wide")
        s_Series = GetQuestionCurrentBackEndValue(oNoBiasWindow, "Component Parts", "Component Series")

        '*****QUESTION STRING VALUES
        bIsAnodizedScreen = CC_IsAnodizedScreen(oNoBiasWindow)
        bIsExteriorDoor = CC_IsExteriorDoor(oNoBiasWindow)
        bIsSlidingDoor = CC_IsSlidingDoor(oNoBiasWindow)
        bIsTripleSlider = CC_IsTripleSlider(oNoBiasWindow)
        bIsFourWide = CC_IsFourWide(oNoBiasWindow)
        bIsInswingCasement = CC_IsInswingCasement(oNoBiasWindow)
        bIsInswingFrenchCasement = CC_IsInswingFrenchCasement(oNoBiasWindow)
        bIsCasementProduct = CC_IsCasementProduct(oNoBiasWindow)
        bIsTiltTurn = CC_IsTiltTurn(oNoBiasWindow)
        bIsTripleSliding = CC_IsTripleSliding(oNoBiasWindow)
        bIsQuadSliding = CC_IsQuadSliding(oNoBiasWindow)

        bIsFSCExteriorDoor = CC_IsFSCExteriorDoor(oNoBiasWindow)
        bIsFSCSlidingDoor = CC_IsFSCSlidingDoor(oNoBiasWindow)
        bIsStandAloneComponentPartsScreen = CC_IsStandAloneComponentPartsScreen(oNoBiasWindow)

        bIsLooseScreen = CC_IsLooseScreen(oNoBiasWindow)

        bIsSULeft = CC_IsSULeft(oNoBiasWindow)
        bIsSURight = CC_IsSURight(oNoBiasWindow)


        '*****FRAC2NUM TO GET DECIMAL VALUES OF COMPONENT PARTS SCREEN
        If Not oNoBiasWindow.ParentWindowset Is Nothing Then
            ' The panel count comes from the parent windowset's layout question when both exist;
            ' otherwise fQTY keeps its 0.
            If Not oNoBiasWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
                fQTY = oNoBiasWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
            End If
        End If
        ' Stand-alone component-parts screens take their panel count from the component parts
        ' answer via Frac2Num, overriding any windowset value.
        If bIsStandAloneComponentPartsScreen Then
            fQTY = Frac2Num(sUnitProductType)
        End If

        '*****BASE CASE FOR EXITING PRICING SUB IF NO SCREEN SELECTED IN UI
        If sScreen = Nothing And bIsStandAloneComponentPartsScreen = False Then
            ' VB string comparison treats Nothing and "" as equal, so an empty or missing Screen
            ' answer returns 0 here unless the screen is a stand-alone component part.
            Exit Function
        End If

        bIsDoor = CC_IsDoor(oNoBiasWindow)
        bIsVinyl = CC_IsVinyl(oNoBiasWindow)
        bIsHeritage = CC_IsHeritage(oNoBiasWindow)
        bIsClassic = CC_IsClassic(oNoBiasWindow)
        bIsUltra = CC_IsUltra(oNoBiasWindow)
        bIsScreenOnExterior = CC_IsScreenOnExterior(oNoBiasWindow)

        ' The perimeter is only used in the tilt-turn branch at the end, where it is multiplied by
        ' a unit price.
        fScreenOSMPerimeter = CSSharedFunctions.CustomValue("CalculateScreenOSMPerimeterFt", oCommon, oWindow)
        fScreenOSMPerimeter = Round(fScreenOSMPerimeter, 0.01)

        bScreenColorPriceExists = Nothing

        '*****CHECKS SCREEN COLOR FOR CUSTOM COLOR PRICE
        s_LookupColorType = PK_LookupAttribute(oNoBiasWindow, "190", sColor, "-", "-")

        ' A color counts as priced only when the attribute lookup returns the exact text "True";
        ' any other result leaves the flag False.
        If s_LookupColorType = "True" Then bScreenColorPriceExists = True

        '*****CHECKS CASEMENT AND COMPONENT PARTS SCREENS FOR BRASS COLOR
        If bIsCasementProduct And sScreen = "Screen" And sColor = "Brass" Then bScreenColorPriceExists = True
        If bIsStandAloneComponentPartsScreen And sColor = "Brass" Then bScreenColorPriceExists = True
        ' This runs after the brass rule above, so a stand-alone component screen in Teutonic
        ' Series gets no color price even when it is brass.
        If bIsStandAloneComponentPartsScreen And s_Series = "Teutonic Series" Then bScreenColorPriceExists = Nothing

        sColorLookup = "Non Custom"

        ' The lookup key is "Custom" for any color whose text contains "Custom", for example
        ' "Custom Bronze", and "Non Custom" for everything else.
        If sColor.Contains("Custom") Then
            sColorLookup = "Custom"
        End If

        '*****APPLIES PRICE FOR CUSTOM COLOR PER SCREEN TYPE
        If bScreenColorPriceExists Then

            ' VB gives And higher precedence than Or, so the screen-on-exterior test only
            ' qualifies Retractable Screen. Full Screen, Half Screen, inswing casement, inswing
            ' French casement and tilt-turn each select this branch on their own.
            If sScreen = "Full Screen" Or sScreen = "Half Screen" Or sScreen = "Retractable Screen" And bIsScreenOnExterior Or bIsInswingCasement Or bIsInswingFrenchCasement Or bIsTiltTurn Then
                'SCREEN TYPE = HARDWARE SCREEN
                iPrice = LookupPricingAttr(s_CON_AttrInd, "311", sColorLookup, "-", lPBID)
            ElseIf sScreen = "Swinging Screen" And bIsDoor Then
                'SCREEN TYPE = SWINGING SCREEN
                iPrice = LookupPricingAttr(s_CON_AttrInd, "313", (CType(fQTY, String)), sColorLookup, lPBID)
            ElseIf (sScreen = "Sliding Screen" Or sScreen = "Double Sliding Screen") And Not bIsAnodizedScreen Then
                'SCREEN TYPE = SLIDING SCREEN
                iPrice = LookupPricingAttr(s_CON_AttrInd, "312", sColorLookup, "-", lPBID)
            ElseIf bIsCasementProduct And sScreen = "Screen" And bScreenColorPriceExists Then
                ' Casement screens whose color was marked priced by the brass rule are priced by
                ' color name, not by the custom or non-custom key.
                iPrice = LookupPricingAttr("Screen - CS-AW Special Screen Color 2017", "0", sColor, "", lPBID)
            End If

            ' This block runs after the chain above, so for stand-alone component screens its
            ' price replaces whatever the chain set. The branch is picked from the component
            ' product text, and any product that is not matched falls back to the price by color
            ' name.
            If bIsStandAloneComponentPartsScreen Then

                ' Contains catches any component product text that includes these words, while
                ' Tilt Turn Screen must match exactly.
                If sSearchString.Contains("Full Screen") Or sSearchString.Contains("Half Screen") Or sSearchString.Contains("Inswing Casement") Or sSearchString.Contains("Inswing French Casement") Or sSearchString = "Tilt Turn Screen" Then
                    'LOOSE SCREEN, DOOR LIGHT/FULL, CASEMENT LIGHT/FULL
                    iPrice = LookupPricingAttr(s_CON_AttrInd, "311", sColorLookup, "-", lPBID)
                ElseIf sSearchString = "Exterior Door Swinging Screen" Then
                    'LOOSE SCREEN, EXT DOOR SWINGING
                    iPrice = LookupPricingAttr(s_CON_AttrInd, "313", (CType(fQTY, String)), sColorLookup, lPBID)
                ElseIf sSearchString.Contains("Door Sliding Screen") And Not bIsAnodizedScreen Then
                    'LOOSE SCREEN, DOOR SLIDING
                    iPrice = LookupPricingAttr(s_CON_AttrInd, "312", sColorLookup, "-", lPBID)
                Else
                    ' This fallback also catches door sliding screens that are anodized, because
                    ' the sliding branch above excludes them.
                    iPrice = LookupPricingAttr("Screen - CS-AW Special Screen Color 2017", "0", sColor, "", lPBID)
                End If
            End If

        End If

        ' Multipliers are applied one after another, so a unit matching more than one line is
        ' doubled more than once. Triple sliders, quad sliders whose Hinging answer is ASSA, and
        ' exterior doors with a double sliding screen each double the price.
        If bIsTripleSlider Or bIsTripleSliding Then iPrice = iPrice * 2
        If bIsQuadSliding AndAlso s_ProductType = "ASSA" Then iPrice = iPrice * 2
        If bIsExteriorDoor And sScreen = "Double Sliding Screen" Then iPrice = iPrice * 2

        '*****IF LOOSE SCREEN AND SU IS LEFT OR RIGHT, CAN ONLY HAVE HALF PRICE
        If (bIsTripleSlider Or bIsTripleSliding) And bIsLooseScreen And (bIsSULeft Or bIsSURight) Then
            ' A loose screen on a left or right sub-unit covers only part of the unit, so this
            ' halving undoes the doubling above. For example, 40 becomes 80 for a triple slider
            ' and returns to 40.
            iPrice = iPrice / 2
        End If
        ' And binds tighter than Or here, so this applies to quad sliders, or to four-wide units
        ' that are also sliding doors, when the screen is loose and on a left or right sub-unit.
        If (bIsQuadSliding Or bIsFourWide And bIsSlidingDoor) And bIsLooseScreen And (bIsSULeft Or bIsSURight) Then
            iPrice = iPrice / 2
        End If

        ' With And before Or, this applies either to tilt-turn units with a retractable screen or
        ' to Ultra Series tilt-turn retractable component screens. In both cases any color price
        ' computed above is discarded.
        If bIsTiltTurn And sScreen = "Retractable Screen" Or (s_Series = "Ultra Series" And sSearchString = "Tilt Turn Retractable Screen") Then
            '*****TILT TURN SCREEN COST
            Dim d_TiltTurnSwingingScreenUnit As Single = LookupPricingAttr(bIsAnodizedScreen, "619", "-", "-", lPBID)
            ' The cost is the rounded perimeter in feet times the unit rate. For example, 12.5 ft
            ' at 8.00 gives 100.00 before the Round call.
            iPrice = Round(fScreenOSMPerimeter * d_TiltTurnSwingingScreenUnit, 0.05, 2)
        End If

        ' The function ends here after any of the paths above, so iPrice keeps its initial 0 when
        ' no branch set it.
        ScreenColorPrice = iPrice

    End Function

    ''' <summary>
    ''' Returns the finish and stain charge for wood screens, priced by screen perimeter. The result
    ''' is 0 for non-wood screens, unfinished screens and component part kits.
    ''' </summary>
    Private Function ScreenFinishPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        Dim oWindowset As Window
        Dim lPBID As Integer

        Dim sScreen As String
        Dim dScreenFinishPrice As Single = 0
        Dim dScreenStainPrice As Single = 0

        Dim sInterior As String
        Dim sInterior_Frame As String
        Dim sFinish As String
        Dim sStain As String

        Dim sCON_AttrInd As String = "Yes"

        Dim dScreenOSMPerimeterCalc As Single
        Dim bIsScreenOnWoodWindow As Boolean
        Dim bIsScreenOnVinylWindow As Boolean
        Dim bIsWoodScreen As Boolean
        Dim bIsFrenchCasement As Boolean
        Dim bIsTiltTurn As Boolean
        Dim bIsLooseScreen As Boolean
        Dim bIsComponentPartKit As Boolean


        ' Climbs to the topmost window so the finish questions are read from the unit, while the
        ' perimeter below is still computed for the window passed in.
        Dim oNoBiasWindow As Window = oWindow
        Dim sProductType As String

        While Not oNoBiasWindow.ParentWindow Is Nothing
            oNoBiasWindow = oNoBiasWindow.ParentWindow
        End While

        lPBID = GetPriceBookID(oWindow.LibraryObject)

        bIsWoodScreen = CC_IsWoodScreen(oNoBiasWindow)
        bIsFrenchCasement = CC_IsFrenchCasement(oNoBiasWindow)
        bIsTiltTurn = CC_IsTiltTurn(oNoBiasWindow)
        bIsLooseScreen = CC_IsLooseScreen(oNoBiasWindow)
        bIsComponentPartKit = CC_IsComponentPartKit(oNoBiasWindow)

        sScreen = GetQuestionCurrentBackEndValue(oNoBiasWindow, "Hardware-Accessories", "Screen")

        ' The function returns before any finish answer is read, so non-wood screens always price
        ' at 0.
        If bIsWoodScreen = False Then Exit Function

        '*****INT/EXT COLOR VALUES
        sInterior = GetQuestionCurrentBackEndValue(oNoBiasWindow, "Species-Finish-Color", "Interior Finish")
        sInterior_Frame = GetQuestionCurrentBackEndValue(oNoBiasWindow, "Species-Finish-Color", "Interior Frame Finish")
        sFinish = GetQuestionCurrentBackEndValue(oNoBiasWindow, "Species-Finish-Color", "Screen Finish")


        '********APPLIES FINISH PRICE FOR WOOD SCREENS******
        If sInterior = "" Then sInterior = sInterior_Frame
        ' A blank interior finish falls back to the frame finish. This fallback only matters for
        ' the stain test on attached screens.
        If sFinish = "Unfinished" Or bIsComponentPartKit Then Exit Function
        ' The perimeter is rounded before it is multiplied, so the price follows the rounded
        ' figure.
        dScreenOSMPerimeterCalc = CSSharedFunctions.CustomValue("CalculateScreenOSMPerimeterFt", oCommon, oWindow)
        dScreenOSMPerimeterCalc = Round(dScreenOSMPerimeterCalc, 0.01)

        ' Attached and loose screens get the same base finish price. They differ only in which
        ' answer triggers the stain surcharge: the interior finish for attached screens, the
        ' screen finish for loose ones.
        If bIsLooseScreen = False Then
            '******VINYL SHELL SCREEN******
            dScreenFinishPrice = dScreenOSMPerimeterCalc * LookupPricingAttr(sFinish, "401", "-", "-", lPBID)
            dScreenFinishPrice = Round(dScreenFinishPrice, 0.05, 2)
            ' The stain surcharge is a fraction of the rounded finish price. For example, 14 ft
            ' times 3.00 gives 42.00, and a factor of 0.25 then adds 10.50, for 52.50 in total.
            If sInterior = "Stain with Double Coat Sealer" Then
                '******WOOD SHELL SCREEN******
                dScreenStainPrice = dScreenFinishPrice * LookupPricingAttr(sCON_AttrInd, "402", "-", "-", lPBID)
                dScreenFinishPrice = dScreenFinishPrice + Round(dScreenStainPrice, 0.05, 2)
            End If
        ElseIf bIsLooseScreen = True Then
            '******WOOD SHELL SCREEN******
            dScreenFinishPrice = dScreenOSMPerimeterCalc * LookupPricingAttr(sFinish, "401", "-", "-", lPBID)
            dScreenFinishPrice = Round(dScreenFinishPrice, 0.05, 2)
            ' Loose screens test the screen's own finish because they carry no interior finish of
            ' their own.
            If sFinish = "Stain with Double Coat Sealer" Then
                '******8TH OPTION PRICE******
                dScreenStainPrice = dScreenFinishPrice * LookupPricingAttr(sCON_AttrInd, "402", "-", "-", lPBID)
                dScreenFinishPrice = dScreenFinishPrice + Round(dScreenStainPrice, 0.05, 2)
            End If
        End If
        ' A French casement's swinging screen covers two panels, so the total is doubled and
        ' passed through Round with different arguments from the other steps.
        If bIsFrenchCasement And sScreen = "Swinging Screen" Then
            dScreenFinishPrice = Round(dScreenFinishPrice * 2, 1, 2)
        End If
        ScreenFinishPrice = dScreenFinishPrice


    End Function

    ''' <summary>
    ''' Returns the storm-window combination charge. A base price comes from a dimensional table
    ''' chosen by product family; it is replaced by an oversized formula when the table value is too
    ''' large, scaled for loose components, and raised for reverse operation.
    ''' </summary>
    Private Function ComboPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        '*****PRICING VALUE HOLDERS
        Dim d_PriceComboBase As Single = 0
        Dim d_PriceComboPrice_per_Inch As Single = 0
        Dim d_PriceComboAccessoryAdder As Single = 0
        Dim d_PriceComboSeriesAdder As Single = 0
        Dim d_ComboChargeTotalvalue As Single

        Dim w_MarginalWidth As Single
        Dim lPBID As Integer
        Dim pricingReturnCode As Data.PricingReturnCodes
        Dim d_ComboHeight As Single

        Dim d_PriceComboOrientationAdder As Single
        Dim d_ComboOrientationPage2 As Single
        Dim s_ComboOrientationPage1 As String
        Dim bIsDHProduct As Boolean
        Dim s_ComboOrientationPage2 As String
        Dim bIsSHProduct As Boolean
        Dim bIsDHBay As Boolean
        Dim bIsSHBay As Boolean
        Dim bIsSliderProduct As Boolean
        Dim bIsTripleSlider As Boolean
        Dim bIsRemodSize As Boolean
        Dim bIsFieldservice As Boolean
        Dim s_PricingLookup As String
        Dim d_TotalPriceComboCost As Single = 0
        Dim s_ComboSize As String
        Dim sSubAssyType As String
        Dim sSubAssyNumber As String
        Dim sReverseOperation As String
        Dim sStormWindow As String
        Dim bIsLooseCombo As Boolean
        Dim sProductType As String
        Dim bIsSU As Boolean
        Dim oNoValue As Object = "-"


        '*****SETS THE VARIABLES FOR THE NOBIAS WINDOW
        Dim oNoBiasWindow As Window

        ' Unlike the screen functions, this one reads its answers from the window passed in, not
        ' from its topmost parent.
        oNoBiasWindow = oWindow

        bIsDHProduct = CC_IsDoubleHung(oWindow)
        bIsSHProduct = CC_IsSingleHung(oWindow)

        bIsDHBay = CC_IsDoubleHungBay(oWindow)
        bIsSHBay = CC_IsSingleHungBay(oWindow)

        bIsSliderProduct = CC_IsDoubleSlider(oWindow)
        bIsTripleSlider = CC_IsTripleSlider(oWindow)
        bIsRemodSize = CC_IsRemodSize(oWindow)

        bIsFieldservice = CC_IsFieldService(oNoBiasWindow)
        bIsLooseCombo = CC_IsLooseCombination(oWindow)

        bIsSU = CC_IsSUCompleteCombination(oWindow)


        '*****NEW METHOD FOR PRICING SUBUNIT COMBOS
        sProductType = GetQuestionCurrentBackEndValue(oNoBiasWindow, "Unit", "Sub Unit Type")
        sSubAssyType = CommonConstants.GetQuestionCurrentBackEndValue(oNoBiasWindow, "Unit", "For Which Sub Unit")
        sReverseOperation = GetQuestionCurrentBackEndValue(oNoBiasWindow, "Unit", "Reverse Operation")
        sStormWindow = GetQuestionCurrentBackEndValue(oNoBiasWindow, "Hardware-Accessories", "Storm Window Combination")

        ' Only a selected storm combination or a loose combination is priced; otherwise the result
        ' stays 0.
        If sStormWindow = "" And bIsLooseCombo = False Then Exit Function

        lPBID = GetPriceBookID(oWindow.LibraryObject)

        '*****USE BACK END WIDTH AND HEIGHT FOR PRICING DIM
        w_MarginalWidth = oWindow.Width
        d_ComboHeight = oWindow.Height
        ' The Pricing Lookup answer keys both the oversized charges and the reverse-operation
        ' adder.
        s_PricingLookup = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Pricing Lookup", False)

        '*****SET BASE CASE COMBO COST CALCULATION TO TRUE
        s_ComboSize = "Standard"
        s_ComboOrientationPage2 = " "

        ' Double-hung and single-hung units, including bays, share the DH table. Sliders and
        ' triple sliders pick a remodel or standard table, and a unit matching none passes a
        ' single space as the table key.
        If bIsDHProduct Or bIsSHProduct Or bIsDHBay Or bIsSHBay Then
            s_ComboOrientationPage2 = "DH"
        ElseIf bIsSliderProduct And Not bIsRemodSize Then
            s_ComboOrientationPage2 = "SL"
        ElseIf bIsSliderProduct And bIsRemodSize Then
            s_ComboOrientationPage2 = "RSL"
        ElseIf bIsTripleSlider And Not bIsRemodSize Then
            s_ComboOrientationPage2 = "TSL"
        ElseIf bIsTripleSlider And bIsRemodSize Then
            s_ComboOrientationPage2 = "RTSL"
        End If

        'iterates through all dimensional priceslines
        d_PriceComboBase = LookupPricingDim(s_ComboOrientationPage2, "51", w_MarginalWidth, d_ComboHeight, pricingReturnCode, lPBID)

        ' A base above 999998 from the dimensional lookup marks the size as oversized, and that
        ' value is then replaced by the oversized formula below.
        If (d_PriceComboBase > 999998) Then
            s_ComboSize = "Oversized"
        End If

        If s_ComboSize = "Oversized" Then
            Dim d_SqFtCombo As Single = Nothing
            d_SqFtCombo = CSSharedFunctions.CustomValue("CalculateBoxSizeSqFt", oCommon, oWindow)
            d_PriceComboBase = LookupPricingAttr("Combo Base Charge - Oversized 2017", "0", s_PricingLookup, "", lPBID)
            d_PriceComboPrice_per_Inch = LookupPricingAttr("Combo Square Ft Charge - Oversized 2017", "0", s_PricingLookup, "", lPBID)
            ' Despite the per-inch name, this holds the square-foot charge times the box area in
            ' square feet. For example, 10 sq ft at 4.00 plus a 60.00 base gives 100.00 before
            ' rounding.
            d_PriceComboPrice_per_Inch = d_PriceComboPrice_per_Inch * d_SqFtCombo
            d_PriceComboBase = d_PriceComboBase + d_PriceComboPrice_per_Inch
            d_PriceComboBase = Round(d_PriceComboBase, 1, 2)
        End If

        Dim sReverse As String = ""
        ' The multiplier key for loose combinations is the For Which Sub Unit answer on
        ' field-service orders and the Sub Unit Type answer otherwise.
        If bIsFieldservice Then
            sReverse = sSubAssyType
        Else
            sReverse = sProductType
        End If

        ' Only loose combinations that are not complete sub-unit combinations are scaled. Triple
        ' sliders use their own multiplier table.
        If bIsLooseCombo And Not bIsSU Then
            If Not bIsTripleSlider Then
                d_PriceComboBase = d_PriceComboBase * LookupPricingAttr("Combo - DH\SL Component Multiplier 2017", "0", sReverse, "", lPBID)
            ElseIf bIsTripleSlider Then
                d_PriceComboBase = d_PriceComboBase * LookupPricingAttr("Combo - SLT Component Multiplier 2017", "0", sReverse, "", lPBID)
            End If
        End If

        ' The reverse-operation adder is added after any multiplier, so it is never scaled.
        If sReverseOperation = "Yes" Then
            d_PriceComboAccessoryAdder = LookupPricingAttr(s_PricingLookup, "4", "-", "-", lPBID)
            d_PriceComboBase = d_PriceComboBase + d_PriceComboAccessoryAdder
        End If

        d_ComboChargeTotalvalue = d_PriceComboBase
        ComboPrice = d_ComboChargeTotalvalue

    End Function


    ''' <summary>
    ''' Returns the storm-combination screen mesh cost. The mesh area comes from a casement
    ''' sub-unit's size plus fixed allowances, and it is multiplied by the rate for the chosen mesh
    ''' type.
    ''' </summary>
    Private Function ComboScreenMeshPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single


        Dim bIsDHProduct As Boolean
        Dim lPBID As Integer
        Dim w_ComboWidth As Single
        Dim w_ComboHeight As Single
        Dim bIsScreenOnWoodWindow As Boolean
        Dim bIsScreenOnVinylWindow As Boolean
        Dim d_ScreenMeshCost As Single
        Dim d_ScreenMeshArea As Single
        Dim d_ComboSusTopHeight As Single = 0
        Dim d_ComboSusTopWidth As Single = 0
        Dim d_ComboSusBotHeight As Single = 0
        Dim d_ComboSusBotWidth As Single = 0
        Dim d_ComboSusSliderTotalWidth As Single = 0
        Dim d_ComboSusSliderTotalHeight As Single = 0
        Dim s_ComboSize As String
        Dim s_ComboOrientationPage2 As String
        Dim bIsSHProduct As Boolean
        Dim bIsDHBay As Boolean
        Dim bIsSHBay As Boolean
        Dim bIsSliderProduct As Boolean
        Dim bIsTripleSlider As Boolean
        Dim bIsRemodSize As Boolean
        Dim cComboCostScreenMesh As Single = 0

        Dim d_TotalComboScreenMeshCost As Single
        Dim oSubUnitList As WindowList
        Dim s_Screen As String
        Dim oNoValue As Object = "-"

        Dim noBiasWin As Window = oWindow
        Dim oCasement As Window

        bIsDHProduct = CC_IsDoubleHung(oWindow)
        bIsSHProduct = CC_IsSingleHung(oWindow)
        bIsSliderProduct = CC_IsDoubleSlider(oWindow)
        bIsTripleSlider = CC_IsTripleSlider(oWindow)
        bIsRemodSize = CC_IsRemodSize(oWindow)

        bIsDHBay = CC_IsDoubleHungBay(oWindow)
        bIsSHBay = CC_IsSingleHungBay(oWindow)

        s_Screen = GetQuestionCurrentBackEndValue(noBiasWin, "Hardware-Accessories", "Storm Window Mesh Type")

        ' Without a mesh type answer there is no mesh to price and the result stays 0.
        If s_Screen = "" Then Exit Function

        lPBID = GetPriceBookID(oWindow.LibraryObject)

        w_ComboWidth = oWindow.Width
        w_ComboHeight = oWindow.Height

        d_ScreenMeshArea = 0
        d_ComboSusBotHeight = 0
        d_ComboSusBotWidth = 0
        d_ComboSusTopHeight = 0
        d_ComboSusTopWidth = 0
        d_ComboSusSliderTotalWidth = 0
        d_ComboSusSliderTotalHeight = 0

        d_TotalComboScreenMeshCost = 0


        '*****SET BASE CASE COMBO COST CALCULATION TO TRUE
        s_ComboSize = "Standard"
        s_ComboOrientationPage2 = " "

        ' The mesh sizes come from the casement sub-units in list order. Item 0 and item 1 are
        ' read only when the list holds that many, and the sizes stay 0 otherwise.
        oSubUnitList = oWindow.SubUnits.GetByType(SubUnitTypes.Casement)

        ' Hung units and triple sliders read both items. Hung units later use item 1 and triple
        ' sliders item 0, while double sliders read only item 1.
        If bIsDHProduct Or bIsSHProduct Or bIsTripleSlider Or bIsDHBay Or bIsSHBay Then
            If oSubUnitList.Count > 0 Then
                d_ComboSusBotWidth = oSubUnitList.Item(0).Width
                d_ComboSusBotHeight = oSubUnitList.Item(0).Height
            End If
            If oSubUnitList.Count > 1 Then
                d_ComboSusTopWidth = oSubUnitList.Item(1).Width
                d_ComboSusTopHeight = oSubUnitList.Item(1).Height
            End If
        ElseIf bIsSliderProduct Then
            If oSubUnitList.Count > 1 Then
                d_ComboSusSliderTotalWidth = oSubUnitList.Item(1).Width
                d_ComboSusSliderTotalHeight = oSubUnitList.Item(1).Height

            End If
        End If

        ' For hung units the area comes from item 1 with 0.5625 in added to the width and 0.25 in
        ' to the height, converted to square feet. For example, 30 by 20 gives 30.5625 × 20.25 /
        ' 144, about 4.30 sq ft.
        If bIsDHProduct Or bIsSHProduct Or bIsDHBay Or bIsSHBay Then
            d_ScreenMeshArea = ((d_ComboSusTopWidth + 0.5625) * (d_ComboSusTopHeight + 0.25)) / 144
        End If
        ' Later assignments overwrite earlier ones, so if more than one flag is set the
        ' triple-slider area below wins. For example, a slider section of 35 by 40 gives 35 ×
        ' 41.125 / 144, about 10.00 sq ft.
        If bIsSliderProduct Then
            d_ScreenMeshArea = d_ComboSusSliderTotalWidth * (d_ComboSusSliderTotalHeight + 1.125) / 144
        End If

        ' Triple sliders use the first casement sub-unit with the same 1.125 in height allowance
        ' as double sliders.
        If bIsTripleSlider Then
            d_ScreenMeshArea = d_ComboSusBotWidth * (d_ComboSusBotHeight + 1.125) / 144
        End If


        '*****LOOKUPS BESPOKE PRICE FROM DB
        d_ScreenMeshCost = LookupPricingAttr("Screen - Mesh Type 2017", "0", s_Screen, "", lPBID)

        ' The area is reused to hold the cost, which is area times the rate for the mesh type.
        d_ScreenMeshArea = d_ScreenMeshArea * d_ScreenMeshCost


        d_TotalComboScreenMeshCost = d_ScreenMeshArea
        ' Only the final cost is rounded; the area is not rounded on its own.
        d_TotalComboScreenMeshCost = Round(d_TotalComboScreenMeshCost, 0.05, 2)

        cComboCostScreenMesh = d_TotalComboScreenMeshCost


        ComboScreenMeshPrice = cComboCostScreenMesh

    End Function

    ''' <summary>
    ''' Returns the mantel charge for doors. A size class comes from the opening width, swing
    ''' direction and panel count, its price is looked up, and the price is doubled when mantels go
    ''' on both faces.
    ''' </summary>
    Private Function MantelPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        Dim oprice As Single = 0
        Dim sMantel As String
        Dim sMantelSize As String
        Dim sModel As String
        Dim sOperation As String

        Dim lPBID As Integer
        Dim d_MantelPrice As Single
        Dim oNoBiasWindow As Window = oWindow
        Dim fWidth As Single
        Dim bIsExteriorDoor As Boolean

        While Not oNoBiasWindow.ParentWindow Is Nothing
            oNoBiasWindow = oNoBiasWindow.ParentWindow
        End While

        lPBID = GetPriceBookID(oWindow.LibraryObject)

        Dim sCON_AttrInd As String = "Yes"
        sMantelSize = ""
        sMantel = ""
        sModel = ""

        '*****MANTEL ATTRIBUTES
        sMantel = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Mantel")
        sModel = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model")
        sOperation = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation")
        bIsExteriorDoor = CC_IsExteriorDoor(oWindow)

        ' Only the three mantel placements listed here are priced; any other answer returns 0.
        If sMantel <> "Mantel on Interior and Exterior" And sMantel <> "Mantel on Exterior" And sMantel <> "Mantel on Interior" Then Exit Function


        '*****MANTEL WIDTH SIZE 1 OR 2 PANEL
        fWidth = 1.0#
        ' The panel count defaults to 1 and is replaced by the windowset's Number of Panels Wide
        ' answer when it exists. Counts other than 1 or 2 match no size rule below.
        If Not oWindow.ParentWindowset Is Nothing Then
            If Not oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
                fWidth = oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
            End If
        End If

        ' Outswing and inswing have their own width limits. If the operation is neither, or no
        ' rule matches, the size key stays empty and that empty key goes to the lookup.
        If sOperation = "Outswing" Then


            '******OUTSWING MANTEL SIZE
            If oWindow.Width <= 20.25 And fWidth = 1.0# Then
                sMantelSize = "SDLT"
            ElseIf oWindow.Width > 20.25 And oWindow.Width <= 38.125 And fWidth = 1.0# Then
                sMantelSize = "3-0"
            ElseIf oWindow.Width > 38.125 And fWidth = 1.0# Then
                sMantelSize = "3-6"
            ElseIf oWindow.Width <= 38.875 And fWidth = 2.0# Then
                sMantelSize = "SDLT"
            ElseIf oWindow.Width > 38.875 And oWindow.Width <= 74.875 And fWidth = 2.0# Then
                sMantelSize = "3-0"
            ElseIf oWindow.Width > 74.875 And fWidth = 2.0# Then
                sMantelSize = "3-6"
            End If

        ElseIf sOperation = "Inswing" Then
            '****INSWING MANTEL SIZE
            If oWindow.Width <= 19.75 And fWidth = 1.0# Then
                sMantelSize = "SDLT"
            ElseIf oWindow.Width > 19.75 And oWindow.Width <= 37.625 And fWidth = 1.0# Then
                sMantelSize = "3-0"
            ElseIf oWindow.Width > 37.625 And fWidth = 1.0# Then
                sMantelSize = "3-6"
            ElseIf oWindow.Width <= 38.1875 And fWidth = 2.0# Then
                sMantelSize = "SDLT"
            ElseIf oWindow.Width > 38.1875 And oWindow.Width <= 74.1875 And fWidth = 2.0# Then
                sMantelSize = "3-0"
            ElseIf oWindow.Width > 74.1875 And fWidth = 2.0# Then
                sMantelSize = "3-6"
            End If
        End If

        '*****MANTEL LOOKUP PRICE
        d_MantelPrice = LookupPricingAttr(sMantelSize, "410", "-", "-", lPBID)

        ' A mantel on both faces is charged as two mantels of the same size.
        If sMantel = "Mantel on Interior and Exterior" Then d_MantelPrice = d_MantelPrice * 2

        MantelPrice = d_MantelPrice
    End Function

    ''' <summary>
    ''' Returns the unit package charge, looked up by the package answer itself. French casements
    ''' are charged twice.
    ''' </summary>
    Private Function UnitPackagePrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        Dim lPBID As Integer
        Dim oNoBiasWindow As Window = oWindow
        Dim sSearchString As String
        Dim dMultiplier As Single
        Dim dUnitPackageCurrentQty As Single = 0
        Dim bIsCasement As Boolean
        Dim bisBow As Boolean
        Dim bIsFrenchCasement As Boolean
        Dim bIsCasementBow As Boolean
        Dim bIsAwning As Boolean
        Dim bIsBay As Boolean
        Dim sCON_AttrInd As String = "Yes"

        While Not oNoBiasWindow.ParentWindow Is Nothing
            oNoBiasWindow = oNoBiasWindow.ParentWindow
        End While

        lPBID = GetPriceBookID(oWindow.LibraryObject)

        bIsCasement = CC_IsCasement(oWindow)
        bIsAwning = CC_IsAwning(oWindow)
        bIsFrenchCasement = CC_IsFrenchCasement(oWindow)
        bIsCasementBow = CC_IsCasementBow(oWindow)
        bIsBay = CC_IsBay(oWindow)

        '*****UNIT PACKAGE ADD ONS PRICING
        sSearchString = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Package")

        '*****COST OF UNIT PACKAGE COMPONENTS
        If sSearchString = "No" Or sSearchString = Nothing Then Exit Function

        ' French casements pay twice the package price; all other units, including the casement,
        ' awning, bow and bay flags read above, pay it once.
        If bIsFrenchCasement Then
            dMultiplier = 2
        Else
            dMultiplier = 1
        End If

        '*****UNIT PACKAGE CHARGES
        If sSearchString <> "No" Then
            ' The result is assigned only here, so early exits return the default 0.
            UnitPackagePrice = LookupPricingAttr(sSearchString, "422", "-", "-", lPBID) * dMultiplier
        End If

    End Function

    ''' <summary>
    ''' Returns the wide blind stop charge as a rate per foot applied to the box size in feet across
    ''' three sides. The result is 0 unless the option is chosen.
    ''' </summary>
    Private Function WideBlindStopPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        Dim lPBID As Integer
        Dim oNoBiasWindow As Window = oWindow
        Dim oProductAssemblyWindow As Window
        Dim sModel As String
        Dim sWideBlindStop As String
        Dim sCON_AttrInd As String = "Yes"


        While Not oNoBiasWindow.ParentWindow Is Nothing
            oNoBiasWindow = oNoBiasWindow.ParentWindow
        End While

        lPBID = GetPriceBookID(oWindow.LibraryObject)

        ' The option is read from the window's parent wrapping cast to VSAWrapping, not from the
        ' window itself.
        sModel = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model")

        '*****WIDE BLIND STOP FOR PRODUCTS UNITS
        sWideBlindStop = GetQuestionCurrentBackEndValue(CType(oWindow.ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Wide Blind Stop")

        ' Only an exact "Yes" is priced; any other answer, including a blank one, returns 0.
        If sWideBlindStop <> "Yes" Then Exit Function

        Dim fBoxSizePerFt3Sides As Single = Nothing
        ' The length comes from the shared CalculateBoxSizePerFt3Sides custom value for the window
        ' passed in.
        fBoxSizePerFt3Sides = CSSharedFunctions.CustomValue("CalculateBoxSizePerFt3Sides", oCommon, oWindow)
        Dim d_WideBlindStopCost As Single = Nothing

        If sWideBlindStop = "Yes" Then
            ' The length in feet is multiplied by the rate before rounding. For example, 15 ft at
            ' 2.00 gives 30.00.
            d_WideBlindStopCost = fBoxSizePerFt3Sides * LookupPricingAttr(sCON_AttrInd, "435", "-", "-", lPBID)
            d_WideBlindStopCost = Round(d_WideBlindStopCost, 0.05, 2)
        End If

        WideBlindStopPrice = d_WideBlindStopCost

    End Function

End Class
