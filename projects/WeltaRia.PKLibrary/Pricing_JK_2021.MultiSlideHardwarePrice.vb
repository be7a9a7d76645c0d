' Prices door and window hardware, hinges and jambs for a configured unit. Each method reads
' configuration answers through CSSharedFunctions, gets the price book ID for the window's library
' object, and looks up unit prices with LookupPricingAttr. It then combines those prices using
' panel counts, hinge counts, multipliers or areas derived from the window. The methods share no
' state and can be called in any order. Each one returns a Single, and where it ends without a
' Return statement the result is the default 0.
Imports System.Math
Imports TormeVex

Partial Public Class Pricing_JK_2021
    Inherits WeltaRia.VSAPKLibrary

#Region "Pricing Functions"

    ''' <summary>
    ''' Builds three figures for a multi-slide door (center gear, handle and edge pull) and returns
    ''' only the one named by strReturn. Any other strReturn matches no Case, so the function ends
    ''' with the default 0. The gear flags worked out first decide which per-section charges apply
    ''' to a loose sash.
    ''' </summary>
    Private Function MultiSlideHardwarePrice(ByVal oCommon As WeltaRia.VSACommon, ByVal oWindow As WeltaRia.Window, ByVal strReturn As String) As Single

        Dim i As Integer

        Dim bIsCompleteUnit, bIsFieldService, bIsStackUnit, bIsLooseFrame, bIsLooseSash, bIsMultiSlide, bIsCenterOpen,
        bApplyCenterGear, bActiveRightCG, bActiveLeftCG As Boolean

        Dim sApplyCenterGear, sLeftPanelCG, sRightPanelCG,
            sCurrUnitDeterminator, sFwUnitDeterminator, sFullPocketQuestion, sCSSHardwareQuestion, sDoorHardware, sHandlePrice,
            sHardwareColor, sEdgePull, sEdgePull1, sEdgePull2, sHardwareType, sCustomHardware, sMullDoorHardware,
            sMullHardwareColor, sMullEdgePull, sMullEdgePull1, sMullEdgePull2, sHingeLoc, sLeftVentDir, sMSD_FS_CurrValue As String

        Dim sMullGearHingeLoc As String

        ' Holds the handle figure returned for "Multi Slide Handle Price". It stays 0 unless the
        ' complete-unit or stacked-loose-sash block runs and the handle type is one of the listed
        ' names.
        Dim sMSD_HandlePrice As Single = 0 'Handle VP

        Dim iPriceBookID As Integer
        Dim oPWindow, oMullWindow As WeltaRia.Window

        Dim fCenterGearPrice, fHandlePrice As Single

        fCenterGearPrice = 0
        fHandlePrice = 0

        ' Climbs to the top-most parent window. The hinging string at 61 is read from that window,
        ' not from oWindow. The loop needs oWindow itself to be non-null.
        oPWindow = oWindow

        Do Until oPWindow.ParentWindow Is Nothing
            oPWindow = oPWindow.ParentWindow
        Loop

        ' Every price lookup below uses this price book ID.
        iPriceBookID = Me.GetPriceBookID(oWindow.LibraryObject)

        '*********** Door Hardware ************
        'Determine if the center gear should be charged for per side
        sApplyCenterGear = "Yes"

        'run multislide series check
        bIsMultiSlide = CSSharedFunctions.CC_IsMultiSlide(oWindow)

        'only do hardware if unit is multislide is complete
        sCurrUnitDeterminator = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sub Unit Type", True, "")
        sFwUnitDeterminator = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "For Which Sub Unit", True, "")
        sFullPocketQuestion = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Pocket", True, "")
        sCSSHardwareQuestion = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Door Hardware", True, "")
        sHandlePrice = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Door Handle Type", True, "")

        sHardwareColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Hardware Color", True, "")
        sLeftPanelCG = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Edge Pull - Primary Panel", True, "")
        sRightPanelCG = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Edge Pull - Secondary Panel", True, "")
        sEdgePull = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Edge Pull", True, "")

        ' Hinging of the top-most window. Its leading and trailing letters and any "LR" inside it
        ' drive the stacking-panel count at 139, the extra inactive guts and prep charges, and the
        ' loose-frame charge at 256.
        sHingeLoc = CSSharedFunctions.CustomString("ReturnLSUnitHinging", oPWindow.ParentCommon, oPWindow)

        'For hinging and direction of center gear
        '************************************************************************************
        bIsFieldService = CSSharedFunctions.CC_IsFieldService(oWindow)
        bIsCompleteUnit = CSSharedFunctions.CC_IsCompleteUnit(oWindow)
        bIsLooseFrame = CSSharedFunctions.CC_IsLooseFrame(oWindow)
        bIsLooseSash = CSSharedFunctions.CC_IsLooseSash(oWindow)
        bIsStackUnit = CSSharedFunctions.CC_IsSUAll(oWindow)
        ' Field-service orders identify the priced section with the "For Which Sub Unit" answer,
        ' and all other orders use "Sub Unit Type". The chosen text is parsed for a section number
        ' below.
        If bIsFieldService = True Then
            sMSD_FS_CurrValue = sFwUnitDeterminator
        Else
            sMSD_FS_CurrValue = sCurrUnitDeterminator
        End If

        bIsCenterOpen = CSSharedFunctions.CC_IsCenterOpen(oWindow)

        Dim iNumberOfPanels, iPanelLocation As Integer
        Dim singleNumPanelsWide As Single
        Dim sSingleHingingLoc As String
        Dim strPanel1 As String
        Dim iLeftGear, iRightGear, iActiveSection As Integer

        iNumberOfPanels = 0

        ' If there is no windowset or no "Number of Panels Wide" question, singleNumPanelsWide
        ' stays 0. That turns off the stacking-panel count at 139 and makes the last-section test
        ' at 131 fail for any section.
        If oWindow.ParentWindowset IsNot Nothing Then
            If oWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide") IsNot Nothing Then
                singleNumPanelsWide = oWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide").CurrentFloatValue
            End If
        End If

        bActiveLeftCG = False
        bActiveRightCG = False
        bApplyCenterGear = False
        ' Gear flags are only worked out for a loose multi-slide sash priced for one section.
        ' "All" skips this block and leaves every flag False.
        If bIsMultiSlide = True And bIsLooseSash = True And sMSD_FS_CurrValue <> "All" Then
            iActiveSection = 0
            ' The section number is taken from the leading digits, trying two characters before
            ' one. For example, "12 ..." gives 12, and "3A" fails the two-character test and gives
            ' 3. Text without a leading digit leaves 0, and no flag is set.
            If IsNumeric(Mid(sMSD_FS_CurrValue, 1, 2)) = True Then
                iActiveSection = Mid(sMSD_FS_CurrValue, 1, 2)
            ElseIf IsNumeric(Mid(sMSD_FS_CurrValue, 1, 1)) = True Then
                iActiveSection = Mid(sMSD_FS_CurrValue, 1, 1)
            End If
            If iActiveSection > 0 Then
                ' iLeftGear is compared with the section number, so it acts as the index of the
                ' last left-hand panel. With "LR" hinging, a left primary panel puts the left gear
                ' on that section and the right gear on the next one. A right primary panel swaps
                ' them. For example, with 2 left panels and a left primary panel, section 2 gets
                ' the left gear and section 3 the right gear.
                iLeftGear = CSSharedFunctions.CustomValue("ReturnMultiSlideDoor_NumberOfLeftPanels", oWindow.ParentCommon, oWindow)
                iRightGear = CSSharedFunctions.CustomValue("ReturnMultiSlideDoor_NumberOfRightPanels", oWindow.ParentCommon, oWindow)
                Dim sPanelLoc As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Primary Panel", True, "")
                Dim unitHinging As String = CSSharedFunctions.CustomString("ReturnLSUnitHinging", oWindow.ParentCommon, oWindow)
                ' "LR" is tested first, so hinging that contains it never reaches the
                ' single-direction tests. At most one of bActiveLeftCG and bActiveRightCG can end
                ' up True.
                If unitHinging.Contains("LR") = True Then
                    If sPanelLoc = "Left Panel - OSV" Then
                        If iActiveSection = iLeftGear Then
                            bActiveLeftCG = True
                        ElseIf iActiveSection = iLeftGear + 1 Then
                            bActiveRightCG = True
                        End If
                    ElseIf sPanelLoc = "Right Panel - OSV" Then
                        If iActiveSection = iLeftGear + 1 Then
                            bActiveLeftCG = True
                        ElseIf iActiveSection = iLeftGear Then
                            bActiveRightCG = True
                        End If
                    End If
                ElseIf unitHinging.EndsWith("L") = True Then
                    If iActiveSection = iLeftGear Then
                        bActiveLeftCG = True
                    End If
                ElseIf unitHinging.StartsWith("R") = True Then
                    If iActiveSection = 1 Then
                        bActiveLeftCG = True
                    End If
                End If

                ' A stacking end is charged when the section is at that end. Hinging starting with
                ' S counts for section 1, and hinging ending with S counts for the section equal
                ' to the panel count. For example, "LS" on a 4-wide unit sets the flag for section
                ' 4 only. The flag replaces the gear price at 250.
                If (unitHinging.StartsWith("S") = True And iActiveSection = 1) Or (unitHinging.EndsWith("S") = True And iActiveSection = singleNumPanelsWide) Then

                    bApplyCenterGear = True
                End If
            End If
        End If
        '************************************************************************************

        If singleNumPanelsWide > 1 Then
            If sHingeLoc.StartsWith("S") = True Then
                iNumberOfPanels = 1
            End If
            If sHingeLoc.EndsWith("S") = True Then
                iNumberOfPanels = iNumberOfPanels + 1
            End If
            If sCSSHardwareQuestion = "Multi-Point Lock" Then
                iNumberOfPanels = iNumberOfPanels + 1
            End If
        End If

        ' Complete units and stacked loose sashes add charges together, starting from the count
        ' above times the Multi-Point Lock price. For example, 3 charges at 40 start the total at
        ' 120.
        If bIsCompleteUnit = True Or (bIsLooseSash = True And bIsStackUnit = True) Then
            Dim centerGearCharge As Single = 0
            centerGearCharge = DataAccess.LookupPricingAttr("Multi-Point Lock", "605", "-", "-", iPriceBookID)

            fCenterGearPrice = iNumberOfPanels * centerGearCharge

            ' Single Point Lock always adds the active guts, and adds the inactive guts as well
            ' when the hinging contains "LR".
            If sCSSHardwareQuestion = "Single Point Lock" Then
                centerGearCharge = DataAccess.LookupPricingAttr("Active Single Point Guts", "605", "-", "-", iPriceBookID)
                fCenterGearPrice = fCenterGearPrice + centerGearCharge
                If sHingeLoc.Contains("LR") Then
                    centerGearCharge = DataAccess.LookupPricingAttr("Inactive Single Point Guts", "605", "-", "-", iPriceBookID)
                    fCenterGearPrice = fCenterGearPrice + centerGearCharge
                End If
            End If

            If sCSSHardwareQuestion = "Dual Point Lock" Then
                centerGearCharge = DataAccess.LookupPricingAttr("Dual Point Guts", "605", "-", "-", iPriceBookID)
                fCenterGearPrice = fCenterGearPrice + centerGearCharge
            End If

            ' For Dual Point Lock with a Madison handle, this prep charge is added on top of the
            ' Dual Point Guts already added above.
            If sCSSHardwareQuestion = "Dual Point Lock" And sHandlePrice.Contains("Madison") = True Then
                centerGearCharge = DataAccess.LookupPricingAttr("Madison Dual Point Prep", "605", "-", "-", iPriceBookID)
                fCenterGearPrice = fCenterGearPrice + centerGearCharge
            End If


            ' Only the first matching prep branch in this ElseIf chain is charged. "Single Point
            ' Lock" also contains "Single Point", so it picks up the prep here as well. With "LR"
            ' hinging it gets active guts, inactive guts and twice the Single Point Prep.
            If sCSSHardwareQuestion = "Multi-Point Prep" And (sHandlePrice.Contains("Lever") Or sHandlePrice.Contains("Dallas")) = True Then
                centerGearCharge = DataAccess.LookupPricingAttr(sCSSHardwareQuestion, "605", "-", "-", iPriceBookID)
                fCenterGearPrice = fCenterGearPrice + centerGearCharge
            ElseIf sCSSHardwareQuestion.Contains("Multi-Point") And sHandlePrice.Contains("Flush") = True Then
                centerGearCharge = DataAccess.LookupPricingAttr("Multi-Point Flush Prep", "605", "-", "-", iPriceBookID)
                fCenterGearPrice = fCenterGearPrice + centerGearCharge
            ElseIf sCSSHardwareQuestion.Contains("Single Point") = True Then
                centerGearCharge = DataAccess.LookupPricingAttr("Single Point Prep", "605", "-", "-", iPriceBookID)
                'center gear price for multi-panel
                fCenterGearPrice = fCenterGearPrice + centerGearCharge
                If sHingeLoc.Contains("LR") Then
                    fCenterGearPrice = fCenterGearPrice + centerGearCharge
                    ' end center gear price
                End If
            ElseIf sCSSHardwareQuestion.Contains("Dual Point") = True AndAlso Not sHandlePrice.Contains("Guts Only") Then
                centerGearCharge = DataAccess.LookupPricingAttr("Dual Point Prep", "605", "-", "-", iPriceBookID)
                fCenterGearPrice = fCenterGearPrice + centerGearCharge
            End If


            ' Only these exact handle names get a handle price. The price is keyed by the hardware
            ' answer, the handle type and the color under 606.
            If sHandlePrice = "Lever w/ Keyed Cylinder" Or sHandlePrice = "Lever w/o Keyed Cylinder" Or
                        sHandlePrice = "Flush w/o Keyed Cylinder" Or sHandlePrice = "Flush Pull w/o Keyed Cylinder" Or _
                      sHandlePrice = "Flush w/ Keyed Cylinder" Or sHandlePrice = "Madison w/ Keyed Cylinder" Or
                       sHandlePrice = "Madison w/o Keyed Cylinder" Or
                       sHandlePrice = "Dallas w/ Keyed Cylinder" Or sHandlePrice = "Dallas w/o Keyed Cylinder" Then
                sMSD_HandlePrice = DataAccess.LookupPricingAttr(sCSSHardwareQuestion, "606", sHandlePrice, sHardwareColor, iPriceBookID)

                'Multi Slide lever pricing added
                Dim dbl As Single = DataAccess.LookupPricingAttr(sHandlePrice, "607", sHardwareColor, "-", iPriceBookID)
                If bIsCenterOpen = True Then
                    sMSD_HandlePrice = sMSD_HandlePrice + dbl
                End If

            End If
        End If

        ' A loose sash that is not stacked is priced per section from the gear flags. The
        ' assignments at 217, 239 and 252 replace the running total rather than add to it. Because
        ' the stacking-end block runs last, its Multi-Point Lock price replaces any gear price set
        ' before it.
        If bIsLooseSash = True And bIsStackUnit = False Then
            If bActiveLeftCG = True Then
                ' For these three hardware answers, the base gear charge is looked up under the
                ' hardware answer itself. The prep charges below are then added to it.
                If sCSSHardwareQuestion = "Multi-Point Lock" Or (sCSSHardwareQuestion = "Multi-Point Prep" And (sHandlePrice.Contains("Lever") Or sHandlePrice.Contains("Dallas"))) Or
                    sCSSHardwareQuestion = "Single Point Lock" Then
                    fCenterGearPrice = DataAccess.LookupPricingAttr(sCSSHardwareQuestion, "605", "-", "-", iPriceBookID)
                End If
                If sCSSHardwareQuestion.Contains("Multi-Point") And sHandlePrice.Contains("Flush") = True Then
                    Dim centerGearCharge As Single = DataAccess.LookupPricingAttr("Multi-Point Flush Prep", "605", "-", "-", iPriceBookID)
                    fCenterGearPrice = fCenterGearPrice + centerGearCharge
                ElseIf sCSSHardwareQuestion.Contains("Single Point") = True Then
                    Dim centerGearCharge As Single = DataAccess.LookupPricingAttr("Single Point Prep", "605", "-", "-", iPriceBookID)
                    fCenterGearPrice = fCenterGearPrice + centerGearCharge

                ElseIf sCSSHardwareQuestion = "Dual Point Prep" Then
                    Dim centerGearCharge As Single = DataAccess.LookupPricingAttr("Dual Point Prep", "605", "-", "-", iPriceBookID)
                    centerGearCharge = DataAccess.LookupPricingAttr("Dual Point Prep", "605", "-", "-", iPriceBookID)
                    fCenterGearPrice = fCenterGearPrice + centerGearCharge
                ElseIf sCSSHardwareQuestion = "Dual Point Lock" Then
                    Dim centerGearCharge As Single = DataAccess.LookupPricingAttr("Dual Point Guts", "605", "-", "-", iPriceBookID)
                    centerGearCharge = DataAccess.LookupPricingAttr("Dual Point Guts", "605", "-", "-", iPriceBookID)
                    fCenterGearPrice = fCenterGearPrice + centerGearCharge
                End If
            End If
            ' The right gear on a Single Point Lock starts from the inactive guts price, and the
            ' Single Point Prep is then added to it.
            If bActiveRightCG = True Then
                If sCSSHardwareQuestion = "Single Point Lock" Then
                    Dim centerGearCharge As Single = DataAccess.LookupPricingAttr("Inactive Single Point Guts", "605", "-", "-", iPriceBookID)
                    fCenterGearPrice = centerGearCharge
                End If
                If sCSSHardwareQuestion = "Multi-Point Prep" And sHandlePrice.Contains("Flush") = True Then
                    Dim centerGearCharge As Single = DataAccess.LookupPricingAttr("Multi-Point Flush Prep", "605", "-", "-", iPriceBookID)
                    fCenterGearPrice = fCenterGearPrice + centerGearCharge
                ElseIf sCSSHardwareQuestion.Contains("Single Point") = True Then
                    Dim centerGearCharge As Single = DataAccess.LookupPricingAttr("Single Point Prep", "605", "-", "-", iPriceBookID)
                    fCenterGearPrice = fCenterGearPrice + centerGearCharge
                End If
            End If

            If bApplyCenterGear = True Then
                Dim centerGearCharge As Single = DataAccess.LookupPricingAttr("Multi-Point Lock", "605", "-", "-", iPriceBookID)
                fCenterGearPrice = centerGearCharge
            End If
        End If

        ' A loose frame with Single Point hardware gets the 620 charge (keyed by "Yes") when the
        ' hinging has an L or R at either end. The charge is added to whatever the gear blocks
        ' produced.
        If bIsLooseFrame = True _
            And sCSSHardwareQuestion.Contains("Single Point") _
            AndAlso (sHingeLoc.StartsWith("L") = True Or sHingeLoc.StartsWith("R") = True _
                     Or sHingeLoc.EndsWith("L") = True Or sHingeLoc.EndsWith("R") = True) Then
            Dim Dbl As Single = DataAccess.LookupPricingAttr(sApplyCenterGear, "620", "-", "-", iPriceBookID)
            fCenterGearPrice = fCenterGearPrice + Dbl
        End If

        '*****Edge Pull Price*****
        If strReturn = "Multi Slide Edge Pull Price" Then
            Dim fEdgePullPrice1 As Single = DataAccess.LookupPricingAttr(sApplyCenterGear, "615", "-", "-", iPriceBookID)
            If sEdgePull = "Yes" Or sLeftPanelCG = "Yes" Then
                fHandlePrice = fEdgePullPrice1
            End If

            If sRightPanelCG = "Yes" Then
                fHandlePrice = fHandlePrice + fEdgePullPrice1
            End If
        End If
        Select Case strReturn
            Case "Multi Slide Center Gear Price"
                Return fCenterGearPrice
            Case "Multi Slide Handle Price"
                Return sMSD_HandlePrice

            Case "Multi Slide Edge Pull Price"
                Return fHandlePrice
        End Select

    End Function

    ''' <summary>
    ''' Prices Euro hinges for a casement or awning sash: the hardware price for the series times a
    ''' hinge count from the sash size, doubled for French casements. All other cases return 0.
    ''' </summary>
    Private Function CSAWHingesPrice(ByVal oCommon As WeltaRia.VSACommon,
                ByVal oWindow As WeltaRia.Window) As Single

        Dim bIsRadiusHead, bIsAwning, bIsFrenchCasement, bIsAllStat, bIsCompleteUnit, bIsLooseFrame, bIsLooseSash As Boolean

        Dim fTwistCrankHingingPrice, fEuroStopHingingPrice, fHPP As Single
        Dim fCSSHingingPrice As Single = 0

        Dim dOrientation, dTemp As Double

        Dim sCSSWindowHardware, sApplyCSSHardware, sSeriesName, sHoldOrientation As String

        Dim iPriceBookID As Integer
        Dim iProductType As Object

        Dim oPWindow As WeltaRia.Window

        oPWindow = oWindow

        Do Until oPWindow.ParentWindow Is Nothing
            oPWindow = oPWindow.ParentWindow
        Loop

        iPriceBookID = Me.GetPriceBookID(oWindow.LibraryObject)

        Dim sApplyHinges As String = "Yes"

        'Window Information
        sSeriesName = oWindow.SeriesName.ToString
        iProductType = oWindow.ProductType.ToString

        bIsAwning = CSSharedFunctions.CC_IsAwning(oWindow)
        bIsFrenchCasement = CSSharedFunctions.CC_IsFrenchCasement(oWindow)
        bIsAllStat = CSSharedFunctions.CC_IsAllStat(oWindow)
        bIsRadiusHead = CSSharedFunctions.CC_IsRadiusHead(oWindow)

        bIsCompleteUnit = CSSharedFunctions.CC_IsCompleteUnit(oWindow)
        bIsLooseFrame = CSSharedFunctions.CC_IsLooseFrame(oWindow)
        bIsLooseSash = CSSharedFunctions.CC_IsLooseSash(oWindow)

        sCSSWindowHardware = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Window Hardware", True, "")
        sApplyCSSHardware = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Apply Hardware", True, "")

        ' Hinge count comes from width for awnings and from height for everything else: up to 36
        ' gives 2, over 36 to 54 gives 3, over 54 to 72 gives 4, and over 72 gives 5. For example,
        ' a casement 60 high gets 4. The count is kept as text and turned back into a number with
        ' Frac2Num.
        sHoldOrientation = 2

        'ORIENTATION
        If bIsAwning = True Then
            If oWindow.Width > 36 And oWindow.Width <= 54 Then
                sHoldOrientation = 3
            ElseIf oWindow.Width > 54 And oWindow.Width <= 72 Then
                sHoldOrientation = 4
            ElseIf oWindow.Width > 72 Then
                sHoldOrientation = 5
            End If
        Else
            If oWindow.Height > 36 And oWindow.Height <= 54 Then
                sHoldOrientation = 3
            ElseIf oWindow.Height > 54 And oWindow.Height <= 72 Then
                sHoldOrientation = 4
            ElseIf oWindow.Height > 72 Then
                sHoldOrientation = 5
            End If
        End If

        dOrientation = 0
        dOrientation = CommonConstants.Frac2Num(CStr(sHoldOrientation))

        'END ORIENTATION
        If (sCSSWindowHardware = "Standard w/ Euro Hinges" Or
            sCSSWindowHardware = "Single Arm w/ Euro Hinges" Or
            sCSSWindowHardware = "Standard Ashlar Handle w/ Euro Hinges" _
            Or sCSSWindowHardware = "Ashlar Handle Single Arm w/ Euro Hinges" _
            Or sCSSWindowHardware = "Multi-Point Lock w/ Euro Hinges" _
            Or sCSSWindowHardware = "Single Point Lock w/ Euro Hinges") _
                And Not (bIsAwning = True _
                        And sSeriesName = "Ultra Series") _
                AndAlso (bIsCompleteUnit = True Or bIsLooseSash = True And sApplyCSSHardware = "Yes") _
                AndAlso (bIsAllStat = False And bIsRadiusHead = False) Then

            ' Reached only for the listed Euro hinge answers, excluding Ultra Series awnings,
            ' all-stationary and radius-head units. The unit must also be complete, or be a loose
            ' sash with Apply Hardware set to "Yes", because And binds tighter than Or. For
            ' example, a price of 12 with 4 hinges gives 48, or 96 for a French casement.
            fCSSHingingPrice = DataAccess.LookupPricingAttr(sCSSWindowHardware, "560", sSeriesName, "-", iPriceBookID)
            'orientation multiplied in and doubled for french
            fCSSHingingPrice = fCSSHingingPrice * dOrientation

            If bIsFrenchCasement = True Then
                fCSSHingingPrice = fCSSHingingPrice * 2
            End If
        End If

        ' A zero price skips this Return, and the function ends with the default 0.
        If Not fCSSHingingPrice = Nothing Then
            Return fCSSHingingPrice
        End If
    End Function

    ''' <summary>
    ''' Prices the hinges of a 4500 exterior door sold as loose frame or loose sash. The result is
    ''' the 638 hinge price times the hinges per panel times the panels wide.
    ''' </summary>
    Private Function TeutonicDoorHingesPrice(ByVal oCommon As WeltaRia.VSACommon,
           ByVal oWindow As WeltaRia.Window) As Single

        Dim bIs4500, bIsExteriorDoor, bIsLooseSash, bIsLooseFrame As Boolean

        Dim fHingesPrice As Single = 0

        Dim iPriceBookID As Integer

        Dim dHingeMultiplier As Single

        Dim dCurrPanels, dHingePrice As Single

        Dim oPWindow As WeltaRia.Window

        oPWindow = oWindow

        Do Until oPWindow.ParentWindow Is Nothing
            oPWindow = oPWindow.ParentWindow
        Loop

        iPriceBookID = Me.GetPriceBookID(oWindow.LibraryObject)

        Dim sApplyTeutonicHinge As String = "Yes"

        bIs4500 = CSSharedFunctions.CC_Is4500(oWindow)
        bIsExteriorDoor = CSSharedFunctions.CC_IsExteriorDoor(oWindow)

        bIsLooseFrame = CSSharedFunctions.CC_IsLooseFrame(oWindow)
        bIsLooseSash = CSSharedFunctions.CC_IsLooseSash(oWindow)

        ' Each panel gets 3 hinges, or 4 when the window is taller than 95.
        dHingeMultiplier = 3
        If oWindow.Height > 95 Then
            dHingeMultiplier = 4
        End If

        ' The panel count comes from the top-most parent's windowset. If there is none,
        ' dCurrPanels stays 0 and the price is 0. For example, a price of 10, a height of 100 and
        ' 3 panels give 10 × 4 × 3 = 120.
        If oPWindow.ParentWindowset IsNot Nothing Then
            If oPWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide") IsNot Nothing Then
                dCurrPanels = oPWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide").CurrentFloatValue
            End If
        End If

        ' The hinge price is looked up before the door conditions are checked, and only used when
        ' they hold.
        dHingePrice = DataAccess.LookupPricingAttr(sApplyTeutonicHinge, "638", "-", "-", iPriceBookID)


        If bIs4500 = True And bIsExteriorDoor = True _
            And ((bIsLooseFrame = True) Or (bIsLooseSash = True)) Then

            fHingesPrice = dHingePrice * dHingeMultiplier * dCurrPanels

        End If

        If Not fHingesPrice = Nothing Then
            Return fHingesPrice
        End If
    End Function

    ''' <summary>
    ''' Prices the basic jamb deduct for a rectangular, non-vinyl, outswing casement that is neither
    ''' a bay nor a bow. The result is the box size per foot times the deduct rate. A multi-wide set
    ''' is charged once, on its first unit, using the overall box size.
    ''' </summary>
    Private Function BasicJambPrice(ByVal oCommon As WeltaRia.VSACommon,
                ByVal oWindow As WeltaRia.Window) As Single
        'Basic jamb only gets charged once for multi-wide casement
        Dim bIsBasicJamb, bIsCasementBay, bIsCasementBow, bIsCasementProduct, bIsVinyl,
        bIsVistaLuxe, bIsInswingCasemnt, bIsInswingFrenchCasement, bIsRectangle, bIsCasementMultiWide, bIsFirsftOfCSMultiWide As Boolean

        Dim sSize_Frac, sCSSHardware, bApplyBasicJambDeduct As String

        Dim oPWindow As WeltaRia.Window

        Dim fBasicJambPrice, fJambPrice, fBoxPricesPerFt, fOverallBoxPricesPerFt As Single

        Dim iPriceBookID As Integer

        oPWindow = oWindow

        Do Until oPWindow.ParentWindow Is Nothing
            oPWindow = oPWindow.ParentWindow
        Loop

        iPriceBookID = Me.GetPriceBookID(oWindow.LibraryObject)

        bIsBasicJamb = CSSharedFunctions.CC_IsBasicJamb(oWindow)
        bIsCasementProduct = CSSharedFunctions.CC_IsCasementProduct(oWindow)
        bIsCasementBay = CSSharedFunctions.CC_IsCasementBay(oWindow)
        bIsCasementBow = CSSharedFunctions.CC_IsCasementBow(oWindow)
        bIsInswingCasemnt = CSSharedFunctions.CC_IsInswingCasement(oWindow)
        bIsInswingFrenchCasement = CSSharedFunctions.CC_IsInswingFrenchCasement(oWindow)
        bIsVinyl = CSSharedFunctions.CC_IsVinyl(oWindow)
        bIsVistaLuxe = CSSharedFunctions.CC_IsVistaLuxe(oWindow)
        bIsRectangle = CSSharedFunctions.CC_IsRectangle(oWindow)
        bIsCasementMultiWide = CSSharedFunctions.CC_MultiWideCasementPricing(oWindow)
        bIsFirsftOfCSMultiWide = CSSharedFunctions.CC_IsFirstOfMultiWideCS(oWindow)

        sSize_Frac = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Nominal Size", False, "")
        sCSSHardware = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Window Hardware", False, "")

        bApplyBasicJambDeduct = "No"

        If bIsBasicJamb = True And bIsVinyl <> True And bIsVistaLuxe <> True Then

            ' Both per-foot sizes are computed, and the multi-wide test below decides which one is
            ' used.
            fBoxPricesPerFt = CSSharedFunctions.CustomValue("CalculateBoxSizePerFt", oCommon, oWindow)
            fOverallBoxPricesPerFt = CSSharedFunctions.CustomValue("CalculateOverallMultiWideBoxSizePerFt", oCommon, oWindow)

            If bIsCasementProduct = True And bIsInswingCasemnt = False And bIsInswingFrenchCasement = False _
                And bIsCasementBay = False And bIsCasementBow = False And bIsVinyl = False _
                And bIsBasicJamb = True And bIsRectangle = True Then

                ' Oversized units and hardware with an Electronic Operator get no deduct, and the
                ' price stays 0.
                If sSize_Frac <> "Oversized" And (Not sCSSHardware.Contains("Electronic Operator")) Then
                    bApplyBasicJambDeduct = "Yes"
                End If

                If bApplyBasicJambDeduct = "Yes" Then
                    ' The deduct rate is looked up with "Yes" as its key.
                    fJambPrice = DataAccess.LookupPricingAttr("Ext Jambs - Basic Jamb Deduct Non-Vinyl 2017", "0", bApplyBasicJambDeduct, "", iPriceBookID)

                    ' A multi-wide unit that is not the first in its set matches neither branch,
                    ' so its price stays 0. Both branches round the product with a step of 0.05 in
                    ' the up direction.
                    If bIsCasementMultiWide = True And bIsFirsftOfCSMultiWide = True Then
                        fBasicJambPrice = (fOverallBoxPricesPerFt * fJambPrice)
                        fBasicJambPrice = SharedLibrary.MathHelpers.Round(fBasicJambPrice, 0.05, TormeVex.GeneralMath.RoundDirection.RoundUp)
                    ElseIf bIsCasementMultiWide = False Then
                        fBasicJambPrice = (fBoxPricesPerFt * fJambPrice)
                        fBasicJambPrice = SharedLibrary.MathHelpers.Round(fBasicJambPrice, 0.05, TormeVex.GeneralMath.RoundDirection.RoundUp)
                    End If
                End If

                ' Only a positive result is returned. Zero or negative leaves the function to end
                ' with the default 0.
                If (fBasicJambPrice > 0) Then
                    Return fBasicJambPrice
                End If

            End If
        End If

    End Function

    ''' <summary>
    ''' Prices extension jambs once per sub-mull group, on its first window. The price is an area
    ''' from the group's mull box size and jamb sizes, times a rate and a multiplier, plus a flat
    ''' extension-jamb charge.
    ''' </summary>
    Private Function VivanteExtensionJambPrice(ByVal oCommon As WeltaRia.VSACommon, ByVal oWindow As WeltaRia.Window) As Single


        Dim bIsExteriorDoor As Boolean

        Dim iBookId As Integer

        Dim dBaseNum, dDepthNum As Single

        Dim baseText, depthText As String

        Dim sMullWidthtext, sMullHeighttext As String

        Dim holdSMG As MullHelpers.SubMullGroup

        Dim fMullHeight, fMullWidth, fMullPerimeter, fJambDepth, fJambBase, fPricePerFt, fExtJamb, fPrice As Single

        fPrice = 0

        'pricebook Id
        iBookId = GetPriceBookID(oWindow.LibraryObject)

        'PRICE IT HERE

        fMullWidth = 0
        fMullPerimeter = 0
        fMullHeight = 0

        holdSMG = MullHelpers.GetSMGFromWindow(oWindow)

        ' With no group or an empty group, the function returns 999998. Any window other than the
        ' group's first returns Nothing, which is 0 for a Single, so the group is charged only
        ' once.
        If holdSMG IsNot Nothing AndAlso holdSMG.WIDs.Count > 0 Then
            If oWindow IsNot holdSMG.WIDs(0) Then
                Return Nothing
            End If
        Else
            Return 999998
        End If

        bIsExteriorDoor = False

        ' A single exterior door anywhere in the group switches the area to the three-sided
        ' measure at 582.
        For Each oWid As WeltaRia.AWindow In holdSMG.WIDs
            If CSSharedFunctions.CC_IsExteriorDoor(oWid) = True Then
                bIsExteriorDoor = True
            End If
        Next

        ' Both answers are read from the wrapping of the first window in the common, so every
        ' group in that common uses the same jamb sizes. baseText holds the "Jamb Depth" answer
        ' and depthText the "Jamb Base" answer.
        baseText = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentCommon.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True, "")
        depthText = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentCommon.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Jamb Base", False, "")

        ' An empty answer leaves its number at 0.
        If baseText <> "" Then
            dBaseNum = CommonConstants.Frac2Num(baseText)
        End If

        If depthText <> "" Then
            dDepthNum = CommonConstants.Frac2Num(depthText)
        End If

        fMullWidth = CSSharedFunctions.CustomValue("CalculateSMGMullBoxWidth", oCommon, oWindow)
        fMullHeight = CSSharedFunctions.CustomValue("CalculateSMGMullBoxHeight", oCommon, oWindow)

        'Perimeter
        fMullPerimeter = ((fMullHeight * 2) + (fMullWidth * 2)) * ((dBaseNum - dDepthNum + 0.25)) / 144
        ' The line above multiplies the full box perimeter by (dBaseNum − dDepthNum + 0.25) and
        ' divides by 144. This line reuses fMullWidth for two heights plus one width. For example,
        ' width 36, height 80, base 6 and depth 2 give a factor of 4.25, which yields 232 × 4.25 /
        ' 144 ≈ 6.85 for the full perimeter and 196 × 4.25 / 144 ≈ 5.79 for three sides.
        fMullWidth = ((fMullHeight * 2) + fMullWidth) * ((dBaseNum - dDepthNum + 0.25)) / 144

        ' fJambDepth holds the 1667 multiplier and fJambBase the 1663 rate. Both are looked up
        ' through the window.
        fJambDepth = oWindow.LookupPricingAttr("Extension Jamb Multiplier", "1667", "-", "-", iBookId)
        fJambBase = oWindow.LookupPricingAttr("Extension Jamb", "1663", "-", "-", iBookId)

        ' Charges apply only when dBaseNum is over 4.0625. Otherwise fPrice and fExtJamb stay 0
        ' and the result is 0.
        If dBaseNum > 4.0625 Then
            'Num. Jamb = perimeter
            If bIsExteriorDoor = False Then
                fPrice = fMullPerimeter * fJambBase * fJambDepth
            Else
                fPrice = fMullWidth * fJambBase * fJambDepth
            End If
            fExtJamb = oWindow.LookupPricingAttr("Extension Jambs", "1662", "-", "-", iBookId)
            fExtJamb = fExtJamb * fJambDepth
        End If

        ' The area price and the multiplied extension-jamb charge are summed and rounded with a
        ' step of 1 in the up direction.
        fPrice = SharedLibrary.MathHelpers.Round(fPrice + fExtJamb, 1, TormeVex.GeneralMath.RoundDirection.RoundUp)

        Return fPrice
    End Function

#End Region  'PRICING FUNCTIONS

End Class
