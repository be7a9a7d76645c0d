' Decides which display-related questions in a window configuration are visible, locked or
' pre-filled, and for one question which of its answers can be chosen. Each private routine takes
' the source window and the question objects it controls. It returns early if a required question
' is missing, reads product and user flags and current answers from shared helper functions, and
' then changes Visible, Locked and lock level on those questions. Most routines end by passing
' each question to ValidateCurrentQuestion so its state is checked after filtering. The routines
' keep no shared fields and do not call one another.
Imports ZALDETIA.Services.Data
Imports TormeVex
Imports WeltaRia

Partial Public Class WindowQuestionFiltering_Unit
    Inherits VSAPKLibrary

#Region "FilterGenerationDisplay"
    ''' <summary>
    ''' Only ever hides questions. When the window is not a generation display, the series and type
    ''' questions are both turned off; otherwise their visibility is left as it was. Both questions
    ''' must be present or nothing changes, and unlike the other routines no validation follows.
    ''' </summary>
    Private Sub FilterGenerationDisplay(ByVal SourceWindow As WeltaRia.Window _
                             , ByRef SeriesOfUnit As WeltaRia.Question _
                             , ByRef TypeOfUnit As WeltaRia.Question)

        If SeriesOfUnit Is Nothing Then Exit Sub
        If TypeOfUnit Is Nothing Then Exit Sub

        Dim booGDInternal As Boolean

        booGDInternal = CSSharedFunctions.CC_IsGenerationDisplay(SourceWindow)

        If booGDInternal = False Then
            SeriesOfUnit.Visible = False
            TypeOfUnit.Visible = False
        End If
    End Sub
#End Region
#Region " FilterDisplayUnit "
    ''' <summary>
    ''' Hides the display-unit question outright for certain unit types and products. Otherwise it
    ''' narrows the question's answers to those a lookup table enables for one of four group codes,
    ''' then validates the question.
    ''' </summary>
    Private Sub FilterDisplayUnit(ByVal SourceWindow As WeltaRia.Window, ByRef DisplayUnit As WeltaRia.Question)

        If DisplayUnit Is Nothing Then Exit Sub

        Dim strDisplayUnit As String = ""
        Dim strDisplayUnitToShow As String = ""
        Dim booExtDoor As Boolean
        Dim booFoldingDoorOrWindow As Boolean
        Dim booSlidingDoor As Boolean
        Dim booLiftAndSlide As Boolean
        Dim booMultiSlide As Boolean
        Dim booSashKit As Boolean
        Dim booInteriorDoor As Boolean
        Dim booVinyl As Boolean
        Dim booGDInternal As Boolean
        Dim booIsUserOnDevServer As Boolean

        booIsUserOnDevServer = CSSharedFunctions.CC_IsUserOnDevServer(SourceWindow)

        ' The unit type comes from the Unit section of the window and drives the first hiding rule
        ' below.
        strDisplayUnit = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")

        booExtDoor = CSSharedFunctions.CC_IsExteriorDoor(SourceWindow)
        booFoldingDoorOrWindow = CSSharedFunctions.CC_IsFoldingDoorOrWindow(SourceWindow)
        booSlidingDoor = CSSharedFunctions.CC_IsSlidingDoor(SourceWindow)
        booLiftAndSlide = CSSharedFunctions.CC_IsLiftandSlide(SourceWindow)
        booMultiSlide = CSSharedFunctions.CC_IsMultiSlide(SourceWindow)
        booSashKit = CSSharedFunctions.CC_IsSashKit(SourceWindow)
        booInteriorDoor = CSSharedFunctions.CC_IsInteriorDoor(SourceWindow)
        booVinyl = CSSharedFunctions.CC_IsVinyl(SourceWindow)
        booGDInternal = CSSharedFunctions.CC_IsGenerationDisplay(SourceWindow)

        ' And binds tighter than Or, so this reads: (unit type is one of the three listed and the
        ' user is not on the dev server) or sash kit or interior door or generation display. For
        ' example, a Mull Kit on the dev server that is none of the other three stays visible and
        ' goes on to the filtering below.
        If ((strDisplayUnit = "Complete Unit" Or strDisplayUnit = "Mull Kit" Or strDisplayUnit = "Frame Only") _
            And booIsUserOnDevServer = False) _
            Or booSashKit = True Or booInteriorDoor = True Or booGDInternal = True Then
            DisplayUnit.Visible = False
            ' Leaving here skips ValidateCurrentQuestion, so a question hidden by this rule is not
            ' validated by this routine.
            Exit Sub
        End If

        ' Order matters. A vinyl sliding door must be caught before the broader vinyl test, and
        ' the non-vinyl door group before the catch-all, so exactly one code is picked. For
        ' instance, vinyl without the sliding flag yields DSP2, while a non-vinyl unit with none
        ' of the five door flags yields DSP4.
        If booVinyl = True And booSlidingDoor = True Then
            strDisplayUnitToShow = "DSP1"
        ElseIf booVinyl = True Then
            strDisplayUnitToShow = "DSP2"
        ElseIf booVinyl = False And (booExtDoor = True Or booFoldingDoorOrWindow = True Or _
                                booSlidingDoor = True Or booLiftAndSlide = True Or booMultiSlide = True) Then
            strDisplayUnitToShow = "DSP3"
        Else
            strDisplayUnitToShow = "DSP4"
        End If

        ' Holds the lookup result as text, despite the prefix; only the exact string True
        ' re-enables an answer.
        Dim booAnswerIsVisibleorNot As String = ""

        If strDisplayUnitToShow <> "" Then
            ' All answers start hidden, and each is shown again only if the lookup for its backend
            ' name under the chosen code returns True. Any other result, including the dash passed
            ' as the last argument, leaves the answer hidden.
            DisplayUnit.HideAllAnswers()
            For Each currAnswer As Answer In DisplayUnit.Answers
                booAnswerIsVisibleorNot = CommonConstants.PK_LookupAttribute(SourceWindow, "257", strDisplayUnitToShow, currAnswer.BackendName(), "-")
                If booAnswerIsVisibleorNot = "True" Then
                    currAnswer.Visible = True
                End If
            Next
        End If
        ValidateCurrentQuestion(DisplayUnit, Nothing)
    End Sub
#End Region

#Region "FilterColorScheme"
    ''' <summary>
    ''' Shows the color-scheme question when the chosen display unit mentions Wall or the window is
    ''' a generation display, as long as the unit is not a sash kit and the user is on the dev
    ''' server. It only ever turns the question on, never off.
    ''' </summary>
    Private Sub FilterColorScheme(ByVal SourceWindow As WeltaRia.Window, ByRef ColorScheme As WeltaRia.Question)

        If ColorScheme Is Nothing Then Exit Sub

        Dim strDisplayUnit As String
        Dim booIsUserOnDevServer As Boolean
        Dim booSashKit As Boolean
        Dim booGDInternal As Boolean

        strDisplayUnit = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Display", "Display Unit", True, "")
        booIsUserOnDevServer = CSSharedFunctions.CC_IsUserOnDevServer(SourceWindow)
        booSashKit = CSSharedFunctions.CC_IsSashKit(SourceWindow)
        booGDInternal = CSSharedFunctions.CC_IsGenerationDisplay(SourceWindow)

        ' Contains compares case-sensitively, so a display-unit value spelling wall in lower case
        ' would not match here.
        If strDisplayUnit.Contains("Wall") Or booGDInternal = True Then
            If booSashKit = False And booIsUserOnDevServer = True Then ColorScheme.Visible = True
        End If

        ValidateCurrentQuestion(ColorScheme, Nothing)
    End Sub
#End Region

#Region " FilterCustomColorScheme "
    ''' <summary>
    ''' Drives the custom color scheme follow-up questions. The main question appears only for a
    ''' Custom color scheme on the dev server, and the approval chain beneath it differs for
    ''' internal and other users. All ten questions must be supplied; if any one is missing, the
    ''' routine returns before changing or validating anything.
    ''' </summary>
    Private Sub FilterCustomColorScheme(ByVal SourceWindow As WeltaRia.Window, ByRef CustomColorScheme As WeltaRia.Question, _
                                        ByRef CustomColorSchemeApproval As WeltaRia.Question, _
                                        ByRef CustomColorSchemeApprovedBy As WeltaRia.Question, _
                                        ByRef CustomColorSchemeApprovedByNotes As WeltaRia.Question, _
                                        ByRef CustomColorSchemeVendor As WeltaRia.Question, _
                                        ByRef CustomColorSchemeVendorQuote As WeltaRia.Question, _
                                        ByRef CustomColorSchemeUnit1 As WeltaRia.Question, _
                                        ByRef CustomColorSchemeUnit2 As WeltaRia.Question, _
                                        ByRef CustomColorSchemeUnit3 As WeltaRia.Question, _
                                        ByRef CustomColorSchemeLeadTime As WeltaRia.Question)

        If CustomColorScheme Is Nothing Then Exit Sub
        If CustomColorSchemeApproval Is Nothing Then Exit Sub
        If CustomColorSchemeApprovedBy Is Nothing Then Exit Sub
        If CustomColorSchemeApprovedByNotes Is Nothing Then Exit Sub
        If CustomColorSchemeVendor Is Nothing Then Exit Sub
        If CustomColorSchemeVendorQuote Is Nothing Then Exit Sub
        If CustomColorSchemeUnit1 Is Nothing Then Exit Sub
        If CustomColorSchemeUnit2 Is Nothing Then Exit Sub
        If CustomColorSchemeUnit3 Is Nothing Then Exit Sub
        If CustomColorSchemeLeadTime Is Nothing Then Exit Sub

        Dim strDisplayColorScheme As String
        Dim booIsUserOnDevServer As Boolean
        Dim booGDInternal As Boolean

        strDisplayColorScheme = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Display", "Color Scheme", True, "")
        booIsUserOnDevServer = CSSharedFunctions.CC_IsUserOnDevServer(SourceWindow)
        booGDInternal = CSSharedFunctions.CC_IsGenerationDisplay(SourceWindow)

        If strDisplayColorScheme.Contains("Custom") And booIsUserOnDevServer = True Then
            CustomColorScheme.Visible = True
            ' Internal users get the approval question itself, and a Yes answer reveals the
            ' approver, notes, vendor, quote, unit and lead-time questions. The approver field is
            ' locked at the recommended level while the notes stay editable.
            If CSSharedFunctions.CC_IsInternal(SourceWindow) = True Then
                CustomColorSchemeApproval.Visible = True
                Dim strCustColorSchemeApproved As String
                strCustColorSchemeApproved = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Display", "Color Scheme Approval", True, "")
                If CustomColorSchemeApprovedBy Is Nothing = False Then
                    Dim strCCSApprovedByValue As String = CustomColorSchemeApprovedBy.CurrentStringValue
                    If strCustColorSchemeApproved = "Yes" Then
                        CustomColorSchemeApprovedBy.Visible = True
                        CustomColorSchemeApprovedBy.Locked = True
                        CustomColorSchemeApprovedBy.CommonLocked = CommonLock.Recommended
                        ' The approver field is stamped only when it is empty, so running the
                        ' filter again keeps the first approval stamp instead of refreshing it.
                        ' Answering No clears the field, so a later Yes produces a new stamp.
                        If strCCSApprovedByValue = "" Then
                            CustomColorSchemeApprovedBy.CurrentStringValue = CSSharedFunctions.CustomString _
                                ("ReturnUserTimeStamp", SourceWindow.ParentCommon, SourceWindow)
                        End If
                        CustomColorSchemeApprovedByNotes.Visible = True
                        CustomColorSchemeApprovedByNotes.Locked = False
                        CustomColorSchemeApprovedByNotes.CommonLocked = CommonLock.Modifiable
                        CustomColorSchemeVendor.Visible = True
                        CustomColorSchemeVendorQuote.Visible = True
                        CustomColorSchemeUnit1.Visible = True
                        ' The second and third unit questions are limited to generation display
                        ' windows; the first appears whenever approval is Yes in this branch.
                        If booGDInternal = True Then
                            CustomColorSchemeUnit2.Visible = True
                            CustomColorSchemeUnit3.Visible = True
                        End If
                        CustomColorSchemeLeadTime.Visible = True
                    ElseIf strCustColorSchemeApproved = "No" Then
                        CustomColorSchemeApprovedBy.CurrentStringValue = ""
                    End If
                End If
            Else
                ' Other users read a differently named approval question, with the third argument
                ' False. On Yes they only see the approver and notes, both locked; the vendor,
                ' quote, unit and lead-time questions keep whatever visibility they already had.
                Dim strCustColorSchemeApproved As String
                strCustColorSchemeApproved = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Display", "Custom Color Scheme Approval", False, "")
                If strCustColorSchemeApproved = "Yes" Then
                    CustomColorSchemeApprovedBy.Visible = True
                    CustomColorSchemeApprovedBy.Locked = True
                    CustomColorSchemeApprovedBy.CommonLocked = CommonLock.Recommended
                    CustomColorSchemeApprovedByNotes.Visible = True
                    CustomColorSchemeApprovedByNotes.Locked = True
                    CustomColorSchemeApprovedByNotes.CommonLocked = CommonLock.Recommended
                End If
            End If
        End If

        ' Validation runs for all ten questions on every path past the null checks, whether or not
        ' any of them was made visible.
        ValidateCurrentQuestion(CustomColorScheme, Nothing)
        ValidateCurrentQuestion(CustomColorSchemeApproval, Nothing)
        ValidateCurrentQuestion(CustomColorSchemeApprovedBy, Nothing)
        ValidateCurrentQuestion(CustomColorSchemeApprovedByNotes, Nothing)
        ValidateCurrentQuestion(CustomColorSchemeVendor, Nothing)
        ValidateCurrentQuestion(CustomColorSchemeVendorQuote, Nothing)
        ValidateCurrentQuestion(CustomColorSchemeUnit1, Nothing)
        ValidateCurrentQuestion(CustomColorSchemeUnit2, Nothing)
        ValidateCurrentQuestion(CustomColorSchemeUnit3, Nothing)
        ValidateCurrentQuestion(CustomColorSchemeLeadTime, Nothing)
    End Sub
#End Region
#Region "FilterShowRoomDisplay"
    ''' <summary>
    ''' Shows the showroom question when a display unit other than No is chosen and the user is on
    ''' the dev server; it never hides the question.
    ''' </summary>
    Private Sub FilterShowRoomDisplay(ByVal SourceWindow As WeltaRia.Window, ByRef ShowRoomDisplay As WeltaRia.Question)

        If ShowRoomDisplay Is Nothing Then Exit Sub

        Dim strDisplayUnit As String
        Dim booIsUserOnDevServer As Boolean


        strDisplayUnit = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Display", "Display Unit", True, "")
        booIsUserOnDevServer = CSSharedFunctions.CC_IsUserOnDevServer(SourceWindow)

        ' Comparison operators evaluate left to right, so the middle term is (value <> No) = True,
        ' which is the same as value <> No. An empty value or No leaves the question untouched.
        If strDisplayUnit <> "" And strDisplayUnit <> "No" = True And booIsUserOnDevServer = True Then
            ShowRoomDisplay.Visible = True
        End If

        ValidateCurrentQuestion(ShowRoomDisplay, Nothing)
    End Sub
#End Region
#Region "FilterDisplayUnitAddon"
    ''' <summary>
    ''' Shows the display-unit add-on question under the same display-unit rule as the showroom
    ''' question, with generation display windows as an extra way in.
    ''' </summary>
    Private Sub FilterDisplayUnitAddon(ByVal SourceWindow As WeltaRia.Window, ByRef DisplayUnitAddon As WeltaRia.Question)

        If DisplayUnitAddon Is Nothing Then Exit Sub

        Dim strDisplayUnit As String
        Dim booIsUserOnDevServer As Boolean
        Dim booGDInternal As Boolean

        strDisplayUnit = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Display", "Display Unit", True, "")
        booIsUserOnDevServer = CSSharedFunctions.CC_IsUserOnDevServer(SourceWindow)
        booGDInternal = CSSharedFunctions.CC_IsGenerationDisplay(SourceWindow)

        ' Inside the parentheses And binds tighter than Or: (chosen and not No) or generation
        ' display, and the whole result is gated by the dev-server flag. So a generation display
        ' window with an empty display unit still shows the add-on on the dev server.
        If (strDisplayUnit <> "" And strDisplayUnit <> "No" = True Or booGDInternal = True) And booIsUserOnDevServer = True Then
            DisplayUnitAddon.Visible = True
        End If

        ValidateCurrentQuestion(DisplayUnitAddon, Nothing)
    End Sub
#End Region

#Region "FilterRadiusBlindStopCasing"
    ''' <summary>
    ''' Takes the AWindow type rather than Window. Shows the radius blindstop and casing question
    ''' only for radius-in, square-out units that are double or single hung. In the same step it
    ''' attaches an info link to a PDF, with a tooltip and icon, so the link is set here only when
    ''' the question is shown.
    ''' </summary>
    Private Sub FilterRadiusBlindStopCasing(ByVal SourceWindow As WeltaRia.AWindow, ByRef RadiusBlindStopCasing As WeltaRia.Question)
        If RadiusBlindStopCasing Is Nothing Then Exit Sub

        Dim booDoubleHung As Boolean
        Dim booSingleHung As Boolean
        Dim booRadiusInOut As Boolean

        booDoubleHung = CSSharedFunctions.CC_IsDoubleHung(SourceWindow)
        booSingleHung = CSSharedFunctions.CC_IsSingleHung(SourceWindow)
        booRadiusInOut = CSSharedFunctions.CC_IsRadiusInSquareOut(SourceWindow)

        If booRadiusInOut = True And (booDoubleHung = True Or booSingleHung = True) Then
            RadiusBlindStopCasing.Visible = True
            RadiusBlindStopCasing.InfoLinkURL = CSSharedFunctions.GetInfoLinkURL("RadiusBlindstopCasing.pdf")
            RadiusBlindStopCasing.InfoLinkToolTipMessage = "Radius Blindstop and Casing Photos"
            RadiusBlindStopCasing.InfoLinkIconURL = "QA\Milenix\Images\General\InfoLinkIcon.ico"
        End If

        ' Validation runs whether or not the question was shown.
        ValidateCurrentQuestion(RadiusBlindStopCasing, Nothing)
    End Sub
#End Region

End Class
