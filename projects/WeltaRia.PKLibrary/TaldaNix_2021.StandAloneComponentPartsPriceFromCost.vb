' Prices one stand-alone component part from its item master cost rows and returns the price as a
' Single. It gathers the part's answers and flags from the window and settles the quantity and
' part number. It then takes one of three routes: the cost route (material plus overhead times a
' cost multiplier), the resell-price route for cost exceptions, or the paint route that scales a
' linked option part's cost. Weatherstrip parts are re-priced by length in a separate block. A
' zero or negative final total becomes 999998, while an empty part number returns 0.
Imports ZALDETIA.Language
Imports System.Math
Imports WeltaRia.PKLibrary.BC


Partial Public Class TaldaNix_2021 : Inherits VSAPKLibrary

#Region "StandAlone Component Parts Pricing"

    ''' <summary>
    ''' Every route writes into sngPartPriceTotal and the final block decides the return. When any
    ''' Exit Function is taken, or when the part number ends up empty, the Single result is never
    ''' set, so the caller receives 0. Values of 999998 or more act as a "cannot price" marker: each
    ''' markup step runs only below that value.
    ''' </summary>
    Private Function StandAloneComponentPartsPriceFromCost(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        ' Receives the return code from each LookupPricingDim call below.
        Dim oPricingRetCode As Data.PricingReturnCodes
        Dim intPriceBookID As Integer

        Dim blnByPartNumber As Boolean
        Dim blnCostException As Boolean
        Dim blnPaintException As Boolean
        Dim blnCostExceptions As Boolean
        Dim blnPaintExceptions As Boolean
        Dim blnIdealComponentPartsCoilStock As Boolean
        Dim blnClips As Boolean
        Dim blnHandleSets As Boolean
        Dim blnDoorHinges As Boolean
        Dim blnDoorHardware As Boolean
        Dim blnStrikes As Boolean
        Dim blnDoorWeatherstrip As Boolean
        Dim blnHinges As Boolean
        Dim blnScrews As Boolean
        Dim blnSilicone As Boolean
        Dim blnStain As Boolean
        Dim blnWindowRollerBlocks As Boolean
        Dim blnWstp As Boolean
        Dim blnConfiguredHardwareParts As Boolean
        Dim blnWindowWeatherstrip As Boolean
        Dim blnCutAdjPopulated As Boolean
        Dim blnUsePriceCalcs As Boolean
        Dim blnUseAdditionalItems1Screws As Boolean
        Dim blnUseComponentPricingFromCost As Boolean

        Dim sngTotalCost As Single
        Dim sngTotalPrice As Single
        Dim sngMetalCost As Single
        Dim sngCostMultiplier As Single
        Dim sngOverheadCost As Single
        Dim sngOverheadAdder As Single
        Dim sngPartLengthInFeet As Single
        ' Running result that each pricing route overwrites in turn. It starts at 0 so the final
        ' check can tell when no route produced a price.
        Dim sngPartPriceTotal As Single = 0
        Dim sngConfiguredPartQty As Single
        Dim sngCalcdATCCost As Single

        Dim strActivePanel As String
        Dim strADAAnswer As String
        Dim str0Table As String
        Dim str1Table As String
        Dim strBoxQty As String
        Dim strClipType As String
        Dim strColor As String
        Dim strDiameter As String
        Dim strDoorEscutcheonPlate As String
        Dim strDoorHandleType As String
        Dim strFinishType As String
        Dim strHardwareSetType As String
        Dim strHardwareColor As String
        Dim strHardwareType As String
        Dim strHeadDriveType As String
        Dim strHeadShape As String
        Dim strHingeColor As String
        Dim strSilHinType As String
        Dim strLength As String
        Dim strMaterial As String
        Dim strSilHinPan As String
        Dim strPanelThickness As String
        Dim strPartNumber As String
        Dim strCostExceptionPaint As String
        Dim strOptionPart As String
        Dim strScrewColor As String
        Dim strSeries As String
        Dim strSize As String
        Dim strAttachedWithAnswer As String
        Dim strSInch As String
        Dim strScrewType As String
        Dim strType As String
        Dim strUnitOfMeasure As String
        Dim strVerticalOperation As String
        Dim strWeatherstripType As String
        Dim strWidth As String

        Dim strLookupValue As String
        Dim strPartDimUnit As String
        Dim blnVariouspartsatUOMOptionThree As Boolean
        Dim sngPricePer As Single
        Dim vntPartLengthAnswer As Object
        Dim strPartDimUnitAnswer As String
        Dim sngTotalLineal As Single
        Dim blnCutOPCTo2 As Boolean
        Dim sngCutStockATCCost As Single
        Dim sngLookupResults As Single
        Dim sngTotalLength As Single
        Dim sngLengthInFeet As Single
        Dim strCutDownType As String
        Dim strCutDownValueComparingLookupKey As String
        Dim strTotalLineal As String
        Dim strPartLength As String
        Dim sngBoxQty As Single
        Dim sngSawbladeCostPerFoot As Single
        Dim sngExceptionMultiplier As Single
        Dim sngExceptionPopuptoApply As Single
        Dim sngExceptionSubtractresult As Single
        Dim strPartOption As String

        ' The price book ID is passed to every LookupPricingDim call, so all cost multipliers come
        ' from the same book.
        intPriceBookID = GetPriceBookID(oWindow.LibraryObject)

        blnUseComponentPricingFromCost = CC_UseComponentPricingFromCost(oWindow)

        ' Of these category flags, the weatherstrip ones (blnWstp, blnDoorWeatherstrip and
        ' blnWindowWeatherstrip) decide which pricing blocks run further down.
        blnIdealComponentPartsCoilStock = CC_IsStandAloneComponentPartsCoilStock(oWindow)
        blnClips = CC_IsStandAloneComponentPartsClips(oWindow)
        blnScrews = CC_IsStandAloneComponentPartsScrews(oWindow)
        blnSilicone = CC_IsStandAloneComponentPartsSilicone(oWindow)
        blnStain = CC_IsStandAloneComponentPartsStain(oWindow)
        blnHinges = CC_IsStandAloneComponentPartsHinges(oWindow)
        blnStrikes = CC_IsStandAloneComponentPartsDoorStrikes(oWindow)
        blnHandleSets = CC_IsStandAloneComponentPartsDoorHandleSets(oWindow)
        blnDoorHardware = CC_IsStandAloneComponentPartsDoorLockingHardware(oWindow)
        blnWindowRollerBlocks = CC_IsStandAloneComponentPartsWindowOperatingHardware(oWindow)
        blnDoorHinges = CC_IsStandAloneComponentPartsDoorHinges(oWindow)
        blnWstp = CC_IsStandAloneComponentPartsWstp(oWindow)
        blnDoorWeatherstrip = CC_IsStandAloneComponentPartsDoorWeatherstrip(oWindow)
        blnWindowWeatherstrip = CC_IsStandAloneComponentPartsWindowWeatherstrip(oWindow)

        blnUseAdditionalItems1Screws = CC_UseAdditionalItems1Screws(oWindow)


        ' These are back-end answer values from the "Component Parts" group. strUnitOfMeasure is
        ' later replaced by the item master UOM when that row has one, and strSize is read again
        ' in the weatherstrip block.
        strSeries = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Component Series", True)
        strSInch = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Component Product", True)
        strType = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Type", True)
        strColor = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Color", True)
        strScrewColor = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Screw Color", True)
        strUnitOfMeasure = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Unit of Measure", True)
        strBoxQty = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Box Quantity", True)
        strPartNumber = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Part Number", True)

        strSize = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Size", True)

        strClipType = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Clip Type", True)
        strWidth = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Width", True)
        strFinishType = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Finish Type", True)
        strDiameter = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Diameter", True)
        strLength = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Length", True)
        strHeadDriveType = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Head Drive Type", True)
        strHeadShape = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Head Shape", True)
        strScrewType = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Thread Type", True)
        strMaterial = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Material", True)
        strVerticalOperation = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Unit Operation", True)
        strPanelThickness = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Panel Thickness", True)
        strSilHinType = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Hinge Type", True)
        strSilHinPan = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Panel Hinging (door pulled toward you)", True)
        strHingeColor = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Hinge Color", True)
        strHardwareType = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Hardware Type", True)
        strHardwareSetType = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "HandleSetComponent", True)
        strActivePanel = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Active Panel", True)
        strDoorEscutcheonPlate = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Door Escutcheon Plate", True)
        strDoorHandleType = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Door Handle Type", True)
        strHardwareColor = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Color", True)
        strADAAnswer = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "ADA Universal Design Approved", True)
        strWeatherstripType = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Weatherstrip Type", True)
        strAttachedWithAnswer = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "This Part is Attached To or Associated With", True)

        ' The quantity defaults to 1. Configured hardware parts take the Component Parts quantity.
        ' By-part-number parts then take the "Part" group quantity when that group and question
        ' exist, so that value wins when both flags are set.
        sngConfiguredPartQty = 1
        blnConfiguredHardwareParts = CC_IsStandAloneConfiguredHardwareParts(oWindow)
        blnByPartNumber = CC_IsByPartNumber(oWindow)
        If blnConfiguredHardwareParts = True Then
            sngConfiguredPartQty = oWindow.QuestionGroups("Component Parts").Questions("Quantity").CurrentFloatValue
        End If
        If blnByPartNumber = True Then
            If Not oWindow.QuestionGroups("Part") Is Nothing Then
                If Not oWindow.QuestionGroups("Part").Questions("Quantity") Is Nothing Then
                    sngConfiguredPartQty = oWindow.QuestionGroups("Part").Questions("Quantity").CurrentFloatValue
                End If
            End If
        End If

        ' These resets give every lookup and total a known starting value. Several later checks,
        ' such as sngOverheadCost = 0 and sngPartPriceTotal <> 0, depend on these zeros.
        strCostExceptionPaint = ""
        sngPartLengthInFeet = 0
        str0Table = ""
        str1Table = ""
        blnUsePriceCalcs = False
        blnCutAdjPopulated = False
        blnCostExceptions = False
        blnPaintExceptions = False
        ' The two exception flags pick the route. With neither set, the item master cost route
        ' runs. With only the cost exception set, the resell price is used. With the paint
        ' exception set, the paint route prices the part whether or not the cost exception is also
        ' set.
        blnCostException = CC_ComponentCostException(oWindow)
        If blnCostException = True Then
            blnCostExceptions = True
        End If
        blnPaintException = CC_ComponentCostExceptionPaint(oWindow)
        If blnPaintException = True Then
            blnPaintExceptions = True
        End If
        strOptionPart = ""
        ' The part number read here replaces the back-end answer read earlier. By-part-number
        ' parts use the "Part" group, and others use the Component Parts question. If the question
        ' is missing, the earlier answer stays. Only the non-by-part-number branch also records
        ' strOptionPart.
        If blnByPartNumber = True Then
            If Not oWindow.QuestionGroups("Part") Is Nothing Then
                If Not oWindow.QuestionGroups("Part").Questions("Part Number") Is Nothing Then
                    strPartNumber = oWindow.QuestionGroups("Part").Questions("Part Number").CurrentStringValue
                End If
            End If
        Else
            If Not oWindow.QuestionGroups("Component Parts").Questions("Part Number") Is Nothing Then
                strPartNumber = oWindow.QuestionGroups("Component Parts").Questions("Part Number").CurrentStringValue
                strOptionPart = strPartNumber
            End If
        End If
        sngCalcdATCCost = 0
        sngMetalCost = 0
        sngOverheadCost = 0
        sngOverheadAdder = 0
        sngCostMultiplier = 0
        sngTotalPrice = 0
        sngTotalCost = 0

        ' Cost route, taken only when neither exception flag is set.
        If blnCostExceptions = False And blnPaintExceptions = False Then
            ' An empty part number cannot be matched in the item masters, so the function leaves
            ' here and returns 0.
            If strPartNumber = "" Then Exit Function

            ' The two named hardware part numbers take their metal cost from shared custom values
            ' instead of the item master row. For panel thicknesses of 2 1/8" or 2 1/4", the
            ' matching extender cost is added to that metal cost.
            If strPartNumber = "Hardware-Baldwin" Then
                sngMetalCost = CSSharedFunctions.CustomValue("GetBaldwinHardwareCost", oWindow.ParentCommon, oWindow)
                If strPanelThickness = "2 1/8""" Or strPanelThickness = "2 1/4""" Then
                    sngMetalCost = sngMetalCost + CSSharedFunctions.CustomValue("GetBaldwinHardwareExtenderCost", oWindow.ParentCommon, oWindow)
                End If
            ElseIf strPartNumber = "Hardware-AshleyNorton" Then
                sngMetalCost = CSSharedFunctions.CustomValue("GetAshleyNortonHardwareCost", oWindow.ParentCommon, oWindow)
                If strPanelThickness = "2 1/8""" Or strPanelThickness = "2 1/4""" Then
                    sngMetalCost = sngMetalCost + CSSharedFunctions.CustomValue("GetAshleyNortonHardwareExtenderCost", oWindow.ParentCommon, oWindow)
                End If
            Else
                ' This reads MaterialCost from the first item master row whose Code equals the
                ' part number, with quotes escaped through EscapeForSQL. If no row is found or the
                ' value is NULL, sngMetalCost stays 0, which later sets the 999998 marker.
                Dim oMaterialCostDataSet As DataTable = Nothing
                Dim strMaterialCostSQLStmt As String = ""
                strMaterialCostSQLStmt = "SELECT [MaterialCost] FROM [Milenix_ItemMasters]"
                strMaterialCostSQLStmt &= " WHERE [Code] = '" & EscapeForSQL(strPartNumber) & "'"

                FillAttributeDataset(strMaterialCostSQLStmt, oMaterialCostDataSet)
                If Not oMaterialCostDataSet Is Nothing _
                        AndAlso oMaterialCostDataSet.Rows.Count > 0 Then
                    If Not IsDBNull(oMaterialCostDataSet.Rows(0)("MaterialCost")) Then
                        sngMetalCost = oMaterialCostDataSet.Rows(0)("MaterialCost")
                    End If
                End If
            End If

            ' OverheadCost is read from the same item master row. A missing row or a NULL value
            ' leaves it at 0, which triggers the multiplier fallback below.
            Dim oOverheadCostDataSet As DataTable = Nothing
            Dim strOverheadCostSQLStmt As String = ""
            strOverheadCostSQLStmt = "SELECT [OverheadCost] FROM [Milenix_ItemMasters]"
            strOverheadCostSQLStmt &= " WHERE [Code] = '" & EscapeForSQL(strPartNumber) & "'"

            FillAttributeDataset(strOverheadCostSQLStmt, oOverheadCostDataSet)
            If Not oOverheadCostDataSet Is Nothing _
                    AndAlso oOverheadCostDataSet.Rows.Count > 0 Then
                If Not IsDBNull(oOverheadCostDataSet.Rows(0)("OverheadCost")) Then
                    sngOverheadCost = oOverheadCostDataSet.Rows(0)("OverheadCost")
                End If
            End If

            ' When no overhead is stored, overhead becomes metal cost times the
            ' "OverheadMultiplier" value from lookup table 351. For example, a metal cost of 10
            ' with a multiplier of 0.25 gives an overhead of 2.5.
            If sngOverheadCost = 0 Then
                strLookupValue = "OverheadMultiplier"
                str0Table = "-"
                str1Table = "-"

                sngOverheadAdder = PK_LookupAttribute(oWindow, "351", strLookupValue, str0Table, str1Table)
                sngOverheadCost = sngMetalCost * sngOverheadAdder
            End If

            ' Continuing that example, the calculated cost is 10 + 2.5 = 12.5.
            sngCalcdATCCost = sngMetalCost + sngOverheadCost

            ' The item master UOM replaces the UOM answer, so the each/pair/kit/set test below
            ' uses the stored unit whenever one exists.
            Dim oItemmasterDimsDataSet As DataTable = Nothing
            Dim strItemmasterUOMSQLStmt As String = ""
            strItemmasterUOMSQLStmt = "SELECT [UOM] FROM [Milenix_ItemMasters]"
            strItemmasterUOMSQLStmt &= " WHERE [Code] = '" & EscapeForSQL(strPartNumber) & "'"

            FillAttributeDataset(strItemmasterUOMSQLStmt, oItemmasterDimsDataSet)
            If Not oItemmasterDimsDataSet Is Nothing _
                    AndAlso oItemmasterDimsDataSet.Rows.Count > 0 Then
                If Not IsDBNull(oItemmasterDimsDataSet.Rows(0)("UOM")) Then
                    strUnitOfMeasure = oItemmasterDimsDataSet.Rows(0)("UOM")
                End If
            End If

            'Bypass all "EACH" uoms requiring an extended cost
            If strUnitOfMeasure.Contains("EACH") = False And strUnitOfMeasure.Contains("Each") = False _
                    And strUnitOfMeasure.Contains("Pair") = False And strUnitOfMeasure.Contains("PAIR") = False _
                    And strUnitOfMeasure.Contains("Kit") = False And strUnitOfMeasure.Contains("KIT") = False _
                    And strUnitOfMeasure.Contains("Set") = False And strUnitOfMeasure.Contains("SET") = False Then

                ' For length-based units, the dividend is the item master Length divided by the
                ' calculated cost. The cost is recalculated from it only when sngPartLengthInFeet
                ' is above 0. Otherwise the cost stays as metal plus overhead.
                Dim sngLengthCalcDividend As Single = 0
                Dim oItemMasterLengthDataSet As DataTable = Nothing
                Dim strItemMasterLengthSQLStmt As String = ""
                Dim sngItemMastersLength As Single
                strItemMasterLengthSQLStmt = "SELECT [Length] FROM [Milenix_ItemMasters]"
                strItemMasterLengthSQLStmt &= " WHERE [Code] = '" & EscapeForSQL(strPartNumber) & "'"

                FillAttributeDataset(strItemMasterLengthSQLStmt, oItemMasterLengthDataSet)
                If Not oItemMasterLengthDataSet Is Nothing _
                        AndAlso oItemMasterLengthDataSet.Rows.Count > 0 Then
                    If Not IsDBNull(oItemMasterLengthDataSet.Rows(0)("Length")) Then
                        sngItemMastersLength = oItemMasterLengthDataSet.Rows(0)("Length")
                        sngLengthCalcDividend = sngItemMastersLength / sngCalcdATCCost
                    End If
                End If

                If sngPartLengthInFeet > 0 Then
                    sngCalcdATCCost = sngLengthCalcDividend * sngPartLengthInFeet
                End If
            End If

            ' A metal cost of 0 (for example, no item master row) or any cost above 999997 marks
            ' the part as unpriceable. The 999998 value then stops every markup step that follows.
            If sngMetalCost > 999997 Or sngMetalCost = 0 Or sngOverheadCost > 999997 Or sngMetalCost = 0 Then
                sngCalcdATCCost = 999998
            End If

            ' Weatherstrip and door weatherstrip parts skip pricing here because the length-based
            ' block below prices them. Window weatherstrip is priced here and then re-priced
            ' below.
            If blnWstp = False And blnDoorWeatherstrip = False Then
                If sngCalcdATCCost < 999998 Then
                    blnUsePriceCalcs = True
                    ' Example: a cost of 12.5 times a quantity of 4 gives a total cost of 50. That
                    ' total is passed to LookupPricingDim with the "Cost" dimension, table "84"
                    ' and the price book. With a multiplier of 1.8, the price would be 90.
                    sngTotalCost = sngCalcdATCCost * sngConfiguredPartQty
                    strPartDimUnit = "Cost"
                    sngCostMultiplier = LookupPricingDim(strPartDimUnit, "84", 0, sngTotalCost, oPricingRetCode, intPriceBookID)
                    sngTotalPrice = sngTotalCost * sngCostMultiplier
                    sngPartPriceTotal = sngTotalPrice
                End If
            End If
        End If

        ' Length-based pricing for weatherstrip parts. It starts from sngCalcdATCCost left by the
        ' cost route, which is 0 when that route did not run. Its result replaces any earlier
        ' total at the end of the block.
        If blnWstp = True Or blnDoorWeatherstrip = True Or blnWindowWeatherstrip = True Then
            strOptionPart = ""
            blnVariouspartsatUOMOptionThree = False
            sngPricePer = sngCalcdATCCost
            strSize = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Size", True)

            ' The part number is re-read from Component Parts even for by-part-number parts, so
            ' the part-length lookup below uses that question's value.
            If Not oWindow.QuestionGroups("Component Parts").Questions("Part Number") Is Nothing Then
                strPartNumber = oWindow.QuestionGroups("Component Parts").Questions("Part Number").CurrentStringValue
                strOptionPart = strPartNumber
            End If

            ' Pricing runs only when the cost route did not set the 999998 marker. Otherwise
            ' sngPricePer keeps the marker value and becomes the total.
            If sngCalcdATCCost < 999998 Then
                sngPricePer = sngCalcdATCCost
                ' These answers come straight from the question objects, not from back-end values.
                ' Both questions are assumed to exist in the Component Parts group.
                strPartDimUnitAnswer = oWindow.QuestionGroups("Component Parts").Questions("Component Part Unit of Measure").CurrentStringValue
                vntPartLengthAnswer = oWindow.QuestionGroups("Component Parts").Questions("Specify Part Length").CurrentFloatValue

                ' Units without EACH/each/Each/PAIR are priced per foot. The cost is treated as a
                ' per-foot rate and multiplied by the length the user asked for.
                If strPartDimUnitAnswer.Contains("EACH") = False And strPartDimUnitAnswer.Contains("each") = False And strPartDimUnitAnswer.Contains("Each") = False And strPartDimUnitAnswer.Contains("PAIR") = False Then
                    If strSize = "Specify in Inches" Then
                        ' Inches convert to feet. For example, 30 inches gives 2.5 feet.
                        sngPartLengthInFeet = vntPartLengthAnswer / 12
                    End If

                    If strSize = "Lineal Feet" Then
                        sngPartLengthInFeet = vntPartLengthAnswer
                    End If

                    blnUsePriceCalcs = True
                    ' Example: a per-foot cost of 3 times 2.5 feet gives 7.5, and a quantity of 4
                    ' gives a total cost of 30, before the cost multiplier is applied.
                    sngTotalLineal = sngCalcdATCCost * sngPartLengthInFeet
                    sngTotalCost = sngTotalLineal * sngConfiguredPartQty
                    strPartDimUnit = "Cost"
                    sngCostMultiplier = LookupPricingDim(strPartDimUnit, "84", 0, sngTotalCost, oPricingRetCode, intPriceBookID)
                    sngTotalPrice = sngTotalCost * sngCostMultiplier
                    sngPartPriceTotal = sngTotalPrice
                    sngPricePer = sngPartPriceTotal

                ElseIf strPartDimUnitAnswer.Contains("EACH") = True Or strPartDimUnitAnswer.Contains("each") = True Or strPartDimUnitAnswer.Contains("Each") = True Or strPartDimUnitAnswer.Contains("PAIR") = True Then

                    ' Each/pair units: the cost applies to a whole stock piece and is prorated to
                    ' the requested length. The Size answer sets the requested length in feet the
                    ' same way as in the per-foot branch.
                    If strSize = "Specify in Inches" Then
                        sngPartLengthInFeet = vntPartLengthAnswer / 12
                    End If

                    If strSize = "Lineal Feet" Then
                        sngPartLengthInFeet = vntPartLengthAnswer
                    End If

                    ' With no Size answer there is no requested length, so the flat per-piece cost
                    ' is used further down.
                    If strSize = "" Then
                        blnVariouspartsatUOMOptionThree = True
                    End If

                    ' This fetches the stock piece length for the part. When the text contains
                    ' "|", its last character is dropped, so "96|" becomes "96". The text is then
                    ' converted to a number in inches.
                    strPartLength = PKPartsReturnPartLength(oWindow, strPartNumber)

                    strTotalLineal = strPartLength

                    If strTotalLineal.Contains("|") = True Then
                        strTotalLineal = strTotalLineal.Substring(0, strTotalLineal.Length - 1)
                    End If

                    sngTotalLength = CSng(Frac2Num(strTotalLineal)) 'Based On Total Not On UOM
                    sngLengthInFeet = sngTotalLength / 12

                    ' Requests shorter than one foot are billed as a full foot at the flat
                    ' per-piece cost. Setting both lengths to 1 also keeps the cut-down step below
                    ' from running.
                    If sngPartLengthInFeet < 1 And sngPartLengthInFeet > 0 Then
                        sngLengthInFeet = 1
                        sngPartLengthInFeet = 1
                        blnVariouspartsatUOMOptionThree = True
                    End If

                    ' Proration example: a 96-inch stock piece is 8 feet. A cost of 16 gives 16 /
                    ' 8 = 2 per foot, and 2.5 feet requested gives 5. In the flat case,
                    ' sngPricePer keeps the unprorated cost.
                    If blnVariouspartsatUOMOptionThree = False Then
                        sngBoxQty = sngPricePer / sngLengthInFeet
                        sngPricePer = sngBoxQty * sngPartLengthInFeet
                    ElseIf blnVariouspartsatUOMOptionThree = True Then
                        sngSawbladeCostPerFoot = sngPricePer
                        sngPricePer = sngSawbladeCostPerFoot
                    End If

                    blnUsePriceCalcs = True

                    ' The prorated or flat cost is multiplied by the quantity, then marked up
                    ' through the same cost multiplier lookup. sngPricePer now holds the marked-up
                    ' price.
                    sngTotalCost = sngPricePer * sngConfiguredPartQty
                    strPartDimUnit = "Cost"
                    sngCostMultiplier = LookupPricingDim(strPartDimUnit, "84", 0, sngTotalCost, oPricingRetCode, intPriceBookID)
                    sngTotalPrice = sngTotalCost * sngCostMultiplier
                    sngPartPriceTotal = sngTotalPrice
                    sngPricePer = sngPartPriceTotal

                    ' Reset the cut-down state for this part. A lookup factor of 1 adds nothing
                    ' when the table value is not numeric.
                    blnCutOPCTo2 = False
                    strCutDownType = ""
                    strCutDownValueComparingLookupKey = ""
                    sngLookupResults = 1
                    sngCutStockATCCost = 0

                    ' A cut-down surcharge applies when the requested length differs from the
                    ' stock length and the flat per-piece case is not in effect. With an empty
                    ' Size answer the lengths always differ, but the flat case blocks the
                    ' surcharge.
                    If sngPartLengthInFeet <> sngLengthInFeet Then
                        blnCutOPCTo2 = True

                        If blnCutOPCTo2 = True And blnVariouspartsatUOMOptionThree = False Then
                            If blnCutOPCTo2 = True Then
                                strCutDownType = "Cutdown"
                                str0Table = "-"
                                str1Table = "-"
                                ' The "Cutdown" factor from table 351 scales the marked-up price.
                                ' For example, a factor of 1.15 on a price of 20 adds 3, giving
                                ' 23. A non-numeric result leaves the factor at 1 and the price
                                ' unchanged.
                                strCutDownValueComparingLookupKey = PK_LookupAttribute(oWindow, "351", strCutDownType, str0Table, str1Table)
                                If IsNumeric(strCutDownValueComparingLookupKey) Then sngLookupResults = CSng(strCutDownValueComparingLookupKey)
                                sngCutStockATCCost = (sngPricePer * sngLookupResults) - sngPricePer
                                sngPricePer = sngPricePer + sngCutStockATCCost
                            End If
                        End If
                    End If
                End If
            End If

            ' The weatherstrip result always replaces sngPartPriceTotal, including the 999998
            ' marker when pricing was skipped.
            sngPartPriceTotal = sngPricePer
        End If

        ' Cost exception route: the item master ResellPrice is used directly as a unit price, with
        ' no overhead and no cost multiplier. A missing row or a NULL value leaves the unit price
        ' at 0.
        If blnCostExceptions = True And blnPaintExceptions = False Then
            If Not strPartNumber = "" Then

                sngExceptionMultiplier = 0
                sngExceptionPopuptoApply = 0
                sngExceptionSubtractresult = 0

                str0Table = "-"
                str1Table = "-"

                Dim oItemMastersCostExcptLookupDataSet As DataTable = Nothing
                Dim strItemMastersCostExcptLookupSQLStmt As String = ""
                strItemMastersCostExcptLookupSQLStmt = "SELECT [ResellPrice] FROM [Milenix_ItemMasters]"
                strItemMastersCostExcptLookupSQLStmt &= " WHERE [Code] = '" & EscapeForSQL(strPartNumber) & "'"

                FillAttributeDataset(strItemMastersCostExcptLookupSQLStmt, oItemMastersCostExcptLookupDataSet)
                If Not oItemMastersCostExcptLookupDataSet Is Nothing _
                        AndAlso oItemMastersCostExcptLookupDataSet.Rows.Count > 0 Then
                    If Not IsDBNull(oItemMastersCostExcptLookupDataSet.Rows(0)("ResellPrice")) Then
                        sngExceptionMultiplier = oItemMastersCostExcptLookupDataSet.Rows(0)("ResellPrice")
                    End If
                End If

                ' Example: a resell price of 12.5 times a quantity of 4 gives a total of 50.
                sngExceptionPopuptoApply = sngExceptionMultiplier * sngConfiguredPartQty
                sngPartPriceTotal = sngExceptionPopuptoApply

            End If
        End If

        ' Zero totals skip rounding, so the final check can still turn them into 999998.
        If sngPartPriceTotal <> 0 Then
            sngPartPriceTotal = SharedLibrary.MathHelpers.Round(sngPartPriceTotal, 0.05, CommonLibrary.GeneralMath.RoundDirection.Nearest)
        End If

        'Paint
        If blnPaintExceptions = True Then
            ' Paint route: table 347, keyed by the part number, supplies a linked option part code
            ' whose costs price the paint. An empty lookup result leaves the function without a
            ' price, so it returns 0.
            If Not strPartNumber = "" Then
                strPartOption = "-"
                strPartOption = PK_LookupAttribute(oWindow, "347", strPartNumber, "-", "-")
                If strPartOption = "" Then
                    Exit Function
                End If
                ' Material and overhead costs come from the option part's item master row. The UOM
                ' and Description checks further down use the original part number instead.
                Dim oMaterialCostDataSet As DataTable = Nothing
                Dim strMaterialCostSQLStmt As String = ""
                strMaterialCostSQLStmt = "SELECT [MaterialCost] FROM [Milenix_ItemMasters]"
                strMaterialCostSQLStmt &= " WHERE [Code] = '" & EscapeForSQL(strPartOption) & "'"

                FillAttributeDataset(strMaterialCostSQLStmt, oMaterialCostDataSet)
                If Not oMaterialCostDataSet Is Nothing _
                        AndAlso oMaterialCostDataSet.Rows.Count > 0 Then
                    If Not IsDBNull(oMaterialCostDataSet.Rows(0)("MaterialCost")) Then
                        sngMetalCost = oMaterialCostDataSet.Rows(0)("MaterialCost")
                    End If
                End If

                Dim oOverheadCostDataSet As DataTable = Nothing
                Dim strOverheadCostSQLStmt As String = ""
                strOverheadCostSQLStmt = "SELECT [OverheadCost] FROM [Milenix_ItemMasters]"
                strOverheadCostSQLStmt &= " WHERE [Code] = '" & EscapeForSQL(strPartOption) & "'"

                FillAttributeDataset(strOverheadCostSQLStmt, oOverheadCostDataSet)
                If Not oOverheadCostDataSet Is Nothing _
                        AndAlso oOverheadCostDataSet.Rows.Count > 0 Then
                    If Not IsDBNull(oOverheadCostDataSet.Rows(0)("OverheadCost")) Then
                        sngOverheadCost = oOverheadCostDataSet.Rows(0)("OverheadCost")
                    End If
                End If


                ' As in the cost route, a missing overhead becomes metal cost times the
                ' "OverheadMultiplier" value from table 351.
                If sngOverheadCost = 0 Then
                    strLookupValue = "OverheadMultiplier"
                    str0Table = "-"
                    str1Table = "-"
                    sngOverheadAdder = PK_LookupAttribute(oWindow, "351", strLookupValue, str0Table, str1Table)
                    sngOverheadCost = sngMetalCost * sngOverheadAdder
                End If

                sngCalcdATCCost = sngMetalCost + sngOverheadCost

                ' As in the cost route, a zero metal cost or any cost above 999997 sets the
                ' unpriceable marker.
                If sngMetalCost > 999997 Or sngMetalCost = 0 Or sngOverheadCost > 999997 Or sngMetalCost = 0 Then
                    sngCalcdATCCost = 999998
                End If

                If sngCalcdATCCost <> 999998 Then

                    Dim strPaintDivisorSwitch As String
                    Dim strPaintGallon As String
                    Dim strPaintGallonOunceDivision As String

                    Dim sngPaintDivisor As Single
                    Dim sngOunceOrQuart As Single

                    ' The divisor key is fixed. The multiplier key defaults to "Quart" and is
                    ' replaced below when the unit or description matches a known size.
                    strPaintDivisorSwitch = "PaintGallonOunceDivider"
                    str0Table = "-"
                    str1Table = "-"
                    strPaintGallon = "Quart"
                    strPaintGallonOunceDivision = ""
                    strMaterialCostSQLStmt = ""
                    ' The same DataTable variable is refilled with the paint part's UOM and then
                    ' its Description. A missing value leaves the UOM answer or an empty
                    ' description in place.
                    strMaterialCostSQLStmt = "SELECT [UOM] FROM [Milenix_ItemMasters]"
                    strMaterialCostSQLStmt &= " WHERE [Code] = '" & EscapeForSQL(strPartNumber) & "'"

                    FillAttributeDataset(strMaterialCostSQLStmt, oMaterialCostDataSet)
                    If Not oMaterialCostDataSet Is Nothing _
                            AndAlso oMaterialCostDataSet.Rows.Count > 0 Then
                        If Not IsDBNull(oMaterialCostDataSet.Rows(0)("UOM")) Then
                            strUnitOfMeasure = oMaterialCostDataSet.Rows(0)("UOM")
                        End If
                    End If

                    strMaterialCostSQLStmt = ""
                    strMaterialCostSQLStmt = "SELECT [Description] FROM [Milenix_ItemMasters]"
                    strMaterialCostSQLStmt &= " WHERE [Code] = '" & EscapeForSQL(strPartNumber) & "'"

                    FillAttributeDataset(strMaterialCostSQLStmt, oMaterialCostDataSet)
                    If Not oMaterialCostDataSet Is Nothing _
                            AndAlso oMaterialCostDataSet.Rows.Count > 0 Then
                        If Not IsDBNull(oMaterialCostDataSet.Rows(0)("Description")) Then
                            strPaintGallonOunceDivision = oMaterialCostDataSet.Rows(0)("Description")
                        End If
                    End If

                    ' The UOM is checked first: any unit containing QUART uses "QuartMultiplier".
                    ' Otherwise a description containing 2OZ or 3OZ picks the ounce multiplier,
                    ' checked in that order.
                    If strUnitOfMeasure.Contains("QUART") = True Then
                        strPaintGallon = "QuartMultiplier"
                    ElseIf strPaintGallonOunceDivision.Contains("2OZ") = True Then
                        strPaintGallon = "2ozMultiplier"
                    ElseIf strPaintGallonOunceDivision.Contains("3OZ") = True Then
                        strPaintGallon = "3ozMultiplier"
                    End If

                    ' Both factors come from table 351. Example: a cost of 40 with a divisor of
                    ' 128 and a multiplier of 2 gives 40 / 128 × 2 = 0.625.
                    sngPaintDivisor = PK_LookupAttribute(oWindow, "351", strPaintDivisorSwitch, str0Table, str1Table)
                    sngOunceOrQuart = PK_LookupAttribute(oWindow, "351", strPaintGallon, str0Table, str1Table)
                    sngCalcdATCCost = sngCalcdATCCost / sngPaintDivisor
                    sngCalcdATCCost = sngCalcdATCCost * sngOunceOrQuart
                End If
                ' The paint cost is multiplied by the quantity and marked up like the cost route.
                ' It is rounded here because the general rounding step above has already run. If
                ' this branch is skipped, the earlier total stands.
                If sngCalcdATCCost < 999998 Then
                    blnUsePriceCalcs = True
                    sngTotalCost = sngCalcdATCCost * sngConfiguredPartQty
                    strPartDimUnit = "Cost"
                    sngCostMultiplier = LookupPricingDim(strPartDimUnit, "84", 0, sngTotalCost, oPricingRetCode, intPriceBookID)
                    sngTotalPrice = sngTotalCost * sngCostMultiplier
                    sngPartPriceTotal = sngTotalPrice
                    If sngPartPriceTotal <> 0 Then
                        sngPartPriceTotal = SharedLibrary.MathHelpers.Round(sngPartPriceTotal, 0.05, CommonLibrary.GeneralMath.RoundDirection.Nearest)
                    End If
                End If
            End If
        End If

        ' A part number with no positive price returns the 999998 marker rather than 0 or a
        ' negative value. An empty part number skips this block, so the function returns 0.
        If strPartNumber <> "" Then
            If sngPartPriceTotal <= 0 Then
                sngPartPriceTotal = 999998
            End If
            Return sngPartPriceTotal
        End If

    End Function

#End Region

End Class
