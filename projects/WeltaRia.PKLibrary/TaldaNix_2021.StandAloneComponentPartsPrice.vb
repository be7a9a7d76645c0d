' Works out the list price of one stand-alone component part from the answers in the window's
' "Component Parts" question group. Category flags from the CC_ checks decide which blocks run.
' Most categories join answers with "::" into a match key and two lookup keys for
' PK_LookupAttribute, and some retry with "*All" wildcards. The hardware and weatherstrip
' categories instead read a price by part number from a parts table, then scale it by length,
' cutting waste and quantity. When pricing from cost is on, all of that is skipped and CustomValue
' supplies the price; the fixed values 999998 and 999999 replace zero or non-positive prices, and
' one series gets a floor.
Option Strict Off
Option Explicit On

Imports System.Math
Imports TormeVex
Imports WeltaRia
Imports System.Data.OleDb
Imports ZALDETIA.PKLibrary
Imports System.Data.SqlClient
Imports System.Drawing.Text
Imports [Interface]
Imports [Interface].clsConvertEnglishToFraction

Partial Public Class TaldaNix_2021
    Inherits WeltaRia.VSAPKLibrary
    ''' <summary>
    ''' Returns a Single list price. oCommon is only passed on to CustomValue; everything else is
    ''' read from oWindow's questions and from the lookup and parts tables.
    ''' </summary>
    Private Function StandAloneComponentPartsPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim dFinalPrice As Single = 0
        Dim bUseComponentPricingFromCost As Boolean
        Dim dSAComponentListPrice As Single
        Dim iPriceBookID As Integer
        Dim bScreens As Boolean
        Dim bClips As Boolean
        Dim bTape As Boolean
        Dim bSealant As Boolean
        Dim bStain As Boolean
        Dim bBalanceCord As Boolean
        Dim bLabels As Boolean
        Dim bGlazing As Boolean
        Dim bJnC As Boolean
        Dim bHardware As Boolean
        Dim bDoor As Boolean
        Dim bWstp As Boolean
        Dim bWeatherStrip As Boolean
        Dim bScrews As Boolean
        Dim castSeries As String
        Dim castCoil As String
        Dim castClipType As String
        Dim castClipSize As String
        Dim castClipCoilColor As String
        Dim castScrewColor As String
        Dim castScrewUOM As String
        Dim castScrewBoxQty As String
        Dim castScrewPartNumber As String
        Dim castScrewSize As String
        Dim castJointClipType As String
        Dim castReglazingFinish As String
        Dim castGlazingDiameter As String
        Dim castGlazingLength As String
        Dim castGlazingHeadDrive As String
        Dim castGlazingHeadStyle As String
        Dim castGlazingThread As String
        Dim castGlazingMaterial As String
        Dim castTapeUOM As String
        Dim castSealantThickness As String
        Dim castBalCordType As String
        Dim castBalCordLgStd As String
        Dim castBalCordColor As String
        Dim castHardwareType As String
        Dim castHandleSetComponent As String
        Dim castPanel As String
        Dim castEscutcheonPlates As String
        Dim castDoorHandleType As String
        Dim castHandleColor As String
        Dim castADAUniversalDesignApproved As String
        Dim castWeatherstripType As String
        Dim castStandAloneComponentPartsSeries As String
        Dim QtyShown As Single
        Dim bConfiguredHardwareParts As Boolean
        Dim sTmp As String
        Dim sWeatherStrip As String
        Dim dSAComponentBoxLF As Single
        Dim dLengthFactor As Single
        Dim bCuttingError As Boolean
        Dim sCutDown As String
        Dim dCutDivisor As Single
        Dim sCutDivisor As String
        Dim sCalcType As String
        Dim sLookup1 As String
        Dim sLookup2 As String
        Dim dUseLFUp As Single
        Dim sSTmp As String
        Dim lWasteAdj As Single
        Dim b_ConvertScreenToStockLF As Boolean
        Dim s_SAComponentPartsLength As Object
        Dim dNewPricingFromCost As Single
        Dim dScreenStockPriceEach As Single
        Dim sMatch As String
        Dim sMatchLookupAttribute As String
        Dim sScrewPartNumber As String
        Dim oAttributeDataset As DataTable
        Dim sSql As String

        '****************************************************************
        '* Stand Alone Parts Pricing								 	*
        '****************************************************************

        'Purpose:	This Function provides pricing for all Stand Alone Parts.
        'Input:		All stand alone parts questions.
        'Output:	List Price for the stand-alone part.

        dSAComponentListPrice = 0.0

        Dim lSARevisedPrice As Single = dSAComponentListPrice

        '******************************************************************************************
        '* Determine which Stand Alone Component Part is selected
        '******************************************************************************************

        iPriceBookID = GetPriceBookID(oWindow.LibraryObject)

        ' Quantity defaults to 1, and only configured hardware parts replace it with the Quantity
        ' answer. It multiplies the hardware and weatherstrip prices, but lookup-table prices are
        ' not multiplied by it here.
        QtyShown = 1

        ' When true, the whole lookup and parts-table section is bypassed and the price comes from
        ' CustomValue further down.
        bUseComponentPricingFromCost = CC_UseComponentPricingFromCost(oWindow)
        ' The flags are tested in separate If blocks, not an If/ElseIf chain. When several are
        ' true, each block runs and a later table lookup replaces the sMatchLookupAttribute left
        ' by an earlier one.
        bScreens = CC_IsStandAloneComponentPartsCoilStock(oWindow)
        bClips = CC_IsStandAloneComponentPartsClips(oWindow)
        bTape = CC_IsStandAloneComponentPartsScrews(oWindow)
        bSealant = CC_IsStandAloneComponentPartsSilicone(oWindow)
        bStain = CC_IsStandAloneComponentPartsStain(oWindow)
        bBalanceCord = CC_IsStandAloneComponentPartsHinges(oWindow)
        bLabels = CC_IsStandAloneComponentPartsDoorStrikes(oWindow)
        bGlazing = CC_IsStandAloneComponentPartsDoorHandleSets(oWindow)
        bJnC = CC_IsStandAloneComponentPartsDoorLockingHardware(oWindow)
        bHardware = CC_IsStandAloneComponentPartsWindowOperatingHardware(oWindow)
        bDoor = CC_IsStandAloneComponentPartsDoorHinges(oWindow)
        bWstp = CC_IsStandAloneComponentPartsWstp(oWindow)
        bWeatherStrip = CC_IsStandAloneComponentPartsDoorWeatherstrip(oWindow)
        bScrews = CC_UseAdditionalItems1Screws(oWindow)

        ' Series and product together form the match key "series::product" that every lookup below
        ' tries first.
        castSeries = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Component Series", True, "")


        castStandAloneComponentPartsSeries = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Component Product", True, "")


        castCoil = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Type", True, "")
        ' The same "Color" answer is read again into castHandleColor further down; this copy feeds
        ' the sealant, coil stock and stain keys.
        castClipCoilColor = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Color", True, "")


        castScrewColor = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Screw Color", True, "")

        castScrewUOM = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Unit of Measure", True, "")
        castScrewBoxQty = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Box Quantity", True, "")

        castScrewPartNumber = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Part Number", True, "")
        castScrewSize = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Size", True, "")

        castClipType = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Clip Type", True, "")
        ' Clip size comes from the "Width" question and is used only in the coil stock key.
        castClipSize = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Width", True, "")
        castReglazingFinish = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Finish Type", True, "")

        castGlazingDiameter = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Diameter", True, "")
        castGlazingLength = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Length", True, "")
        castGlazingHeadDrive = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Head Drive Type", True, "")
        castGlazingHeadStyle = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Head Shape", True, "")
        castGlazingThread = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Thread Type", True, "")
        castGlazingMaterial = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Material", True, "")

        castTapeUOM = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Unit Operation", True, "")


        castSealantThickness = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Panel Thickness", True, "")

        castBalCordType = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Hinge Type", True, "")
        castBalCordLgStd = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Panel Hinging (door pulled toward you)", True, "")

        castBalCordColor = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Hinge Color", True, "")

        castHardwareType = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Hardware Type", True, "")
        castHandleSetComponent = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "HandleSetComponent", True, "")
        castPanel = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Active Panel", True, "")
        castEscutcheonPlates = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Door Escutcheon Plate", True, "")

        castDoorHandleType = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Door Handle Type", True, "")

        castHandleColor = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Color", True, "")

        castADAUniversalDesignApproved = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "ADA Universal Design Approved", True, "")


        castWeatherstripType = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Weatherstrip Type", True, "")
        castJointClipType = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "This Part is Attached To or Associated With", True, "")


        'If the part is configured Hardware then QtyShown = quantity question value.
        bConfiguredHardwareParts = CC_IsStandAloneConfiguredHardwareParts(oWindow)
        If bConfiguredHardwareParts Then
            ' For configured hardware parts the multiplier is the raw float value of the Quantity
            ' question, so an answer of 3 triples the hardware or weatherstrip price.
            QtyShown = oWindow.QuestionGroups.Item("Component Parts").Questions("Quantity").CurrentFloatValue
        End If

        sMatchLookupAttribute = ""
        ' The length factor stays 0 unless the coil stock or weatherstrip branch sets it; at 0 the
        ' final lookup price is left unscaled.
        dLengthFactor = 0

        sLookup1 = ""
        sLookup2 = ""


        'If uing component pricing from cost then go to existing code.  Otherwise perform new calculation.
        If Not bUseComponentPricingFromCost Then

            '----------------- SEALANT
            If bSealant = True Then
                ' An empty box quantity becomes "0" so the key still has its third segment. For
                ' example, series "S1", product "P2", type "T", color "White", unit "Box" and no
                ' quantity give match "S1::P2", lookup1 "T" and lookup2 "White::Box::0".
                If castScrewBoxQty = "" Then castScrewBoxQty = "0"
                sMatch = castSeries & "::" & castStandAloneComponentPartsSeries
                sLookup1 = castCoil
                sLookup2 = castClipCoilColor & "::" & castScrewUOM & "::" & castScrewBoxQty
                ' Table "338" is searched with the exact series and product first, and an empty
                ' result triggers the fallbacks below. Because the double wildcard is tried
                ' second, a "*All::*All" row is taken ahead of rows that match only the product or
                ' only the series.
                sMatchLookupAttribute = PK_LookupAttribute(oWindow, "338", sMatch, sLookup1, sLookup2)
                If sMatchLookupAttribute = "" Then
                    sMatch = "*All" & "::" & "*All"
                    sMatchLookupAttribute = PK_LookupAttribute(oWindow, "338", sMatch, sLookup1, sLookup2)
                End If

                If sMatchLookupAttribute = "" Then
                    sMatch = "*All" & "::" & castStandAloneComponentPartsSeries
                    sMatchLookupAttribute = PK_LookupAttribute(oWindow, "338", sMatch, sLookup1, sLookup2)
                End If
                If sMatchLookupAttribute = "" Then
                    sMatch = castSeries & "::" & "*All"
                    sMatchLookupAttribute = PK_LookupAttribute(oWindow, "338", sMatch, sLookup1, sLookup2)
                End If
            End If

            '----------------- CLIPS
            If bClips = True Then
                If castScrewBoxQty = "" Then castScrewBoxQty = "0"
                sMatch = castSeries & "::" & castStandAloneComponentPartsSeries
                sLookup1 = castClipType & "::" & castScrewSize
                sLookup2 = castScrewUOM & "::" & castScrewBoxQty
                ' Uses the same four-step fallback as the sealant lookup, against table "339",
                ' with clip type and size in the first key and unit and box quantity in the
                ' second.
                sMatchLookupAttribute = PK_LookupAttribute(oWindow, "339", sMatch, sLookup1, sLookup2)
                If sMatchLookupAttribute = "" Then
                    sMatch = "*All" & "::" & "*All"
                    sMatchLookupAttribute = PK_LookupAttribute(oWindow, "339", sMatch, sLookup1, sLookup2)
                End If
                If sMatchLookupAttribute = "" Then
                    sMatch = "*All" & "::" & castStandAloneComponentPartsSeries
                    sMatchLookupAttribute = PK_LookupAttribute(oWindow, "339", sMatch, sLookup1, sLookup2)
                End If
                If sMatchLookupAttribute = "" Then
                    sMatch = castSeries & "::" & "*All"
                    sMatchLookupAttribute = PK_LookupAttribute(oWindow, "339", sMatch, sLookup1, sLookup2)
                End If
            End If

            '----------------- COIL STOCK
            If bScreens = True Then
                If castScrewBoxQty = "" Then castScrewBoxQty = "0"
                ' Part length is read as a float into an Object; with Option Strict Off, the later
                ' comparison and division are done late-bound.
                s_SAComponentPartsLength = oWindow.QuestionGroups.Item("Component Parts").Questions.Item("Specify Part Length").CurrentFloatValue
                sMatch = castSeries & "::" & castStandAloneComponentPartsSeries
                sLookup1 = castClipSize & "::" & castScrewSize
                sLookup2 = castReglazingFinish & "::" & castClipCoilColor

                ' Uses the same fallback order against table "341"; the second key pairs finish
                ' type with color.
                sMatchLookupAttribute = PK_LookupAttribute(oWindow, "341", sMatch, sLookup1, sLookup2)
                If sMatchLookupAttribute = "" Then
                    sMatch = "*All" & "::" & "*All"
                    sMatchLookupAttribute = PK_LookupAttribute(oWindow, "341", sMatch, sLookup1, sLookup2)
                End If
                If sMatchLookupAttribute = "" Then
                    sMatch = "*All" & "::" & castStandAloneComponentPartsSeries
                    sMatchLookupAttribute = PK_LookupAttribute(oWindow, "341", sMatch, sLookup1, sLookup2)
                End If
                If sMatchLookupAttribute = "" Then
                    sMatch = castSeries & "::" & "*All"
                    sMatchLookupAttribute = PK_LookupAttribute(oWindow, "341", sMatch, sLookup1, sLookup2)
                End If
                ' Coil stock length is entered in inches and converted to feet, so 30 becomes 2.5,
                ' which later multiplies the looked-up price. A zero or negative length leaves the
                ' factor at 0, so the price is not scaled.
                If s_SAComponentPartsLength > 0 Then
                    dLengthFactor = s_SAComponentPartsLength / 12
                End If
            End If

            '----------------- STAIN
            If bStain = True Then
                sMatch = castSeries & "::" & castStandAloneComponentPartsSeries
                sLookup1 = castScrewSize
                sLookup2 = castClipCoilColor
                ' Stain, screws and hinges search only the exact "series::product" match with no
                ' wildcard retries, so a missing row leaves the result empty.
                sMatchLookupAttribute = PK_LookupAttribute(oWindow, "342", sMatch, sLookup1, sLookup2)
            End If

            '-----------------SCREWS
            If bTape = True Then
                sMatch = castSeries & "::" & castStandAloneComponentPartsSeries
                sLookup1 = castGlazingDiameter & "::" & castGlazingLength & "::" & castGlazingHeadDrive & "::" & castGlazingHeadStyle & "::" & castGlazingThread
                sLookup2 = castGlazingMaterial & "::" & castScrewColor
                ' The first key joins five screw answers in a fixed order, and the second joins
                ' material and screw color; a row must match this exact order.
                sMatchLookupAttribute = PK_LookupAttribute(oWindow, "340", sMatch, sLookup1, sLookup2)
            End If
            '----------------- HINGES
            If bBalanceCord = True Then
                sMatch = castSeries & "::" & castStandAloneComponentPartsSeries
                sLookup1 = castTapeUOM & "::" & castSealantThickness & "::" & castBalCordType & "::" & castBalCordLgStd
                sLookup2 = castBalCordColor
                sMatchLookupAttribute = PK_LookupAttribute(oWindow, "343", sMatch, sLookup1, sLookup2)
            End If

            '----------------- HANDLE SETS
            If bGlazing = True Or bLabels = True Or bJnC = True Or bHardware = True Or bDoor = True Then
                sScrewPartNumber = ""
                ' The part number is reread as the question's string value, replacing the back-end
                ' value from earlier. If the question is Nothing, the earlier value is kept and
                ' can still drive the query.
                If Not oWindow.QuestionGroups.Item("Component Parts").Questions.Item("Part Number") Is Nothing Then
                    castScrewPartNumber = oWindow.QuestionGroups.Item("Component Parts").Questions.Item("Part Number").CurrentStringValue
                    sScrewPartNumber = castScrewPartNumber
                End If

                If castScrewPartNumber <> "" Then
                    ' The table is reset before the call so the Nothing check afterwards reflects
                    ' only this query.
                    oAttributeDataset = Nothing
                    sSql = ""
                    sSql = "SELECT [Price] FROM [Milenix_CompParts]"
                    ' The part number goes through EscapeForSQL before it is placed inside the
                    ' quotes of the WHERE clause.
                    sSql = sSql & " WHERE [Part Number] = '" & CSSharedFunctions.EscapeForSQL(castScrewPartNumber) & "'"
                    FillAttributeDataset(sSql, oAttributeDataset)

                    If Not oAttributeDataset Is Nothing Then
                        If oAttributeDataset.Rows.Count > 0 Then

                            ' Only the first returned row is used. A DBNull value or no rows
                            ' leaves the price at 0, which later becomes 999998.
                            If (IsDBNull(oAttributeDataset.Rows(0).Item("Price"))) = False Then
                                dScreenStockPriceEach = oAttributeDataset.Rows(0).Item("Price")
                                ' For example, a price of 12.40 with a quantity of 3 gives 37.20.
                                ' This survives the final lookup section because
                                ' sMatchLookupAttribute is still empty there, unless another
                                ' flag's lookup filled it.
                                dSAComponentListPrice = dScreenStockPriceEach * QtyShown
                            End If

                        End If
                    End If
                End If


            End If

            ' Weatherstrip parts start from the parts-table price by part number and then turn it
            ' into a length-based price. dSAComponentBoxLF carries the running value through each
            ' step.
            If bWstp = True Or bWeatherStrip = True Then
                sWeatherStrip = ""
                b_ConvertScreenToStockLF = False
                dSAComponentBoxLF = 0.0
                castScrewSize = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Size", True, "")
                If Not oWindow.QuestionGroups.Item("Component Parts").Questions.Item("Part Number") Is Nothing Then
                    castScrewPartNumber = oWindow.QuestionGroups.Item("Component Parts").Questions.Item("Part Number").CurrentStringValue
                    sWeatherStrip = castScrewPartNumber
                End If

                If castScrewPartNumber <> "" Then
                    oAttributeDataset = Nothing
                    sSql = ""
                    sSql = "SELECT [Price] FROM [Milenix_CompParts]"
                    sSql = sSql & " WHERE [Part Number] = '" & CSSharedFunctions.EscapeForSQL(castScrewPartNumber) & "'"
                    FillAttributeDataset(sSql, oAttributeDataset)

                    If Not oAttributeDataset Is Nothing Then
                        If oAttributeDataset.Rows.Count > 0 Then

                            If (IsDBNull(oAttributeDataset.Rows(0).Item("Price"))) = False Then
                                ' dSAComponentBoxLF takes the Price column as stored; the unit of
                                ' measure answer read below decides how it is scaled.
                                dSAComponentBoxLF = oAttributeDataset.Rows(0).Item("Price")

                            End If

                        End If
                    End If
                End If

                ' A zero price skips all length and cutting logic; multiplied by quantity it stays
                ' 0 and becomes 999998 below.
                If dSAComponentBoxLF > 0 Then
                    'For Parts that are priced each but should have length used in the price calculation.	 
                    sCalcType = oWindow.QuestionGroups.Item("Component Parts").Questions.Item("Component Part Unit of Measure").CurrentStringValue
                    s_SAComponentPartsLength = oWindow.QuestionGroups.Item("Component Parts").Questions.Item("Specify Part Length").CurrentFloatValue

                    ' The unit check matches only "EACH", "each" or "Each" inside the text; any
                    ' other casing takes this per-length branch.
                    If Not (sCalcType.Contains("EACH") Or sCalcType.Contains("each") Or sCalcType.Contains("Each")) Then
                        'set the length factor to use for the calculation.
                        If castScrewSize = "Specify in Inches" Then
                            ' The price is treated as per foot. "Specify in Inches" divides the
                            ' length by 12, "Lineal Feet" uses it as is, and any other Size leaves
                            ' the factor at 0, making the price 0. For example, 2.00 per foot and
                            ' 30 inches give 2.00 × 2.5 = 5.00.
                            dLengthFactor = s_SAComponentPartsLength / 12
                        End If

                        If castScrewSize = "Lineal Feet" Then
                            dLengthFactor = s_SAComponentPartsLength
                        End If

                        'multiply the lineal foot price by the total length entered for the component.
                        dSAComponentBoxLF = dSAComponentBoxLF * dLengthFactor
                    ElseIf sCalcType.Contains("EACH") Or sCalcType.Contains("each") Or sCalcType.Contains("Each") Then


                        'Set the length multiplyer to use for the calculation if required.  dLengthFactor is the adjusted length based on the users input.
                        If castScrewSize = "Specify in Inches" Then
                            dLengthFactor = s_SAComponentPartsLength / 12
                        End If

                        If castScrewSize = "Lineal Feet" Then
                            dLengthFactor = s_SAComponentPartsLength
                        End If

                        If castScrewSize = "" Then
                            ' An empty Size sets the flag that keeps the table price unchanged
                            ' below instead of pricing by length.
                            b_ConvertScreenToStockLF = True
                        End If

                        'Get this part's length.
                        sSTmp = CSSharedFunctions.PKPartsReturnPartLength(oWindow, castScrewPartNumber)
                        ' PKPartsReturnPartLength returns text. When it contains "|", its final
                        ' character is dropped before Frac2Num turns the fractional inch text into
                        ' a number.
                        sTmp = sSTmp
                        If sTmp.Contains("|") Then
                            sTmp = sTmp.Substring(0, sTmp.Length - 1) 'Strip off the last "|".
                        End If
                        dUseLFUp = Frac2Num(sTmp)

                        'Convert inches to feet.
                        dUseLFUp = dUseLFUp / 12


                        'Default the divisor to a normal part lenghth.
                        If dLengthFactor < 1 And dLengthFactor > 0 Then
                            ' A requested length between 0 and 1 foot is not priced by length.
                            ' Both lengths are set to 1 and the flag keeps the whole-piece price,
                            ' so 6 inches costs the same as one stock piece.
                            dUseLFUp = 1
                            dLengthFactor = 1
                            b_ConvertScreenToStockLF = True
                        End If

                        'CONVERT A PART LISTED AT EACH THAT IS AVALIABLE IN LF AND CALCULATE THE TOTAL LF REQUIRED BY THE PART LF CALCULATION.
                        If Not b_ConvertScreenToStockLF Then
                            ' The piece price is spread over the stock length and multiplied by
                            ' the requested length. A piece priced 24.00 at 96 inches is 24.00 / 8
                            ' = 3.00 per foot, and 30 inches (2.5 ft) gives 7.50.
                            dScreenStockPriceEach = dSAComponentBoxLF / dUseLFUp
                            dSAComponentBoxLF = dScreenStockPriceEach * dLengthFactor
                        ElseIf b_ConvertScreenToStockLF Then
                            ' With the flag set, these two lines leave the whole-piece price as it
                            ' was.
                            dNewPricingFromCost = dSAComponentBoxLF
                            dSAComponentBoxLF = dNewPricingFromCost
                        End If

                        'CUTTING CHANGES.  ADD CUTTING CHARGE AND A WASTE FACOR BY LENGHT OR A FLAT WASTE FACTOR TO THE PART TO COVER BOX WASTE, ETC..	
                        bCuttingError = False
                        sCutDown = ""
                        sCutDivisor = ""
                        dCutDivisor = 1.0
                        lWasteAdj = 0.0
                        ' Any requested length that differs from the stock length counts as a cut;
                        ' in the example, 2.5 is not 8.
                        If dLengthFactor <> dUseLFUp Then
                            bCuttingError = True
                        End If

                        If bCuttingError Then
                            ' Cutting waste applies only when the price was scaled by length.
                            ' Table "351" is looked up with "Cutdown" and two "-" keys. A numeric
                            ' result becomes the multiplier, and anything else leaves it at 1, so
                            ' no waste is added.
                            If bCuttingError And Not b_ConvertScreenToStockLF Then
                                sCutDown = "Cutdown"
                                sLookup1 = "-"
                                sLookup2 = "-"
                                sCutDivisor = PK_LookupAttribute(oWindow, "351", sCutDown, sLookup1, sLookup2)
                                If IsNumeric(sCutDivisor) Then
                                    dCutDivisor = sCutDivisor
                                End If
                                ' The waste is the price times the multiplier minus the price. If
                                ' the lookup returned 1.1, then 7.50 gains 0.75 and becomes 8.25.
                                lWasteAdj = (dSAComponentBoxLF * dCutDivisor) - dSAComponentBoxLF
                                dSAComponentBoxLF = dSAComponentBoxLF + lWasteAdj
                            End If
                        End If
                    End If
                End If
                'THE COMPONENT PARTS PRICE.  In part lists, cut list components, and all other instances.
                dSAComponentBoxLF = dSAComponentBoxLF * QtyShown
                ' The length- and waste-adjusted price times quantity becomes the list price; for
                ' example, 8.25 × 2 = 16.50. The final lookup section below does not revisit it.
                dSAComponentListPrice = dSAComponentBoxLF

            End If

            'put in logic if price is zero
            If dSAComponentListPrice <> 0 Then
                ' Only a nonzero price is passed to MathHelpers.Round with a 0.05 step. At this
                ' point only the hardware and weatherstrip paths can have set it, so lookup-table
                ' prices read later skip this rounding.
                dSAComponentListPrice = SharedLibrary.MathHelpers.Round(dSAComponentListPrice, 0.05, GeneralMath.RoundDirection.SpecifiedDigits)
            End If

            If dSAComponentListPrice = 0 Then
                ' A price still at 0 becomes 999998 before the lookup results are read; a numeric
                ' lookup result overwrites it.
                dSAComponentListPrice = 999998
            End If

            'Look to see if the part is not configured hardware.
            'Bulk parts and items assembled as part of shapes can be priced this way.
            If Not (bWstp Or bWeatherStrip) Then
                ' A result in the form "part::price" is split, so the first piece replaces
                ' castScrewPartNumber and the second becomes the price. A result with no "::" is
                ' used whole, and an empty one yields a single empty piece that is not numeric and
                ' leaves the price unchanged.
                Dim TestArray() As String = Split(sMatchLookupAttribute, "::")
                If UBound(TestArray) > 0 Then
                    castScrewPartNumber = TestArray(0)
                    sMatchLookupAttribute = TestArray(1)
                End If
                If IsNumeric(sMatchLookupAttribute) Then
                    dSAComponentListPrice = sMatchLookupAttribute
                End If

                ' Only coil stock sets a length factor that reaches this point, so its looked-up
                ' per-foot price is multiplied by the length in feet; for example, 1.20 × 2.5 =
                ' 3.00.
                If dLengthFactor > 0 Then
                    'Multiply each part by its length requirment here. Accessories and quanity taken into account later in pricing.
                    dSAComponentListPrice = dSAComponentListPrice * dLengthFactor
                End If
            End If
        End If 'Not bUseComponentPricingFromCost

        If bUseComponentPricingFromCost Then
            ' The cost-based price comes from CustomValue under that name and replaces everything
            ' above; only the checks below still apply to it.
            dSAComponentListPrice = CustomValue("ReturnStandAloneComponentPartsPriceFromCost", oCommon, oWindow)
        End If

        ' Any result not above zero becomes 999999. This covers a zero or negative CustomValue
        ' result and a lookup that returned "0" or a negative number.
        If Not dSAComponentListPrice > 0 Then
            dSAComponentListPrice = 999999
        End If

        'Unique minimum price action. 
        If castSeries.Contains("Forgent") Then
            If dSAComponentListPrice < 10 Then
                dSAComponentListPrice = 10
            End If
        End If

        StandAloneComponentPartsPrice = dSAComponentListPrice

    End Function

End Class
