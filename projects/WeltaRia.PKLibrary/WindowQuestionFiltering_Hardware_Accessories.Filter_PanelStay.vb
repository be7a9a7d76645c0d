' Sets the visibility and allowed answers of hardware and accessory questions for a window, each
' filter taking the window and its question by reference and reading other questions' current
' backend values through GetQuestionCurrentBackEndValue. Most filters only switch a question or
' answer on when its conditions hold, and then pass the question to ValidateCurrentQuestion. The
' sash plough and bottom lift handle filters first hide all answers, then re-show each answer for
' which CommonConstants.PK_LookupAttribute returns "True" for a computed code. Later filters read
' the answers chosen in earlier ones: plough choice drives lift handles, whose style drives handle
' color and quantity, whose color drives the custom color approval group.
Partial Public Class WindowQuestionFiltering_Hardware_Accessories
    Inherits VSAPKLibrary
#Region "Part Functions"
    ''' <summary>
    ''' Shows the panel stay only for folding units that are not Vista Luxe AL, and only for the
    ''' Complete Unit and Mull Kit unit types.
    ''' </summary>
    Private Sub Filter_PanelStay(ByVal SourceWindow As AWindow, ByRef PanelStay As Question)
        If PanelStay Is Nothing Then Exit Sub
        If CC_IsFoldingDoorOrWindow(SourceWindow) And Not CC_IsVistaLuxeAL(SourceWindow) Then
            Select Case GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
                Case "Complete Unit", "Mull Kit"
                    Dim strNoLeft As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Number of Left Panels")
                    Dim strNoRight As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Number of Right Panels")
                    ' Either side alone is enough: 3 left panels with 2 right shows the question.
                    ' Only the listed odd counts from 3 to 15 match, so "1", even counts or "17"
                    ' leave the visibility as it was.
                    Select Case strNoLeft
                        Case "3", "5", "7", "9", "11", "13", "15"
                            PanelStay.Visible = True
                    End Select
                    Select Case strNoRight
                        Case "3", "5", "7", "9", "11", "13", "15"
                            PanelStay.Visible = True
                    End Select
            End Select
        End If
        ' Runs even when no condition matched, so the question is validated in whatever visibility
        ' state it arrived with.
        ValidateCurrentQuestion(PanelStay)
    End Sub

    Private Sub Filter_TravelBag(ByVal SourceWindow As AWindow, ByRef TravelBag As Question)
        If TravelBag Is Nothing Then Exit Sub
        ' Both tests must hold: a corner section that is not a multi-slide, or the reverse, leaves
        ' the travel bag untouched.
        If CC_IsMultiSlide(SourceWindow) And CC_IsCornerSection(SourceWindow) Then
            TravelBag.Visible = True
        End If
        ValidateCurrentQuestion(TravelBag)
    End Sub

#End Region

#Region "Sash Plough Questions"

    ''' <summary>
    ''' Makes the sash plough visible by model and product name alone, without the lookup-driven
    ''' answer filtering done in Filter_SashPloughQuestion.
    ''' </summary>
    Private Sub Filter_SashPloughQuestion_Old(ByVal SourceWindow As AWindow, ByVal strProduct As String, ByRef SashPlough As Question)

        If SashPlough Is Nothing Then Exit Sub

        Dim strModel As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model")
        Dim strUnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
        ' All four listed unit types pass; any other unit type skips the model and product checks
        ' entirely.
        If strUnitType = "Complete Unit" Or strUnitType = "Mull Kit" Or strUnitType = "Sash Only" Or strUnitType = "Parts Only" Then
            If strModel = "Traditional" Or strModel = "Royal" Then
                Select Case strProduct
                    Case "DoubleHung", "SingleHung", "DoubleSlider", "TripleSlider"
                        SashPlough.Visible = True
                End Select
            End If
        End If
        ValidateCurrentQuestion(SashPlough)

    End Sub

    ''' <summary>
    ''' Picks a plough code from model, series, performance and unit shape, then shows only the
    ''' answers the lookup allows for that code. The code is computed only when the model is
    ''' "Traditional"; for other models strSashPlough stays empty and the answers are not filtered
    ''' here.
    ''' </summary>
    Private Sub Filter_SashPloughQuestion(ByVal SourceWindow As AWindow, ByRef SashPlough As Question)
        If SashPlough Is Nothing Then Exit Sub

        Dim lstExcludeAnswers As New List(Of String)

        'Used to set the correct ploughs.
        Dim strSashPlough As String = ""
        Dim strUnitLookupValue As String = ""
        Dim blnCDH As Boolean = False
        Dim blnDEL As Boolean = False
        Dim blnDH As Boolean = False
        Dim blnDHBay As Boolean = False
        Dim blnSH As Boolean = False
        Dim blnSHBay As Boolean = False
        Dim blnDS As Boolean = False
        Dim blnUltra As Boolean = False
        Dim blnPocket As Boolean = False
        Dim blnSash As Boolean = False
        Dim blnVinyl As Boolean = False
        Dim blnTripSlide As Boolean = False

        Dim Answer As Answer

        Dim strPerformance As String = GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Performance")
        Dim strChangeSpecies As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Change Species")
        Dim strSeries As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
        Dim strSubSeries As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sub Unit Type")
        Dim strModel As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model")

        ' These flags come from substrings of the series name, so a series name containing both
        ' "Classic" and "Heritage" sets both.
        If SourceWindow.SeriesName.ToString.Contains("Classic") Then blnCDH = True
        If SourceWindow.SeriesName.ToString.Contains("Heritage") Then blnDEL = True
        If SourceWindow.SeriesName.ToString.Contains("Ultra") Then blnUltra = True

        blnDH = CC_IsDoubleHung(SourceWindow)
        blnDHBay = CC_IsDoubleHungBay(SourceWindow)
        blnSH = CC_IsSingleHung(SourceWindow)
        blnSHBay = CC_IsSingleHungBay(SourceWindow)
        blnDS = CC_IsDoubleSlider(SourceWindow)
        blnPocket = CC_IsPocketWindow(SourceWindow)
        blnSash = CC_IsSashKit(SourceWindow)
        blnVinyl = CC_IsVinyl(SourceWindow)
        blnTripSlide = CC_IsTripleSlider(SourceWindow)

        ' Example: a double hung, not Classic, with performance "Standard" gives PL1; the same
        ' unit with "High Performance" gives PL5. A Classic unit gives PL3 or PL9 by the same
        ' performance test, and a non-Classic unit of none of the listed shapes falls through to
        ' PL2.
        If strModel = "Traditional" Then
            If (blnDH Or blnSash Or blnDHBay Or blnSH Or blnSHBay) And Not blnCDH And Not strPerformance.Contains("High Performance") Then
                strSashPlough = "PL1"
            ElseIf (blnDH Or blnSash Or blnDHBay Or blnSH Or blnSHBay) And Not blnCDH Then
                strSashPlough = "PL5"
            ElseIf blnCDH And Not strPerformance.Contains("High Performance") Then
                strSashPlough = "PL3"
            ElseIf blnCDH Then
                strSashPlough = "PL9"
            Else
                strSashPlough = "PL2"
            End If

            ' For sash-only orders the sub unit type overrides the code picked above; a sub type
            ' not listed here, such as "Center", keeps that earlier code.
            If strSeries = "Sash Only" Then
                If Not blnCDH Then
                    If strSubSeries = "Top" Then
                        strSashPlough = "PL5"
                    ElseIf strSubSeries = "Bottom" And Not strPerformance.Contains("High Performance") Then
                        strSashPlough = "PL6"
                    ElseIf strSubSeries = "Bottom" Then
                        strSashPlough = "PL4"
                    ElseIf strSubSeries = "Right" Then
                        strSashPlough = "PL7"
                    ElseIf strSubSeries = "Left" Then
                        strSashPlough = "PL8"
                    End If
                ElseIf blnCDH Then
                    If strSubSeries = "Top" Then
                        strSashPlough = "PL9"
                    ElseIf strSubSeries = "Bottom" And Not strPerformance.Contains("High Performance") Then
                        strSashPlough = "PL10"
                    ElseIf strSubSeries = "Bottom" Then
                        strSashPlough = "PL4"
                    ElseIf strSubSeries = "Right" Then
                        strSashPlough = "PL12"
                    ElseIf strSubSeries = "Left" Then
                        strSashPlough = "PL11"
                    End If
                End If
            End If
        End If
        If strSashPlough <> "" And SashPlough IsNot Nothing Then
            ' Hiding every answer first means only answers whose lookup in table "148" returns
            ' exactly "True" stay visible; any other returned value leaves the answer hidden.
            SashPlough.HideAllAnswers()
            For Each Answer In SashPlough.Answers
                strUnitLookupValue = CommonConstants.PK_LookupAttribute(SourceWindow, "148", strSashPlough, Answer.BackendName, "-")
                If strUnitLookupValue = "True" Then Answer.Visible = True
            Next
        End If
        ' And binds tighter than Or here, so this reads as (Sash Only with Center sub type) or
        ' vinyl or pocket; a vinyl unit is hidden regardless of its series.
        If strSeries = "Sash Only" And strSubSeries = "Center" Or blnVinyl Or blnPocket Then
            SashPlough.Visible = False
        End If
        ' Any species choice other than "Leave All Pine" puts the five plough answers in the list;
        ' with pine the list passed on is empty.
        If strChangeSpecies <> "Leave All Pine" Then
            lstExcludeAnswers.Add("Both Sash Plough")
            lstExcludeAnswers.Add("Bottom Sash Plough Only")
            lstExcludeAnswers.Add("Top Sash Plough Only")
            lstExcludeAnswers.Add("Left Sash Plough Only")
            lstExcludeAnswers.Add("Right Sash Plough Only")
        End If

        ValidateInternalAnswers(SourceWindow, SashPlough, lstExcludeAnswers)

        ValidateCurrentQuestion(SashPlough)
    End Sub
#End Region

#Region "Lift Handle Questions"

    ''' <summary>
    ''' Shows the bottom sash lift handle question and picks a handle code for non-vinyl double or
    ''' single hung units. It reads the "Sash Plough" answer, so the handles are offered only when
    ''' neither both sashes nor the bottom sash is ploughed.
    ''' </summary>
    Private Sub Filter_BottomSashLiftHandlesQuestion(ByVal SourceWindow As AWindow, ByVal strProduct As String, ByRef BottomSashLiftHandles As Question)

        If BottomSashLiftHandles Is Nothing Then Exit Sub

        Dim blnIsDev As Boolean
        Dim blnIsVinyl As Boolean
        Dim strLHNumber As String
        Dim Answer As Answer
        Dim strLookupvalue As String
        Dim strPerformance As String = GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Performance")
        Dim strModel As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model")
        Dim strUnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
        Dim strAddSeries As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sub Unit Type")
        Dim strSashPlough As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Sash Plough")
        Dim strHardwareColor As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hardware Color")

        blnIsDev = CC_IsUserOnDevServer(SourceWindow)
        blnIsVinyl = CC_IsVinyl(SourceWindow)
        strLHNumber = ""

        If Not blnIsVinyl Then
            If Not strSashPlough = "Both Sash Plough" And Not strSashPlough = "Bottom Sash Plough Only" Then
                If strProduct = "DoubleHung" Or strProduct = "SingleHung" Then
                    ' And binds tighter than Or, so this is Complete Unit, Mull Kit, Parts Only,
                    ' or Sash Only whose sub unit type is not "Top".
                    If strUnitType = "Complete Unit" Or strUnitType = "Mull Kit" Or strUnitType = "Sash Only" And Not strAddSeries = "Top" Or strUnitType = "Parts Only" Then
                        BottomSashLiftHandles.Visible = True
                        ' The model is tested before hardware color, so a Majesta with Antique
                        ' Nickel hardware still gets LH1; only other models fall to the color test
                        ' for LH3.
                        If strModel = "Majesta" Then
                            strLHNumber = "LH1"
                        ElseIf strModel = "XL Sterling" Then
                            strLHNumber = "LH3"
                        ElseIf strHardwareColor = "Antique Nickel" Then
                            strLHNumber = "LH3"
                        Else
                            strLHNumber = "LH2"
                        End If
                        ' Runs after the code is picked and overrides it, so a Sterling with any
                        ' performance other than "Standard Performance" is looked up as "NONE".
                        If strModel = "Sterling" And Not strPerformance = "Standard Performance" Then
                            strLHNumber = "NONE"
                        End If
                        ' Always true here because every branch above assigns a code; the answers
                        ' are filtered through lookup table "307" with that code.
                        If strLHNumber <> "" Then
                            BottomSashLiftHandles.HideAllAnswers()
                            For Each Answer In BottomSashLiftHandles.Answers
                                strLookupvalue = CommonConstants.PK_LookupAttribute(SourceWindow, "307", strLHNumber, Answer.BackendName, "-")
                                If strLookupvalue = "True" Then
                                    Answer.Visible = True
                                    ' Help images are set only on answers the lookup left visible;
                                    ' the Majesta image is attached only to a visible "Yes".
                                    If Answer.BackendName = "No" Then
                                        Answer.HelpImage = "QA\Milenix\Images\General\ghostbuster.gif"
                                    ElseIf Answer.BackendName = "Yes" And strModel = "Majesta" Then
                                        Answer.HelpImage = "QA\Milenix\Images\Hardware\MajestaHandle.jpg"
                                    End If
                                End If
                            Next
                        End If
                        ' A plain "Yes" kept on a non-Majesta unit is moved to the "Square Style"
                        ' answer when that answer exists, so the later color and quantity filters
                        ' see a style value. This runs after the lookup filtering and does not
                        ' check whether "Square Style" is visible.
                        If strModel <> "Majesta" AndAlso BottomSashLiftHandles.CurrentAnswer IsNot Nothing AndAlso _
                            BottomSashLiftHandles.CurrentAnswerBackendName = "Yes" AndAlso BottomSashLiftHandles.Answers("Square Style") IsNot Nothing Then
                            BottomSashLiftHandles.CurrentAnswer = BottomSashLiftHandles.Answers("Square Style")
                        End If
                    End If
                End If
            End If
        End If

        ValidateCurrentQuestion(BottomSashLiftHandles)

    End Sub

    ''' <summary>
    ''' Shows the handle color for any of the three styles or a plain "Yes", then hides colors not
    ''' offered with the chosen style.
    ''' </summary>
    Private Sub Filter_SashLiftHandleColorQuestion(ByVal SourceWindow As AWindow, ByRef SashLiftHandleColor As Question)

        If SashLiftHandleColor Is Nothing Then Exit Sub

        Dim strLHStyle As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Bottom Sash Lift Handle(s)")
        Dim strModel As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model")

        If strLHStyle = "Square Style" Or strLHStyle = "Traditional Style" Or strLHStyle = "Curved Style" Or strLHStyle = "Yes" Then
            SashLiftHandleColor.Visible = True
        End If

        ' Only these styles remove colors; a plain "Yes" on a non-Majesta unit keeps every color
        ' answer.
        If strLHStyle = "Square Style" Then
            SashLiftHandleColor.Answers.SetVisible(False, "Chrome")
            SashLiftHandleColor.Answers.SetVisible(False, "Dull (Brushed) Chrome")
        ElseIf strLHStyle = "Traditional Style" Then
            SashLiftHandleColor.Answers.SetVisible(False, "Antique Nickel")
            SashLiftHandleColor.Answers.SetVisible(False, "Chrome")
            SashLiftHandleColor.Answers.SetVisible(False, "Dull (Brushed) Chrome")
        ElseIf strLHStyle = "Curved Style" Then
            SashLiftHandleColor.Answers.SetVisible(False, "Oil Rubbed")
        End If
        ' For a Majesta "Yes" the list is rebuilt from scratch, so exactly these three colors
        ' remain visible no matter what was hidden before.
        If strLHStyle = "Yes" And strModel = "Majesta" Then
            SashLiftHandleColor.HideAllAnswers()
            SashLiftHandleColor.Answers.SetVisible(True, "Bright Brass")
            SashLiftHandleColor.Answers.SetVisible(True, "Satin Nickel")
            SashLiftHandleColor.Answers.SetVisible(True, "Rustic Umber")
        End If

        ValidateCurrentQuestion(SashLiftHandleColor, SourceWindow)
    End Sub

    Private Sub Filter_SashLiftHandleQuantity(ByVal SourceWindow As AWindow, ByRef SashLiftHandleQuantity As Question)
        If SashLiftHandleQuantity Is Nothing Then Exit Sub

        Dim strLHStyle As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Bottom Sash Lift Handle(s)")

        ' Unlike the color filter, a plain "Yes" does not show the quantity, so only named handle
        ' styles ask how many.
        If strLHStyle = "Square Style" Or strLHStyle = "Traditional Style" Or strLHStyle = "Curved Style" Then
            SashLiftHandleQuantity.Visible = True
        End If

        ValidateCurrentQuestion(SashLiftHandleQuantity, SourceWindow)
    End Sub
#End Region

#Region "Custom Lift Handle"
    ''' <summary>
    ''' Drives a group of ten questions for a custom handle color, showing the approval trail to
    ''' internal users and a read-only record of an approval to everyone else.
    ''' </summary>
    Private Sub Filter_CustomSashLiftHandleColorQuestion(ByVal SourceWindow As AWindow, ByRef CustomSashLiftHandleColor As Question, ByRef CustomSashLiftHandleColorApproval As Question, _
                                            ByRef CustomSashLiftHandleColorApprovedBy As Question, ByRef CustomSashLiftHandleColorApprovedByNotes As Question, ByRef CustomSashLiftHandleColorVendor As Question, _
                                            ByRef CustomSashLiftHandleColorVendorPartNumber As Question, ByRef CustomSashLiftHandleColorVendorQuote As Question, ByRef CustomSashLiftHandleColorListAddon As Question, _
                                            ByRef CustomSashLiftHandleColorShipListAddon As Question, ByRef CustomSashLiftHandleColorLeadTime As Question)
        ' If any one of the ten questions is missing the method exits before validating any of
        ' them.
        If CustomSashLiftHandleColor Is Nothing Then Exit Sub
        If CustomSashLiftHandleColorApproval Is Nothing Then Exit Sub
        If CustomSashLiftHandleColorApprovedBy Is Nothing Then Exit Sub
        If CustomSashLiftHandleColorApprovedByNotes Is Nothing Then Exit Sub
        If CustomSashLiftHandleColorVendor Is Nothing Then Exit Sub
        If CustomSashLiftHandleColorVendorPartNumber Is Nothing Then Exit Sub
        If CustomSashLiftHandleColorVendorQuote Is Nothing Then Exit Sub
        If CustomSashLiftHandleColorListAddon Is Nothing Then Exit Sub
        If CustomSashLiftHandleColorShipListAddon Is Nothing Then Exit Sub
        If CustomSashLiftHandleColorLeadTime Is Nothing Then Exit Sub

        Dim strSashLiftHandleColor As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Sash Lift Handle Color")

        If strSashLiftHandleColor = "Custom Hardware Color" Then
            CustomSashLiftHandleColor.Visible = True
            If CC_IsInternal(SourceWindow) Then
                CustomSashLiftHandleColorApproval.Visible = True

                ' The approval answer is read only for internal users; external users take the
                ' separate branch below.
                Dim strCustomSashLiftHandleColorApproval As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Custom Sash Lift Handle Color Approval")
                If CustomSashLiftHandleColorApprovedBy IsNot Nothing Then
                    Dim strApprovedBy As String = CustomSashLiftHandleColorApprovedBy.CurrentStringValue
                    If strCustomSashLiftHandleColorApproval = "Yes" Then
                        CustomSashLiftHandleColorApprovedBy.Visible = True
                        CustomSashLiftHandleColorApprovedBy.Locked = True
                        CustomSashLiftHandleColorApprovedBy.CommonLocked = CommonLock.OmniLocked
                        ' The stamp from CustomString is written only when the field is empty, so
                        ' re-running the filter keeps the first approver's stamp instead of
                        ' overwriting it.
                        If strApprovedBy = "" Then
                            CustomSashLiftHandleColorApprovedBy.CurrentStringValue = CustomString("ReturnUserTimeStamp", SourceWindow.ParentCommon, SourceWindow)
                        End If

                        CustomSashLiftHandleColorApprovedByNotes.Visible = True
                        ' Notes stay editable for internal users with a local lock, while the
                        ' approved-by stamp is omni-locked and cannot be edited.
                        CustomSashLiftHandleColorApprovedByNotes.Locked = False
                        CustomSashLiftHandleColorApprovedByNotes.CommonLocked = CommonLock.LocalLocked

                        CustomSashLiftHandleColorVendor.Visible = True
                        CustomSashLiftHandleColorVendorPartNumber.Visible = True
                        CustomSashLiftHandleColorVendorQuote.Visible = True
                        CustomSashLiftHandleColorListAddon.Visible = True
                        CustomSashLiftHandleColorShipListAddon.Visible = True
                        CustomSashLiftHandleColorLeadTime.Visible = True
                    ElseIf strCustomSashLiftHandleColorApproval = "No" Then
                        ' Answering "No" clears the approver stamp, so switching back to "Yes"
                        ' later writes a fresh one.
                        CustomSashLiftHandleColorApprovedBy.CurrentStringValue = ""
                    End If
                End If
            Else
                ' External users never see the approval question or the vendor fields; on an
                ' approved order they see the approver and notes, both locked.
                If GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Custom Sash Lift Handle Color Approval", False) = "Yes" Then
                    CustomSashLiftHandleColorApprovedBy.Visible = True
                    CustomSashLiftHandleColorApprovedBy.Locked = True
                    CustomSashLiftHandleColorApprovedBy.CommonLocked = CommonLock.OmniLocked

                    CustomSashLiftHandleColorApprovedByNotes.Visible = True
                    CustomSashLiftHandleColorApprovedByNotes.Locked = True
                    CustomSashLiftHandleColorApprovedByNotes.CommonLocked = CommonLock.OmniLocked
                End If
            End If
        End If

        ' All ten questions are validated on every pass, whether or not the custom color was
        ' chosen, so hidden members of the group are validated in their hidden state.
        ValidateCurrentQuestion(CustomSashLiftHandleColor)
        ValidateCurrentQuestion(CustomSashLiftHandleColorApproval)
        ValidateCurrentQuestion(CustomSashLiftHandleColorApprovedBy)
        ValidateCurrentQuestion(CustomSashLiftHandleColorApprovedByNotes)
        ValidateCurrentQuestion(CustomSashLiftHandleColorVendor)
        ValidateCurrentQuestion(CustomSashLiftHandleColorVendorPartNumber)
        ValidateCurrentQuestion(CustomSashLiftHandleColorVendorQuote)
        ValidateCurrentQuestion(CustomSashLiftHandleColorListAddon)
        ValidateCurrentQuestion(CustomSashLiftHandleColorShipListAddon)
        ValidateCurrentQuestion(CustomSashLiftHandleColorLeadTime)

    End Sub
#End Region
End Class
