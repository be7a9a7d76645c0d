' Adds motorized panel automation to a unit's multilevel bill of materials when the unit's Panel
' Automation answer is set. It estimates the weight of each operable panel from glass and frame
' area, and uses those totals with the chosen motor type to pick standard or heavy duty. It builds
' a purchase description and a price from those choices and adds one automation system part. It
' then adds any accessory kits and an extended warranty. Part data comes from the window's
' question answers and from the inherited lookup and part-creation helpers, and all parts go into
' the "Automation Kit" and "Frame" children of the passed BOM.
Imports System.Drawing.Printing
Imports TormeVex.ReportTools
Imports WeltaRia
Imports TormeVex
Imports TormeVex.MultilevelBom

Partial Public Class BillOfMaterials_Hardware_Misc
    Inherits WeltaRia.VSAPKLibrary

#Region "Hardware_PanelAutomation"

    ''' <summary>
    ''' Does nothing unless the Panel Automation answer is neither "No" nor empty. Everything after
    ''' the drive-system check also needs oMLB to hold an "Automation Kit" child; if it does not, no
    ''' parts are added at all, not even the accessories.
    ''' </summary>
    Private Sub Hardware_PanelAutomation(ByVal SourceWindow As WeltaRia.Window, ByVal oMLB As TormeVex.MultilevelBom)
        Dim blnIsMultiSlide As Boolean
        Dim blnIsLiftandSlide As Boolean
        Dim blnIsGAVPSlidingDoor As Boolean
        Dim blnStandardDuty As Boolean
        Dim oFrameParts As MultilevelBom
        Dim oAutomationParts As MultilevelBom
        Dim oAutomationBOMIns As MultilevelBomInstructionList
        Dim dProductHeight As Single
        Dim dProductWidth As Single
        Dim dQuantity As Single
        Dim dPrice As Single

        Dim strPanelTOS As String
        Dim dSS1Z As Single
        Dim dSS2Z As Single
        Dim oScreens As WeltaRia.WindowList
        Dim iScreenIndex As Integer

        Dim sProfile As String
        Dim sApplication As String
        Dim sGlassType As String
        Dim sGlassThickness As String
        Dim strSerial As String
        Dim strAutomationKit As String
        Dim strMotorType As String

        Dim strFrameSequenceCode As String
        Dim strAuto As String
        Dim strMotorRequest As String
        Dim intGlassTouchScreen As Integer
        Dim intWiredSwitchKit As Integer
        Dim strGlassTouchScreen As String
        Dim strWiredSwitch As String

        Dim intInteriorWallSwitchKit As Integer
        Dim intExteriorWallSwitchKit As Integer
        Dim intWirelessInteriorWallSwitchKit As Integer
        Dim intWirelessExteriorWallSwitchKit As Integer

        Dim intOverheadMotionSensor As Integer
        Dim intEyeballMotionSensor As Integer
        Dim intPhoneApp As Integer
        Dim intTabletAppKit As Integer
        Dim strThinLineExteriorKeyPad As String

        Dim strExteriorWallSwitch As String
        Dim strInteriorWallSwitch As String
        Dim strWirelessExteriorWallSwitch As String
        Dim strWirelessInteriorWallSwitch As String

        Dim strEyeballMotionSensor As String
        Dim strOverheadMotionSensor As String
        Dim strPhoneApp As String
        Dim intInvertedMotorKit As Integer
        Dim str90DegreeGearBox As String
        Dim int90DegreeGearBoxKit As Integer
        Dim strInvertedMotorKit As String
        Dim strPanelExtendedWarranty As String

        'Automation Kit

        If GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Panel Automation") <> "No" And GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Panel Automation") <> "" Then
            ' This frame sequence code is passed to every part created below, so all automation
            ' parts share the unit's frame sequence.
            strFrameSequenceCode = CustomString("ReturnProductSequenceCodeFrame", SourceWindow.ParentCommon, SourceWindow)
            strPanelTOS = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Thickness")
            ' At most one of these unit-type flags drives the later choices. Lift and slide is
            ' tested before multislide, and multislide before the sliding-door type, both for the
            ' frame weight factor and for the description text.
            blnIsMultiSlide = CC_IsMultiSlide(SourceWindow)
            blnIsLiftandSlide = CC_IsLiftandSlide(SourceWindow)
            blnIsGAVPSlidingDoor = CC_IsGAVPSlidingDoor(SourceWindow)


            If blnIsGAVPSlidingDoor Then
                strAuto = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging")
            End If

            ' Both children are fetched by key from the passed BOM. Only oAutomationParts is
            ' checked for Nothing before use.
            oFrameParts = oMLB("Frame")
            oAutomationParts = oMLB("Automation Kit")
            strSerial = ""
            strAutomationKit = ""
            oAutomationBOMIns = New MultilevelBomInstructionList
            strMotorRequest = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Panel Automation")
            strMotorType = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Panel Automation-Motor Type")
            ' Standard duty is the default; only the weight checks for the Peak and Apex motor
            ' types can change it.
            blnStandardDuty = True
            strAuto = CustomString("ReturnLSUnitHinging", SourceWindow.ParentCommon, SourceWindow)
            dProductWidth = SourceWindow.Width
            dProductHeight = SourceWindow.Height
            dQuantity = 1
            dPrice = 0
            'Check Drive System:
            If Not oAutomationParts Is Nothing Then
                ' These screen sub-units are paired by position with the characters of the hinging
                ' string below, so their order must match that string.
                oScreens = SourceWindow.SubUnits.GetByType(SubUnitTypes.LiftSlideScreen)

                strAuto = CustomString("ReturnLSUnitHinging", SourceWindow.ParentCommon, SourceWindow)
                sProfile = GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Glass")
                sGlassThickness = GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Glass Thickness")
                ' dSS1Z totals the weight of panels marked "L" and dSS2Z totals panels marked "R";
                ' both start at zero for each call.
                dSS1Z = 0
                dSS2Z = 0

                'The Automation Kit in the Automation BOM is independent of size, the drive system is defined
                'by the weight of the operable panels.  Help from Sales Informational Sheet, Motorized Panel Options,
                'highlighted in green and red, defines the weight.

                If (oScreens.Count = strAuto.Length) Then
                    ' The weight loop runs only when the screen count equals the hinging string's
                    ' length. If they differ, both totals stay 0 and the unit is always standard
                    ' duty.
                    For iScreenIndex = 0 To oScreens.Count - 1
                        ' Mid is 1-based, so screen index 0 reads the first character; for strAuto
                        ' "LR" with two screens, screen 0 adds to dSS1Z and screen 1 adds to
                        ' dSS2Z, and any other character leaves its screen out of both totals.
                        sApplication = Mid(strAuto, iScreenIndex + 1, 1)
                        If sApplication = "L" Or sApplication = "R" Then
                            'operable panel - total the weight of its glass and frame
                            Dim dGlassWeight As Single = 0.0
                            Dim dFabricWeight As Single = 0.0
                            ' Each glass sub-unit of the operable screen adds its own pane weight;
                            ' dimensions are in inches, so dividing width times height by 144
                            ' gives square feet.
                            For Each glass As AWindow In FindSubUnits(oScreens(iScreenIndex), "Glass")
                                sGlassType = GetQuestionCurrentBackEndValue(glass, "Glass", "Glass Type")
                                Dim dFabricWeightPerSquareFoot As Single = 0.0
                                ' For example, a 36 x 48 pane gives 1728 / 144 = 12 square feet.
                                Dim dFabricSquareFoot As Single = glass.Width * glass.Height / 144
                                Dim sFabricLookup As String = PK_LookupAttribute(SourceWindow, "234", sGlassType, "-", "-")
                                Dim sFabricWeightBreakdown() As String = Split(sFabricLookup, ",")
                                ' dFabricWeight holds the summed glass area in square feet, not a
                                ' weight. It is subtracted from the screen's area below so the
                                ' frame factor applies only to the non-glass part.
                                dFabricWeight = dFabricWeight + dFabricSquareFoot

                                ' Non-laminated glass uses a fixed weight per square foot, chosen
                                ' by glazing thickness and by area band: 30 or more, 20 or less,
                                ' or in between. For example, 12 square feet of neither single nor
                                ' triple glazing falls in the 20-or-less band at 3.26.
                                If sGlassType.Contains("Lami") = False Then
                                    If sGlassThickness = "Triple Glazed" Then  '1 11/16"
                                        If dFabricSquareFoot >= 30 Then
                                            dFabricWeightPerSquareFoot = 8.723
                                        ElseIf dFabricSquareFoot <= 20 Then
                                            dFabricWeightPerSquareFoot = 4.846
                                        Else
                                            dFabricWeightPerSquareFoot = 6.013
                                        End If
                                    ElseIf sGlassThickness = "Single Glazed" Or sProfile.Contains("Single Glazed") Then '5/8"
                                        If dFabricSquareFoot >= 30 Then
                                            dFabricWeightPerSquareFoot = 2.873
                                        ElseIf dFabricSquareFoot <= 20 Then
                                            dFabricWeightPerSquareFoot = 1.586
                                        Else
                                            dFabricWeightPerSquareFoot = 1.963
                                        End If
                                    Else '1 3/16"
                                        If dFabricSquareFoot >= 30 Then
                                            dFabricWeightPerSquareFoot = 5.85
                                        ElseIf dFabricSquareFoot <= 20 Then
                                            dFabricWeightPerSquareFoot = 3.26
                                        Else
                                            dFabricWeightPerSquareFoot = 4.05
                                        End If
                                    End If
                                Else
                                    If sGlassType.Contains("Lami") Then
                                        ' Laminated glass takes its weight per square foot from
                                        ' the twelfth comma-separated field of the lookup result.
                                        ' If that field is missing or blank, the factor stays 0
                                        ' and the pane adds no weight.
                                        If UBound(sFabricWeightBreakdown) >= 11 Then
                                            Dim sGlassWeightLookup As String = Trim(sFabricWeightBreakdown(11))
                                            If Not sGlassWeightLookup = "" Then
                                                ' The trimmed lookup text is converted implicitly to
                                                ' Single here.
                                                dFabricWeightPerSquareFoot = sGlassWeightLookup
                                            End If
                                        End If
                                    End If
                                End If

                                ' Continuing the example, 12 square feet at 3.26 gives a pane
                                ' weight of about 39.12.
                                Dim dGlassPaneWeight As Single = dFabricSquareFoot * dFabricWeightPerSquareFoot
                                dGlassWeight = dGlassWeight + dGlassPaneWeight
                            Next
                            Dim dWeightPerSquareFoot As Single = 0.0
                            ' The frame factor depends only on unit type and panel thickness. A
                            ' unit that is neither lift and slide nor multislide keeps 0, so its
                            ' panel weight is glass only.
                            If blnIsLiftandSlide Then
                                dWeightPerSquareFoot = 2.456
                            ElseIf blnIsMultiSlide Then
                                If strPanelTOS = "2 1/4""" Then
                                    dWeightPerSquareFoot = 4.8
                                Else
                                    dWeightPerSquareFoot = 3.84  '4 13/16"
                                End If
                            End If
                            ' For example, a 40 x 96 screen is 26.67 square feet; minus 12 square
                            ' feet of glass, at 3.84 for a multislide that is not 2 1/4", the
                            ' frame weighs about 56.3, for a panel total near 95.4.
                            Dim dFrmSquareFootage As Single = oScreens(iScreenIndex).Width * oScreens(iScreenIndex).Height / 144
                            Dim dFrameWeight As Single = (dFrmSquareFootage - dFabricWeight) * dWeightPerSquareFoot
                            Dim dUnitWeight As Single = dGlassWeight + dFrameWeight
                            ' sApplication can only be "L" or "R" here, because of the check
                            ' above.
                            Select Case sApplication
                                Case "L"
                                    dSS1Z = dSS1Z + dUnitWeight
                                Case "R"
                                    dSS2Z = dSS2Z + dUnitWeight
                            End Select
                        End If
                    Next
                End If
                ' The 2200 threshold is applied differently per motor. Peak compares the combined
                ' left and right total, so 1200 + 1100 = 2300 is heavy duty. Apex compares each
                ' side alone, so the same split stays standard duty. Any other motor type, Sierra
                ' included, stays standard duty.
                If strMotorType.Contains("Peak") Then
                    If (dSS1Z + dSS2Z) > 2200 Then
                        blnStandardDuty = False
                    End If
                ElseIf strMotorType.Contains("Apex") Then
                    If dSS1Z > 2200 Or dSS2Z > 2200 Then
                        blnStandardDuty = False
                    End If
                End If
                ' The purchase description is built in order: base name, motor, duty, unit type,
                ' frame size and hinging.
                strSerial = "Automation System"
                If strMotorType.Contains("Peak") Then
                    ' The price literal is converted implicitly to Single. A motor type matching
                    ' none of the three names leaves the price at 0 and adds no motor name to the
                    ' description.
                    dPrice = "3,444.00"
                    strSerial = strSerial & ", Peak"
                ElseIf strMotorType.Contains("Apex") Then
                    dPrice = "5,526.00"
                    strSerial = strSerial & ", Apex"
                ElseIf strMotorType.Contains("Sierra") Then
                    dPrice = "3,044.00"
                    strSerial = strSerial & ", Sierra"
                End If
                'first the drive system
                If blnStandardDuty = False Then
                    ' The duty wording comes only from the result of the weight checks above.
                    strSerial = strSerial & ", Heavy Duty"
                Else
                    strSerial = strSerial & ", Standard Duty"
                End If

                'Then introduce other characteristics of the unit
                If blnIsLiftandSlide Then
                    ' Only the first matching unit-type flag is described, in the same order as
                    ' the weight factor choice.
                    strSerial = strSerial & ", Lift and Slide"
                ElseIf blnIsMultiSlide Then
                    strSerial = strSerial & ", MultiSlide"
                ElseIf blnIsGAVPSlidingDoor Then
                    strSerial = strSerial & ", Sliding Door"
                End If
                If blnIsGAVPSlidingDoor Then
                    ' For the sliding-door type, the hinging shown in the description is the
                    ' unit's own Hinging answer, in place of the value from the
                    ' ReturnLSUnitHinging custom string.
                    strAuto = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging")
                End If
                'Add Frame Size to description
                strSerial = strSerial & ", Frame Size: " & dProductWidth & " x " & dProductHeight
                ' Width and height are the whole unit's size, written as their Single values; they
                ' are used only in this text and not in the duty choice.
                strSerial = strSerial & ", Hinging: " & strAuto
                'End of Auto Kit description portion---------------

                oAutomationBOMIns.Add(New MultilevelBomInstruction("Vendor", "Summit"))
                ' This one instruction list carries the vendor, description, price, cost and lead
                ' time, and the same list object is passed to every part created below.
                oAutomationBOMIns.Add(New MultilevelBomInstruction("PurchaseDescription", strSerial))
                oAutomationBOMIns.Add(New MultilevelBomInstruction("Price", CStr(dPrice)))
                ' Cost is set to the same value as price.
                oAutomationBOMIns.Add(New MultilevelBomInstruction("Cost", CStr(dPrice)))
                oAutomationBOMIns.Add(New MultilevelBomInstruction("Purchased Leadtime", "10"))
                ' Exactly one automation system is added per unit, since dQuantity is fixed at 1.
                CreatePartByLookup(oAutomationParts, "Hardware", "BHDMS", "Hardware-Summit", "Automation System", dQuantity, "", "Motor Type", strFrameSequenceCode, oAutomationBOMIns, Nothing)
                'End of Panel Automation Adders

                If blnIsGAVPSlidingDoor Then
                    ' The sliding-door type also gets an idler pulley and shim in the Frame child,
                    ' and these receive the same instruction list as the automation system.
                    CreatePartByLookup(oFrameParts, "Hardware", "", "5167430", "Idler Pulley", dQuantity, "", "Idler Pulley", strFrameSequenceCode, oAutomationBOMIns, Nothing)
                    CreatePartByLookup(oFrameParts, "Hardware", "", "5171390", "Idler Pulley Shim", dQuantity, "", "Idler Pulley Shim", strFrameSequenceCode, oAutomationBOMIns, Nothing)
                End If

                ' Each accessory below follows one pattern: read a count answer, use it only if
                ' IsNumeric accepts it, convert it with Frac2Num, and add the kit only when the
                ' count is above 0. A blank or non-numeric answer therefore adds nothing.
                strGlassTouchScreen = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Touch Screens Kits")
                intGlassTouchScreen = 0
                If IsNumeric(strGlassTouchScreen) Then intGlassTouchScreen = Frac2Num(strGlassTouchScreen)
                ' The count is stored in an Integer, so the Frac2Num result is converted
                ' implicitly and any fraction is rounded.
                If intGlassTouchScreen > 0 Then CreatePartByLookup(oAutomationParts, "Hardware", "BHDMS", "", "Touch Screen Kit", intGlassTouchScreen, "", "Touch Screen Kit", strFrameSequenceCode, oAutomationBOMIns, Nothing)

                ' The "Wireless Remote Kits" answer is stored in strWiredSwitch and
                ' intWiredSwitchKit and becomes the "Wireless Remote Kit" part.
                strWiredSwitch = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Wireless Remote Kits")
                intWiredSwitchKit = 0
                If IsNumeric(strWiredSwitch) Then intWiredSwitchKit = Frac2Num(strWiredSwitch)
                If intWiredSwitchKit > 0 Then CreatePartByLookup(oAutomationParts, "Hardware", "BHDMS", "", "Wireless Remote Kit", intWiredSwitchKit, "", "Wireless Remote Kit", strFrameSequenceCode, oAutomationBOMIns, Nothing)

                ' The wired wall switch kits use separate questions for interior and exterior,
                ' each with its own count.
                strInteriorWallSwitch = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Interior Wall Switch Kits")
                intInteriorWallSwitchKit = 0
                If IsNumeric(strInteriorWallSwitch) Then intInteriorWallSwitchKit = Frac2Num(strInteriorWallSwitch)
                If intInteriorWallSwitchKit > 0 Then CreatePartByLookup(oAutomationParts, "Hardware", "BHDMS", "", "Interior Wall Switch Kit", intInteriorWallSwitchKit, "", "Interior Wall Switch Kit", strFrameSequenceCode, oAutomationBOMIns, Nothing)

                strExteriorWallSwitch = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Exterior Wall Switch Kits")
                intExteriorWallSwitchKit = 0
                If IsNumeric(strExteriorWallSwitch) Then intExteriorWallSwitchKit = Frac2Num(strExteriorWallSwitch)
                If intExteriorWallSwitchKit > 0 Then CreatePartByLookup(oAutomationParts, "Hardware", "BHDMS", "", "Exterior Wall Switch Kit", intExteriorWallSwitchKit, "", "Exterior Wall Switch Kit", strFrameSequenceCode, oAutomationBOMIns, Nothing)

                ' The wireless wall switch kits are counted separately from the wired ones, so a
                ' unit can get both kinds.
                strWirelessInteriorWallSwitch = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Wireless Interior Wall Switch Kits")
                intWirelessInteriorWallSwitchKit = 0
                If IsNumeric(strWirelessInteriorWallSwitch) Then intWirelessInteriorWallSwitchKit = Frac2Num(strWirelessInteriorWallSwitch)
                If intWirelessInteriorWallSwitchKit > 0 Then CreatePartByLookup(oAutomationParts, "Hardware", "BHDMS", "", "Wireless Interior Wall Switch Kit", intWirelessInteriorWallSwitchKit, "", "Wireless Interior Wall Switch Kit", strFrameSequenceCode, oAutomationBOMIns, Nothing)

                strWirelessExteriorWallSwitch = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Wireless Exterior Wall Switch Kits")
                intWirelessExteriorWallSwitchKit = 0
                If IsNumeric(strWirelessExteriorWallSwitch) Then intWirelessExteriorWallSwitchKit = Frac2Num(strWirelessExteriorWallSwitch)
                If intWirelessExteriorWallSwitchKit > 0 Then CreatePartByLookup(oAutomationParts, "Hardware", "BHDMS", "", "Wireless Exterior Wall Switch Kit", intWirelessExteriorWallSwitchKit, "", "Wireless Exterior Wall Switch Kit", strFrameSequenceCode, oAutomationBOMIns, Nothing)

                ' Each sensor type has its own question and part name, and they are added
                ' independently.
                strEyeballMotionSensor = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Eye Ball Sensor Kits")
                intEyeballMotionSensor = 0
                If IsNumeric(strEyeballMotionSensor) Then intEyeballMotionSensor = Frac2Num(strEyeballMotionSensor)
                If intEyeballMotionSensor > 0 Then CreatePartByLookup(oAutomationParts, "Hardware", "BHDMS", "", "Eye Ball Sensor Kit", intEyeballMotionSensor, "", "Eye Ball Sensor Kit", strFrameSequenceCode, oAutomationBOMIns, Nothing)

                strOverheadMotionSensor = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Overhead Motion Sensor Kits")
                intOverheadMotionSensor = 0
                If IsNumeric(strOverheadMotionSensor) Then intOverheadMotionSensor = Frac2Num(strOverheadMotionSensor)
                If intOverheadMotionSensor > 0 Then CreatePartByLookup(oAutomationParts, "Hardware", "BHDMS", "", "Overhead Motion Sensor Kit", intOverheadMotionSensor, "", "Overhead Motion Sensor Kit", strFrameSequenceCode, oAutomationBOMIns, Nothing)

                ' One "Phone/Tablet App" answer yields the "Phone App" part in the quantity given.
                strPhoneApp = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Phone/Tablet App")
                intPhoneApp = 0
                If IsNumeric(strPhoneApp) Then intPhoneApp = Frac2Num(strPhoneApp)
                If intPhoneApp > 0 Then CreatePartByLookup(oAutomationParts, "Hardware", "BHDMS", "", "Phone App", intPhoneApp, "", "Phone App", strFrameSequenceCode, oAutomationBOMIns, Nothing)

                strThinLineExteriorKeyPad = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "ThinLine Exterior KeyPad")
                intTabletAppKit = 0
                ' The keypad count is held in intTabletAppKit and becomes the "ThinLine Exterior
                ' KeyPad" part.
                If IsNumeric(strThinLineExteriorKeyPad) Then intTabletAppKit = Frac2Num(strThinLineExteriorKeyPad)
                If intTabletAppKit > 0 Then CreatePartByLookup(oAutomationParts, "Hardware", "BHDMS", "", "ThinLine Exterior KeyPad", intTabletAppKit, "", "ThinLine Exterior KeyPad", strFrameSequenceCode, oAutomationBOMIns, Nothing)

                ' The inverted motor kits are a count added to the Automation Kit child and do not
                ' affect the drive system chosen above.
                strInvertedMotorKit = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Panel Automation-Inverted Motor Kits")
                intInvertedMotorKit = 0
                If IsNumeric(strInvertedMotorKit) Then intInvertedMotorKit = Frac2Num(strInvertedMotorKit)
                If intInvertedMotorKit > 0 Then CreatePartByLookup(oAutomationParts, "Hardware", "BHDMS", "", "Inverted Motor Kit", intInvertedMotorKit, "", "Inverted Motor Kit", strFrameSequenceCode, oAutomationBOMIns, Nothing)

                ' Gear box kits are likewise a count added only to the Automation Kit child.
                str90DegreeGearBox = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Panel Automation-90 Degree Gear Box Kits")
                int90DegreeGearBoxKit = 0
                If IsNumeric(str90DegreeGearBox) Then int90DegreeGearBoxKit = Frac2Num(str90DegreeGearBox)
                If int90DegreeGearBoxKit > 0 Then CreatePartByLookup(oAutomationParts, "Hardware", "BHDMS", "", "90 Degree Gear Box Kit", int90DegreeGearBoxKit, "", "90 Degree Gear Box Kit", strFrameSequenceCode, oAutomationBOMIns, Nothing)

                strPanelExtendedWarranty = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Panel Automation Extended Warranty")
                ' The warranty answer must match "2 Year" or "5 Year" exactly. Either adds a
                ' single part under the shared "Extended Warranty" option name, and any other
                ' answer adds none.
                If strPanelExtendedWarranty = "2 Year" Then
                    CreatePartByLookup(oAutomationParts, "Hardware", "BHDMS", "", "2 Year Extended Warranty", 1, "", "Extended Warranty", strFrameSequenceCode, oAutomationBOMIns, Nothing)
                ElseIf strPanelExtendedWarranty = "5 Year" Then
                    CreatePartByLookup(oAutomationParts, "Hardware", "BHDMS", "", "5 Year Extended Warranty", 1, "", "Extended Warranty", strFrameSequenceCode, oAutomationBOMIns, Nothing)
                End If
            End If
        End If
    End Sub
#End Region

#Region "Hardware_VistaLuxe"

    Private Sub Hardware_VistaLuxe(ByVal SourceWindow As WeltaRia.Window, ByVal oMLB As TormeVex.MultilevelBom)

    End Sub
#End Region

End Class
