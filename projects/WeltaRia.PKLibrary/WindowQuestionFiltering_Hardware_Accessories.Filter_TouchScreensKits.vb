' Filter routines for the Hardware-Accessories question group: each takes the source window and
' one question, decides whether the question is shown and which of its answers are shown, then
' calls ValidateCurrentQuestion to drop selections that no longer fit. Five filters share one
' pattern: hide every answer, then re-show each answer for which
' CommonConstants.PK_LookupAttribute returns "True" under subtype "450" for the current Panel
' Automation value and the question's label. The motor type filter instead works from panel region
' positions, the unit hinging string, the primary panel and the door handle type. The inverted
' motor kit and 90 degree gearbox filters read the stored Motor Type answer, so their result
' depends on that question's current value. None of these filters sets a question's Visible to
' False; a question already hidden stays hidden unless a condition here shows it.
Imports ZALDETIA.DataObjectsLibrary
Imports WeltaRia
Imports ZALDETIA.QuestionFiltering.PKCommon
Imports ZALDETIA.Wizards
Imports ZALDETIA.DataServices
Imports ZALDETIA.Services
Imports ZALDETIA.MapInfoLibrary

Partial Public Class WindowQuestionFiltering_Hardware_Accessories
    Inherits VSAPKLibrary

#Region "Filter Methods"

    '-----------------------------------------------------------------------------
    'Question Name: TouchScreensKits
    'Filter Only by Hardware-Accessories::Panel Automation
    '-----------------------------------------------------------------------------
    Private Sub Filter_TouchScreensKits(ByVal SourceWindow As AWindow, ByRef TouchScreensKits As Question)

        ' A missing question means there is nothing to filter, and the exit also keeps the Answers
        ' loop below from running on Nothing.
        If TouchScreensKits Is Nothing Then Exit Sub

        Dim strValue = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Panel Automation", True) 'value in question.backendvalue
        Dim FilterQuestion As String = ""

        ' Any Panel Automation value other than "No" or empty shows the question even if no answer
        ' passes the lookup, so the question can end up visible with every answer hidden.
        If Not strValue = "No" And Not strValue = "" Then
            TouchScreensKits.Visible = True
        End If

        ' Hiding every answer first means only answers confirmed by the lookup in this pass end up
        ' visible; an answer shown on an earlier pass does not carry over.
        If TouchScreensKits IsNot Nothing Then TouchScreensKits.HideAllAnswers()

        Dim CurrentClause As String = ""
        Dim ATLeastOneVisible As Boolean = False


        For Each loopAnswer As Answer In TouchScreensKits.Answers

            CurrentClause = loopAnswer.BackendName
            ' An answer with an empty BackendName is never looked up and so stays hidden.
            If CurrentClause <> "" Then

                FilterQuestion = "Touch Screen Kits"
                ' The lookup key is subtype "450", the Panel Automation value, the question label
                ' and the answer's backend name; for example Panel Automation "Standard" and
                ' answer "X" ask PK_LookupAttribute(SourceWindow, "450", "Standard", "Touch Screen
                ' Kits", "X"), and only a returned "True" shows the answer.
                Dim result = CommonConstants.PK_LookupAttribute(SourceWindow, "450", strValue, FilterQuestion, CurrentClause) 'subtype for LS Hardware Accessories = 450
                If result = "True" Then
                    ATLeastOneVisible = True
                    loopAnswer.Visible = True
                End If
            End If
        Next

        ' This can show the question even when Panel Automation is "No" or empty, if the lookup
        ' returns "True" for that value.
        If ATLeastOneVisible Then
            TouchScreensKits.Visible = True
        End If

        'Remove any invalid selections.
        ValidateCurrentQuestion(TouchScreensKits, Nothing)

    End Sub
    '-----------------------------------------------------------------------------
    'Question Name: ThinLineExteriorKeyPad
    'Filter Only by Hardware-Accessories::Panel Automation
    '-----------------------------------------------------------------------------
    Private Sub Filter_ThinLineExteriorKeyPad(ByVal SourceWindow As AWindow, ByRef ThinLineExteriorKeyPad As Question)

        ' Same steps as the touch screen filter, with "ThinLine Exterior KeyPad" as the lookup
        ' label.
        If ThinLineExteriorKeyPad Is Nothing Then Exit Sub

        Dim strValue = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Panel Automation", True) 'value in question.backendvalue
        Dim FilterQuestion As String = ""

        If Not strValue = "No" And Not strValue = "" Then
            ThinLineExteriorKeyPad.Visible = True
        End If

        If ThinLineExteriorKeyPad IsNot Nothing Then ThinLineExteriorKeyPad.HideAllAnswers()

        Dim CurrentClause As String = ""
        Dim ATLeastOneVisible As Boolean = False


        For Each loopAnswer As Answer In ThinLineExteriorKeyPad.Answers

            CurrentClause = loopAnswer.BackendName
            If CurrentClause <> "" Then

                FilterQuestion = "ThinLine Exterior KeyPad"
                Dim result = CommonConstants.PK_LookupAttribute(SourceWindow, "450", strValue, FilterQuestion, CurrentClause) 'subtype for LS Hardware Accessories = 450
                If result = "True" Then
                    ATLeastOneVisible = True
                    loopAnswer.Visible = True
                End If
            End If
        Next

        If ATLeastOneVisible Then
            ThinLineExteriorKeyPad.Visible = True
        End If


        'Remove any invalid selections.
        ValidateCurrentQuestion(ThinLineExteriorKeyPad, Nothing)

    End Sub
    '-----------------------------------------------------------------------------
    'Question Name: WirelessRemoteKits
    'Filter only by Hardware Accessories::Panel Automation
    '-----------------------------------------------------------------------------
    Private Sub Filter_WirelessRemoteKits(ByVal SourceWindow As AWindow, ByRef WirelessRemoteKits As Question)

        ' Same steps as the touch screen filter, with "Wireless Remote Kits" as the lookup label.
        If WirelessRemoteKits Is Nothing Then Exit Sub

        Dim strValue = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Panel Automation", True) 'value in question.backendvalue
        Dim FilterQuestion As String = ""

        If Not strValue = "No" And Not strValue = "" Then
            WirelessRemoteKits.Visible = True
        End If

        If WirelessRemoteKits IsNot Nothing Then WirelessRemoteKits.HideAllAnswers()

        Dim CurrentClause As String = ""
        Dim ATLeastOneVisible As Boolean = False

        For Each loopAnswer As Answer In WirelessRemoteKits.Answers

            CurrentClause = loopAnswer.BackendName
            If CurrentClause <> "" Then

                FilterQuestion = "Wireless Remote Kits"
                Dim result = CommonConstants.PK_LookupAttribute(SourceWindow, "450", strValue, FilterQuestion, CurrentClause) 'subtype for LS Hardware Accessories = 450
                If result = "True" Then
                    ATLeastOneVisible = True
                    loopAnswer.Visible = True
                End If
            End If
        Next

        If ATLeastOneVisible Then
            WirelessRemoteKits.Visible = True
        End If

        'Remove any invalid selections.
        ValidateCurrentQuestion(WirelessRemoteKits, Nothing)

    End Sub
    '-----------------------------------------------------------------------------
    'Question Name: Phone/Tablet App
    'Filter only by Hardware Accessories::Panel Automation
    '-----------------------------------------------------------------------------
    Private Sub Filter_PhoneTabletApp(ByVal SourceWindow As AWindow, ByRef PhoneTabletApp As Question)

        ' Same steps as the touch screen filter, with "Phone/Tablet App" as the lookup label.
        If PhoneTabletApp Is Nothing Then Exit Sub

        Dim strValue = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Panel Automation", True) 'value in question.backendvalue
        Dim FilterQuestion As String = ""

        If Not strValue = "No" And Not strValue = "" Then
            PhoneTabletApp.Visible = True
        End If

        If PhoneTabletApp IsNot Nothing Then PhoneTabletApp.HideAllAnswers()

        Dim CurrentClause As String = ""
        Dim ATLeastOneVisible As Boolean = False

        For Each loopAnswer As Answer In PhoneTabletApp.Answers

            CurrentClause = loopAnswer.BackendName
            If CurrentClause <> "" Then

                FilterQuestion = "Phone/Tablet App"
                Dim result = CommonConstants.PK_LookupAttribute(SourceWindow, "450", strValue, FilterQuestion, CurrentClause) 'subtype for LS Hardware Accessories = 450
                If result = "True" Then
                    ATLeastOneVisible = True
                    loopAnswer.Visible = True
                End If
            End If
        Next

        If ATLeastOneVisible Then
            PhoneTabletApp.Visible = True
        End If

        'Remove any invalid selections.
        ValidateCurrentQuestion(PhoneTabletApp, Nothing)

    End Sub

    ''' <summary>
    ''' Filtered only by Hardware-Accessories::Panel Automation, with the same steps as the touch
    ''' screen filter and "Panel Automation Extended Warranty" as the lookup label.
    ''' </summary>
    Private Sub Filter_PanelAutomationExtendedWarranty(ByVal SourceWindow As AWindow, ByRef PanelAutomationExtendedWarranty As Question)

        If PanelAutomationExtendedWarranty Is Nothing Then Exit Sub

        Dim strValue = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Panel Automation", True) 'value in question.backendvalue
        Dim FilterQuestion As String = ""

        If Not strValue = "No" And Not strValue = "" Then
            PanelAutomationExtendedWarranty.Visible = True
        End If

        If PanelAutomationExtendedWarranty IsNot Nothing Then PanelAutomationExtendedWarranty.HideAllAnswers()

        Dim CurrentClause As String = ""
        Dim ATLeastOneVisible As Boolean = False

        For Each loopAnswer As Answer In PanelAutomationExtendedWarranty.Answers

            CurrentClause = loopAnswer.BackendName
            If CurrentClause <> "" Then

                FilterQuestion = "Panel Automation Extended Warranty"
                Dim result = CommonConstants.PK_LookupAttribute(SourceWindow, "450", strValue, FilterQuestion, CurrentClause) 'subtype for LS Hardware Accessories = 450
                If result = "True" Then
                    ATLeastOneVisible = True
                    loopAnswer.Visible = True
                End If
            End If
        Next

        If ATLeastOneVisible Then
            PanelAutomationExtendedWarranty.Visible = True
        End If

        If strValue = "Yes" Then
            PanelAutomationExtendedWarranty.Visible = True
        End If

        'Remove any invalid selections.
        ValidateCurrentQuestion(PanelAutomationExtendedWarranty, Nothing)


    End Sub

    Private Sub Filter_PanelAutomationMotorType(ByVal SourceWindow As AWindow, ByRef PanelAutomationMotorType As Question)

        If PanelAutomationMotorType Is Nothing Then Exit Sub

        ' The hinging string is treated as one character per panel region, with character i
        ' describing region i; the checks below test it for 'L', 'R' and 'S'.
        Dim spaces As String = CSSharedFunctions.CustomString("ReturnLSUnitHinging", SourceWindow.ParentCommon, SourceWindow)

        Dim EmergencyExitMeansManual As String = CStr(CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)) 'value in question.backendvalue
        Dim PocketType As String = CStr(CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Pocket", True)) 'value in question.backendvalue
        Dim PrimaryPanel As String = CStr(CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Primary Panel", True)) 'value in question.backendvalue
        Dim DoorHandleType As String = CStr(CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Handle Type", True)) 'value in question.backendvalue
        Dim PanelAutomation As String = CStr(CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Panel Automation", True)) 'value in question.backendvalue

        ' Wherever both are tested below, the multi-slide check comes first and wins over
        ' lift-and-slide.
        Dim isMultiSlide As Boolean = CSSharedFunctions.CC_IsMultiSlide(SourceWindow)
        Dim isLiftAndSlide As Boolean = CSSharedFunctions.CC_IsLiftandSlide(SourceWindow)
        Dim isTwowide As Boolean = CSSharedFunctions.CC_IsTwoWide(SourceWindow)
        Dim isFourWide As Boolean = CSSharedFunctions.CC_IsFourWide(SourceWindow)

        Dim strSeriesName As String = SourceWindow.SeriesName.ToString()
        Dim isSlidingdoor As Boolean = CSSharedFunctions.CC_IsSlidingDoor(SourceWindow)


        Dim strPanelThickness As String = CStr(CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Thickness", True))

        ' A True flag leaves the matching answer as it is and a False flag hides it in the block
        ' at the end, so all three answers start out marked for hiding.
        Dim HideSierra As Boolean = False
        Dim HidePeak As Boolean = False
        Dim hideApex As Boolean = False


        ' With Panel Automation "No" or empty, nothing below runs: the question and its answers
        ' keep their current visibility and only validation follows.
        If Not PanelAutomation = "No" And Not PanelAutomation = "" Then

            ' Multi-slide and lift-and-slide units take this branch; the sliding door branch is
            ' only tried for other units.
            If (isMultiSlide Or isLiftAndSlide) And Not PanelAutomation = "No" Then
                PanelAutomationMotorType.Visible = True

                ' Without size-based filtering, the flags all stay False, so Peak, Apex and Sierra
                ' are all hidden while the question is shown.
                If CSSharedFunctions.CC_RunQASizedBasedFiltering(SourceWindow) Then

                    'Get regions here.
                    Dim standardRegions As WindowList = SourceWindow.SubUnits.GetByType(SubUnitTypes.Panel)

                    ' In the size-based path both Peak and Apex start out kept; the geometry check
                    ' below can clear at most one of them.
                    hideApex = True
                    HidePeak = True


                    '1. Get Last X value of the hinged region before the sliding region utilizing the unit hiniging string.
                    If spaces.Contains("LR") Then


                        ' The region lookups by index need exactly one panel region per hinging
                        ' character; when the counts differ both Peak and Apex stay kept.
                        If (standardRegions.Count = spaces.Length) Then

                            ' IndexOf finds the first "LR" pair only: the region at that index
                            ' ends the first span and the region after it starts the second span.
                            Dim slidingregionposition As Integer = spaces.IndexOf("LR")

                            Dim endxfirstregion = standardRegions(slidingregionposition).EndX
                            Dim startxsecondregion = standardRegions(slidingregionposition + 1).StartX
                            Dim regiontilt As Single = 0
                            ' Multi-slide shifts span edges inward by 0.53125, while
                            ' lift-and-slide uses -0.375, so the adjustment runs the other way.
                            If isMultiSlide Then
                                regiontilt = 0.53125
                            ElseIf isLiftAndSlide Then
                                regiontilt = -0.375
                            End If
                            Dim lastsstidtilt As Single = 0
                            ' The offset used at 'S' boundaries applies only to lift-and-slide;
                            ' for multi-slide those region edges are used unchanged.
                            If isLiftAndSlide Then
                                lastsstidtilt = 0.375
                            End If

                            Dim startXfirst As Single = standardRegions(0).StartX
                            ' A leading 'L' shifts the first region's start by the tilt; a leading
                            ' 'S' uses the end of the last leading 'S' region; any other first
                            ' letter keeps the first region's StartX.
                            If spaces.StartsWith("L") Then
                                startXfirst = startXfirst + regiontilt
                                '2. If first value in string  is an L then add tilt to the value of the first region, if S is first value then calculate the last X value of the first sti or the first Jamb.
                            ElseIf spaces.StartsWith("S") Then

                                ' For "SSLR" the first non-'S' is at i = 2, so the start becomes
                                ' region(1).EndX plus the lift-and-slide offset; because the
                                ' string starts with 'S' and holds "LR", i is at least 1 here.
                                For i As Integer = 0 To spaces.Length - 1
                                    If Not Mid(spaces, i + 1, 1) = "S" Then
                                        'Not a Sti or a Jamb.  Add the tilt to the First X location found.
                                        If i - 1 >= 0 Then
                                            startXfirst = standardRegions(i - 1).EndX + lastsstidtilt
                                        End If
                                        Exit For
                                    End If
                                Next

                            End If

                            ' Mirrors the start: a trailing 'R' pulls the last region's EndX back
                            ' by the tilt, and a trailing 'S' uses the start of the first trailing
                            ' 'S' region.
                            Dim EndXlast As Single = standardRegions(standardRegions.Count - 1).EndX

                            If spaces.EndsWith("R") Then
                                EndXlast = EndXlast - regiontilt
                                '4. If last value in string is R then subtract tilt from last region end x value, other wise use the last jamb or the last sti to determine end x.
                            ElseIf spaces.EndsWith("S") Then

                                For i As Integer = spaces.Length - 1 To 0 Step -1
                                    If Not Mid(spaces, i + 1, 1) = "S" Then
                                        ' For "LRSS" the last non-'S' is at i = 1, so the end
                                        ' becomes region(2).StartX minus the offset; with counts
                                        ' equal and a trailing 'S', index i + 1 always exists.
                                        If i + 1 <= standardRegions.Count - 1 Then


                                            EndXlast = standardRegions(i + 1).StartX - lastsstidtilt
                                        End If
                                        Exit For
                                    End If
                                Next

                            End If


                            '3. Check for Pocket width Dimension, if random width add the leadedge to the location determined above toLE location. If RHR add tilt to jamb location, and if rhr lhr add both leadedge.

                            Dim rightpocketwidth As Single = 0
                            Dim leftpocketwidth As Single = 0

                            ' The cabinet lead edge of 1.265625 applies only to multi-slide and
                            ' goes to the left or right pocket by the Primary Panel text, with
                            ' "Left" tested first.
                            Dim leadedgefromcabinet As Single = 0

                            If isMultiSlide Then
                                leadedgefromcabinet = 1.265625
                            End If

                            If PrimaryPanel.Contains("Left") Then
                                leftpocketwidth = leadedgefromcabinet
                            ElseIf PrimaryPanel.Contains("Right") Then
                                rightpocketwidth = leadedgefromcabinet
                            End If

                            If isMultiSlide Then

                                'add the max of Le vs. door pull(hanlde)
                                Dim doorpull As Single = 0

                                ' A lever handle gives a pull of 5.265625; flush, custom and any
                                ' other handle leave it at 0.
                                If DoorHandleType.Contains("Lever") Then
                                    doorpull = 5.265625
                                ElseIf DoorHandleType.Contains("Flush") Or DoorHandleType.Contains("Custom") Then

                                End If

                                ' Each side becomes the larger of its lead edge and the door pull,
                                ' so with a lever both sides end at 5.265625.
                                If doorpull > rightpocketwidth Then
                                    rightpocketwidth = doorpull

                                End If

                                If doorpull > leftpocketwidth Then
                                    leftpocketwidth = doorpull
                                End If

                            End If

                            ' The larger pocket width, applied to both spans for the second
                            ' comparison.
                            Dim groupmax As Single = rightpocketwidth

                            If leftpocketwidth > groupmax Then
                                groupmax = leftpocketwidth
                            End If

                            '5. Check first hinged dimension and last hinged dimension at both ends, one at a time, and check for equality.

                            Dim isFirstHingedEqual As Single = (endxfirstregion - (startXfirst + rightpocketwidth))
                            ' Span widths: the first runs from the adjusted start plus the right
                            ' pocket to the end of the "L" region, the second from the "R"
                            ' region's start to the adjusted end minus the left pocket; for
                            ' multi-slide "LR" with regions 0–50 and 50–100, left primary panel
                            ' and a lever, both come to 44.203125.
                            Dim isLastHingedEqual As Single = (EndXlast - leftpocketwidth) - startxsecondregion

                            Dim isFirstHingedEqualMax As Single = (endxfirstregion - (startXfirst + groupmax))
                            Dim isLastHingedEqualMax As Single = (EndXlast - groupmax) - startxsecondregion

                            ' Equal spans hide Apex and keep Peak; spans that differ with their
                            ' own pockets but match with the group maximum keep both; spans that
                            ' differ both ways hide Peak and keep Apex.
                            If CommonConstants.SinglesAreEqual(isFirstHingedEqual, isLastHingedEqual) Then
                                hideApex = False
                            ElseIf Not CommonConstants.SinglesAreEqual(isFirstHingedEqualMax, isLastHingedEqualMax) Then
                                HidePeak = False
                            End If

                        End If
                    Else

                        ' Without an "LR" pair, Apex is hidden and Peak kept.
                        hideApex = False

                    End If

                End If
            ElseIf isSlidingdoor And (isTwowide Or isFourWide) And (strSeriesName.Contains("Ultra") Or strSeriesName.Contains("Heritage") Or strSeriesName.Contains("VistaLuxe")) And (strPanelThickness = "2 1/4""" Or strPanelThickness = "2 1/8""") Then
                ' For example, a two-wide sliding door in a series whose name contains "Heritage"
                ' with 2 1/4" panels keeps only Sierra, since the Peak and Apex flags stay False.
                HideSierra = True
                PanelAutomationMotorType.Visible = True
            End If

            'remove answers if necessary.
            If Not HidePeak Then
                ' Answers are only ever hidden here; a True flag does not re-show an answer that
                ' was hidden before.
                PanelAutomationMotorType.Answers.SetVisible(False, "Peak (1 Motor)")
            End If

            If Not hideApex Then
                PanelAutomationMotorType.Answers.SetVisible(False, "Apex (2 Motors)")
            End If
            If Not HideSierra Then
                PanelAutomationMotorType.Answers.SetVisible(False, "Sierra (1 Motor)")
            End If
        End If
        'Remove any invalid selections.
        ValidateCurrentQuestion(PanelAutomationMotorType, Nothing)

    End Sub


    Private Sub Filter_PanelAutomationInvertedMotorKits(ByVal SourceWindow As AWindow, ByRef PanelAutomationInvertedMotorKits As Question)

        If PanelAutomationInvertedMotorKits Is Nothing Then Exit Sub

        Dim PanelAutomation As String = CStr(CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Panel Automation", True)) 'value in question.backendvalue
        ' Motor Type is read from its stored answer, so this filter sees whatever selection the
        ' motor type question holds when it runs.
        Dim MotorType As String = CStr(CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Panel Automation-Motor Type", True)) 'value in question.backendvalue
        Dim isSlidingdoor As Boolean = CSSharedFunctions.CC_IsSlidingDoor(SourceWindow)

        'Hide answers based on Motor Type.
        If PanelAutomation = "Specify" And Not isSlidingdoor Then
            ' Specify on a non-sliding door caps the kit count at 1 for a Peak motor type and at 2
            ' for any other value, including an empty one.
            PanelAutomationInvertedMotorKits.Visible = True
            Dim MaxMotorValue As Integer = 2
            If MotorType.Contains("Peak") Then
                MaxMotorValue = 1
            Else
                MaxMotorValue = 2
            End If

            ' With Peak, "2" is hidden and "1" and "0" shown; with any other motor type all three
            ' are shown.
            If MaxMotorValue < 2 Then
                PanelAutomationInvertedMotorKits.Answers.SetVisible(False, "2")
            Else
                PanelAutomationInvertedMotorKits.Answers.SetVisible(True, "2")
            End If

            ' "1" and "0" are re-shown on every Specify pass, because the Standard and Premium
            ' branch hides "1".
            PanelAutomationInvertedMotorKits.Answers.SetVisible(True, "1")
            PanelAutomationInvertedMotorKits.Answers.SetVisible(True, "0")

            If MaxMotorValue < 1 Then
                PanelAutomationInvertedMotorKits.Answers.SetVisible(False, "1")
            End If

        End If

        ' This condition and the Specify one cannot both hold, so at most one block runs; sliding
        ' doors and other Panel Automation values leave the question and its answers as they were.
        If (PanelAutomation = "Standard" Or PanelAutomation = "Premium") And Not isSlidingdoor Then
            PanelAutomationInvertedMotorKits.Visible = True

            PanelAutomationInvertedMotorKits.Answers.SetVisible(False, "1")
            PanelAutomationInvertedMotorKits.Answers.SetVisible(False, "2")
            PanelAutomationInvertedMotorKits.Answers.SetVisible(True, "0")
        End If

        'Remove any invalid selections.
        ValidateCurrentQuestion(PanelAutomationInvertedMotorKits, Nothing)

    End Sub

    Private Sub Filter_PanelAutomation90DegreeGearBoxKits(ByVal SourceWindow As AWindow, ByRef PanelAutomation90DegreeGearBoxKits As Question)

        If PanelAutomation90DegreeGearBoxKits Is Nothing Then Exit Sub

        Dim PanelAutomation As String = CStr(CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Panel Automation", True)) 'value in question.backendvalue
        Dim MotorType As String = CStr(CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Panel Automation-Motor Type", True)) 'value in question.backendvalue
        '<Hardware-Accessories, Panel Automation-Inverted Motor Kit(s)>
        Dim InvertedMotorKit As String = CStr(CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Panel Automation-Inverted Motor Kit(s)", True)) 'value in question.backendvalue
        Dim isSlidingdoor As Boolean = CSSharedFunctions.CC_IsSlidingDoor(SourceWindow)


        'Hide answers based on Motor Type.
        If PanelAutomation = "Specify" And Not isSlidingdoor Then
            ' Unlike the inverted motor kit filter, this branch never sets answer "0", so it keeps
            ' whatever visibility it already had.
            PanelAutomation90DegreeGearBoxKits.Visible = True
            Dim MaxInvertedKits As Integer = 2
            ' As in the inverted motor kit filter, "2" and "1" are re-shown on every Specify
            ' pass, so switching back from Peak, Standard or Premium offers them again.
            If MotorType.Contains("Peak") Then
                MaxInvertedKits = 1
            End If

            If MaxInvertedKits < 2 Then
                PanelAutomation90DegreeGearBoxKits.Answers.SetVisible(False, "2")
            Else
                PanelAutomation90DegreeGearBoxKits.Answers.SetVisible(True, "2")
            End If

            PanelAutomation90DegreeGearBoxKits.Answers.SetVisible(True, "1")
            If MaxInvertedKits < 1 Then
                PanelAutomation90DegreeGearBoxKits.Answers.SetVisible(False, "1")
            End If

        End If

        ' Standard and Premium on a non-sliding door offer only "0", as in the inverted motor kit
        ' filter.
        If (PanelAutomation = "Standard" Or PanelAutomation = "Premium") And Not isSlidingdoor Then
            PanelAutomation90DegreeGearBoxKits.Visible = True

            PanelAutomation90DegreeGearBoxKits.Answers.SetVisible(False, "1")
            PanelAutomation90DegreeGearBoxKits.Answers.SetVisible(False, "2")
            PanelAutomation90DegreeGearBoxKits.Answers.SetVisible(True, "0")
        End If

        'Remove any invalid selections.
        ValidateCurrentQuestion(PanelAutomation90DegreeGearBoxKits, Nothing)

    End Sub


#End Region

End Class
