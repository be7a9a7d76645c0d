Imports WeltaRia
Imports TormeVex
Imports System
Imports System.Math
Imports WeltaRia.PKLibrary.PKModuleVariables
Imports WeltaRia.PKLibrary.CustomDatabaseAccess
Imports WeltaRia.PKLibrary.CSSharedFunctions
Imports WeltaRia.PKLibrary.CommonConstants
Partial Public Class BillOfMaterials_Screens
    Inherits VSAPKLibrary

#Region "Screen Methods"
    ''' <summary>
    ''' Adds price, cost, product codes, color codes, fastener and handle locations, the stock
    ''' screen result and the purchase description to the screen part. It may also rewrite the part
    ''' and assembly product type, and adds a flipped call size to the unit.
    ''' </summary>
    Private Sub ScreenAssemblyInfo(ByVal oWindow As AWindow, ByVal oScreenAssembly As MultilevelBom, ByVal oScreenPart As MultilevelBomPart)
        Dim uofm_Row As MultilevelBomInstructionList = New MultilevelBomInstructionList()
        Dim params As Object()

        Dim sPartID As String = ""
        Dim InstructionList As MultilevelBomInstructionList

        Dim PartTypeMI As MultilevelBomInstruction
        Dim bIsVinylProduct As Boolean
        Dim bIsLatitudeProduct As Boolean
        Dim bIsSingleSlider As Boolean
        Dim bIsDevServer As Boolean
        Dim bIsComponentPartsScreen As Boolean
        Dim bIsCottageSplit As Boolean

        Dim sScreenPlungerPinLeftOSVTopLocation As String
        Dim sScreenPlungerPinLeftOSVBottomLocation As String
        Dim sScreenPlungerPinRightOSVTopLocation As String
        Dim sScreenPlungerPinRightOSVBottomLocation As String
        Dim sScreenPlungerPinLeftOSVPinLocation As String
        Dim sScreenPlungerPinRightOSVPinLocation As String
        Dim sScreenSpecialHandleLocation As String
        Dim sScreenPlungerPinLeftTop As String
        Dim sScreenPlungerPinLeftBottom As String
        Dim sScreenPlungerPinRightTop As String
        Dim sScreenPlungerPinRightBottom As String
        Dim sScreenPlungerPinLeft As String
        Dim sScreenPlungerPinRight As String
        Dim sScreenSpecialHandleLocationInstructionValue As String
        Dim sScreenPlungerHandleLocationInstructionValue As String
        Dim sScreenPlungerPinLeftInstructionValue As String
        Dim sScreenPlungerPinRightInstructionValue As String
        Dim sScreenPlungerPinLeftTopInstructionValue As String
        Dim sScreenPlungerPinLeftBottomInstructionValue As String
        Dim sScreenPlungerPinRightTopInstructionValue As String
        Dim sScreenPlungerPinRightBottomInstructionValue As String
        Dim sSeries As String
        Dim sComponentProduct As String
        Dim sUnitSize As String = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen(s) Applied", True)
        Dim sUnitType As String = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True)
        Dim sUnitReverseOperation As String = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Reverse Operation", True)
        Dim bIsFlippedVinylScreen As Boolean = False

        bIsVinylProduct = CC_IsVinyl(oWindow)
        bIsLatitudeProduct = CC_IsLatitude(oWindow)
        bIsSingleSlider = CC_IsSingleSlider(oWindow)
        bIsDevServer = CC_IsUserOnDevServer(oWindow)
        ' These defaults stand unless a component-parts screen replaces them. The vinyl branch
        ' therefore writes "N/A" fastener and handle values for ordinary screens.
        sScreenPlungerPinLeftTop = "N/A"
        sScreenPlungerPinLeftBottom = "N/A"
        sScreenPlungerPinRightTop = "N/A"
        sScreenPlungerPinRightBottom = "N/A"
        sScreenPlungerPinLeft = "N/A"
        sScreenPlungerPinRight = "N/A"
        sScreenPlungerPinLeftOSVTopLocation = "N/A"
        sScreenPlungerPinLeftOSVBottomLocation = "N/A"
        sScreenPlungerPinRightOSVTopLocation = "N/A"
        sScreenPlungerPinRightOSVBottomLocation = "N/A"
        sScreenPlungerPinLeftOSVPinLocation = "N/A"
        sScreenPlungerPinRightOSVPinLocation = "N/A"
        sScreenPlungerPinLeftTopInstructionValue = "N/A"
        sScreenPlungerPinLeftBottomInstructionValue = "N/A"
        sScreenPlungerPinRightTopInstructionValue = "N/A"
        sScreenPlungerPinRightBottomInstructionValue = "N/A"
        sScreenPlungerPinLeftInstructionValue = "N/A"
        sScreenPlungerPinRightInstructionValue = "N/A"
        sScreenPlungerHandleLocationInstructionValue = "N/A"
        sScreenSpecialHandleLocationInstructionValue = "N/A"
        sScreenSpecialHandleLocation = "N/A"
        sSeries = ""
        sComponentProduct = ""
        bIsComponentPartsScreen = CC_IsStandAloneComponentPartsScreen(oWindow)
        ' Stand-alone component-parts screens take series, product, unit type and reverse
        ' operation from the Component Parts group. The flags below are only ever set to True here
        ' and never cleared.
        If bIsComponentPartsScreen = True Then
            sComponentProduct = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Component Product", True)
            sSeries = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Component Series", True)
            sUnitType = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True)
            sUnitReverseOperation = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Reverse Operation", True)
            If sSeries = "Latitude Series" Then bIsLatitudeProduct = True
            ' For component-parts screens, these four series count as vinyl.
            If sSeries = "Latitude Series" Or sSeries = "Windquest Series" Or sSeries = "Teutonic Series" Or sSeries = "Forgent Series" Then bIsVinylProduct = True
            If sComponentProduct.Contains("Single Slider") Then bIsSingleSlider = True
            Dim sHandleType As String = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Plunger/Pin Location", True)
            Dim sHandleLocation As String = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Handle Location", True)
            Dim CrossbarLocationInstructionValue As String = ""
            Dim sScreenPlungerPinLeftOSVTopLocation_CPScreen As String = ""
            Dim sScreenPlungerPinLeftOSVBottomLocation_CPScreen As String = ""
            Dim sScreenPlungerPinRightOSVTopLocation_CPScreen As String = ""
            Dim sScreenPlungerPinRightOSVBottomLocation_CPScreen As String = ""
            Dim sScreenPlungerPinLeftOSVPinLocation_CPScreen As String = ""
            Dim sScreenPlungerPinRightOSVPinLocation_CPScreen As String = ""
            Dim sScreenSpecialHandleLocationInstructionValue_CPScreen As String = ""
            Dim oQuestionGroup As QuestionGroup = oWindow.QuestionGroups("Component Parts")
            ' An answer is used only if the question exists, is visible and has text. Otherwise
            ' the local value stays empty and becomes "N/A" further down.
            If Not (oQuestionGroup.Questions("Handle Location") Is Nothing) Then
                If oQuestionGroup.Questions("Handle Location").Visible = True AndAlso oQuestionGroup.Questions("Handle Location").CurrentStringValue.Length > 0 Then
                    sHandleLocation = oQuestionGroup.Questions("Handle Location").CurrentStringValue
                End If
            End If

            If Not (oQuestionGroup.Questions("Special Handle Location") Is Nothing) Then
                If oQuestionGroup.Questions("Special Handle Location").Visible = True AndAlso oQuestionGroup.Questions("Special Handle Location").CurrentStringValue.Length > 0 Then
                    sScreenSpecialHandleLocationInstructionValue_CPScreen = oQuestionGroup.Questions("Special Handle Location").CurrentStringValue
                End If
            End If

            If Not (oQuestionGroup.Questions("Cross Bar Location") Is Nothing) Then
                If oQuestionGroup.Questions("Cross Bar Location").Visible = True AndAlso oQuestionGroup.Questions("Cross Bar Location").CurrentStringValue.Length > 0 Then
                    CrossbarLocationInstructionValue = oQuestionGroup.Questions("Cross Bar Location").CurrentStringValue
                End If
            End If

            If Not (oQuestionGroup.Questions("Left Side OSV - Top Plunger Location") Is Nothing) Then
                If oQuestionGroup.Questions("Left Side OSV - Top Plunger Location").Visible = True AndAlso oQuestionGroup.Questions("Left Side OSV - Top Plunger Location").CurrentStringValue.Length > 0 Then
                    sScreenPlungerPinLeftOSVTopLocation_CPScreen = oQuestionGroup.Questions("Left Side OSV - Top Plunger Location").CurrentStringValue ' 5/26/15 - need these on Fixed Side
                End If
            End If

            If Not (oQuestionGroup.Questions("Left Side OSV - Bottom Plunger Location") Is Nothing) Then
                If oQuestionGroup.Questions("Left Side OSV - Bottom Plunger Location").Visible = True AndAlso oQuestionGroup.Questions("Left Side OSV - Bottom Plunger Location").CurrentStringValue.Length > 0 Then
                    sScreenPlungerPinLeftOSVBottomLocation_CPScreen = oQuestionGroup.Questions("Left Side OSV - Bottom Plunger Location").CurrentStringValue ' 5/26/15 - need these on Fixed Side
                End If
            End If

            If Not (oQuestionGroup.Questions("Right Side OSV - Top Plunger Location") Is Nothing) Then
                If oQuestionGroup.Questions("Right Side OSV - Top Plunger Location").Visible = True AndAlso oQuestionGroup.Questions("Right Side OSV - Top Plunger Location").CurrentStringValue.Length > 0 Then
                    sScreenPlungerPinRightOSVTopLocation_CPScreen = oQuestionGroup.Questions("Right Side OSV - Top Plunger Location").CurrentStringValue  ' 5/26/15 - need these on Fixed Side
                End If
            End If

            If Not (oQuestionGroup.Questions("Right Side OSV - Bottom Plunger Location") Is Nothing) Then
                If oQuestionGroup.Questions("Right Side OSV - Bottom Plunger Location").Visible = True AndAlso oQuestionGroup.Questions("Right Side OSV - Bottom Plunger Location").CurrentStringValue.Length > 0 Then
                    sScreenPlungerPinRightOSVBottomLocation_CPScreen = oQuestionGroup.Questions("Right Side OSV - Bottom Plunger Location").CurrentStringValue ' 5/26/15 - need these on Fixed Side
                End If
            End If

            If Not (oQuestionGroup.Questions("Screen Pin Location-Left OSV") Is Nothing) Then
                If oQuestionGroup.Questions("Screen Pin Location-Left OSV").Visible = True AndAlso oQuestionGroup.Questions("Screen Pin Location-Left OSV").CurrentStringValue.Length > 0 Then
                    sScreenPlungerPinLeftOSVPinLocation_CPScreen = oQuestionGroup.Questions("Screen Pin Location-Left OSV").CurrentStringValue ' 5/26/15 - need these on Fixed Side
                End If
            End If

            If Not (oQuestionGroup.Questions("Screen Pin Location-Right OSV") Is Nothing) Then
                If oQuestionGroup.Questions("Screen Pin Location-Right OSV").Visible = True AndAlso oQuestionGroup.Questions("Screen Pin Location-Right OSV").CurrentStringValue.Length > 0 Then
                    sScreenPlungerPinRightOSVPinLocation_CPScreen = oQuestionGroup.Questions("Screen Pin Location-Right OSV").CurrentStringValue ' 5/26/15 - need these on Fixed Side
                End If
            End If

            sScreenPlungerPinLeftTop = sScreenPlungerPinLeftOSVTopLocation_CPScreen
            sScreenPlungerPinLeftBottom = sScreenPlungerPinLeftOSVBottomLocation_CPScreen
            sScreenPlungerPinRightTop = sScreenPlungerPinRightOSVTopLocation_CPScreen
            sScreenPlungerPinRightBottom = sScreenPlungerPinRightOSVBottomLocation_CPScreen
            sScreenPlungerPinLeft = sScreenPlungerPinLeftOSVPinLocation_CPScreen
            sScreenPlungerPinRight = sScreenPlungerPinRightOSVPinLocation_CPScreen
            If sScreenPlungerPinLeftTop = "" Then sScreenPlungerPinLeftTop = "N/A" ' 5/26/14 - use new questions
            If sScreenPlungerPinLeftBottom = "" Then sScreenPlungerPinLeftBottom = "N/A"
            If sScreenPlungerPinRightTop = "" Then sScreenPlungerPinRightTop = "N/A"
            If sScreenPlungerPinRightBottom = "" Then sScreenPlungerPinRightBottom = "N/A"
            If sScreenPlungerPinLeft = "" Then sScreenPlungerPinLeft = "N/A"
            If sScreenPlungerPinRight = "" Then sScreenPlungerPinRight = "N/A"
            ' The pin and plunger locations reach the instructions only when the plunger/pin
            ' answer contains "Custom". Otherwise they are "N/A" even if the questions were
            ' answered.
            If sHandleType.Contains("Custom") Then
                sScreenPlungerHandleLocationInstructionValue = "Custom Plunger/Pin Locations"  ' this is just for non-SSLAT units - this question doesn't exist for SSLATs
            Else
                sScreenPlungerHandleLocationInstructionValue = "N/A"
            End If
            If sHandleType.Contains("Custom") Then sScreenPlungerPinLeftTopInstructionValue = sScreenPlungerPinLeftTop Else sScreenPlungerPinLeftTopInstructionValue = "N/A"
            If sHandleType.Contains("Custom") Then sScreenPlungerPinLeftBottomInstructionValue = sScreenPlungerPinLeftBottom Else sScreenPlungerPinLeftBottomInstructionValue = "N/A"
            If sHandleType.Contains("Custom") Then sScreenPlungerPinRightTopInstructionValue = sScreenPlungerPinRightTop Else sScreenPlungerPinRightTopInstructionValue = "N/A"
            If sHandleType.Contains("Custom") Then sScreenPlungerPinRightBottomInstructionValue = sScreenPlungerPinRightBottom Else sScreenPlungerPinRightBottomInstructionValue = "N/A"
            If sHandleType.Contains("Custom") Then sScreenPlungerPinLeftInstructionValue = sScreenPlungerPinLeft Else sScreenPlungerPinLeftInstructionValue = "N/A"
            If sHandleType.Contains("Custom") Then sScreenPlungerPinRightInstructionValue = sScreenPlungerPinRight Else sScreenPlungerPinRightInstructionValue = "N/A"
            If sHandleLocation.Contains("Custom") Then sScreenSpecialHandleLocationInstructionValue = "Custom Handle Location" Else sScreenSpecialHandleLocationInstructionValue = "N/A"
            ' The special handle location is carried only when the handle location contains
            ' "Custom".
            If sScreenSpecialHandleLocationInstructionValue.Contains("Custom") Then sScreenSpecialHandleLocation = sScreenSpecialHandleLocationInstructionValue_CPScreen Else sScreenSpecialHandleLocation = "N/A"
        End If

        If Not (oScreenPart.Instructions("Product Type") Is Nothing) Then
            ' A "Flanged 3 Sides" unit drops "Pocket " (with its trailing space) from the product
            ' type. Because of the ElseIf, the Double Hung Bay rename here applies only when that
            ' removal did not happen.
            Dim bIsDoorLeftStile As Boolean = (CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Vintage", True) = "Flanged 3 Sides")
            If bIsDoorLeftStile And oScreenPart.Instructions("Product Type").Value.Contains("Pocket ") = True Then
                oScreenPart.Instructions("Product Type").Value = Replace(oScreenPart.Instructions("Product Type").Value, "Pocket ", "")
            ElseIf oScreenPart.Instructions("Product Type").Value.Contains("Double Hung Bay") Then
                oScreenPart.Instructions("Product Type").Value = Replace(oScreenPart.Instructions("Product Type").Value, "Double Hung Bay", "Pocket Double Hung")
            End If

            ' For component-parts screens the Double Hung Bay rename is driven by the component
            ' product, so it can apply even after the "Pocket " removal.
            If bIsComponentPartsScreen = True Then
                If sComponentProduct.Contains("Double Hung Bay") Then ' 3/24/15
                    oScreenPart.Instructions("Product Type").Value = Replace(oScreenPart.Instructions("Product Type").Value, "Double Hung Bay", "Pocket Double Hung")
                End If
                If sComponentProduct.Contains("Tilt Turn Screen") And sSeries.Contains("Teutonic") Then
                    ' This strips the spaced "Teutonic Series Tilt Turn" text. It does not touch
                    ' the hyphenated value matched below.
                    oScreenPart.Instructions("Product Type").Value = Replace(oScreenPart.Instructions("Product Type").Value, "Teutonic Series Tilt Turn", "")
                End If
            End If

            ' VB gives And higher precedence than Or. This reads as a Teutonic unit, or a
            ' component-parts screen whose series contains "Teutonic".
            If oWindow.SeriesName = "Teutonic Series" Or bIsComponentPartsScreen = True And sSeries.Contains("Teutonic") Then
                ' If TeutonicTiltTurn is selected as product type then Record hinging is lookedup and product type is re-assigned
                Select Case oScreenPart.Instructions("Product Type").Value
                    Case "Teutonic Series-Tilt-Turn"
                        Dim bRecordHinging As String = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True)
                        ' Component-parts screens take the hinging from the screen operation
                        ' answer. Other screens use the unit's hinging code.
                        If bIsComponentPartsScreen = True Then
                            bRecordHinging = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Screen Operation/Hinging", True)
                            Select Case bRecordHinging
                                Case "Turn / Tilt"
                                    oScreenPart.Instructions("Product Type").Value = "Teutonic Series-TiltTurn"
                                    If Not (oScreenAssembly.Instructions("Product Type") Is Nothing) Then
                                        oScreenAssembly.Instructions("Product Type").Value = oScreenPart.Instructions("Product Type").Value
                                    End If
                                Case "Turn Only"
                                    oScreenPart.Instructions("Product Type").Value = "Teutonic Series-Turn Only"
                                    If Not (oScreenAssembly.Instructions("Product Type") Is Nothing) Then
                                        oScreenAssembly.Instructions("Product Type").Value = oScreenPart.Instructions("Product Type").Value
                                    End If
                                Case "Tilt Only / Hopper"
                                    oScreenPart.Instructions("Product Type").Value = "Teutonic Series-Hopper"
                                    If Not (oScreenAssembly.Instructions("Product Type") Is Nothing) Then
                                        oScreenAssembly.Instructions("Product Type").Value = oScreenPart.Instructions("Product Type").Value
                                    End If
                            End Select
                        Else
                            Select Case bRecordHinging
                                Case "TNL", "TNR", "SMTNL", "SMTNR"
                                    oScreenPart.Instructions("Product Type").Value = "Teutonic Series-TiltTurn"
                                    If Not (oScreenAssembly.Instructions("Product Type") Is Nothing) Then
                                        oScreenAssembly.Instructions("Product Type").Value = oScreenPart.Instructions("Product Type").Value
                                    End If
                                Case "IL", "IR"
                                    oScreenPart.Instructions("Product Type").Value = "Teutonic Series-Turn Only"
                                    If Not (oScreenAssembly.Instructions("Product Type") Is Nothing) Then
                                        oScreenAssembly.Instructions("Product Type").Value = oScreenPart.Instructions("Product Type").Value
                                    End If
                                Case Else
                                    If bRecordHinging = "VH" Then
                                        oScreenPart.Instructions("Product Type").Value = "Teutonic Series-Hopper"
                                        If Not (oScreenAssembly.Instructions("Product Type") Is Nothing) Then
                                            oScreenAssembly.Instructions("Product Type").Value = oScreenPart.Instructions("Product Type").Value
                                        End If
                                    End If
                            End Select
                        End If
                End Select
            End If
        End If

        '####################################################################
        ' Collect the screen part instructions used for the purchase description
        '####################################################################
        For Each ScreenPartInstruction As MultilevelBomInstruction In oScreenPart.Instructions
            ' This collects the fields for the purchase description before Price, Cost and Product
            ' Code are added below. A Product Code therefore appears here only if the part already
            ' had one. For each name, only the first non-empty instance is kept.
            Select Case ScreenPartInstruction.Name
                Case "Product Type", "Screen", "Screen Location", "Screen OSM Width (Fractional Inches)", _
                     "Screen OSM Height (Fractional Inches)", "Screen OSM Width", "Screen OSM Height", "Screen Color", "Crossbar Location", "Crossbar Location (Fractional Inches)", "Mesh Type", "Product Code"
                    If uofm_Row(ScreenPartInstruction.Name) Is Nothing And ScreenPartInstruction.Value.Length > 0 Then
                        uofm_Row.Add(ScreenPartInstruction)
                    End If
            End Select
        Next

        ' Flanker Right and w/Astragal screens use the second cost calculation. Price and Cost
        ' always get the same value.
        If oScreenAssembly.Name = "Screen - Flanker Right" Or oScreenAssembly.Name = "Screen - w/Astragal" Then
            Dim PriceMI As MultilevelBomInstruction = New MultilevelBomInstruction("Price", CustomValue("CalculateScreenCost2", Nothing, oWindow))
            oScreenPart.Instructions.Add(PriceMI)
            Dim CostMI As MultilevelBomInstruction = New MultilevelBomInstruction("Cost", CustomValue("CalculateScreenCost2", Nothing, oWindow))
            oScreenPart.Instructions.Add(CostMI)
        Else
            Dim PriceMI As MultilevelBomInstruction = New MultilevelBomInstruction("Price", CustomValue("CalculateScreenCost", Nothing, oWindow))
            oScreenPart.Instructions.Add(PriceMI)
            Dim CostMI As MultilevelBomInstruction = New MultilevelBomInstruction("Cost", CustomValue("CalculateScreenCost", Nothing, oWindow))
            oScreenPart.Instructions.Add(CostMI)
        End If

        Dim ProductSequenceValue As String
        Dim psmi As MultilevelBomInstruction

        ' The vinyl and non-vinyl blocks are exclusive. Each adds Product Code and Screen Type
        ' exactly once.
        If bIsVinylProduct = True Then
            ProductSequenceValue = LookupProductSequenceValue(oWindow)
            Dim sSequenceValue As String = ProductSequenceValue
            psmi = New MultilevelBomInstruction("Product Sequence", sSequenceValue)
            oScreenPart.Instructions.Add(psmi)

            psmi = New MultilevelBomInstruction("EDI Product Sequence", sSequenceValue)
            oScreenPart.Instructions.Add(psmi)

            ' The assembly gets a product sequence only when the screens-applied answer contains
            ' "No" or is "Component Back-Order".
            If sUnitSize.Contains("No") = True Or sUnitSize = "Component Back-Order" Then
                Dim psmi_Assy As MultilevelBomInstruction
                psmi_Assy = New MultilevelBomInstruction("Product Sequence", ProductSequenceValue)
                oScreenAssembly.Instructions.Add(psmi_Assy)
            End If

            Dim sScreenProductCode As String = ""
            ' The same two assembly names pick the second product code function, matching the cost
            ' choice above.
            If oScreenAssembly.Name = "Screen - Flanker Right" Or oScreenAssembly.Name = "Screen - w/Astragal" Then
                sScreenProductCode = CustomString("ReturnScreenProductCode2", oWindow.ParentCommon, oWindow)
            Else
                sScreenProductCode = CustomString("ReturnScreenProductCode", oWindow.ParentCommon, oWindow)
            End If
            ' Only the last two characters of the product code are kept. A code shorter than two
            ' characters is kept whole.
            sScreenProductCode = Microsoft.VisualBasic.Right(sScreenProductCode, 2)

            Dim ProductCodeMI As MultilevelBomInstruction = New MultilevelBomInstruction("Product Code", sScreenProductCode)
            oScreenPart.Instructions.Add(ProductCodeMI)


            Dim sEDIScreenType As String = "Window Screen"
            ' Any product code in this list marks a door screen, and every other code a window
            ' screen. The same list appears in the non-vinyl branch, and both must change
            ' together.
            Select Case sScreenProductCode
                Case "44", "45", "46", "U4", "U5", "U6", "4X", "4Y", "4Z", "99", "UL", "U1", "U2", "UX", "UY", "UZ", "FL", "FR", "F2", "SP", "PA", "4P", "41", "42", "4A", "47", "48", "64", "65", "66", "67", "54", "55", _
                     "56", "57", "5L", "5M", "51", "52", "6W", "6X", "6Y", "6Z", "5W", "5X", "5Y", "5Z"
                    sEDIScreenType = "Door Screen"
            End Select

            Dim ediscreentypeMI As MultilevelBomInstruction = New MultilevelBomInstruction("Screen Type", sEDIScreenType)
            oScreenPart.Instructions.Add(ediscreentypeMI)

            Dim EDIPrepForFastenersMI As MultilevelBomInstruction = New MultilevelBomInstruction("EDI Prep For Fasteners", "No")
            oScreenPart.Instructions.Add(EDIPrepForFastenersMI)

            Dim HandleLocationMI As MultilevelBomInstruction = New MultilevelBomInstruction("Handle Location", sScreenSpecialHandleLocationInstructionValue)
            oScreenPart.Instructions.Add(HandleLocationMI)

            Dim ComponentPartsScrewSpecialHandleLocationMI As MultilevelBomInstruction = New MultilevelBomInstruction("Special Handle Location", sScreenSpecialHandleLocation)
            oScreenPart.Instructions.Add(ComponentPartsScrewSpecialHandleLocationMI)

            Dim ComponentPartsScrewSpecialLocationLeft1MI As MultilevelBomInstruction = New MultilevelBomInstruction("EDI Fastener Special Location Left 1", sScreenPlungerPinLeftTopInstructionValue)
            oScreenPart.Instructions.Add(ComponentPartsScrewSpecialLocationLeft1MI)

            Dim ComponentPartsScrewSpecialLocationLeft3MI As MultilevelBomInstruction = New MultilevelBomInstruction("EDI Fastener Special Location Left 3", sScreenPlungerPinLeftBottomInstructionValue)
            oScreenPart.Instructions.Add(ComponentPartsScrewSpecialLocationLeft3MI)

            Dim ComponentPartsScrewSpecialLocationRight1MI As MultilevelBomInstruction = New MultilevelBomInstruction("EDI Fastener Special Location Right 1", sScreenPlungerPinRightTopInstructionValue)
            oScreenPart.Instructions.Add(ComponentPartsScrewSpecialLocationRight1MI)

            Dim ComponentPartsScrewSpecialLocationRight3MI As MultilevelBomInstruction = New MultilevelBomInstruction("EDI Fastener Special Location Right 3", sScreenPlungerPinRightBottomInstructionValue)
            oScreenPart.Instructions.Add(ComponentPartsScrewSpecialLocationRight3MI)

            Dim ComponentPartsScrewSpecialLocationTop1MI As MultilevelBomInstruction = New MultilevelBomInstruction("EDI Fastener Special Location Top 1", sScreenPlungerPinLeftInstructionValue)
            oScreenPart.Instructions.Add(ComponentPartsScrewSpecialLocationTop1MI)

            Dim ComponentPartsScrewSpecialLocationTop2MI As MultilevelBomInstruction = New MultilevelBomInstruction("EDI Fastener Special Location Top 2", sScreenPlungerPinRightInstructionValue)
            oScreenPart.Instructions.Add(ComponentPartsScrewSpecialLocationTop2MI)
        End If

        If bIsVinylProduct = False Then ' 3/18/15 - must be inside an if statement

            Dim sScreenProductCode As String = ""
            If oScreenAssembly.Name = "Screen - Flanker Right" Or oScreenAssembly.Name = "Screen - w/Astragal" Then
                sScreenProductCode = CustomString("ReturnScreenProductCode2", oWindow.ParentCommon, oWindow)
            Else
                sScreenProductCode = CustomString("ReturnScreenProductCode", oWindow.ParentCommon, oWindow)
            End If
            sScreenProductCode = Microsoft.VisualBasic.Right(sScreenProductCode, 2)

            Dim ProductCodeMI As MultilevelBomInstruction = New MultilevelBomInstruction("Product Code", sScreenProductCode)
            oScreenPart.Instructions.Add(ProductCodeMI)

            Dim sEDIScreenType As String = "Window Screen"
            Select Case sScreenProductCode
                Case "44", "45", "46", "U4", "U5", "U6", "4X", "4Y", "4Z", "99", "UL", "U1", "U2", "UX", "UY", "UZ", "FL", "FR", "F2", "SP", "PA", "4P", "41", "42", "4A", "47", "48", "64", "65", "66", "67", "54", "55", _
                     "56", "57", "5L", "5M", "51", "52", "6W", "6X", "6Y", "6Z", "5W", "5X", "5Y", "5Z"
                    sEDIScreenType = "Door Screen"
            End Select

            Dim ediscreentypeMI As MultilevelBomInstruction = New MultilevelBomInstruction("Screen Type", sEDIScreenType)
            oScreenPart.Instructions.Add(ediscreentypeMI)

            Dim sSpeciesFinish As String = GetSpeciesFinishColorDescription(oWindow, "Screen", "", True).Color
            Dim sDWSpeciesFinish As String = GetSpeciesFinishColorDescription(oWindow, "Screen", "", True).DW_Finish
            Dim sBackEndValue As String = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen", True)

            If bIsComponentPartsScreen = True Then
                sBackEndValue = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Component Product", True)
            End If

            ' A wrap screen with no finish color uses the product answer in its place for the
            ' stock color and code lookups.
            If (sBackEndValue.Contains("Wrap Screen")) And sSpeciesFinish = "" Then
                sSpeciesFinish = sBackEndValue
            End If

            Dim sScreenColorAvailability As String = ""
            If CC_ScreenPurchasedFromQuanex(oWindow) Then
                sScreenColorAvailability = QuanexScreenStockColor(oWindow, sScreenProductCode, sSpeciesFinish)
            Else
                sScreenColorAvailability = RiteScreenStockColor(oWindow, sScreenProductCode, sSpeciesFinish)
            End If

            ' "CF" is the default color code. A stock color is looked up first. If the result is
            ' still "CF", whether because the color is not stock or because the lookup returned
            ' it, the second table is tried.
            Dim sScreenColorCode As String = "CF"
            If sScreenColorAvailability = "Stock Color" Then
                sScreenColorCode = CommonConstants.PK_LookupAttribute(oWindow, "231", "Screen Color", sSpeciesFinish, "-")
            End If

            If sScreenColorCode = "CF" Then
                sScreenColorCode = CommonConstants.PK_LookupAttribute(oWindow, "276", "Color Code", sSpeciesFinish, "-")
            End If

            ' Any color code containing "Custom" adds the finish's DW color as the custom color.
            ' The "Custom" initializer is always overwritten.
            If sScreenColorCode.Contains("Custom") Then
                Dim sCustomScreenColor As String = "Custom"
                sCustomScreenColor = GetSpeciesFinishColorDescription(oWindow, "Screen", "", True).DW_Color
                Dim customScreenColorMI As MultilevelBomInstruction = New MultilevelBomInstruction("Custom Screen Color", sCustomScreenColor)
                oScreenPart.Instructions.Add(customScreenColorMI)
            End If

            Dim ScreenColorMI As MultilevelBomInstruction = New MultilevelBomInstruction("EDI Supplier Color Code", sScreenColorCode)
            oScreenPart.Instructions.Add(ScreenColorMI)

            ' Ordinary screens get fixed "N/A" fastener entries. Component-parts screens get the
            ' handle and pin values captured above.
            If bIsComponentPartsScreen = False Then
                Dim EDIPrepForFastenersMI As MultilevelBomInstruction = New MultilevelBomInstruction("EDI Prep For Fasteners", "No")
                oScreenPart.Instructions.Add(EDIPrepForFastenersMI)

                Dim ComponentPartsScrewSpecialLocationLeft1MI As MultilevelBomInstruction = New MultilevelBomInstruction("EDI Fastener Special Location Left 1", "N/A")
                oScreenPart.Instructions.Add(ComponentPartsScrewSpecialLocationLeft1MI)

                Dim ComponentPartsScrewSpecialLocationLeft3MI As MultilevelBomInstruction = New MultilevelBomInstruction("EDI Fastener Special Location Left 3", "N/A")
                oScreenPart.Instructions.Add(ComponentPartsScrewSpecialLocationLeft3MI)

                Dim ComponentPartsScrewSpecialLocationRight1MI As MultilevelBomInstruction = New MultilevelBomInstruction("EDI Fastener Special Location Right 1", "N/A")
                oScreenPart.Instructions.Add(ComponentPartsScrewSpecialLocationRight1MI)

                Dim ComponentPartsScrewSpecialLocationRight3MI As MultilevelBomInstruction = New MultilevelBomInstruction("EDI Fastener Special Location Right 3", "N/A")
                oScreenPart.Instructions.Add(ComponentPartsScrewSpecialLocationRight3MI)

                Dim ComponentPartsScrewSpecialLocationTop1MI As MultilevelBomInstruction = New MultilevelBomInstruction("EDI Fastener Special Location Top 1", "N/A")
                oScreenPart.Instructions.Add(ComponentPartsScrewSpecialLocationTop1MI)

                Dim ComponentPartsScrewSpecialLocationTop2MI As MultilevelBomInstruction = New MultilevelBomInstruction("EDI Fastener Special Location Top 2", "N/A")
                oScreenPart.Instructions.Add(ComponentPartsScrewSpecialLocationTop2MI)
            Else
                Dim EDIPrepForFastenersMI As MultilevelBomInstruction = New MultilevelBomInstruction("EDI Prep For Fasteners", "No")
                oScreenPart.Instructions.Add(EDIPrepForFastenersMI)
                Dim HandleLocationMI As MultilevelBomInstruction = New MultilevelBomInstruction("Handle Location", sScreenSpecialHandleLocationInstructionValue)
                oScreenPart.Instructions.Add(HandleLocationMI)

                Dim ComponentPartsScrewSpecialHandleLocationMI As MultilevelBomInstruction = New MultilevelBomInstruction("Special Handle Location", sScreenSpecialHandleLocation)
                oScreenPart.Instructions.Add(ComponentPartsScrewSpecialHandleLocationMI)

                Dim ComponentPartsScrewSpecialLocationLeft1MI As MultilevelBomInstruction = New MultilevelBomInstruction("EDI Fastener Special Location Left 1", sScreenPlungerPinLeftTopInstructionValue)
                oScreenPart.Instructions.Add(ComponentPartsScrewSpecialLocationLeft1MI)

                Dim ComponentPartsScrewSpecialLocationLeft3MI As MultilevelBomInstruction = New MultilevelBomInstruction("EDI Fastener Special Location Left 3", sScreenPlungerPinLeftBottomInstructionValue)
                oScreenPart.Instructions.Add(ComponentPartsScrewSpecialLocationLeft3MI)

                Dim ComponentPartsScrewSpecialLocationRight1MI As MultilevelBomInstruction = New MultilevelBomInstruction("EDI Fastener Special Location Right 1", sScreenPlungerPinRightTopInstructionValue)
                oScreenPart.Instructions.Add(ComponentPartsScrewSpecialLocationRight1MI)

                Dim ComponentPartsScrewSpecialLocationRight3MI As MultilevelBomInstruction = New MultilevelBomInstruction("EDI Fastener Special Location Right 3", sScreenPlungerPinRightBottomInstructionValue)
                oScreenPart.Instructions.Add(ComponentPartsScrewSpecialLocationRight3MI)

                Dim ComponentPartsScrewSpecialLocationTop1MI As MultilevelBomInstruction = New MultilevelBomInstruction("EDI Fastener Special Location Top 1", sScreenPlungerPinLeftInstructionValue)
                oScreenPart.Instructions.Add(ComponentPartsScrewSpecialLocationTop1MI)

                Dim ComponentPartsScrewSpecialLocationTop2MI As MultilevelBomInstruction = New MultilevelBomInstruction("EDI Fastener Special Location Top 2", sScreenPlungerPinRightInstructionValue)
                oScreenPart.Instructions.Add(ComponentPartsScrewSpecialLocationTop2MI)
            End If
        End If

        ' This runs before the lookup list is built below, so whatever it sets on the part is seen
        ' by that loop.
        ScreenEDIScreenPartInstructions(oWindow, oScreenPart)

        Dim sSashSplit_ As String = ""
        bIsCottageSplit = False
        ' A missing Sash Split dimension leaves the split as not cottage.
        If Not (oWindow.Dimensions("Sash Split") Is Nothing) Then
            sSashSplit_ = oWindow.Dimensions("Sash Split").CurrentAnswer.ToString
            If sSashSplit_.Contains("Cottage") Or sSashSplit_ = "Custom" Then
                bIsCottageSplit = True
            End If
        End If

        InstructionList = New MultilevelBomInstructionList
        For Each ScreenPartInstruction As MultilevelBomInstruction In oScreenPart.Instructions
            Select Case ScreenPartInstruction.Name
                Case "EDI Screen", "EDI Mesh Type", "EDI Screen Color", "EDI Screen OSM Width (Fractional Inches)", _
                     "EDI Screen OSM Height (Fractional Inches)", "EDI Screen Location", "EDI Product Type"
                    InstructionList.Add(ScreenPartInstruction)
                    ' Only the screen color is converted for the stock lookup. For one supplier,
                    ' listed names become two-character codes. For the other, a code in
                    ' parentheses is added. Unlisted colors pass through unchanged.
                    If ScreenPartInstruction.Name = "EDI Screen Color" Then
                        If CC_ScreenPurchasedFromQuanex(oWindow) Then
                            Select Case ScreenPartInstruction.Value
                                Case "Cloud", "Ultra Pure White", "White"
                                    ScreenPartInstruction.Value = "08"
                                Case "Coal Black", "Midnight", "Onyx"
                                    ScreenPartInstruction.Value = "14"
                                Case "Hartford Green"
                                    ScreenPartInstruction.Value = "C4"
                                Case "Beige"
                                    ScreenPartInstruction.Value = "G6"
                                Case "Bronze", "Rustic", "Shadow", "Truffle"
                                    ScreenPartInstruction.Value = "O5"
                                Case "Corbeau"
                                    ScreenPartInstruction.Value = "O6"
                                Case "Sahara", "Sand"
                                    ScreenPartInstruction.Value = "S3"
                            End Select
                        Else
                            Select Case ScreenPartInstruction.Value
                                Case "Coal Black"
                                    ScreenPartInstruction.Value = ScreenPartInstruction.Value + " (L48)"
                                Case "Beige"
                                    ScreenPartInstruction.Value = ScreenPartInstruction.Value + " (A29)"
                                Case "Truffle"
                                    ScreenPartInstruction.Value = ScreenPartInstruction.Value + " (B28)"
                                Case "Rustic"
                                    ScreenPartInstruction.Value = ScreenPartInstruction.Value + " (R46)"
                                Case "White"
                                    ScreenPartInstruction.Value = ScreenPartInstruction.Value + " (C01)"
                                Case "Sand"
                                    ScreenPartInstruction.Value = ScreenPartInstruction.Value + " (A22)"
                                ' "Black" and "Bronze" are renamed only for vinyl products.
                                ' Otherwise they stay as they are.
                                Case "Black"
                                    If bIsVinylProduct = True Then ScreenPartInstruction.Value = "Coal Black (L48)"
                                Case "Bronze"
                                    If bIsVinylProduct = True Then ScreenPartInstruction.Value = "Truffle (B28)"
                            End Select
                        End If
                    End If
            End Select
        Next

        params = {oWindow.ParentCommon, InstructionList}
        sPartID = LibraryObject.RunPKLibraryClassFunction(240, "BillOfMaterials", "ItemMasterLookupPartID", params)
        Dim stockscreen As String = "No"
        ' A cottage or custom sash split never counts as a stock screen. The lookup still runs,
        ' but its result is cleared here, so the part goes on to get a purchase description.
        If bIsCottageSplit = True Then
            sPartID = ""
        End If
        ' Both "NoMatchFound" and an empty string mean there is no stock part. Anything else is
        ' used as the part ID.
        If sPartID <> "NoMatchFound" And sPartID <> "" Then
            oScreenPart.ID = sPartID
            oScreenPart.Description = "Stock Screen"
            stockscreen = "Yes"
            oScreenPart.SpecialOrder = False
        ElseIf bIsCottageSplit = False Then ' 2/9/15 - Screen PT Key - Vinyl - If no Screen key match found then switch OSM Height and Width values
            ' No stock match and a known width and height: only awning screens get a second
            ' lookup. Width and height are swapped and "Awnings" becomes "Casement" in the product
            ' type, then the lookup runs again. All three values are put back right after the
            ' call, so later code sees the awning values.
            If Not (InstructionList("EDI Screen OSM Width (Fractional Inches)") Is Nothing) And Not (InstructionList("EDI Screen OSM Height (Fractional Inches)") Is Nothing) Then
                If Not (InstructionList("EDI Product Type") Is Nothing) Then
                    If InstructionList("EDI Product Type").Value.Contains("Awnings") Then
                        Dim sScreenHeight As String = ""
                        Dim sScreenWidth As String = ""
                        sScreenWidth = InstructionList("EDI Screen OSM Width (Fractional Inches)").Value
                        sScreenHeight = InstructionList("EDI Screen OSM Height (Fractional Inches)").Value
                        InstructionList("EDI Screen OSM Width (Fractional Inches)").Value = sScreenHeight
                        InstructionList("EDI Screen OSM Height (Fractional Inches)").Value = sScreenWidth
                        InstructionList("EDI Product Type").Value = Replace(InstructionList("EDI Product Type").Value, "Awnings", "Casement")
                        ' The same list object is passed again, now holding the swapped values.
                        params(1) = InstructionList
                        sPartID = LibraryObject.RunPKLibraryClassFunction(240, "BillOfMaterials", "ItemMasterLookupPartID", params)
                        InstructionList("EDI Screen OSM Width (Fractional Inches)").Value = sScreenWidth
                        InstructionList("EDI Screen OSM Height (Fractional Inches)").Value = sScreenHeight
                        InstructionList("EDI Product Type").Value = Replace(InstructionList("EDI Product Type").Value, "Casement", "Awnings")
                        If sPartID <> "NoMatchFound" And sPartID <> "" Then
                            oScreenPart.ID = sPartID
                            oScreenPart.Description = "Stock Screen"
                            stockscreen = "Yes"
                            oScreenPart.SpecialOrder = False
                            ' This flag is set only when the swapped lookup finds a part. The
                            ' unit's flipped call size below depends on it.
                            bIsFlippedVinylScreen = True
                        End If
                    End If
                End If
            End If
        End If

        ' A purchase description is built only when no stock part was found, including after the
        ' swapped retry, and the part is not "Screen MTO".
        If (sPartID = "NoMatchFound" Or sPartID = "") And Not (oScreenPart.ID = "Screen MTO") Then
            If Not (oScreenPart.Instructions("Screen Color") Is Nothing) AndAlso Not (uofm_Row("Screen Color") Is Nothing) Then
                ' A custom color gets "-" plus the finish color added, for example "Custom"
                ' becomes "Custom-" followed by that color. Only the description copy changes, not
                ' the part instruction.
                If uofm_Row("Screen Color").Value = "Custom" Then
                    If Not (oScreenPart.Instructions("Custom Screen Color") Is Nothing) Then
                        uofm_Row("Screen Color").Value += "-" + GetSpeciesFinishColorDescription(oWindow, "Screen", "", True).Color
                    Else
                        uofm_Row("Screen Color").Value += "-" + GetSpeciesFinishColorDescription(oWindow, "Screen", "", True).Color
                    End If
                End If
            End If

            Dim PD As String = GetScreenPurchaseDescription(oScreenAssembly, uofm_Row, bIsVinylProduct)
            ' For screens with a lip, every "OSM" in the description becomes "ISM".
            If CC_IsScreenWithLip(oWindow) Then PD = Replace(PD, "OSM", "ISM")
            ' Only single-slider Latitude screens get the active/fixed order. A reverse answer
            ' other than "No" or "Yes" adds nothing.
            If bIsSingleSlider = True And bIsLatitudeProduct = True Then
                If sUnitReverseOperation = "No" Then
                    PD += ", Active - Fixed"
                ElseIf sUnitReverseOperation = "Yes" Then
                    PD += ", Fixed - Active"
                End If
            End If
            ' The product code and each fastener location that is not "N/A" are added in the order
            ' they appear on the part.
            For Each oScorePartInstruction As MultilevelBomInstruction In oScreenPart.Instructions
                Select Case oScorePartInstruction.Name
                    Case "Product Code"
                        PD += ", Product Code:" + oScorePartInstruction.Value
                    Case "Fastener Special Location Left 1"
                        If oScorePartInstruction.Value <> "N/A" Then PD += ",L-OSV TOP LOC: " + oScorePartInstruction.Value
                    Case "Fastener Special Location Left 3"
                        If oScorePartInstruction.Value <> "N/A" Then PD += ",L-OSV BTM LOC: " + oScorePartInstruction.Value
                    Case "Fastener Special Location Right 1"
                        If oScorePartInstruction.Value <> "N/A" Then PD += ",R-OSV TOP LOC: " + oScorePartInstruction.Value
                    Case "Fastener Special Location Right 3"
                        If oScorePartInstruction.Value <> "N/A" Then PD += ",R-OSV BTM LOC: " + oScorePartInstruction.Value
                    Case "Fastener Special Location Top 1"
                        If oScorePartInstruction.Value <> "N/A" Then PD += ",L-OSV PIN LOC: " + oScorePartInstruction.Value
                    Case "Fastener Special Location Top 2"
                        If oScorePartInstruction.Value <> "N/A" Then PD += ",R-OSV PIN LOC: " + oScorePartInstruction.Value
                End Select
            Next

            Dim transmittercostmi As MultilevelBomInstruction = New MultilevelBomInstruction("PurchaseDescription", PD)
            oScreenPart.Instructions.Add(transmittercostmi)
        End If

        ' The Stock Screen instruction is always added, as "Yes" or "No".
        Dim scmi As MultilevelBomInstruction = New MultilevelBomInstruction("Stock Screen", stockscreen)
        oScreenPart.Instructions.Add(scmi)


        If Not (oScreenPart.Instructions("Screen") Is Nothing) Then
            ' "Screen" is renamed only after the lookup and the description have used the original
            ' value.
            If oScreenPart.Instructions("Screen").Value = "Screen" Then oScreenPart.Instructions("Screen").Value = "Full Screen"
        End If

        If Not (oScreenPart.Instructions("Mesh Type") Is Nothing) Then
            ' "No Mesh" is replaced by the hardware Mesh Type answer.
            If oScreenPart.Instructions("Mesh Type").Value = "No Mesh" Then
                Dim MeshTypeValue As String = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Mesh Type", True)
                oScreenPart.Instructions("Mesh Type").Value = MeshTypeValue
            End If
        End If

        PartTypeMI = New MultilevelBomInstruction("Part Type", "Screen")
        oScreenPart.Instructions.Add(PartTypeMI)


        ' This applies only when the first BOM level is "Unit" and has a call size. The flipped
        ' call size is always added and defaults to the unit's call size. It is swapped only for a
        ' stock screen found by the swapped lookup, for example "36 X 48" becomes "48 X 36".
        If oWindow.MultiLevelBOM.Count > 0 AndAlso oWindow.MultiLevelBOM(0).Name = "Unit" Then
            If Not (oWindow.MultiLevelBOM(0).Instructions("Call Size") Is Nothing) Then
                Dim flippedScreenCallSize As MultilevelBomInstruction = New MultilevelBomInstruction("Flipped Screen Call Size", oWindow.MultiLevelBOM(0).Instructions("Call Size").Value)
                If bIsFlippedVinylScreen = True And stockscreen = "Yes" Then
                    Dim sUnitCallSize As String = oWindow.MultiLevelBOM(0).Instructions("Call Size").Value
                    Dim sScreenCallSize() As String
                    Dim sFullScreenCallSize As String
                    ' A call size without " X " stays unswapped. With more than one " X ", only
                    ' the first two parts are used.
                    If sUnitCallSize.Contains(" X ") = True Then
                        sScreenCallSize = Split(sUnitCallSize, " X ")
                        If Not (sScreenCallSize(0) Is Nothing) And Not (sScreenCallSize(1) Is Nothing) Then
                            sFullScreenCallSize = sScreenCallSize(1) & " X " & sScreenCallSize(0)
                            flippedScreenCallSize.Value = sFullScreenCallSize
                        End If
                    End If
                End If
                oWindow.MultiLevelBOM(0).Instructions.Add(flippedScreenCallSize)
            End If
        End If
    End Sub
#End Region
End Class
