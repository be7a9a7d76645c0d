' Checks a window set's screen selections, sizes and jamb depths, and records what it finds
' through three helpers: overrideable sizing limitations, hard limitations and manufacturer notes.
' The one method walks common.Windows many times, once per rule block. Each block reads answer
' strings with GetQuestionCurrentBackEndValue, from the window itself or, for jamb answers, from
' its ParentWrapping, and takes computed screen sizes from CSSharedFunctions. Unit type and series
' come from the first window only and apply to every window. Most blocks reset the shared
' bIsScreenHardwareLimit and strLimitationDetails, stop at the first matching window and add one
' message; the sizing blocks add a message for each violation.
#Region "Imports"
Imports WeltaRia.Data
Imports WeltaRia.PKLibrary.SharedLibrary
#End Region

Partial Public Class CalcLimitations
    Inherits GeneratedScript_CalcLimitations

    ''' <summary>
    ''' Runs every screen rule block in turn against the windows in common. Nothing is returned:
    ''' results exist only as limitations and notes added to common. strOverrideSize is never
    ''' assigned here; it is only forwarded to each AddWindowLimitation_Sizing_Overrideable call.
    ''' The first window is read directly, so common.Windows must hold at least one window.
    ''' </summary>
    Private Sub CalculateLimitations_Screen(ByVal common As VSACommon, ByRef strOverrideSize As String)

        ' bIsMasterScreenLimit is set only in the pleated-screen scan further down, where it
        ' always rises together with bIsScreenHardwareLimit, so the two pleated notes there are
        ' always added together.
        Dim bIsMasterScreenLimit As Boolean
        bIsMasterScreenLimit = False

        ' Nearly every rule block reuses this flag as its found-a-problem marker. Each block
        ' resets it to False before its loop, so a finding from an earlier block cannot trigger
        ' the next block's message.
        Dim bIsScreenHardwareLimit As Boolean
        bIsScreenHardwareLimit = False

        Dim strLimitation As String
        Dim i As Integer

        Dim strTempString As String
        ' Every DataAccess.LookupDimAttr call receives this return code, but its value is never
        ' examined afterwards; only the returned string decides the outcome.
        Dim rcTempReturnCode As PricingReturnCodes

        Dim strLimitationDetails As String
        strLimitationDetails = ""

        Dim currentWindow As AWindow
        ' Only the first window feeds strUnitType, so the "Screen Only" and "Complete Unit" tests
        ' below apply window 0's answer to every window in the set.
        currentWindow = common.Windows(0)
        Dim strQuestionHeader As String
        strQuestionHeader = "Unit"
        Dim strQuestionSubheader As String
        strQuestionSubheader = "Unit Type"
        Dim objTempQuestion As Question
        objTempQuestion = Nothing
        Dim blnOnlyBaseSelection As Boolean
        blnOnlyBaseSelection = True
        Dim strUnitType As String
        strUnitType = GetQuestionCurrentBackEndValue(currentWindow, strQuestionHeader, strQuestionSubheader, blnOnlyBaseSelection)
        Dim strSeries As String
        ' The series also comes from the first window only. It decides the "Ultra Series" jamb
        ' branches and the series-specific swinging-screen note for all windows.
        strSeries = common.Windows(0).SeriesName.ToString
        Dim strUnitHinging As String
        Dim sngNumPanelsWide As Single
        Dim strTemp As String
        Dim intLoopIndex As Integer
        Dim blnComponentPartsWindow As Boolean
        Dim strComponentPartProduct As String
        Dim intWindowIndex As Integer
        Dim strModel As String
        Dim strVintage As String

        ' Redevelopment Request 426
        ' Screen Sizing Limitation
        strLimitationDetails = ""
        ' Sizing rules for stand-alone component-part screens, chosen per window by
        ' CC_IsStandAloneComponentPartsScreen. Each bound a window breaks adds its own
        ' overrideable limitation and there is no early exit. Several screens can therefore each
        ' add messages, and one screen that is too wide and too short can add two.
        For intWindowIndex = 0 To common.Windows.Count - 1
            blnComponentPartsWindow = CC_IsStandAloneComponentPartsScreen(common.Windows(intWindowIndex))
            ' The Component Parts answers are read for every window, but they are consulted only
            ' when the window turned out to be a stand-alone component-part screen.
            strComponentPartProduct = GetQuestionCurrentBackEndValue(common.Windows(intWindowIndex), "Component Parts", "Component Product", True)
            strModel = GetQuestionCurrentBackEndValue(common.Windows(intWindowIndex), "Component Parts", "Model", True)
            strVintage = GetQuestionCurrentBackEndValue(common.Windows(intWindowIndex), "Component Parts", "Component Series", True)
            strTemp = GetQuestionCurrentBackEndValue(common.Windows(intWindowIndex), "Component Parts", "Number of Panels Wide", True)
            ' The ElseIf chain is ordered, and the first product match wins. For instance, "Double
            ' Sliding Window" with model "#916" also contains "Sliding Window", so it takes the
            ' 150-inch branch rather than the 60 x 100 branch further down. Likewise, "Teutonic
            ' Series" retractables are caught before the generic Retractable branch.
            If blnComponentPartsWindow Then
                'Case 1622 #916 screens tend up to 150 in height on the old model.  151-1622(Old) #916 150x150, 1622-Current #916 164x164  (03-25-2016) 
                'Case 3511
                If strComponentPartProduct = "Sliding Door Sliding Screen" Or strComponentPartProduct = "Exterior Door Sliding Screen" Then
                    ' Sliding door and exterior door sliding screens are matched on the exact
                    ' product text. Either dimension above 164 is enough to report.
                    If (common.Windows(intWindowIndex).width > 164 Or common.Windows(intWindowIndex).height > 164) Then
                        strLimitationDetails = "Screen width or height is greater than 164"" maximum allowed."
                        AddWindowLimitation_Sizing_Overrideable(strLimitationDetails, common, strOverrideSize)
                    End If
                    ' 291/16 = 18.1875 (18 3/16) and 1831/32 = 57.21875 (57 7/32), matching the
                    ' message. Either dimension below its own minimum reports, e.g. 20 x 50 fails
                    ' on height alone.
                    If (common.Windows(intWindowIndex).width < 291 / 16 Or common.Windows(intWindowIndex).height < 1831 / 32) Then
                        strLimitationDetails = "Screen size is smaller than 18 3/16"" x 57 7/32"" minimum allowed."
                        AddWindowLimitation_Sizing_Overrideable(strLimitationDetails, common, strOverrideSize)
                    End If
                ElseIf strComponentPartProduct.Contains("Exterior Door Swinging Screen") Then
                    ' Exterior door swinging screens have no bounds written here; the decision is
                    ' left entirely to CC_IsXDSwingScreenOutsideLimitations for that window.
                    If CC_IsXDSwingScreenOutsideLimitations(common.Windows(intWindowIndex)) Then
                        strLimitationDetails = "The screen dimension is outside the standard limitation."
                        AddWindowLimitation_Sizing_Overrideable(strLimitationDetails, common, strOverrideSize)
                    End If
                ElseIf strComponentPartProduct.Contains("Sliding Window") And strModel = "#916" Then
                    'Case 1622 #916 screens tend up to 150 in height on the old model.  151-1622(Old) #916 150x150, 1622-Current #916 164x164  (03-25-2016) 
                    If common.Windows(intWindowIndex).width > 150 Or common.Windows(intWindowIndex).height > 150 Then
                        ' Only "#916" sliding window screens reach this cap of 150 on each
                        ' dimension; sliding windows of other models fall through to later
                        ' branches.
                        strLimitationDetails = "Screen width or height is greater than 150"" maximum allowed."
                        AddWindowLimitation_Sizing_Overrideable(strLimitationDetails, common, strOverrideSize)
                    End If
                    ' The minimum is asymmetric: width must reach 6 and height 12, so an 8 x 10
                    ' screen is reported because of its height.
                    If common.Windows(intWindowIndex).width < 6 Or common.Windows(intWindowIndex).height < 12 Then
                        strLimitationDetails = "Screen size is smaller than 6"" x 12"" minimum allowed."
                        AddWindowLimitation_Sizing_Overrideable(strLimitationDetails, common, strOverrideSize) 'Case 691 Windows Double/Single Hung Sterling and Majesta
                    End If
                ElseIf (strComponentPartProduct.Contains("Double Hung") Or strComponentPartProduct.Contains("Single Hung")) And (strModel = "XL Sterling" Or strModel = "Majesta") Then
                    ' Hung screens of these two models have a lower width cap than height cap, 84
                    ' wide and 150 high, and each is checked on its own.
                    If common.Windows(intWindowIndex).width > 84 Or common.Windows(intWindowIndex).height > 150 Then
                        strLimitationDetails = "Screen width is greater than 84"" or height is greater than 150"" maximum allowed."
                        AddWindowLimitation_Sizing_Overrideable(strLimitationDetails, common, strOverrideSize)
                    End If
                    If common.Windows(intWindowIndex).width < 6 Or common.Windows(intWindowIndex).height < 12 Then
                        strLimitationDetails = "Screen size is smaller than 6"" x 12"" minimum allowed."
                        AddWindowLimitation_Sizing_Overrideable(strLimitationDetails, common, strOverrideSize) 'Case 2587 Doors Retractable Screen - Teutonic
                    End If
                ElseIf strVintage = "Teutonic Series" And strComponentPartProduct.Contains("Retractable") Then
                    ' 3011/64 = 47.046875 and 1499/16 = 93.6875, the 47 3/64 x 93 11/16 of the
                    ' message. This branch must stay ahead of the generic Retractable branch,
                    ' which would otherwise apply its wider limits to these screens.
                    If common.Windows(intWindowIndex).width > 3011 / 64 Or common.Windows(intWindowIndex).height > 1499 / 16 Then
                        strLimitationDetails = "Screen size is greater than 47 3/64"" x 93 11/16"" maximum allowed."
                        AddWindowLimitation_Sizing_Overrideable(strLimitationDetails, common, strOverrideSize)
                    End If
                    ' 1795/64 = 28.046875 and 747/16 = 46.6875, which gives the 28 3/64 x 46 11/16
                    ' minimum quoted in the message.
                    If common.Windows(intWindowIndex).width < 1795 / 64 Or common.Windows(intWindowIndex).height < 747 / 16 Then
                        strLimitationDetails = "Screen size is smaller than 28 3/64"" x 46 11/16"" minimum allowed."
                        AddWindowLimitation_Sizing_Overrideable(strLimitationDetails, common, strOverrideSize)
                    End If
                ElseIf strComponentPartProduct.Contains("Retractable") Then
                    ' 517/8 = 64.625 (64 5/8). Height is compared against the decimal literal
                    ' 89.76563, so a height of exactly 89 49/64 (89.765625) is still accepted.
                    If common.Windows(intWindowIndex).width > 517 / 8 Or common.Windows(intWindowIndex).height > 89.76563 Then
                        strLimitationDetails = "Screen size is greater than 64 5/8"" x 89 49/64"" maximum allowed."
                        AddWindowLimitation_Sizing_Overrideable(strLimitationDetails, common, strOverrideSize)
                    End If
                    ' 149/8 = 18.625 (18 5/8); the height floor is the decimal literal 29.76563
                    ' rather than a fraction.
                    If common.Windows(intWindowIndex).width < 149 / 8 Or common.Windows(intWindowIndex).height < 29.76563 Then
                        strLimitationDetails = "Screen size is smaller than 18 5/8"" x 29 49/64"" minimum allowed."
                        AddWindowLimitation_Sizing_Overrideable(strLimitationDetails, common, strOverrideSize)
                    End If
                ElseIf strComponentPartProduct.Contains("Push Out") Then
                    ' 673/16 = 42.0625 and 2629/32 = 82.15625, matching the 42 1/16 x 82 5/32
                    ' maximum.
                    If common.Windows(intWindowIndex).width > 673 / 16 Or common.Windows(intWindowIndex).height > 2629 / 32 Then
                        strLimitationDetails = "Screen size is greater than 42 1/16"" x 82 5/32"" maximum allowed."
                        AddWindowLimitation_Sizing_Overrideable(strLimitationDetails, common, strOverrideSize)
                    End If
                    ' 129/16 = 8.0625 and 261/32 = 8.15625, matching the 8 1/16 x 8 5/32 minimum.
                    If common.Windows(intWindowIndex).width < 129 / 16 Or common.Windows(intWindowIndex).height < 261 / 32 Then
                        strLimitationDetails = "Screen size is smaller than 8 1/16"" x 8 5/32"" minimum allowed."
                        AddWindowLimitation_Sizing_Overrideable(strLimitationDetails, common, strOverrideSize) 'Case 2133 Windows Double/Single Hung Old World Classic
                    End If 'Case 2133 Windows Double/Single Hung Traditional,Sterling & Magnum (Forgent)
                ElseIf (strVintage = "Forgent Series" And (strComponentPartProduct.Contains("Double Hung") Or strComponentPartProduct.Contains("Sliding Window"))) Or (strComponentPartProduct = "Tilt Turn Screen") Or ((strComponentPartProduct.Contains("Double Sliding Window") Or strComponentPartProduct.Contains("Triple Sliding Window"))) Or ((strComponentPartProduct.Contains("Double Hung") Or strComponentPartProduct.Contains("Single Hung")) And (strModel = "Traditional" Or strModel = "Sterling" Or strModel = "Magnum" Or strModel = "Old World Classic")) Or strComponentPartProduct.Contains("Pocket Window") Then
                    ' A shared 60 x 100 maximum covers the products grouped in the condition
                    ' above: one series' hung or sliding windows, the exact "Tilt Turn Screen",
                    ' double and triple sliding windows, hung windows of the four listed models,
                    ' and pocket windows.
                    If common.Windows(intWindowIndex).width > 60 Or common.Windows(intWindowIndex).height > 100 Then
                        strLimitationDetails = "Screen size is greater than 60"" x 100"" maximum allowed."
                        AddWindowLimitation_Sizing_Overrideable(strLimitationDetails, common, strOverrideSize)
                    End If
                    ' The same 6 x 12 minimum as the hung-window branches; either dimension alone
                    ' below its floor reports.
                    If common.Windows(intWindowIndex).width < 6 Or common.Windows(intWindowIndex).height < 12 Then
                        strLimitationDetails = "Screen size is smaller than 6"" x 12 "" minimum allowed."
                        AddWindowLimitation_Sizing_Overrideable(strLimitationDetails, common, strOverrideSize)
                    End If
                Else
                    ' Fallback for every other component product. Taken together, the four clauses
                    ' flag any height over 80, and any width over 80 unless the height is exactly
                    ' 80; a width between 40 and 80 with a height up to 80 passes. For example, 30
                    ' x 90 is caught by the third clause, 90 x 30 by the second and fourth, 50 x
                    ' 60 passes, and 90 x 80 matches none.
                    If (common.Windows(intWindowIndex).width > 40 And common.Windows(intWindowIndex).height > 80) Or (common.Windows(intWindowIndex).width > 80 And common.Windows(intWindowIndex).height <= 40) Or (common.Windows(intWindowIndex).width < 80 And common.Windows(intWindowIndex).height > 80) Or (common.Windows(intWindowIndex).width > 80 And common.Windows(intWindowIndex).height < 80) Then
                        strLimitationDetails = "Screen size is greater than 40"" x 80"" maximum allowed."
                        AddWindowLimitation_Sizing_Overrideable(strLimitationDetails, common, strOverrideSize)
                    End If
                    ' The fallback minimum is 6 in both directions, lower than the 12-inch height
                    ' floor of the named products.
                    If common.Windows(intWindowIndex).width < 6 Or common.Windows(intWindowIndex).height < 6 Then
                        strLimitationDetails = "Screen size is smaller than 6"" x 6"" minimum allowed."
                        AddWindowLimitation_Sizing_Overrideable(strLimitationDetails, common, strOverrideSize)
                    End If
                End If
            End If
        Next intWindowIndex

        ' The window count is used only to ask whether the set holds more than one window.
        Dim sngQuantityMastered As Single
        sngQuantityMastered = common.Windows.Count
        ' Both strings start empty, so the concatenation below is built only from this set's
        ' hinging answers.
        strUnitHinging = ""
        strTemp = ""
        ' The hinging answers of all windows are joined into one string, so the letter tests below
        ' look across the whole set: if any window's hinging contains L, R or V, the whole set
        ' counts as operable.
        For i = 0 To common.Windows.Count - 1
            strTemp = GetQuestionCurrentBackEndValue(common.Windows(i), "Unit", "Hinging", True)
            strUnitHinging += strTemp
        Next

        'Hard limitation, must have operating sash if screen only.

        If strUnitType = "Screen Only" And sngQuantityMastered > 1 Then
            objTempQuestion = Nothing
            Dim bIsOperable As Boolean
            bIsOperable = True
            ' InStr returns 0 when the letter is absent, so bIsOperable turns False only when none
            ' of L, R or V appears anywhere in the joined hinging text.
            If InStr(strUnitHinging, "L") = 0 And InStr(strUnitHinging, "R") = 0 And InStr(strUnitHinging, "V") = 0 Then bIsOperable = False

            ' The product family is judged from the first window only. The hard limitation is
            ' raised when that window is a casement, awning, tilt-turn, casement bay or casement
            ' bow and no window shows an operating hinge letter.
            If (CC_IsCasement((common.Windows(0))) Or CC_IsAwning((common.Windows(0))) Or CC_IsTiltTurn((common.Windows(0))) Or CC_IsCasementBay((common.Windows(0))) Or CC_IsCasementBow((common.Windows(0)))) And Not bIsOperable Then
                AddWindowLimitation_Hard("Must have an operating sash if ""Screen Only"" is selected.", common)
            End If
        End If

        'case 243
        'Wood grille applications that are of the removable variety will cause problems with the retractable screen on crank out windows -
        'Push Out only at the moment.  EP Push out does not slide high enough to be an obstruction.
        Dim strPushOutModel As String
        Dim strBackEndScreen As String
        ' This scan stops at the first window that has a wood removable grille, a model containing
        ' "Crank Out" and a screen containing "Retractable". One hard limitation is therefore
        ' added however many windows match.
        bIsScreenHardwareLimit = False

        For i = 0 To common.Windows.Count - 1
            ' The grille application is translated to its back-end value before comparing; only
            ' the exact text "Wood Removable" goes on to the model and screen tests.
            Dim strGrilleAppUpdateBackEndValue As String = GetGrilleAppBackEndValue(common.Windows(i).Grilleapp)
            If strGrilleAppUpdateBackEndValue = "Wood Removable" Then
                strPushOutModel = GetQuestionCurrentBackEndValue(common.Windows(i), "Unit", "Model", True)
                strBackEndScreen = GetQuestionCurrentBackEndValue(common.Windows(i), "Hardware-Accessories", "Screen", True)
                If strPushOutModel.Contains("Crank Out") And strBackEndScreen.Contains("Retractable") Then
                    bIsScreenHardwareLimit = True
                    Exit For
                End If
            End If
        Next i

        If bIsScreenHardwareLimit Then
            strLimitation = "Wood removable grilles will impede the operation of the retractable screen on crank out units.  Please select only one or the other or select a different Model."
            AddWindowLimitation_Hard(strLimitation, common)
        End If
        ' end of case 243

        ' Case 2333
        ' Screen - limit for minimum jamb depths

        bIsScreenHardwareLimit = False
        ' Jamb-depth rules. The first hit anywhere in the chain below ends the loop, so only the
        ' first offending window is reported. A single hard limitation then carries that window's
        ' message.
        strLimitationDetails = ""
        For intWindowIndex = 0 To common.Windows.Count - 1
            objTempQuestion = Nothing
            ' Model and vintage are re-read here from the Unit group, replacing the Component
            ' Parts values that strModel and strVintage held in the sizing loop above.
            strModel = GetQuestionCurrentBackEndValue(common.Windows(intWindowIndex), "Unit", "Model", True)
            strVintage = GetQuestionCurrentBackEndValue(common.Windows(intWindowIndex), "Unit", "Vintage", True)
            Dim bIsStopsOperatorCover As Boolean
            bIsStopsOperatorCover = CC_IsComponentPartsStopsOperatorCover(common.Windows(intWindowIndex))
            ' Because the test uses Contains, "EP Push Out" and "XL Sterling" also pass this
            ' filter. Screen-only orders and stops/operator cover component parts skip the jamb
            ' rules entirely.
            If (strModel.Contains("Push Out") Or strModel.Contains("Traditional") Or strModel.Contains("Sterling")) And strUnitType <> "Screen Only" And Not bIsStopsOperatorCover Then
                Dim sngJambDepth As Double
                Dim sngJambExtension As Double
                Dim strJambDepth As String
                Dim strBaseJamb As String
                Dim restrictionScrMountLoc As String
                Dim restrictionScrType As String

                ' Both depths default to 0 when the answer is blank, so a missing jamb depth fails
                ' every minimum-depth test whose other conditions match.
                sngJambDepth = 0
                sngJambExtension = 0
                ' Jamb answers belong to the window's ParentWrapping, not to the window itself.
                strJambDepth = GetQuestionCurrentBackEndValue(common.Windows(intWindowIndex).ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True)
                If strJambDepth <> "" Then
                    sngJambDepth = Frac2Num(strJambDepth)
                    objTempQuestion = common.WrappingQuestionGroups("Casing-Jambs-Trim").Questions("Jamb Depth")
                End If
                ' Jamb Base is read with False as the last argument, unlike the other answers.
                ' When it is present, Frac2Num converts it the same way as the depth.
                strBaseJamb = GetQuestionCurrentBackEndValue(common.Windows(intWindowIndex).ParentWrapping, "Casing-Jambs-Trim", "Jamb Base", False)
                If strBaseJamb <> "" Then
                    sngJambExtension = Frac2Num(strBaseJamb)
                End If
                restrictionScrMountLoc = GetQuestionCurrentBackEndValue(common.Windows(intWindowIndex), "Hardware-Accessories", "Retractable Screen with Recessed Head Location", True)
                restrictionScrType = GetQuestionCurrentBackEndValue(common.Windows(intWindowIndex), "Hardware-Accessories", "Screen", True)
                ' The recessed-head checks for "Ultra Series" run before the general chain. When
                ' the recessed head location is "Yes", a Push Out needs 4.875 (4-7/8) of jamb
                ' depth and an EP Push Out needs 5.375 (5-3/8).
                If strSeries = "Ultra Series" Then
                    If strModel = "Push Out" Then
                        If restrictionScrMountLoc = "Yes" And sngJambDepth < 4.875 Then
                            bIsScreenHardwareLimit = True
                            strLimitationDetails = "Retractable Screen with Recessed Head Location is only available with 4-7/8"" or greater jamb depth."
                            Exit For
                        End If
                    ElseIf strModel = "EP Push Out" Then
                        If restrictionScrMountLoc = "Yes" And sngJambDepth < 5.375 Then
                            bIsScreenHardwareLimit = True
                            strLimitationDetails = "Retractable Screen with Recessed Head Location is only available with 5-3/8"" or greater jamb depth."
                            Exit For
                        End If
                    End If
                End If
                ' Order matters here: the older-vintage Push Out test (5.1875) must come before
                ' the general Push Out test (4.5625). An "Ultra Series" Push Out with depth 5 and
                ' vintage "Pre-#907" is stopped here. With any other vintage it clears 4.5625, and
                ' because it is neither a non-Ultra model nor a non-Push-Out model, it passes
                ' every later retractable test.
                If strModel = "Push Out" And strSeries = "Ultra Series" And (strVintage = "Pre-#907" Or strVintage = "Pre-#1219") And sngJambDepth < 5.1875 And restrictionScrType.Contains("Retractable") Then
                    bIsScreenHardwareLimit = True
                    strLimitationDetails = "Retractable Screen is only available with 5-3/16"" or greater jamb depth."
                    Exit For
                ElseIf strModel = "Push Out" And strSeries = "Ultra Series" And sngJambDepth < 4.5625 And restrictionScrType.Contains("Retractable") Then
                    bIsScreenHardwareLimit = True
                    strLimitationDetails = "Retractable Screen is only available with 4-9/16"" or greater jamb depth."
                    Exit For
                ElseIf strModel = "EP Push Out" And strSeries = "Ultra Series" And sngJambDepth < 5.0625 And restrictionScrType.Contains("Retractable") Then
                    ' An EP Push Out in this series needs 5.0625 (5-1/16). The exact-equality
                    ' model tests keep it apart from the plain Push Out branches above.
                    bIsScreenHardwareLimit = True
                    strLimitationDetails = "Retractable Screen is only available with 5-1/16"" or greater jamb depth."
                    Exit For
                ElseIf (strModel.Contains("Push Out")) And strSeries <> "Ultra Series" And sngJambDepth < 5.75 And restrictionScrType.Contains("Retractable") Then
                    ' Any model outside that series whose name contains "Push Out", EP versions
                    ' included, shares the 5.75 (5-3/4) minimum.
                    bIsScreenHardwareLimit = True
                    strLimitationDetails = "Retractable Screen is only available with 5-3/4"" or greater jamb depth."
                    Exit For
                ElseIf sngJambDepth < 6.5625 And restrictionScrType.Contains("Retractable") And Not strModel.Contains("Push Out") And Not strModel.Contains("XL Sterling") Then
                    ' The remaining retractable cases are the Traditional and Sterling models,
                    ' which need 6.5625 (6-9/16). "XL Sterling" is excluded here because it also
                    ' contains "Sterling" and has its own 7-inch rule next.
                    bIsScreenHardwareLimit = True
                    strLimitationDetails = "Retractable Screen is only available with 6-9/16"" or greater jamb depth."
                    Exit For
                ElseIf sngJambDepth < 7 And restrictionScrType.Contains("Retractable") And strModel.Contains("XL Sterling") Then
                    bIsScreenHardwareLimit = True
                    strLimitationDetails = "Retractable Screen is only available with 7"" or greater jamb depth."
                    Exit For
                ElseIf strSeries = "Ultra Series" And strModel = "Push Out" And sngJambDepth < 3.25 And restrictionScrType.Contains("Swing") And Not CC_IsCasementBay(common.Windows(intWindowIndex)) And Not CC_IsCasementBow(common.Windows(intWindowIndex)) Then
                    ' Swinging screens on a Push Out in this series need 3.25 of jamb depth,
                    ' except on casement bays and bows.
                    bIsScreenHardwareLimit = True
                    strLimitationDetails = "Swinging Screen is only available with 3-1/4"" or greater jamb depth."
                    Exit For
                ElseIf sngJambDepth <= sngJambExtension And restrictionScrType.Contains("Swing") And Not CC_IsCasementBay(common.Windows(intWindowIndex)) And Not CC_IsCasementBow(common.Windows(intWindowIndex)) Then
                    ' This last test compares the depth with the base jamb value. For example,
                    ' depth 4 1/2 with a 4 1/2 base is reported. When both answers are blank, 0 <=
                    ' 0 also reports for a swinging screen.
                    bIsScreenHardwareLimit = True
                    strLimitationDetails = "Swinging Screen is only available with an extension jamb."
                    Exit For
                End If
            End If
        Next intWindowIndex
        If bIsScreenHardwareLimit = True Then AddWindowLimitation_Hard(strLimitationDetails, common)
        ' End - Case 2333


        '  Add limitation when selecting an extension jamb mounted screen for windows with a jamb depth too shallow.  Extension Jamb + 2" is the minimum to install this screen on.
        bIsScreenHardwareLimit = False
        strLimitationDetails = ""
        ' Pleated screen jamb rules for folding and multi-slide units. The folding branch ends the
        ' loop on its first hit, but the multi-slide branch does not, so a later multi-slide
        ' window can replace the stored message. One hard limitation, with the last stored
        ' message, is added after the loop.
        For intLoopIndex = 0 To common.Windows.Count - 1  ' length of loop based on number of windows
            objTempQuestion = Nothing
            If CC_IsFoldingDoorOrWindow(common.Windows(intLoopIndex)) And strUnitType <> "Screen Only" Then
                Dim sngJambDepth As Double
                Dim sngJambExtension As Double
                Dim strJambDepth As String
                Dim strBaseJamb As String
                Dim strJambScreenType As String
                Dim strScreenMountingLoc As String

                sngJambDepth = 0
                sngJambExtension = 0

                strJambDepth = GetQuestionCurrentBackEndValue(common.Windows(intLoopIndex).ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True)
                strBaseJamb = GetQuestionCurrentBackEndValue(common.Windows(intLoopIndex).ParentWrapping, "Casing-Jambs-Trim", "Jamb Base", False)
                strJambScreenType = GetQuestionCurrentBackEndValue(common.Windows(intLoopIndex), "Hardware-Accessories", "Screen", True)
                strScreenMountingLoc = GetQuestionCurrentBackEndValue(common.Windows(intLoopIndex), "Hardware-Accessories", "Screen Mounting Location", True)
                If strJambDepth <> "" Then
                    sngJambDepth = Frac2Num(strJambDepth)
                End If
                If strBaseJamb <> "" Then
                    sngJambExtension = Frac2Num(strBaseJamb)
                End If

                ' Worked case: depth 6 with a 4 1/2 base leaves 1 1/2, which is under 2. The
                ' message then quotes base + 2 = 6 1/2, formatted by Num2Frac, as the required
                ' depth.
                If ((sngJambDepth - sngJambExtension) < 2) And strJambScreenType = "Pleated Retractable Sliding Screen" And strScreenMountingLoc.Contains("Extension Jamb") Then ' case 3989 pleated screen (brio) can only be mounted if jamb depth is 2" or higher than the extension jamb.
                    bIsScreenHardwareLimit = True
                    Dim strFrac As String
                    strFrac = CommonConstants.Num2Frac(sngJambExtension + 2)
                    strLimitationDetails = "Extension Jamb Mounted Screen is only available with " & strFrac & """ or greater jamb depth."
                    Exit For
                End If

            ElseIf CC_IsMultiSlide(common.Windows(intLoopIndex)) And strUnitType <> "Screen Only" Then
                ' Case 4922 Multi-Slide Windows limitations section
                ' Set up the pleated screen limitations
                Dim currentScreen As String
                currentScreen = GetQuestionCurrentBackEndValue(common.Windows(intLoopIndex), "Hardware-Accessories", "Screen", True)
                If currentScreen = "Pleated Retractable Sliding Screen" Then ' limitation only applies if we are using a pleated screen.
                    Dim screenMountType As String
                    screenMountType = GetQuestionCurrentBackEndValue(common.Windows(intLoopIndex), "Hardware-Accessories", "Screen Mounting Location", True)
                    Dim extensionSize As Double
                    extensionSize = 0
                    Dim strTempJamb As String
                    ' Multi-slide units measure the Jamb Build-up answer instead of depth and
                    ' base. A blank or "None" answer leaves 0, which fails both clearance minimums
                    ' below.
                    strTempJamb = GetQuestionCurrentBackEndValue(common.Windows(intLoopIndex).ParentWrapping, "Casing-Jambs-Trim", "Jamb Build-up", True)
                    If Not (strTempJamb = "" Or strTempJamb = "None") Then
                        extensionSize = Frac2Num(strTempJamb)
                    End If
                    ' Only this exact mounting text uses the 2.8125 (2-13/16) minimum; every other
                    ' value, blank included, falls to the 2-inch rule.
                    If screenMountType = "Maximum Clearance (Typical for Lever Handle)" Then
                        If extensionSize < 2.8125 Then ' if mounting the screen via the maximum clearance option the minimum jamb build-up is 2 13/16
                            bIsScreenHardwareLimit = True
                            strLimitationDetails = "Pleated Retractable Sliding Screen mounted for maximum clearance is only available with a minimum of 2-13/16"" Jamb Build-up."
                        End If
                    Else ' if doing the minimum clearnace option, which would be typical for standard handle, the minimum jumb build-up is 2   Minimum to support the pocket.  Screen is meant to lay over the sash.
                        If extensionSize < 2 Then
                            bIsScreenHardwareLimit = True
                            strLimitationDetails = "Pleated Retractable Sliding Screen mounted for minimum clearance is only available with a minimum of 2"" Jamb Build-up."
                        End If
                    End If
                End If
            End If
        Next intLoopIndex
        ' Folding and multi-slide findings share this single hard limitation, which carries
        ' whichever message was stored last.
        If bIsScreenHardwareLimit = True Then AddWindowLimitation_Hard(strLimitationDetails, common)

        ' Add any direction/instructions here
        Dim boolIsFoldingDoor As Boolean
        Dim boolIsMultiSlide As Boolean
        Dim strScreenSelection As String
        Dim strScreenColor As String
        Dim strScreenType As String
        Dim strScreenOperation As String
        Dim sngOSMW As Single
        Dim sngOSMH As Single
        Dim strMessage As String
        Dim strTandL As String
        Dim sngOverlap As Single
        Dim sngLeftOSMW As Single
        Dim sngRightOSMW As Single

        ' Window Screen Type
        For intLoopIndex = 0 To common.Windows.Count - 1  ' length of loop based on number of windows
            ' Vendor sizing checks for pleated screens on folding and multi-slide units. Each
            ' failed check adds its own overrideable limitation and there is no early exit, so one
            ' window can add several messages.
            boolIsFoldingDoor = CC_IsFoldingDoorOrWindow(common.Windows(intLoopIndex))
            boolIsMultiSlide = CC_IsMultiSlide(common.Windows(intLoopIndex))
            strScreenSelection = GetQuestionCurrentBackEndValue(common.Windows(intLoopIndex), "Hardware-Accessories", "Screen", True)
            If (boolIsFoldingDoor Or boolIsMultiSlide) And strScreenSelection = "Pleated Retractable Sliding Screen" Then ' then pay attention to the brio direction
                ' The kit type comes from a shared custom string function, and the screen opening
                ' width and height from custom value functions. The color answer becomes part of
                ' the vendor table names below.
                strScreenType = CSSharedFunctions.CustomString("ReturnPleatedRetractableSlidingScreenType", common, common.Windows(intLoopIndex))
                strScreenColor = GetQuestionCurrentBackEndValue(common.Windows(intLoopIndex), "Species-Finish-Color", "Screen Color", True)
                strScreenOperation = CommonConstants.GetQuestionCurrentBackEndValue(common.Windows(intLoopIndex), "Hardware-Accessories", "Screen Operation", True)
                sngOSMW = CSSharedFunctions.CustomValue("ReturnScreenOSMW", common, common.Windows(intLoopIndex))
                sngOSMH = CSSharedFunctions.CustomValue("ReturnScreenOSMH", common, common.Windows(intLoopIndex))
                strMessage = ""

                ' Double operation checks the left and right screen widths separately, each with
                ' the shared height, against the screen table and the frame-kit table. That gives
                ' up to four messages per window.
                If strScreenOperation = "Double" Then
                    sngLeftOSMW = CSSharedFunctions.CustomValue("ReturnFDLeftScreenOSMW", common, common.Windows(intLoopIndex))
                    sngRightOSMW = CSSharedFunctions.CustomValue("ReturnFDRightScreenOSMW", common, common.Windows(intLoopIndex))
                    If strScreenType = "Brio T-Kit" Or strScreenType = "Brio L-Kit" Then
                        ' Removing the leading kit prefix leaves "T-Kit" or "L-Kit", which is
                        ' spliced into the frame-kit table name.
                        strTandL = Replace(strScreenType, "Brio ", "")
                        ' A blank result, or the text "Not Available", from the dimension lookup
                        ' is read as a size the vendor table cannot supply.
                        strMessage = DataAccess.LookupDimAttr("Pleated Retractable Sliding Screen " & strScreenColor, "30", sngLeftOSMW, sngOSMH, rcTempReturnCode)
                        If strMessage = "" Or strMessage = "Not Available" Then
                            AddWindowLimitation_Sizing_Overrideable("Left Pleated Retractable Sliding Screen dimensions are not within the available width/height combinations from the vendor.", common, strOverrideSize)
                        End If
                        strMessage = DataAccess.LookupDimAttr("Pleated Retractable Sliding Screen Frame " & strTandL & " " & strScreenColor, "30", sngLeftOSMW, sngOSMH, rcTempReturnCode)
                        If strMessage = "" Or strMessage = "Not Available" Then
                            AddWindowLimitation_Sizing_Overrideable("Left Pleated Retractable Sliding Screen Frame Kit dimensions are not within the available width/height combinations from the vendor.", common, strOverrideSize)
                        End If
                        strMessage = DataAccess.LookupDimAttr("Pleated Retractable Sliding Screen " & strScreenColor, "30", sngRightOSMW, sngOSMH, rcTempReturnCode)
                        If strMessage = "" Or strMessage = "Not Available" Then
                            AddWindowLimitation_Sizing_Overrideable("Right Pleated Retractable Sliding Screen dimensions are not within the available width/height combinations from the vendor.", common, strOverrideSize)
                        End If
                        strMessage = DataAccess.LookupDimAttr("Pleated Retractable Sliding Screen Frame " & strTandL & " " & strScreenColor, "30", sngRightOSMW, sngOSMH, rcTempReturnCode)
                        If strMessage = "" Or strMessage = "Not Available" Then AddWindowLimitation_Sizing_Overrideable("Right Pleated Retractable Sliding Screen Frame Kit dimensions are not within the available width/height combinations from the vendor.", common, strOverrideSize)
                    ElseIf strScreenType = "Genius ZigZag" Then
                        ' The third kit type uses fixed bounds instead of a table. In double
                        ' operation, the full opening width is tested against a 20-inch minimum
                        ' and the 141.7319 maximum, not the left and right widths.
                        If sngOSMH < 10 Then AddWindowLimitation_Sizing_Overrideable("Pleated Retractable Sliding Screen Height is under minimum of 10"".", common, strOverrideSize)
                        If sngOSMH > 102.3619 Then AddWindowLimitation_Sizing_Overrideable("Pleated Retractable Sliding Screen Height is over maximum of 102 23/64"".", common, strOverrideSize)
                        ' Min/Max Width
                        If sngOSMW < 20 Then AddWindowLimitation_Sizing_Overrideable("Pleated Retractable Sliding Screen Width is under minimum of 20"".", common, strOverrideSize)
                        If sngOSMW > 141.7319 Then AddWindowLimitation_Sizing_Overrideable("Pleated Retractable Sliding Screen Width is over maximum of 141 23/32"".", common, strOverrideSize)
                    End If
                Else
                    ' Single operation checks the full opening width once against each of the two
                    ' tables.
                    If strScreenType = "Brio T-Kit" Or strScreenType = "Brio L-Kit" Then
                        strTandL = Replace(strScreenType, "Brio ", "")
                        ' Pleated Screen Sizing
                        strMessage = DataAccess.LookupDimAttr("Pleated Retractable Sliding Screen " & strScreenColor, "30", sngOSMW, sngOSMH, rcTempReturnCode)
                        If strMessage = "" Or strMessage = "Not Available" Then AddWindowLimitation_Sizing_Overrideable("Pleated Retractable Sliding Screen dimensions are not within the available width/height combinations from the vendor.", common, strOverrideSize)

                        ' Pleated Screen Frame Kit Sizing
                        strMessage = DataAccess.LookupDimAttr("Pleated Retractable Sliding Screen Frame " & strTandL & " " & strScreenColor, "30", sngOSMW, sngOSMH, rcTempReturnCode)
                        If strMessage = "" Or strMessage = "Not Available" Then AddWindowLimitation_Sizing_Overrideable("Pleated Retractable Sliding Screen Frame Kit dimensions are not within the available width/height combinations from the vendor.", common, strOverrideSize)
                    ElseIf strScreenType = "Genius ZigZag" Then
                        ' Min/Max Height
                        If sngOSMH < 10 Then AddWindowLimitation_Sizing_Overrideable("Pleated Retractable Sliding Screen Height is under minimum of 10"".", common, strOverrideSize)
                        ' Single-operation kits of this type allow a narrower 10-inch minimum
                        ' width and a wider 177.1648 maximum width than the double case, with the
                        ' same height bounds.
                        If sngOSMH > 102.3619 Then AddWindowLimitation_Sizing_Overrideable("Pleated Retractable Sliding Screen Height is over maximum of 102 23/64"".", common, strOverrideSize)
                        ' Min/Max Width
                        If sngOSMW < 10 Then AddWindowLimitation_Sizing_Overrideable("Pleated Retractable Sliding Screen Width is under minimum of 10"".", common, strOverrideSize)
                        If sngOSMW > 177.1648 Then AddWindowLimitation_Sizing_Overrideable("Pleated Retractable Sliding Screen Width is over maximum of 177 5/32"".", common, strOverrideSize)
                    End If
                End If
            End If
        Next intLoopIndex

        ' case 4037 
        ' #1 a pleated screen mounted in the frame or extension jamb on a 1 panel unit will overlap the clear opening when open.
        ' #2 some screens when fully open will overlap the daylight opening.  this will let the customer know that the screen is overlapping.
        bIsScreenHardwareLimit = False
        ' One-panel folding units with a pleated screen mounted in the Frame or Extension Jamb:
        ' the first such window ends the loop, and one manufacturer note follows.
        strLimitationDetails = ""
        For intLoopIndex = 0 To common.Windows.Count - 1   ' length of loop based on number of windows
            If CC_IsFoldingDoorOrWindow(common.Windows(intLoopIndex)) Then
                ' The panel count is refreshed only when the windowset and its layout question
                ' exist. Otherwise it keeps the value from an earlier window, or 0 on the first
                ' one, and 0 never equals 1.
                If common.Windows(intLoopIndex).ParentWindowset IsNot Nothing AndAlso common.Windows(intLoopIndex).ParentWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing Then
                    sngNumPanelsWide = common.Windows(intLoopIndex).ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
                End If
                Dim strPanelScreen As String
                Dim strPanelScreenOperation As String
                Dim strPanelMountingLocation As String
                strPanelScreen = GetQuestionCurrentBackEndValue(common.Windows(intLoopIndex), "Hardware-Accessories", "Screen", True)
                strPanelScreenOperation = GetQuestionCurrentBackEndValue(common.Windows(intLoopIndex), "Hardware-Accessories", "Screen Operation", True)
                strPanelMountingLocation = GetQuestionCurrentBackEndValue(common.Windows(intLoopIndex), "Hardware-Accessories", "Screen Mounting Location", True)
                If sngNumPanelsWide = 1 And strPanelScreen = "Pleated Retractable Sliding Screen" And (strPanelMountingLocation = "Frame" Or strPanelMountingLocation = "Extension Jamb") Then
                    bIsScreenHardwareLimit = True
                    strLimitationDetails = "The screen when open will overlap the Clear Opening. A Mounting Location of 'Extension Jamb with Pocket' is recommended on 1 panel units if an unobstructed Clear Opening is desired."
                    Exit For
                End If
            End If
        Next intLoopIndex
        If bIsScreenHardwareLimit = True Then AddWindowLimitation_ManufacturerNote(strLimitationDetails, common)

        bIsScreenHardwareLimit = False
        bIsMasterScreenLimit = False
        strLimitationDetails = ""
        ' Any window with a pleated screen raises both flags, so the kit-installation note and the
        ' windy-conditions note are each added once for the whole set.
        For intLoopIndex = 0 To common.Windows.Count - 1   ' length of loop based on number of widnows
            Dim strScreenSelected As String
            strScreenSelected = GetQuestionCurrentBackEndValue(common.Windows(intLoopIndex), "Hardware-Accessories", "Screen", True)
            If strScreenSelected = "Pleated Retractable Sliding Screen" Then
                bIsScreenHardwareLimit = True
                bIsMasterScreenLimit = True
                Exit For
            End If
        Next intLoopIndex
        If bIsScreenHardwareLimit = True Then AddWindowLimitation_ManufacturerNote("Pleated screens are sent in a kit for field installation, and will need to be cut down and trimmed to fit.", common)
        If bIsMasterScreenLimit = True Then AddWindowLimitation_ManufacturerNote("Windy conditions may affect the performance of pleated screens.  Be sure to retract the screen in windy circumstances, during inclement weather, when not needed to support immediate ventilation, or prolong periods of time when not being used.", common)

        ' Case 4118 Screen Only Pleated screens will be the proper size and designed without the frame of the screen
        bIsScreenHardwareLimit = False
        strLimitationDetails = ""
        ' This uses the set-wide unit type from the first window: a pleated screen on any window
        ' of a "Screen Only" order produces one note.
        For intLoopIndex = 0 To common.Windows.Count - 1   ' length of loop based on number of widnows
            Dim strScreenSelected As String
            strScreenSelected = GetQuestionCurrentBackEndValue(common.Windows(intLoopIndex), "Hardware-Accessories", "Screen", True)
            If strScreenSelected = "Pleated Retractable Sliding Screen" Then
                If strUnitType = "Screen Only" Then
                    bIsScreenHardwareLimit = True
                    strLimitationDetails = "Pleated screens when ordered as a Screen Only will be sized to the standard factory application and will not include the wood frame parts that surround the screen.  This option should only be taken when the unit was originally ordered with a screen."
                    Exit For
                End If
            End If
        Next intLoopIndex
        If bIsScreenHardwareLimit = True Then AddWindowLimitation_ManufacturerNote(strLimitationDetails, common)

        ' Case 3974 Casement Sliding Screen Limitations
        ' Setup Date 2010_12_15
        bIsScreenHardwareLimit = False
        strLimitationDetails = ""
        ' One note is added for the whole set when any window has a "Double Sliding Screen".
        For intLoopIndex = 0 To common.Windows.Count - 1   ' length of loop based on number of widows
            Dim strScreenSelected As String
            strScreenSelected = GetQuestionCurrentBackEndValue(common.Windows(intLoopIndex), "Hardware-Accessories", "Screen", True)
            If strScreenSelected = "Double Sliding Screen" Then
                bIsScreenHardwareLimit = True
                strLimitationDetails = "Double screens will be met with a screen astragal in the center of the unit."
                Exit For
            End If
        Next intLoopIndex
        If bIsScreenHardwareLimit = True Then AddWindowLimitation_ManufacturerNote(strLimitationDetails, common)
        ' End  Case 3974

        ' Case 4957 Exterior Door Panel Hinging and Screen
        bIsScreenHardwareLimit = False
        strLimitationDetails = ""
        Dim strScreenHandedness As String
        Dim strModelType As String
        Dim boolIsActiveFrenchDoor = False
        Dim boolIsActivePanel As Boolean

        ' Exterior doors that are French-hinged and have a sliding screen or sliding screen prep
        ' get a note in two cases: when the window has a mull on either side, or, with no mulls,
        ' when its hinging answer is exactly "SAASL" or "SAASR".
        For intLoopIndex = 0 To common.Windows.Count - 1   ' length of loop based on number of widows
            strScreenHandedness = ""
            boolIsActiveFrenchDoor = CC_IsFrenchHinged(common.Windows(intLoopIndex))
            boolIsActivePanel = False

            If CC_IsExteriorDoor(common.Windows(intLoopIndex)) Then
                ' strUnitHinging is overwritten here with this window's own answer, replacing the
                ' joined string built for the operable-sash test.
                strUnitHinging = GetQuestionCurrentBackEndValue(common.Windows(intLoopIndex), "Unit", "Hinging", True)
                strScreenHandedness = GetQuestionCurrentBackEndValue(common.Windows(intLoopIndex), "Hardware-Accessories", "Screen", True)

                If boolIsActiveFrenchDoor And ((strScreenHandedness = "Sliding Screen") Or (strScreenHandedness = "Sliding Screen Prep")) Then
                    ' the sliding screen will thus slide between the active primary and active secondary panels of the unit.
                    If common.Windows(intLoopIndex).LeftMulls.Count > 0 Then
                        ' Set the boolean flag to indicate the problem
                        ' If you want to be more specific you could replace LeftMulls.Count > 0 with the mull depth.
                        boolIsActivePanel = True
                    ElseIf common.Windows(intLoopIndex).RightMulls.Count > 0 Then
                        ' Set the boolean flag to indicate the problem
                        ' If you want to be more specific you could replace RightMulls.Count > 0 with the mull depth.
                        boolIsActivePanel = True
                    Else
                        ' Verify no screen for active doors
                        If strUnitHinging = "SAASL" Or strUnitHinging = "SAASR" Then
                            boolIsActivePanel = True
                        End If
                    End If
                End If

                If boolIsActivePanel = True Then
                    bIsScreenHardwareLimit = True
                    strLimitationDetails = "The sliding screen will slide between the active primary and active secondary panels of the unit."
                    Exit For
                End If

            End If
        Next intLoopIndex

        If bIsScreenHardwareLimit = True Then AddWindowLimitation_ManufacturerNote(strLimitationDetails, common)

        Dim strScreenMountingLocation As String
        Dim strScreenOperation2 As String
        Dim strCurrentPrimary As String
        Dim strNumRPanels As String
        Dim strNumLPanels As String
        Dim strFloatingPanels As String

        ' Overlap note for single-operation pleated screens on folding units. Unlike most blocks,
        ' the flag is reset inside the loop and the note is added per window, so each folding
        ' window can add its own overlap message.
        For intLoopIndex = 0 To common.Windows.Count - 1   ' length of loop based on number of widows
            If CC_IsFoldingDoorOrWindow(common.Windows(intLoopIndex)) Then
                bIsScreenHardwareLimit = False
                strLimitationDetails = ""
                strScreenHandedness = GetQuestionCurrentBackEndValue(common.Windows(intLoopIndex), "Hardware-Accessories", "Screen", True)
                strScreenOperation2 = GetQuestionCurrentBackEndValue(common.Windows(intLoopIndex), "Hardware-Accessories", "Screen Operation", True)
                strScreenMountingLocation = GetQuestionCurrentBackEndValue(common.Windows(intLoopIndex), "Hardware-Accessories", "Screen Mounting Location", True)
                strFloatingPanels = GetQuestionCurrentBackEndValue(common.Windows(intLoopIndex), "Unit", "Floating Panels", True)
                strNumLPanels = GetQuestionCurrentBackEndValue(common.Windows(intLoopIndex), "Unit", "Number of Left Panels", True)
                strNumRPanels = GetQuestionCurrentBackEndValue(common.Windows(intLoopIndex), "Unit", "Number of Right Panels", True)
                strCurrentPrimary = GetQuestionCurrentBackEndValue(common.Windows(intLoopIndex), "Unit", "Primary Panel", True)
                If strScreenHandedness = "Pleated Retractable Sliding Screen" Then
                    If strScreenMountingLocation = "Frame" Or strScreenMountingLocation = "Extension Jamb" Then
                        Dim sngScreenWidth As Single
                        Dim sngDifference As Single
                        Dim strFirstTempValue As String
                        Dim strKitScreenType As String

                        strKitScreenType = CustomString("ReturnPleatedRetractableSlidingScreenType", common, common.Windows(intLoopIndex))
                        ' Units without glass skip the overlap check, because there is no daylight
                        ' opening to measure.
                        If common.Windows(intLoopIndex).glass.Count > 0 Then
                            Dim leftValue As Single
                            Dim rightValue As Single

                            ' Initialize the values to the first daylight opening found
                            leftValue = common.Windows(intLoopIndex).glass(0).DOStartX
                            rightValue = common.Windows(intLoopIndex).glass(0).DOStartX + common.Windows(intLoopIndex).glass(0).DOWidth
                            ' Now, loop through remainder of the daylight openings to get the size that will display
                            For Each frGlass As Glass In common.Windows(intLoopIndex).glass
                                If frGlass.DOStartX < leftValue Then
                                    leftValue = frGlass.DOStartX
                                End If
                                If frGlass.DOStartX + frGlass.DOWidth > rightValue Then
                                    rightValue = frGlass.DOStartX + frGlass.DOWidth
                                End If
                            Next

                            If strScreenOperation2.Contains("Single") = True Then ' then for single operation products find the narrowest daylight opening and compare it to extension jamb width to make sure the screen can fit.
                                ' The clearance is the gap between the window's left edge and the
                                ' span. For "Single (Retracts Right)" the right-side gap is used
                                ' instead, EndX minus the span's right end.
                                sngDifference = leftValue - common.Windows(intLoopIndex).StartX
                                If strScreenOperation2 = "Single (Retracts Right)" Then sngDifference = common.Windows(intLoopIndex).EndX - rightValue
                                ' The computed screen opening width is the key for the compression
                                ' lookup below.
                                sngScreenWidth = CustomValue("ReturnScreenOSMW", common, common.Windows(intLoopIndex))

                                sngOverlap = 0

                                ' Now, find the pleated retractable width that we will compare to the difference in daylight opening width and window opening width 
                                strFirstTempValue = ""
                                ' The lookup key passed to the compression table depends on the
                                ' kit type. Any other kit leaves the key blank, the lookup is
                                ' skipped, and the compression term stays 0.
                                If strKitScreenType = "Brio T-Kit" Or strKitScreenType = "Brio L-Kit" Then
                                    strFirstTempValue = "30"
                                ElseIf strKitScreenType = "Genius ZigZag" Then
                                    strFirstTempValue = "47"
                                End If

                                If strFirstTempValue <> "" Then
                                    ' The compression is looked up by screen width with a height
                                    ' of 0. A non-numeric result is ignored and leaves the overlap
                                    ' at 0.
                                    strTempString = DataAccess.LookupDimAttr("Pleated Retractable Sliding Screen - Compression", strFirstTempValue, sngScreenWidth, 0, rcTempReturnCode)
                                    If IsNumeric(strTempString) Then sngOverlap = CType(strTempString, Single)
                                End If
                                ' Frame mounting adds a fixed 1.0625. Extension jamb mounting
                                ' instead adds the typical extension jamb thickness returned by
                                ' the library class function.
                                If strScreenMountingLocation = "Frame" Then
                                    sngOverlap = sngOverlap + 1.0625
                                Else 'add in the extension jamb width for pleated.
                                    Dim sngExtensionJambs As Single
                                    sngExtensionJambs = CType(common.Windows(intLoopIndex).LibraryObject.RunPKLibraryClassFunction(1028, "BillOfMaterials_Wrapping", "WoodAddExtensionJambParts_GetXJBInfo_TypicalThicknesss"), Single)
                                    sngOverlap = sngOverlap + sngExtensionJambs

                                End If
                                ' Worked case: an overlap of 1.5 against a 1.25 gap exceeds it by
                                ' 0.25. That excess is rounded to the nearest 1/64 and turned into
                                ' a fraction by Num2Frac for the message.
                                If sngOverlap > sngDifference Then
                                    bIsScreenHardwareLimit = True
                                    strTempString = CommonConstants.Num2Frac(MathHelpers.Round(sngOverlap - sngDifference, 1 / 64))
                                    strLimitationDetails = "The screen when open will overlap the Daylight Opening by " & strTempString & """."
                                End If
                            End If
                        End If
                    End If
                End If
                If bIsScreenHardwareLimit = True Then AddWindowLimitation_ManufacturerNote(strLimitationDetails, common)
            End If
        Next intLoopIndex
        ' End -  Case 4037

        'Case 5935
        'Due to PCR# 5450 and the thinning of extension jambs the screen will be made to   the  new sizing.  To ensure proper fit for your vintage, it is  recommended that you enter the screen by the OSM.  You can do this by  entering the Screen under the Parts folder.
        bIsScreenHardwareLimit = False
        ' Hard limitation for "Screen Only" retractable screens on double- or single-hung windows
        ' whose production year and month fall at or before the threshold below. The first match
        ' ends the loop.
        For intWindowIndex = 0 To common.Windows.Count - 1
            Dim strRetractableScreen As String
            strRetractableScreen = GetQuestionCurrentBackEndValue(common.Windows(intWindowIndex), "Hardware-Accessories", "Screen", True)
            If strUnitType = "Screen Only" And strRetractableScreen = "Retractable Screen" And (CC_IsDoubleHung(common.Windows(intWindowIndex)) Or CC_IsSingleHung(common.Windows(intWindowIndex))) Then
                Dim sngYearProduced As Single
                Dim sngMonthProduced As Single
                Dim objUnitGroup As QuestionGroup
                Dim objYearQuestion As Question
                Dim objMonthQuestion As Question
                ' The defaults 9999 and 99 combine to 999999, above the threshold, so a window
                ' with no year answer never triggers this limitation. A missing month alone gives
                ' year*100 + 99.
                sngYearProduced = 9999
                sngMonthProduced = 99
                objUnitGroup = common.Windows(intWindowIndex).QuestionGroups("Unit")
                If objUnitGroup IsNot Nothing Then
                    objYearQuestion = objUnitGroup.Questions("Year Produced")
                    If objYearQuestion IsNot Nothing AndAlso objYearQuestion.CurrentAnswer IsNot Nothing Then
                        sngYearProduced = objYearQuestion.CurrentAnswer.FloatValue
                    End If
                    objMonthQuestion = objUnitGroup.Questions("Month Produced")
                    If objMonthQuestion IsNot Nothing AndAlso objMonthQuestion.CurrentAnswer IsNot Nothing Then
                        sngMonthProduced = objMonthQuestion.CurrentAnswer.FloatValue
                    End If
                End If
                ' Year and month are packed as year*100 + month, so a single comparison orders by
                ' year first and then by month.
                If sngYearProduced * 100 + sngMonthProduced <= 202104 Then
                    bIsScreenHardwareLimit = True
                    Exit For
                End If
            End If
        Next
        If bIsScreenHardwareLimit Then AddWindowLimitation_Hard("Due to PCR# 5450 and the thinning of extension jambs the screen will be made to the new sizing. To ensure proper fit for your vintage, it is recommended that you enter the screen by the OSM.  You can do this by entering the Screen under the Parts folder.", common)
        'End Case 5935

        Dim boolIsProduct As Boolean
        bIsScreenHardwareLimit = False
        For intWindowIndex = 0 To common.Windows.Count - 1
            boolIsProduct = CC_IsExteriorDoor(common.Windows(intWindowIndex))
            ' The series is the first window's. Complementary products among these exterior doors
            ' are excluded from the swinging-screen note.
            If boolIsProduct And (strSeries = "VistaLuxe Collection" And Not CC_IsComplementaryProducts(common.Windows(intWindowIndex))) Then
                Dim strScreenType1 As String
                strScreenType1 = GetQuestionCurrentBackEndValue(common.Windows(intWindowIndex), "Hardware-Accessories", "Screen", True)
                If strScreenType1 = "Swinging Screen" Then
                    bIsScreenHardwareLimit = True
                    Exit For
                End If
            End If
        Next
        If bIsScreenHardwareLimit Then AddWindowLimitation_ManufacturerNote("Although Milenix's aluminum swinging screen can be used on the VistaLuxe Collection Inswing Doors, this screen is an add-on accessory that has a radius nosing that will extend from the exterior face of the VistaLuxe door frame.  This radius screen nosing changes the VistaLuxe door frame exterior appearance of the frame style selection.", common)

        '  Case 5953 Wood wrapped screens will be produced using a narrower screen channel vs. none wood wrapped screens.
        bIsScreenHardwareLimit = False
        For intWindowIndex = 0 To common.Windows.Count - 1
            ' One note is added when any French casement has a wood wrap screen.
            If CC_IsFrenchCasement(common.Windows(intWindowIndex)) Then
                If CC_IsWoodWrapScreen(common.Windows(intWindowIndex)) Then
                    bIsScreenHardwareLimit = True
                    Exit For
                End If
            End If
        Next
        If bIsScreenHardwareLimit Then AddWindowLimitation_ManufacturerNote("Wood wrapped screens for French Casements will be produced using a narrower screen channel vs. non-wood wrapped screens.", common)

        ' End Case 5953
        ' Case 6319
        Dim boolIsMeshVentingSidelite As Boolean
        Dim strScreenSelection3 As String
        For intWindowIndex = 0 To common.Windows.Count - 1
            boolIsProduct = CC_IsExteriorDoor(common.Windows(intWindowIndex))
            ' Every exterior door that is not a venting sidelite, and whose swinging or sliding
            ' screen is outside its limits, adds its own overrideable limitation; there is no
            ' early exit.
            boolIsMeshVentingSidelite = CC_IsVentingSidelite(common.Windows(intWindowIndex))
            Dim strUnitOperation As String
            strUnitOperation = CommonConstants.GetQuestionCurrentBackEndValue(common.Windows(intWindowIndex), "Unit", "Operation", True)
            strScreenSelection3 = GetQuestionCurrentBackEndValue(common.Windows(intWindowIndex), "Hardware-Accessories", "Screen", True)
            If boolIsProduct And Not boolIsMeshVentingSidelite Then
                If (strScreenSelection3 = "Swinging Screen" And CC_IsXDSwingScreenOutsideLimitations(common.Windows(intWindowIndex))) Or (strScreenSelection3 = "Sliding Screen" And CC_IsXDSlidingScreenOutsideLimitations(common.Windows(intWindowIndex))) Then
                    strLimitationDetails = "The screen dimension is outside the standard limitation."
                    AddWindowLimitation_Sizing_Overrideable(strLimitationDetails, common, strOverrideSize)
                End If
            End If
        Next
        ' End Case 6319

        'Case 7188
        bIsScreenHardwareLimit = False
        For intWindowIndex = 0 To common.Windows.Count - 1
            boolIsProduct = CC_IsDoubleHung(common.Windows(intWindowIndex))
            strModelType = GetQuestionCurrentBackEndValue(common.Windows(intWindowIndex), "Unit", "Model", True)
            strScreenType = GetQuestionCurrentBackEndValue(common.Windows(intWindowIndex), "Hardware-Accessories", "Screen", True)
            ' The unit type is the set-wide value from the first window, while model and screen
            ' are read per window.
            If boolIsProduct And strModelType = "Old World Classic" And strUnitType = "Complete Unit" Then
                If strScreenType.Contains("Half Screen") Then
                    bIsScreenHardwareLimit = True
                    Exit For
                End If
            End If
        Next
        If bIsScreenHardwareLimit = True Then AddWindowLimitation_ManufacturerNote("Top sash is inoperable when half screen is installed.", common)

        ' Case 9075
        bIsScreenHardwareLimit = False
        Dim bIsSterling As Boolean
        Dim strSashLift As String
        For intWindowIndex = 0 To common.Windows.Count - 1
            ' "Sterling" is an exact match here, so "XL Sterling" does not take part. Unlike the
            ' other blocks, this one reads Unit Type from each window rather than using
            ' strUnitType.
            bIsSterling = (GetQuestionCurrentBackEndValue(common.Windows(intWindowIndex), "Unit", "Model", True) = "Sterling")
            If bIsSterling And GetQuestionCurrentBackEndValue(common.Windows(intWindowIndex), "Unit", "Unit Type", True) = "Complete Unit" Then
                strScreenSelection3 = GetQuestionCurrentBackEndValue(common.Windows(intWindowIndex), "Hardware-Accessories", "Screen", True)
                strSashLift = GetQuestionCurrentBackEndValue(common.Windows(intWindowIndex), "Hardware-Accessories", "Bottom Sash Lift Handle(s)", True)
                ' Any sash lift answer other than "No" or blank counts as a lift.
                If strScreenSelection3.Contains("Retractable") Or (strSashLift <> "No" And strSashLift <> "") Then
                    bIsScreenHardwareLimit = True
                    Exit For
                End If
            End If
        Next
        If bIsScreenHardwareLimit = True Then AddWindowLimitation_ManufacturerNote("Please be aware Retractable Screens and Sash Lifts (supplied by Milenix or by others) when used together will interfere with unit/screen operation.", common)

        '  Case 12534

        bIsScreenHardwareLimit = False
        For intWindowIndex = 0 To common.Windows.Count - 1
            Dim screenWidth As Single
            Dim screenHeight As Single
            strScreenSelection3 = GetQuestionCurrentBackEndValue(common.Windows(intWindowIndex), "Hardware-Accessories", "Screen", True)
            ' Here the custom value functions are called with Nothing in place of common, unlike
            ' in the pleated checks above.
            screenWidth = CSSharedFunctions.CustomValue("ReturnScreenOSMW", Nothing, common.Windows(intWindowIndex))
            screenHeight = CSSharedFunctions.CustomValue("ReturnScreenOSMH", Nothing, common.Windows(intWindowIndex))
            If CC_IsExteriorDoor(common.Windows(intWindowIndex)) And strScreenSelection3.Contains("Sliding Screen") Then
                ' Both dimensions must exceed their limits: width over 50 and height over 95 15/16
                ' (95.9375). A 60 x 90 screen passes.
                If screenWidth > 50 And screenHeight > (95 + 15 / 16) Then
                    bIsScreenHardwareLimit = True
                    Exit For
                End If
            End If
        Next
        If bIsScreenHardwareLimit = True Then AddWindowLimitation_ManufacturerNote("Sliding Screen may not be covered under warranty due to size.", common)

        ' Case 7320
        strScreenType = ""
        bIsScreenHardwareLimit = False
        Dim bIsScreenHardwareLimit2 As Boolean
        bIsScreenHardwareLimit2 = False
        strModelType = ""
        Dim screenOSMHeight As Single
        Dim screenOSMWidth As Single
        ' Two flags serve two maximums, but the loop stops at the first oversize window, so at
        ' most one of the two messages is added.
        For intWindowIndex = 0 To common.Windows.Count - 1
            strModelType = GetQuestionCurrentBackEndValue(common.Windows(intWindowIndex), "Unit", "Model", True)
            strScreenType = GetQuestionCurrentBackEndValue(common.Windows(intWindowIndex), "Hardware-Accessories", "Screen", True)
            screenOSMWidth = CSSharedFunctions.CustomValue("ReturnScreenOSMW", Nothing, common.Windows(intWindowIndex))
            screenOSMHeight = CSSharedFunctions.CustomValue("ReturnScreenOSMH", Nothing, common.Windows(intWindowIndex))
            If (CC_IsDoubleHung(common.Windows(intWindowIndex))) Or (CC_IsSingleHung(common.Windows(intWindowIndex))) Then 'Note we could use is not french or half casement
                If (strScreenType = "Full Screen" Or strScreenType = "Half Screen") Then
                    If (strModelType = "XL Sterling" Or strModelType = "Majesta") Then
                        ' These two models allow 72 x 144. Every other hung model with a full or
                        ' half screen is held to 60 x 120, and either dimension exceeding its
                        ' limit on its own is enough to trigger.
                        If screenOSMWidth > 72 Or screenOSMHeight > 144 Then
                            bIsScreenHardwareLimit = True
                            Exit For
                        End If
                    Else 'old world , traditional, sterling and magnum
                        If screenOSMWidth > 60 Or screenOSMHeight > 120 Then
                            bIsScreenHardwareLimit2 = True
                            Exit For
                        End If
                    End If
                End If
            End If
        Next
        If bIsScreenHardwareLimit = True Then AddWindowLimitation_Sizing_Overrideable("Screen is over is over maximum of 72"" x 144"".", common, strOverrideSize)
        If bIsScreenHardwareLimit2 = True Then AddWindowLimitation_Sizing_Overrideable("Screen is over is over maximum of 60"" x 120"".", common, strOverrideSize)

        ' Case 8681
        ' This new PCR is to incorporate a third party fibgerglass screen mesh material that will be
        ' made available for sliding and exterior door screens.
        bIsScreenHardwareLimit = False
        Dim strMeshType As String
        For intWindowIndex = 0 To common.Windows.Count - 1
            ' One note is added when any sliding or exterior door has the fiberglass mesh type
            ' named below.
            If CC_IsSlidingDoor(common.Windows(intWindowIndex)) Or CC_IsExteriorDoor(common.Windows(intWindowIndex)) Then
                strMeshType = GetQuestionCurrentBackEndValue(common.Windows(intWindowIndex), "Hardware-Accessories", "Mesh Type", True)
                If strMeshType = "UltraVue Fiberglass" Then
                    bIsScreenHardwareLimit = True
                    Exit For
                End If
            End If
        Next
        If bIsScreenHardwareLimit = True Then AddWindowLimitation_ManufacturerNote("Please note that due to the clarity of the UltraVue screen, people may not see the screen mesh and may attempt to walk through it.", common)

    End Sub

End Class
