' Computes formula-based base prices for casement units and for bow and bay units. Both functions
' climb from the passed glass subunit to the top window and read the price book ID from that
' window's library object. They collect unit flags and question answers from the CC_ and
' GetQuestionCurrentBackEndValue helpers, then fetch coefficient rows through the top window's
' LookupPricingAttr. Each price is a cubic in a size total, c1·s³ + c2·s² + c3·s + adjustment,
' rounded upward. The casement function may add French custom-size terms before rounding and a
' screen price and venting adder after it, while the bow and bay function builds its size total
' and row name from frame dimensions, angle and nominal size.
Imports TormeVex

Partial Public Class TaldaNix_2021
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Returns the casement base price for the glass subunit oGlassSU; oCommon reaches only the
    ''' CustomValue calls for the multiwide counts and the screen price. The row name chosen in
    ''' sSeries, under the unit's series name, decides which coefficients feed the cubic.
    ''' </summary>
    Private Function CasementBasePriceByFormula(ByVal oCommon As VSACommon, ByVal oGlassSU As Window) As Single
        '=====================================================================
        'This function will need to set the BOPS for all Casement units
        'based on the Width and Height including: 
        'Casement
        'Casement Bay
        'Casement Bow
        'Casement Awning
        'Casement Transom
        'Casement Window and Door
        'Casement Transom Window and Door
        '=====================================================================

        'Set Base Price to 0
        Dim sngBasePrice As Single = 0

        ' Size totals for the cubic: sngCarry3 is Width + Height, and sngCarry5 is half the width
        ' plus the height, set only for French casements priced as casements and otherwise left at
        ' 0.
        Dim sngCarry3 As Single = 0
        Dim sngCarry5 As Single = 0

        Dim objNextLargestWidth As Object
        Dim objNextLargestHeight As Object

        Dim objStatCount As Object
        Dim objVentCount As Object
        Dim blnfIsMultiWide As Boolean

        Dim sngfUIChg1 As Single = 0
        Dim sngfUIChg2 As Single = 0
        Dim sngfUIChg3 As Single = 0
        Dim sngfAdjust As Single = 0

        Dim sngfUIChg1_1WideOnly As Single = 0
        Dim sngfUIChg2_1WideOnly As Single = 0
        Dim sngfUIChg3_1WideOnly As Single = 0
        Dim sngfAdjust_1WideOnly As Single = 0

        ' Coefficients for the French casement position formula; positions 1 to 3 multiply the
        ' cube, the square and the size total, and positions 4 to 6 are added as flat amounts.
        Dim sngfPosition1 As Single = 0
        Dim sngfPosition2 As Single = 0
        Dim sngfPosition3 As Single = 0
        Dim sngfPosition4 As Single = 0
        Dim sngfPosition5 As Single = 0
        Dim sngfPosition6 As Single = 0

        Dim sngScreenPrice As Single = 0
        Dim sngScreenMultiplyer As Single = 0
        Dim sngVentingAdderPrice As Single = 0
        Dim sngHorizontalSashWidth As Single = 0

        ' Held as Double because cubes of size totals grow large; Width 24 and Height 48 give a
        ' total of 72 and a cube of 373248.
        Dim sngG1 As Double = 0
        Dim sngG2 As Double = 0
        Dim sngG5 As Double = 0
        Dim sngG6 As Double = 0
        Dim sngOversize As Single = 0
        '===========================================================================
        'Determine the PriceBook ID
        '===========================================================================

        'First, find the parent window 
        Dim oWindow As Window = oGlassSU   'start with the original object passed
        ' oGlassUnit keeps the original glass subunit for the flag and size reads, while oWindow
        ' climbs to the top window, which supplies the price book and makes every pricing lookup
        ' below.
        Dim oGlassUnit As Window = oWindow
        Do While oWindow.ParentWindow IsNot Nothing
            oWindow = oWindow.ParentWindow
        Loop

        'look up the price book ID
        Dim myPriceBookID As Integer = GetPriceBookID(oWindow.LibraryObject)


        '============================================================
        Dim UnitSu As New Window
        ' Ends holding the last top-level subunit whose name contains "Glass"; if none matches, it
        ' keeps the new Window created above.
        For Each oSU As Window In oWindow.SubUnits
            If oSU.SubUnitName.Contains("Glass") Then
                UnitSu = oSU
            End If
        Next
        '============================================================

        'Set local Variables for Series Name and ID
        Dim sSeriesName As String = oGlassUnit.SeriesName
        Dim sSeriesID As String = oGlassUnit.SeriesID

        'Set local Boolean for sUnit Type
        Dim bIsAwning As Boolean = CC_IsAwning(oGlassUnit)
        ' Unit type flags are all taken from the glass subunit, not from the top window.
        Dim bIsFrenchCsmt As Boolean = CC_IsFrenchCasement(oGlassUnit)
        Dim bIsFrenchCSpricedAsCS As Boolean = CC_IsFrenchCSpricedAsCS(oGlassUnit)
        Dim bIsInswgCSpricedAsCS As Boolean = CC_IsInswgCSpricedAsCS(oGlassUnit)
        Dim bIsSwingingDoorTransom As Boolean = CC_IsSwingingDoorTransom(oGlassUnit)
        Dim bIsCustomSizeUnit As Boolean = CC_IsCustomSizeUnit(oGlassUnit)
        Dim bIsCasementAwningPicture As Boolean = CC_IsCasementAwningPicture(oGlassUnit)
        Dim bIsCasementAwningTransom As Boolean = CC_IsCasementAwningTransom(oGlassUnit)
        Dim bIsCasement As Boolean = CC_IsCasement(oGlassUnit)
        Dim bIsCasementBay As Boolean = CC_IsCasementBay(oGlassUnit)
        Dim bIsCasementBow As Boolean = CC_IsCasementBow(oGlassUnit)
        Dim bIsAllStat As Boolean = CC_IsAllStat(oGlassUnit)

        ' Set by the CC_ helper for this glass unit; it gates whether the screen price and venting
        ' adder are looked up further down.
        Dim bIsMultiwideCsmt As Boolean = CC_MultiWideCasementPricingByFormula(oGlassUnit)

        Dim bIsOversizedCsPricedAsPicture As Boolean = CC_IsOversizedCsPricedAsPicture(oGlassUnit)
        Dim bIsCsmtProfileDoorTransom As Boolean = CC_CsmtProfileDoorTransom(oGlassUnit)
        Dim bIsLooseSash As Boolean = CC_IsLooseSash(oGlassUnit)
        'Set local following for Awning, Transom and Casement Picture Windows and Doors
        Dim sCSAWBayModel As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")
        Dim sFrameTypeClearAnod As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Type", True, "")
        Dim sScreen As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen", True, "")

        ' Set to "YES" here and not read again in this function.
        Dim sScreenQuestion As String = "YES"

        'Set Local strings for following variables
        Dim sSeries As String = ""
        Dim sFormulaSize As String = ""
        Dim sLineItemSUName As String = ""
        Dim sNominalSize As String = ""
        '=====================================================================
        objStatCount = CSSharedFunctions.CustomValue("ReturnNumberStatCSMultiWide", oCommon, oWindow)
        objVentCount = CSSharedFunctions.CustomValue("ReturnNumberVentingCSMultiWide", oCommon, oWindow)

        blnfIsMultiWide = False

        '=====================================================================
        ' Loop to the parent window to get the Wide count for the Multiwide.
        ' Will be used with Casement, the full window, and Picture.
        '=====================================================================
        Dim sngNumberWide As Single
        Do While Not oWindow.ParentWindow Is Nothing
            oWindow = oWindow.ParentWindow
        Loop

        ' Get the number of wide questions
        If Not oGlassUnit.ParentWindowset Is Nothing Then
            ' sngNumberWide stays 0 when there is no parent windowset or no "Number Wide" layout
            ' question.
            If Not (oGlassUnit.ParentWindowset.LayoutQuestions("Number Wide") Is Nothing) Then
                sngNumberWide = oGlassUnit.ParentWindowset.LayoutQuestions("Number Wide").CurrentFloatValue
            End If
        End If
        '=====================================================================
        'Are we SUPER-SIZING?

        objNextLargestWidth = CSSharedFunctions.CustomValue("GetNextLargestBSWidth", Nothing, oWindow)
        ' Both next-largest sizes are requested with Nothing in place of oCommon.
        objNextLargestHeight = CSSharedFunctions.CustomValue("GetNextLargestBSHeight", Nothing, oWindow)
        '=====================================================================

        sngCarry3 = oGlassUnit.Width + oGlassUnit.Height

        'French Casement 20 segment option. It will price as a full unit with the glass entered (via Unit Options edit) as the height.
        'If we are French AND not announced as a CS Frn .. use the announced glass height 
        If bIsFrenchCsmt = True And bIsFrenchCSpricedAsCS = False Then
            sngCarry3 = oGlassUnit.Width + oGlassUnit.Height
        ElseIf bIsFrenchCsmt = True Then
            sngCarry3 = oGlassUnit.Width + oGlassUnit.Height
            ' Halving the width gives the size of one of the two sashes; Width 48 and Height 60
            ' give sngCarry5 = 24 + 60 = 84.
            sngCarry5 = oGlassUnit.Width / 2 + oGlassUnit.Height
        End If

        ' The unit's series name is the first lookup key for every row read in this function, and
        ' sSeries supplies the row name.
        sFormulaSize = sSeriesName
        '=====================================================================
        'Determine French Casement Formula SIZE
        If bIsFrenchCsmt = False Then
            sSeries = "1Wide"
        ElseIf bIsFrenchCsmt = True Then
            ' Height bands choose the French row: up to 36 gives A, above 36 up to 42 gives B,
            ' above 42 up to 48 gives C, above 48 up to 54 gives D, and anything taller gives E,
            ' so Height 45 reads "FrenchCsmtC".
            If bIsFrenchCSpricedAsCS = False Then
                'New Formula size = LittleA if the Height <= 36 & frAs=>35
                If oGlassUnit.Height <= 36 Then
                    sSeries = "FrenchCsmtA"
                    'New Formula size = LittleB if the Height > 36 and <= 42  
                ElseIf oGlassUnit.Height <= 42 Then
                    sSeries = "FrenchCsmtB"
                    'New Formula size = LittleC if the Height > 42 and <= 48 
                ElseIf oGlassUnit.Height <= 48 Then
                    sSeries = "FrenchCsmtC"
                    'New Formula size = LittleD if the Height > 48 and <= 54 
                ElseIf oGlassUnit.Height <= 54 Then
                    sSeries = "FrenchCsmtD"
                Else
                    sSeries = "FrenchCsmtE"
                End If
            Else
                'Formula size = 1Wide
                sSeries = "1Wide"
            End If
        End If

        'Default the LineItemSU Name
        sLineItemSUName = "-"
        '=====================================================================
        If bIsFrenchCsmt = False Then

            'USE UIF's
            'Get the UIcharge1 value 
            sLineItemSUName = "UIcharge1"
            ' Every lookup here passes the series name, the fixed key "623", the row name and the
            ' item name, followed by the price book ID of the top window.
            sngfUIChg1 = oWindow.LookupPricingAttr(sFormulaSize, "623", sSeries, sLineItemSUName, myPriceBookID)


            'Get the UIcharge2 value 
            sLineItemSUName = "UIcharge2"
            sngfUIChg2 = oWindow.LookupPricingAttr(sFormulaSize, "623", sSeries, sLineItemSUName, myPriceBookID)

            'Get the UIcharge3 value 
            sLineItemSUName = "UIcharge3"
            ' Heights above 84 up to 96 read the third coefficient from the "UIcharge3standard8ft"
            ' item instead; Height 90 takes it, while Heights 84 and 97 do not.
            If oGlassUnit.Height > 84 And oGlassUnit.Height <= 96 Then
                sLineItemSUName = "UIcharge3standard8ft"
            End If
            sngfUIChg3 = oWindow.LookupPricingAttr(sFormulaSize, "623", sSeries, sLineItemSUName, myPriceBookID)

            'Get the adjustment value 
            sLineItemSUName = "Adjustment"
            sngfAdjust = oWindow.LookupPricingAttr(sFormulaSize, "623", sSeries, sLineItemSUName, myPriceBookID)
        Else
            'Get the Position1 value 
            sLineItemSUName = "Position1"
            ' French casements read six position values from the row chosen above instead of the
            ' UIcharge and Adjustment items; a French casement priced as a casement reads them
            ' from the "1Wide" row.
            sngfPosition1 = oWindow.LookupPricingAttr(sFormulaSize, "623", sSeries, sLineItemSUName, myPriceBookID)

            'Get the Position2 value 
            sLineItemSUName = "Position2"
            sngfPosition2 = oWindow.LookupPricingAttr(sFormulaSize, "623", sSeries, sLineItemSUName, myPriceBookID)


            'Get the Position3 value 
            sLineItemSUName = "Position3"
            sngfPosition3 = oWindow.LookupPricingAttr(sFormulaSize, "623", sSeries, sLineItemSUName, myPriceBookID)

            sLineItemSUName = "Position4"
            sngfPosition4 = oWindow.LookupPricingAttr(sFormulaSize, "623", sSeries, sLineItemSUName, myPriceBookID)

            'Get the Position5 value 
            sLineItemSUName = "Position5"
            sngfPosition5 = oWindow.LookupPricingAttr(sFormulaSize, "623", sSeries, sLineItemSUName, myPriceBookID)

            'Get the Position6 value 
            sLineItemSUName = "Position6"
            sngfPosition6 = oWindow.LookupPricingAttr(sFormulaSize, "623", sSeries, sLineItemSUName, myPriceBookID)

        End If

        'set base price sqrd variables
        sngG1 = (sngCarry3) ^ 3
        ' G1 and G2 are computed for every unit; G5 and G6 below stay 0 unless sngCarry5 was set.
        sngG2 = sngCarry3 ^ 2

        'for french casement price with glass entered height 
        sngG5 = (sngCarry5) ^ 3
        sngG6 = sngCarry5 ^ 2

        'set french casement  walue using dia a formula 
        If bIsFrenchCsmt = True And bIsFrenchCSpricedAsCS = True Then
            ' The "2Wide" row is evaluated on the half-width total sngCarry5, and the result is
            ' subtracted twice in the French-as-casement price below.
            sSeries = "2Wide"

            'Get the UIcharge1 value 
            sLineItemSUName = "UIcharge1"
            sngfUIChg1_1WideOnly = oWindow.LookupPricingAttr(sFormulaSize, "623", sSeries, sLineItemSUName, myPriceBookID)

            'Get the UIcharge2 value 
            sLineItemSUName = "UIcharge2"
            sngfUIChg2_1WideOnly = oWindow.LookupPricingAttr(sFormulaSize, "623", sSeries, sLineItemSUName, myPriceBookID)

            'Get the UIcharge3 value 
            sLineItemSUName = "UIcharge3"
            sngfUIChg3_1WideOnly = oWindow.LookupPricingAttr(sFormulaSize, "623", sSeries, sLineItemSUName, myPriceBookID)

            'Get the adjustment value 
            sLineItemSUName = "Adjustment"
            sngfAdjust_1WideOnly = oWindow.LookupPricingAttr(sFormulaSize, "623", sSeries, sLineItemSUName, myPriceBookID)


            ' Same cubic shape as the main formula, c1·s³ + c2·s² + c3·s + adjustment, with s =
            ' sngCarry5 and the "2Wide" coefficients.
            sngHorizontalSashWidth = (((sngfUIChg1_1WideOnly * sngG5) + (sngfUIChg2_1WideOnly * sngG6) + (sngfUIChg3_1WideOnly * sngCarry5) + sngfAdjust_1WideOnly))

        End If


        'single sash formula 
        If bIsFrenchCsmt = False Then
            ' Non-French price is c1·(W+H)³ + c2·(W+H)² + c3·(W+H) + adjustment; for example,
            ' Width 30 and Height 60 give a total of 90, so the terms use 729000 and 8100.
            sngBasePrice = ((sngfUIChg1 * sngG1) + (sngfUIChg2 * sngG2) + (sngfUIChg3 * sngCarry3) + sngfAdjust)
            'French casement price 
        Else
            If bIsFrenchCSpricedAsCS = True Then
                ' Evaluates the cubic on sngCarry5 with the values held in the sngfUIChg
                ' variables, doubles it for two sashes, then subtracts twice the "2Wide" result.
                sngBasePrice = ((sngfUIChg1 * sngG5) + (sngfUIChg2 * sngG6) + (sngfUIChg3 * sngCarry5) + sngfAdjust)
                'Price base per wide, then multiply for the PBPrice 
                sngBasePrice = sngBasePrice * 2
                'Subtract the MultiWide PBPrice value 
                sngBasePrice = sngBasePrice - (sngHorizontalSashWidth * 2)
            Else
                ' Only "Ultra Series", "Classic Series" and "Heritage Series" get the position
                ' formula; a French casement not priced as a casement in any other series keeps a
                ' base price of 0 at this point.
                If bIsFrenchCsmt = True And sSeriesName = "Ultra Series" Then
                    sngBasePrice = ((sngfPosition1 * sngG1) + (sngfPosition2 * sngG2) + (sngfPosition3 * sngCarry3) + sngfPosition4 + sngfPosition5 + sngfPosition6)
                ElseIf bIsFrenchCsmt = True And (sSeriesName = "Classic Series" Or sSeriesName = "Heritage Series") Then
                    sngBasePrice = ((sngfPosition1 * sngG1) + (sngfPosition2 * sngG2) + (sngfPosition3 * sngCarry3) + sngfPosition4 + sngfPosition5 + sngfPosition6)
                End If
            End If
        End If

        '======================================================
        'French Casement CS oversize pricing
        If bIsFrenchCsmt = True And bIsCustomSizeUnit = True Then
            ' Custom-size French casements add a second set of position terms from the
            ' "FrenchCsmtNS" row on top of the price already computed, so this block has to follow
            ' the French formulas above.
            sSeries = "FrenchCsmtNS"

            'Get the Position1 value 
            sLineItemSUName = "Position1"
            sngfPosition1 = oWindow.LookupPricingAttr(sFormulaSize, "623", sSeries, sLineItemSUName, myPriceBookID)


            'Get the Position2 value 
            sLineItemSUName = "Position2"
            sngfPosition2 = oWindow.LookupPricingAttr(sFormulaSize, "623", sSeries, sLineItemSUName, myPriceBookID)


            'Get the Position3 value 
            sLineItemSUName = "Position3"
            sngfPosition3 = oWindow.LookupPricingAttr(sFormulaSize, "623", sSeries, sLineItemSUName, myPriceBookID)

            sLineItemSUName = "Position4"
            sngfPosition4 = oWindow.LookupPricingAttr(sFormulaSize, "623", sSeries, sLineItemSUName, myPriceBookID)

            'Get the Position5 value 
            sLineItemSUName = "Position5"
            sngfPosition5 = oWindow.LookupPricingAttr(sFormulaSize, "623", sSeries, sLineItemSUName, myPriceBookID)

            ' Position 6 repeats position 5 only when the unit is custom in both width and height,
            ' so a unit custom in one dimension gets position 5 once and a unit custom in both
            ' gets it twice.
            If CC_IsCustomWidthUnit(oGlassUnit) = True AndAlso CC_IsCustomHeightUnit(oGlassUnit) = True Then
                sngfPosition6 = sngfPosition5
            Else
                sngfPosition6 = 0

            End If

            'Get the Oversize value 
            sLineItemSUName = "Oversize"
            ' Read from the same "FrenchCsmtNS" row and added as a flat amount in the sum below.
            sngOversize = oWindow.LookupPricingAttr(sFormulaSize, "623", sSeries, sLineItemSUName, myPriceBookID)

            sngBasePrice = sngBasePrice + (sngfPosition1 * sngG1) + (sngfPosition2 * sngG2) + (sngfPosition3 * sngCarry3) + sngfPosition4 + sngfPosition5 + sngfPosition6 + sngOversize

        End If
        '======================================================
        sngBasePrice = SharedLibrary.MathHelpers.Round(sngBasePrice, 1, GeneralMath.RoundDirection.Up)

        ' The rounding just above uses precision argument 1 with RoundDirection.Up, so the screen
        ' and venting amounts added here are not rounded. They are considered only when the unit
        ' is neither a casement awning picture nor a casement awning transom, and is either not
        ' French or French priced as a casement.
        If bIsCasementAwningPicture = False And bIsCasementAwningTransom = False And (bIsFrenchCsmt = False Or (bIsFrenchCsmt = True And bIsFrenchCSpricedAsCS = True)) Then
            ' Lookups run for non-multiwide units and for French, bay, bow and awning units,
            ' except an oversized unit priced as a picture with hinging "S". When they are
            ' skipped, both amounts stay 0, so the additions below add nothing.
            If (bIsMultiwideCsmt = False Or bIsFrenchCsmt = True Or bIsCasementBay = True Or bIsCasementBow = True Or bIsAwning = True) And Not (bIsOversizedCsPricedAsPicture = True And sCSAWBayModel = "S") Then
                sngScreenPrice = CustomValue("ReturnScreenPriceByFormula", oCommon, oGlassUnit)
                ' Every branch sets the multiplier to 1 except one case: a multiwide casement that
                ' is neither bay nor bow, with a Number Wide other than 1, keeps the initial 0.
                ' That zeroes both the screen price and the venting adder.
                If bIsCasement = True Or bIsCasementBay = True Or bIsCasementBow = True Then
                    If (bIsMultiwideCsmt = False Or bIsCasementBow = True Or bIsCasementBay = True) Then
                        sngScreenMultiplyer = 1
                    End If
                    If sngNumberWide = 1 Then
                        sngScreenMultiplyer = 1
                    End If
                ElseIf bIsAwning = True Then
                    sngScreenMultiplyer = 1
                ElseIf bIsFrenchCSpricedAsCS = True Then
                    sngScreenMultiplyer = 1
                Else
                    sngScreenMultiplyer = 1
                End If
                'We want to multiply the venting add on not the screen price OTLP142116
                Dim sngVentingMultiplyer As Single
                ' The venting multiplier copies the screen multiplier, except for French
                ' casements, where it is 2 so that both sashes are charged while the screen keeps
                ' its own multiplier.
                sngVentingMultiplyer = sngScreenMultiplyer
                If bIsFrenchCsmt = True Then
                    sngVentingMultiplyer = 2
                End If

                sngScreenPrice = sngScreenPrice * sngScreenMultiplyer

                'lookup venting price
                sSeries = "Venting"
                sLineItemSUName = "-"
                ' The venting adder comes from the "Venting" row with item "-" under the series
                ' name; for a French casement an adder of 15 becomes 30.
                sngVentingAdderPrice = oWindow.LookupPricingAttr(sFormulaSize, "623", sSeries, sLineItemSUName, myPriceBookID)
                'double the venting price adder OTLP142116
                sngVentingAdderPrice = sngVentingAdderPrice * sngVentingMultiplyer
            End If
            ' Units that are neither oversized-priced-as-picture nor a casement profile door
            ' transom take both amounts. An oversized unit priced as a picture takes them only
            ' when it is not a loose sash and its hinging is "V", and every other combination
            ' takes none.
            If bIsOversizedCsPricedAsPicture = False And bIsCsmtProfileDoorTransom = False Then
                sngBasePrice = sngBasePrice + sngScreenPrice + sngVentingAdderPrice
            ElseIf ((bIsOversizedCsPricedAsPicture = True) And ((bIsLooseSash = False) And ((sCSAWBayModel = "V")))) Then
                sngBasePrice = sngBasePrice + sngScreenPrice + sngVentingAdderPrice
            Else
                ' do not price Screen and Vent.
            End If
        End If
        '=====================================================================

        Return sngBasePrice

    End Function

    ''' <summary>
    ''' Returns the base price for bow, casement bay, double hung bay and single hung bay units, and
    ''' returns 0 for any other unit because the formula block is skipped. It builds a width total
    ''' from the windowset's frame dimensions and a row name from angle, bay model and series. It
    ''' then reads four coefficients under key "628" and evaluates the cubic, or a product for six
    ''' Classic Series bay rows.
    ''' </summary>
    Private Function StandardBowBayBasePriceByFormula(ByVal oCommon As VSACommon, ByVal oGlassSU As Window) As Single
        '=====================================================================
        'This function will need to set the BOPS for the following Bay Units
        'Double Hung Bay
        'Single Hung Bay
        '=====================================================================
        Dim oWindowList As WindowList
        '=================================================================================================================================
        Dim sngWidthTotal As Single = 0
        Dim sngUIchg1 As Single = 0
        Dim sngUIchg2 As Single = 0
        Dim sngUIchg3 As Single = 0
        Dim sngAdjust As Single = 0
        Dim sngBasePrice As Single = 0
        Dim objNextLargestWidth As Object
        Dim objNextLargestHeight As Object
        Dim sngCenterWidthValue As Single = 0
        Dim sngFrameHeight As Single
        Dim sCallWidth As Object
        Dim sCallHeight As Object


        Dim sFormulaSize As String = ""
        Dim sLineItemSUName As String = ""
        Dim sSereis As String
        Dim sNominalSize As String = ""
        Dim sFrench As String = " "
        Dim sngfWidth As Single
        Dim sngAO As String

        Dim objStatCount As Object
        Dim objVentCount As Object
        Dim blnfIsMultiWide As Boolean
        Dim sBayModel As String = ""
        Dim sBayModel1 As String = ""
        Dim sBayModel2 As String = ""
        Dim sSeries As String = ""
        '=================================================================================================================================

        Dim sCSAWBayModel As String = ""
        Dim sFrameTypeClearAnod As String = ""
        Dim sScreen As String = ""
        Dim sScreenQuestion As String = ""

        '=====================================================================
        'Determine the PriceBook ID
        '=====================================================================

        'First, find the parent window 
        Dim oWindow As Window = oGlassSU
        Dim oGlassUnit As Window = oWindow
        ' Climbs to the top window, which supplies the price book ID and performs every lookup
        ' below.
        Do While oWindow.ParentWindow IsNot Nothing
            oWindow = oWindow.ParentWindow
        Loop

        'look up the price book ID
        Dim myPriceBookID As Integer = GetPriceBookID(oWindow.LibraryObject)


        Dim oSU As Window

        ' Collects every top-level subunit whose name contains "Glass" into a new list.
        oWindowList = New WindowList

        For Each oSU In oWindow.SubUnits
            If oSU.SubUnitName.Contains("Glass") Then
                oWindowList.Add(oSU)
            End If
        Next

        'get the series name from the calling glass SU
        Dim sFormulaSizeTBS As String = oGlassUnit.SeriesName

        'set the series id (for UIA questions)
        Dim sSeriesID As String = oGlassUnit.SeriesID

        Dim bIsAwning As Boolean = CC_IsAwning(oGlassUnit)
        Dim bIsFrenchCsmt As Boolean = CC_IsFrenchCasement(oGlassUnit)
        Dim bIsFrenchCSpricedAsCS As Boolean = CC_IsFrenchCSpricedAsCS(oGlassUnit)
        Dim bIsInswgCSpricedAsCS As Boolean = CC_IsInswgCSpricedAsCS(oGlassUnit)
        Dim bIsSwingingDoorTransom As Boolean = CC_IsSwingingDoorTransom(oGlassUnit)
        Dim bIsCustomSizeUnit As Boolean = CC_IsCustomSizeUnit(oGlassUnit)
        Dim bIsCasementAwningPicture As Boolean = CC_IsCasementAwningPicture(oGlassUnit)
        Dim bIsCasementAwningTransom As Boolean = CC_IsCasementAwningTransom(oGlassUnit)
        Dim bIsCasement As Boolean = CC_IsCasement(oGlassUnit)

        Dim bIsAllStat As Boolean = CC_IsAllStat(oGlassUnit)

        Dim bIsMultiwideCsmt As Boolean = CC_MultiWideCasementPricingByFormula(oGlassUnit)
        Dim bIsHeritage As Boolean = CC_IsHeritage(oGlassUnit)
        Dim bIsCasementBay As Boolean = CC_IsCasementBay(oGlassUnit)
        Dim bIsCasementBow As Boolean = CC_IsCasementBow(oGlassUnit)
        Dim bIsDoubleHungBay As Boolean = CC_IsDoubleHungBay(oGlassUnit)
        Dim bIsSingleHungBay As Boolean = CC_IsSingleHungBay(oGlassUnit)

        sCSAWBayModel = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")
        sFrameTypeClearAnod = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Type", True, "")
        sScreen = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen", True, "")

        sScreenQuestion = "YES"

        ' The nominal size answer drives both the bow N/W test and the double hung side frame
        ' width; unlike the other answers, it is read with False as the fourth argument.
        sBayModel = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Nominal Size", False, "")

        ' The angle of deflection, as text, becomes the prefix of the formula size, so an answer
        ' of 30 leads to "30Bay..." or "30BayDH...".
        sngAO = oGlassUnit.ParentWindowset.Dimensions("Angle Of Deflection").CurrentAnswer.ToString
        sBayModel2 = " "
        ' Center Picture answer; only the exact value "Yes" adds the center frame width to the
        ' total and selects the picture bay codes.
        sBayModel1 = GetQuestionCurrentBackEndValue(oGlassUnit, "Unit", "Center Picture", True, "")
        sSeries = GetQuestionCurrentBackEndValue(oGlassUnit, "Unit", "Model", True, "")

        sSereis = ""

        sFrench = ""
        sNominalSize = ""
        objStatCount = CSSharedFunctions.CustomValue("ReturnNumberStatCSMultiWide", oCommon, oWindow)
        objVentCount = CSSharedFunctions.CustomValue("ReturnNumberVentingCSMultiWide", oCommon, oWindow)

        blnfIsMultiWide = False

        ' Loop to the parent window to get the Wide count for the Multiwide.
        ' Will be used with Casement, the full window, and Picture.

        Dim sngNumberWide As Single
        Do While Not oWindow.ParentWindow Is Nothing
            oWindow = oWindow.ParentWindow
        Loop

        ' Get the number of wide questions
        If Not oGlassUnit.ParentWindowset Is Nothing Then
            If Not (oGlassUnit.ParentWindowset.LayoutQuestions("Number Wide") Is Nothing) Then
                sngNumberWide = oGlassUnit.ParentWindowset.LayoutQuestions("Number Wide").CurrentFloatValue
            End If
        End If


        '=====================================================================
        'Are we SUPER-SIZING?
        objNextLargestWidth = CSSharedFunctions.CustomValue("GetNextLargestBSWidth", Nothing, oWindow)
        objNextLargestHeight = CSSharedFunctions.CustomValue("GetNextLargestBSHeight", Nothing, oWindow)


        'the Width could be one of the Center Pickture, the Extra Pricing, the stack sizes, the Transom BS Sizing
        sngWidthTotal = objNextLargestWidth + objNextLargestHeight
        ' The starting total is the next largest width plus the next largest height; the branches
        ' below replace it for bows and for every bay type.
        sngWidthTotal = objNextLargestWidth + objNextLargestHeight

        ' Example: an N-Series bow with a next largest height of 48 at three wide gives (20 + 48)
        ' × 3 = 204.
        If bIsCasementBow = True Then
            'Start of If - Bow and Bays RU Crossover Tickets
            '==============================================================
            'F30921 Bow N Bays - RU Calc - Correct Calculation Based on Series
            If InStr(sBayModel, "N-Series") Then
                objNextLargestWidth = 20
            ElseIf InStr(sBayModel, "W-Series") Then
                objNextLargestWidth = 24
            End If
            'End of If - Bow and Bays RU Crossover Tickets
            '==============================================================
            sngWidthTotal = (objNextLargestWidth + objNextLargestHeight) * sngNumberWide

        End If


        sngfWidth = 0
        'Get the width, height

        If bIsCasementBow = True Then
            ' Bows read the individual frame width, and every other unit reads the flanker frame
            ' width.
            sngfWidth = (oGlassUnit.ParentWindowset.Dimensions("Individual Frame Width").Value)
        Else
            sngfWidth = (oGlassUnit.ParentWindowset.Dimensions("Flanker Frame Width").Value)
        End If

        sngFrameHeight = (oGlassUnit.ParentWindowset.Dimensions("Overall Frame Height").Value)

        sngCenterWidthValue = 0

        ' With a center picture, flanker 24, height 48 and center 48 give 24 + 48 + 48 = 120, and
        ' a bow answering "Yes" also takes this branch, which replaces its bow total. Without one,
        ' non-bow bays use (width + height) × Number Wide, so 24 and 48 at four wide give 288.
        If (sBayModel1 = "Yes") And bIsDoubleHungBay = False And bIsSingleHungBay = False Then
            sngCenterWidthValue = (oGlassUnit.ParentWindowset.Dimensions("Center Frame Width").Value)
            'two wide
            sngWidthTotal = (sngfWidth + sngFrameHeight) + sngCenterWidthValue
        ElseIf (sBayModel1 <> "Yes") And bIsCasementBow = False And bIsDoubleHungBay = False And bIsSingleHungBay = False Then
            ' more than two wides added fix otlp 131937 
            sngCenterWidthValue = (oGlassUnit.ParentWindowset.Dimensions("Center Frame Width").Value)
            'two wide
            sngWidthTotal = (sngfWidth + sngFrameHeight) * sngNumberWide
        ElseIf bIsDoubleHungBay = True Or bIsSingleHungBay = True Then
            sngCenterWidthValue = (oGlassUnit.ParentWindowset.Dimensions("Center Frame Width").Value)
            'three
            Dim sngSideFrameWidth As Single = 0
            'Get the Side Frame Width 
            If sBayModel.Contains("16x22") Or sBayModel.Contains("20x22") Then
                ' Side frame width follows the nominal size: 16x22 or 20x22 give 52.4375, 16x24 or
                ' 20x24 give 56.4375, and 20x28 gives 64.4375; any other size leaves 0.
                sngSideFrameWidth = 52.4375
            ElseIf sBayModel.Contains("16x24") Or sBayModel.Contains("20x24") Then
                sngSideFrameWidth = 56.4375
            ElseIf sBayModel.Contains("20x28") Then
                sngSideFrameWidth = 64.4375
            End If
            Dim unitSidefreamwidth As Object = sngSideFrameWidth - 2.4375
            ' Example: flanker 21.5, side frame 52.4375 and center 36 give 37.5 + 30.4375 +
            ' 41.6875 + 55 = 164.625.
            sngWidthTotal = ((sngfWidth - 5.5) * 2 + 5.5) + (((sngSideFrameWidth - 8.4375) / 2 + 8.4375) + ((sngCenterWidthValue - 1.5) + 7.1875)) + (unitSidefreamwidth + 5)
        End If

        sCallWidth = CStr(oGlassUnit.Dimensions("Call Width").CurrentAnswer.DisplayName)
        sCallHeight = CStr(oGlassUnit.Dimensions("Call Height").CurrentAnswer.DisplayName)

        'Define Sizes for each WideCount Per Call's
        If bIsCasementBay = True Then
            ' With a center picture, a center width of 48 gives "W2P" and 72 gives "W3P". Without
            ' one, a center width of 24 gives "W1", "W2" or "W3" for three, four or five wide.
            ' Unmatched cases keep the single space set earlier, so the row name ends in a space.
            If sBayModel1 = "Yes" Then
                If sngCenterWidthValue = 48 Then
                    sBayModel2 = "W2P"
                ElseIf sngCenterWidthValue = 72 Then
                    sBayModel2 = "W3P"
                End If
            ElseIf sBayModel1 <> "Yes" Then
                'Determine casement Calls on Non Multiwides for Casement Bay and Bow                  
                If sngCenterWidthValue = 24 And sngNumberWide = 3 Then
                    sBayModel2 = "W1"
                ElseIf sngCenterWidthValue = 24 And sngNumberWide = 4 Then
                    sBayModel2 = "W2"
                ElseIf sngCenterWidthValue = 24 And sngNumberWide = 5 Then
                    sBayModel2 = "W3"
                ElseIf sngCenterWidthValue = 48 And sBayModel1 = "Yes" Then
                    sBayModel2 = "W2"
                ElseIf sngCenterWidthValue = 72 And sBayModel1 = "Yes" Then
                    sBayModel2 = "W3"
                End If
            End If
        End If

        sSereis = sFormulaSizeTBS

        ' Bow rows are "Bow" plus N or W plus the wide count, such as "BowN3"; the bay checks
        ' below run afterwards and overwrite this when a bay flag is also set.
        If bIsCasementBow = True Then
            sFormulaSize = "Bow"
            If sBayModel.Contains("N-Series") Then
                sFormulaSize &= "N" & sngNumberWide
            ElseIf sBayModel.Contains("W-Series") Then
                sFormulaSize &= "W" & sngNumberWide
            End If
        End If
        If bIsCasementBay = True Then
            sFormulaSize = sngAO & "Bay" & sBayModel2
        ElseIf bIsDoubleHungBay = True Or bIsSingleHungBay = True Then
            ' Double and single hung rows append "TRD::" or "STR::" from the Model answer, then
            ' "16" or "20" for a flanker width of exactly 21.5 or 25.5, giving for example
            ' "30BayDHTRD::16".
            sFormulaSize = sngAO & "BayDH"


            'Get the frame type etc from the unit options
            If sSeries = "Traditional" Then
                sFormulaSize &= "TRD::"
            ElseIf sSeries = "Sterling" Then
                sFormulaSize &= "STR::"
            End If



            If sngfWidth = 21.5 Then
                sFormulaSize &= "16"
            ElseIf sngfWidth = 25.5 Then
                sFormulaSize &= "20"
            End If

        End If
        sLineItemSUName = "-"

        'Get the UIcharge1 value 
        sLineItemSUName = "UIcharge1"
        ' Key order here differs from the casement function: the series name comes first, "628"
        ' second and the built formula size third.
        sngUIchg1 = oWindow.LookupPricingAttr(sSereis, "628", sFormulaSize, sLineItemSUName, myPriceBookID)


        'Get the UIcharge2 value 
        sLineItemSUName = "UIcharge2"
        sngUIchg2 = oWindow.LookupPricingAttr(sSereis, "628", sFormulaSize, sLineItemSUName, myPriceBookID)


        'Get the UIcharge3 value 
        sLineItemSUName = "UIcharge3"
        sngUIchg3 = oWindow.LookupPricingAttr(sSereis, "628", sFormulaSize, sLineItemSUName, myPriceBookID)


        'Get the adjustment value 
        sLineItemSUName = "Adjustment"
        sngAdjust = oWindow.LookupPricingAttr(sSereis, "628", sFormulaSize, sLineItemSUName, myPriceBookID)


        'Lookup Values
        If (bIsCasementBay = True Or bIsDoubleHungBay = True Or bIsSingleHungBay = True Or bIsCasementBow = True) Then
            'set base price sqrd variables
            Dim sngG7 As Double = (sngWidthTotal) ^ 3
            Dim sngG8 As Double = (sngWidthTotal) ^ 2

            Dim uncasement As Boolean = False
            ' These six Classic Series bay rows multiply the three coefficients and the width
            ' total together instead of using the cubic, and they skip the polynomial below.
            If sFormulaSize = "30BayW1" And sFormulaSizeTBS = "Classic Series" Then
                uncasement = True
                sngBasePrice = (sngUIchg1) * (sngUIchg2) * (sngUIchg3) * (sngWidthTotal)
            ElseIf sFormulaSize = "30BayW2" And sFormulaSizeTBS = "Classic Series" Then
                uncasement = True
                sngBasePrice = (sngUIchg1) * (sngUIchg2) * (sngUIchg3) * (sngWidthTotal)
            ElseIf sFormulaSize = "30BayW3" And sFormulaSizeTBS = "Classic Series" Then
                uncasement = True
                sngBasePrice = (sngUIchg1) * (sngUIchg2) * (sngUIchg3) * (sngWidthTotal)
            ElseIf sFormulaSize = "45BayW1" And sFormulaSizeTBS = "Classic Series" Then
                uncasement = True
                sngBasePrice = (sngUIchg1) * (sngUIchg2) * (sngUIchg3) * (sngWidthTotal)
            ElseIf sFormulaSize = "45BayW2" And sFormulaSizeTBS = "Classic Series" Then
                uncasement = True
                sngBasePrice = (sngUIchg1) * (sngUIchg2) * (sngUIchg3) * (sngWidthTotal)
            ElseIf sFormulaSize = "45BayW3" And sFormulaSizeTBS = "Classic Series" Then
                uncasement = True
                sngBasePrice = (sngUIchg1) * (sngUIchg2) * (sngUIchg3) * (sngWidthTotal)
            End If

            ' The guards leave a zero coefficient at zero, which matches multiplying it. The sum
            ' is c1·s³ + c2·s² + c3·s + adjustment with s = sngWidthTotal, so s = 120 uses 1728000
            ' and 14400.
            If uncasement = False Then
                If sngUIchg1 <> 0 Then
                    sngUIchg1 = ((sngUIchg1) * (sngG7))
                End If

                If (sngUIchg2 <> 0) Then
                    sngUIchg2 = ((sngUIchg2) * (sngG8))

                End If
                If sngUIchg3 <> 0 Then
                    sngUIchg3 = (sngUIchg3) * (sngWidthTotal)
                End If
                sngBasePrice = (sngUIchg1) + (sngUIchg2) + (sngUIchg3) + sngAdjust
            End If

            ' Rounding happens only inside this block, so units outside the four types return the
            ' initial 0.
            sngBasePrice = SharedLibrary.MathHelpers.Round(sngBasePrice, 1, GeneralMath.RoundDirection.Up)

        End If

        Return sngBasePrice

    End Function

End Class
