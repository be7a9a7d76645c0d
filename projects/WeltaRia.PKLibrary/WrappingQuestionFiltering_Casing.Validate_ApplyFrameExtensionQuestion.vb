' Decides which casing-related questions on a wrap are shown, locked or stamped, based on answers
' already given in the Casing-Jambs-Trim and Unit sections. Each method reads back-end answer
' values through CSSharedFunctions, changes properties on the Question objects passed in, and
' leaves the wrap's own answers untouched apart from the approved-by text. The three custom-part
' filters share one pattern. Approval questions appear only when the custom option is chosen, and
' an internal user gets editable approval fields while other users see a locked summary. Each of
' those three methods ends by passing every dependent question to ValidateCurrentQuestion after
' all visibility and lock changes are made.
Partial Public Class WrappingQuestionFiltering_Casing
    Inherits VSAPKLibrary

    ''' <summary>will validate the available/visibile answer(s) to Series based on the Unit</summary>
    ''' <param name="SourceWrap">The wrap to be filtered.  Question value changes are made to this object.</param>
    Private Sub Validate_ApplyFrameExtensionQuestion(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup, ByVal strSeries As String, ByRef ApplyFrameExtension As Question)
        ' Without the question there is nothing to reveal, so the method returns before reading
        ' any answers.
        If ApplyFrameExtension Is Nothing Then Exit Sub

        ' If the group has no WIDs the loop body never runs and the question keeps whatever
        ' visibility it already had. One matching WID is enough to show it, and nothing here ever
        ' sets it back to hidden.
        For j As Integer = 0 To oSMG.WIDs.Count - 1
            ' Reads the Unit section's Model answer for this particular WID, so each member of the
            ' group is tested on its own.
            Dim strCasingJambsTrimAccessoriesDoorSill As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSMG.WIDs(j), "Unit", "Model", True, "")
            ' All three tests must hold: the series passed in, the tilt-slide check and a model
            ' value containing the text tested. Because VB's And is not short-circuiting, both
            ' shared-function calls run for every WID even when the series string does not match.
            If strSeries = "Teutonic Series" And CSSharedFunctions.CC_IsTiltSlideDoor(oSMG.WIDs(j)) And strCasingJambsTrimAccessoriesDoorSill.Contains("European") Then
                ' This value comes from SourceWrap rather than from the WID, so it is the same on
                ' every pass through the loop.
                Dim strCasingJambsTrimAccessoriesExtendedJamb As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Frame Extension", True, "")
                ' Any answer other than the exact text "None" reveals the question, including an
                ' empty string returned when nothing is answered.
                If strCasingJambsTrimAccessoriesExtendedJamb <> "None" Then
                    ApplyFrameExtension.Visible = True
                End If
            End If
        Next
    End Sub

    ''' <summary>will validate the available/visibile answer(s) related to Custom Sill</summary>
    ''' <param name="SourceWrap">The wrap to be filtered.  Question value changes are made to this object.</param>
    Private Sub FilterCustomSill(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup, ByRef CustomSill As Question, ByRef CustomSillApproval As Question, ByRef CustomSillApprovedBy As Question, ByRef CustomSillApprovedByNotes As Question, ByRef CustomSillListAddon As Question, ByRef CustomSillLeadTime As Question)
        ' If any one of the six questions is missing the method returns before changing anything,
        ' so ValidateCurrentQuestion is not reached for the others either.
        If CustomSill Is Nothing Then Exit Sub
        If CustomSillApproval Is Nothing Then Exit Sub
        If CustomSillApprovedBy Is Nothing Then Exit Sub
        If CustomSillApprovedByNotes Is Nothing Then Exit Sub
        If CustomSillListAddon Is Nothing Then Exit Sub
        If CustomSillLeadTime Is Nothing Then Exit Sub

        ' The door sill answer is the only switch for everything below; any value other than the
        ' exact custom-sill text skips straight to the validation calls and leaves visibility as
        ' it was.
        Dim strCasingJambsTrimDoorSill As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Door Sill", True, "")
        Dim strCasingJambsTrimCustomSillApproved As String
        Dim strCasingCurrentUserValue As String
        If strCasingJambsTrimDoorSill = "Custom Species Wood Sill" Then
            CustomSill.Visible = True
            ' Internal status is decided from the first WID alone, so the group must hold at least
            ' one WID whenever the custom sill is selected, or indexing fails here.
            If CSSharedFunctions.CC_IsInternal(oSMG.WIDs(0)) Then
                CustomSillApproval.Visible = True
                ' Internal users read the approval answer with the fourth argument True, while the
                ' external branch below passes False.
                strCasingJambsTrimCustomSillApproved = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Custom Species Wood Sill Approval", True, "")
                If CustomSillApprovedBy IsNot Nothing Then
                    ' The existing approver text is captured before any change so the stamp below
                    ' is written only once.
                    strCasingCurrentUserValue = CustomSillApprovedBy.CurrentStringValue
                    ' Exact comparison: only the answer "Yes" opens the approver, notes, list
                    ' add-on and lead time questions.
                    If strCasingJambsTrimCustomSillApproved = "Yes" Then
                        CustomSillApprovedBy.Visible = True
                        CustomSillApprovedBy.Locked = True
                        CustomSillApprovedBy.CommonLocked = CommonLock.Lock_NoEnforce
                        ' The approver field is filled only when empty, so re-running the filter
                        ' keeps the first stamp instead of overwriting it with a new user and
                        ' time.
                        If strCasingCurrentUserValue = "" Then
                            CustomSillApprovedBy.CurrentStringValue = CSSharedFunctions.CustomString("ReturnUserTimeStamp", oSMG.WIDs(0).ParentCommon, oSMG.WIDs(0))
                        End If
                        ' Unlike the approver field, the notes stay editable for internal users so
                        ' the approver can add remarks.
                        CustomSillApprovedByNotes.Visible = True
                        CustomSillApprovedByNotes.Locked = False
                        CustomSillApprovedByNotes.CommonLocked = 1
                        CustomSillListAddon.Visible = True
                        CustomSillLeadTime.Visible = True
                    ElseIf strCasingJambsTrimCustomSillApproved = "No" Then
                        CustomSillApprovedBy.CurrentStringValue = ""
                    End If
                End If
            Else
                ' Non-internal users never see the approval question itself; they only see the
                ' approver and notes, both locked, once approval is already "Yes".
                strCasingJambsTrimCustomSillApproved = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Custom Species Wood Sill Approval", False, "")
                If strCasingJambsTrimCustomSillApproved = "Yes" Then
                    CustomSillApprovedBy.Visible = True
                    CustomSillApprovedBy.Locked = True
                    CustomSillApprovedBy.CommonLocked = CommonLock.Lock_NoEnforce
                    CustomSillApprovedByNotes.Visible = True
                    CustomSillApprovedByNotes.Locked = True
                    CustomSillApprovedByNotes.CommonLocked = CommonLock.Lock_NoEnforce
                End If
            End If
        End If

        ' These calls run on every path, including early branches that changed nothing, so each
        ' question is validated against its final visibility and lock state.
        ValidateCurrentQuestion(CustomSillApproval, Nothing, Nothing)
        ValidateCurrentQuestion(CustomSillApprovedBy, Nothing, Nothing)
        ValidateCurrentQuestion(CustomSillApprovedByNotes, Nothing, Nothing)
        ValidateCurrentQuestion(CustomSillListAddon, Nothing, Nothing)
        ValidateCurrentQuestion(CustomSillLeadTime, Nothing, Nothing)
    End Sub

    ''' <summary>will validate the available/visibile answer(s) related to Custom Exterior Casing</summary>
    ''' <param name="SourceWrap">The wrap to be filtered.  Question value changes are made to this object.</param>
    Private Sub FilterCustomExteriorCasing(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup, ByRef CustomExteriorCasingApproval As Question, ByRef CustomExteriorCasingApprovedBy As Question, ByRef CustomExteriorCasingApprovedByNotes As Question, ByRef CustomExteriorCasingVendor As Question, ByRef CustomExteriorCasingVendorQuote As Question, ByRef CustomExteriorCasingListAddon As Question, ByRef CustomExteriorCasingShipListAddon As Question, _
                           ByRef CustomExteriorCasingLeadTime As Question, ByRef CustomExteriorCasingProfile As Question, ByRef CustomExteriorCasingProfileProjection As Question, ByRef CustomExteriorCasingProfileThickness As Question, ByRef CustomExteriorCasingProfileWidth As Question, ByRef CustomExteriorCasingProfileUDOffset As Question, ByRef CustomExteriorCasingProfileJoinery As Question, ByRef CustomExteriorCasingProfileEndCapThickness As Question)
        ' All fifteen questions must exist; a single missing one ends the method before any
        ' question is shown or validated.
        If CustomExteriorCasingApproval Is Nothing Then Exit Sub
        If CustomExteriorCasingApprovedBy Is Nothing Then Exit Sub
        If CustomExteriorCasingApprovedByNotes Is Nothing Then Exit Sub
        If CustomExteriorCasingVendor Is Nothing Then Exit Sub
        If CustomExteriorCasingVendorQuote Is Nothing Then Exit Sub
        If CustomExteriorCasingListAddon Is Nothing Then Exit Sub
        If CustomExteriorCasingShipListAddon Is Nothing Then Exit Sub
        If CustomExteriorCasingLeadTime Is Nothing Then Exit Sub
        If CustomExteriorCasingProfile Is Nothing Then Exit Sub
        If CustomExteriorCasingProfileProjection Is Nothing Then Exit Sub
        If CustomExteriorCasingProfileThickness Is Nothing Then Exit Sub
        If CustomExteriorCasingProfileWidth Is Nothing Then Exit Sub
        If CustomExteriorCasingProfileUDOffset Is Nothing Then Exit Sub
        If CustomExteriorCasingProfileJoinery Is Nothing Then Exit Sub
        If CustomExteriorCasingProfileEndCapThickness Is Nothing Then Exit Sub

        ' Only the exact custom-casing answer to Exterior Casing/Accessories enables the approval
        ' workflow below.
        Dim strCasingJambsTrimExteriorCasingAccessories As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True, "")
        Dim strCasingJambsTrimCustomExteriorCasingApproved As String
        Dim strCasingCurrentUserValue As String
        If strCasingJambsTrimExteriorCasingAccessories = "Custom Casing" Then
            ' Internal status comes from the first WID, so WIDs must be non-empty when custom
            ' casing is selected.
            If CSSharedFunctions.CC_IsInternal(oSMG.WIDs(0)) Then
                CustomExteriorCasingApproval.Visible = True
                strCasingJambsTrimCustomExteriorCasingApproved = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Custom Exterior Casing Approval", True, "")
                If CustomExteriorCasingApprovedBy IsNot Nothing Then
                    strCasingCurrentUserValue = CustomExteriorCasingApprovedBy.CurrentStringValue
                    ' This test uses Contains while the profile test further down uses an exact
                    ' match. For example, an answer of "Yes, with changes" would show the
                    ' approver, notes, vendor, list add-on and lead time questions, but none of
                    ' the profile questions.
                    If strCasingJambsTrimCustomExteriorCasingApproved.Contains("Yes") Then
                        CustomExteriorCasingApprovedBy.Visible = True
                        CustomExteriorCasingApprovedBy.Locked = True
                        CustomExteriorCasingApprovedBy.CommonLocked = CommonLock.Lock_NoEnforce
                        ' Stamps the approver only if no earlier value exists, preserving the
                        ' first approval record across repeated runs.
                        If strCasingCurrentUserValue = "" Then
                            CustomExteriorCasingApprovedBy.CurrentStringValue = CSSharedFunctions.CustomString("ReturnUserTimeStamp", oSMG.WIDs(0).ParentCommon, oSMG.WIDs(0))
                        End If
                        CustomExteriorCasingApprovedByNotes.Visible = True
                        CustomExteriorCasingApprovedByNotes.Locked = False
                        CustomExteriorCasingApprovedByNotes.CommonLocked = 1
                        CustomExteriorCasingVendor.Visible = True
                        CustomExteriorCasingVendorQuote.Visible = True
                        ' Vendor and quote are first made visible and then hidden again for this
                        ' one series, so for it the net result is that both stay hidden.
                        If SourceWrap.Windows(0).SeriesName = "Heritage Series" Then
                            CustomExteriorCasingVendor.Visible = False
                            CustomExteriorCasingVendorQuote.Visible = False
                        End If
                        CustomExteriorCasingListAddon.Visible = True
                        CustomExteriorCasingLeadTime.Visible = True
                        ' The info link is attached whenever approval contains "Yes", even when
                        ' the profile question itself stays hidden by the series test below.
                        CustomExteriorCasingProfile.InfoLinkURL = CSSharedFunctions.GetInfoLinkURL("CustomWoodpartsProfileProcedure.pdf")
                        CustomExteriorCasingProfile.InfoLinkToolTipMessage = "Custom Woodparts Profile Procedure"
                        CustomExteriorCasingProfile.InfoLinkIconURL = "QA\Milenix\Images\General\InfoLinkIcon.ico"
                        ' The first series gets the profile questions everywhere, while the second
                        ' series gets them only when the user is on a dev or test server; all
                        ' other series never see them here.
                        If SourceWrap.Windows(0).SeriesName = "Heritage Series" Or (SourceWrap.Windows(0).SeriesName = "Ultra Series" And (CSSharedFunctions.CC_IsUserOnDevServer(oSMG.WIDs(0)) Or CSSharedFunctions.CC_IsUserOnTestServer(oSMG.WIDs(0)))) Then
                            ' Profile detail questions need the exact answer "Yes", which is
                            ' stricter than the Contains test that opened this branch.
                            If strCasingJambsTrimCustomExteriorCasingApproved = "Yes" Then
                                CustomExteriorCasingProfile.Visible = True
                                CustomExteriorCasingProfileProjection.Visible = True
                                CustomExteriorCasingProfileThickness.Visible = True
                                CustomExteriorCasingProfileWidth.Visible = True
                                CustomExteriorCasingProfileJoinery.Visible = True
                                ' The up/down offset question is limited to the second series in
                                ' the condition above; the first series sees the other profile
                                ' questions without it.
                                If SourceWrap.Windows(0).SeriesName = "Ultra Series" Then
                                    CustomExteriorCasingProfileUDOffset.Visible = True
                                    ' The end-cap thickness question appears only when the joinery
                                    ' answer is exactly this text, so it depends on the joinery
                                    ' question answered just above it.
                                    If CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Custom Exterior Casing Profile Joinery", True, "") = "Run Horizontal through when available" Then
                                        CustomExteriorCasingProfileEndCapThickness.Visible = True
                                    End If
                                End If
                            End If
                        End If
                    ElseIf strCasingJambsTrimCustomExteriorCasingApproved = "No" Then
                        ' Clearing on "No" means a later approval stamps a new user and time.
                        CustomExteriorCasingApprovedBy.CurrentStringValue = ""
                    End If
                End If
            Else
                ' External users read the approval answer with False as the fourth argument and
                ' only ever get locked, read-only views.
                strCasingJambsTrimCustomExteriorCasingApproved = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Custom Exterior Casing Approval", False, "")
                If strCasingJambsTrimCustomExteriorCasingApproved = "Yes" Then
                    CustomExteriorCasingApprovedBy.Visible = True
                    CustomExteriorCasingApprovedBy.Locked = True
                    CustomExteriorCasingApprovedBy.CommonLocked = CommonLock.Lock_NoEnforce
                    CustomExteriorCasingApprovedByNotes.Visible = True
                    CustomExteriorCasingApprovedByNotes.Locked = True
                    CustomExteriorCasingApprovedByNotes.CommonLocked = CommonLock.Lock_NoEnforce
                    ' For external users the same series and server rule shows the profile
                    ' question, but it is locked and the other profile detail questions stay
                    ' hidden.
                    If SourceWrap.Windows(0).SeriesName = "Heritage Series" Or (SourceWrap.Windows(0).SeriesName = "Ultra Series" And (CSSharedFunctions.CC_IsUserOnDevServer(oSMG.WIDs(0)) Or CSSharedFunctions.CC_IsUserOnTestServer(oSMG.WIDs(0)))) Then
                        CustomExteriorCasingProfile.Visible = True
                        CustomExteriorCasingProfile.Locked = True
                        CustomExteriorCasingProfile.CommonLocked = CommonLock.Lock_NoEnforce
                    End If
                End If
            End If
        End If

        ' Every question goes through ValidateCurrentQuestion whichever branch ran, including the
        ' shipping list add-on, which nothing above ever shows.
        ValidateCurrentQuestion(CustomExteriorCasingApproval, Nothing, Nothing)
        ValidateCurrentQuestion(CustomExteriorCasingApprovedBy, Nothing, Nothing)
        ValidateCurrentQuestion(CustomExteriorCasingApprovedByNotes, Nothing, Nothing)
        ValidateCurrentQuestion(CustomExteriorCasingVendor, Nothing, Nothing)
        ValidateCurrentQuestion(CustomExteriorCasingVendorQuote, Nothing, Nothing)
        ValidateCurrentQuestion(CustomExteriorCasingListAddon, Nothing, Nothing)
        ValidateCurrentQuestion(CustomExteriorCasingShipListAddon, Nothing, Nothing)
        ValidateCurrentQuestion(CustomExteriorCasingLeadTime, Nothing, Nothing)
        ValidateCurrentQuestion(CustomExteriorCasingProfile, Nothing, Nothing)
        ValidateCurrentQuestion(CustomExteriorCasingProfileProjection, Nothing, Nothing)
        ValidateCurrentQuestion(CustomExteriorCasingProfileThickness, Nothing, Nothing)
        ValidateCurrentQuestion(CustomExteriorCasingProfileWidth, Nothing, Nothing)
        ValidateCurrentQuestion(CustomExteriorCasingProfileUDOffset, Nothing, Nothing)
        ValidateCurrentQuestion(CustomExteriorCasingProfileJoinery, Nothing, Nothing)
        ValidateCurrentQuestion(CustomExteriorCasingProfileEndCapThickness, Nothing, Nothing)
    End Sub

    ''' <summary>will validate the available/visibile answer(s) related to Custom Back Band</summary>
    ''' <param name="SourceWrap">The wrap to be filtered.  Question value changes are made to this object.</param>
    Private Sub FilterCustomBackBand(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup, ByRef CustomBackBandApproval As Question, ByRef CustomBackBandApprovedBy As Question, ByRef CustomBackBandApprovedByNotes As Question, ByRef CustomBackBandVendor As Question, ByRef CustomBackBandVendorQuote As Question, ByRef CustomBackBandListAddon As Question, ByRef CustomBackBandShipListAddon As Question, _
                           ByRef CustomBackBandLeadTime As Question, ByRef CustomBackBandProfile As Question, ByRef CustomBackBandProfileProjection As Question, ByRef CustomBackBandProfileThickness As Question, ByRef CustomBackBandProfileWidth As Question, ByRef CustomBackBandProfileUDOffset As Question)
        ' All thirteen questions are required; if any is missing, no visibility change or
        ' validation happens.
        If CustomBackBandApproval Is Nothing Then Exit Sub
        If CustomBackBandApprovedBy Is Nothing Then Exit Sub
        If CustomBackBandApprovedByNotes Is Nothing Then Exit Sub
        If CustomBackBandVendor Is Nothing Then Exit Sub
        If CustomBackBandVendorQuote Is Nothing Then Exit Sub
        If CustomBackBandListAddon Is Nothing Then Exit Sub
        If CustomBackBandShipListAddon Is Nothing Then Exit Sub
        If CustomBackBandLeadTime Is Nothing Then Exit Sub
        If CustomBackBandProfile Is Nothing Then Exit Sub
        If CustomBackBandProfileProjection Is Nothing Then Exit Sub
        If CustomBackBandProfileThickness Is Nothing Then Exit Sub
        If CustomBackBandProfileWidth Is Nothing Then Exit Sub
        If CustomBackBandProfileUDOffset Is Nothing Then Exit Sub

        ' The Back Band answer must exactly equal the custom back band text to start the approval
        ' workflow.
        Dim strCasingJambsTrimBackBand As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Back Band", True, "")
        Dim strCasingJambsTrimCustomBackBandApproved As String
        Dim strCasingCurrentUserValue As String
        If strCasingJambsTrimBackBand = "Custom Back Band" Then
            ' The first WID decides internal status, so the group must be non-empty whenever a
            ' custom back band is chosen.
            If CSSharedFunctions.CC_IsInternal(oSMG.WIDs(0)) Then
                CustomBackBandApproval.Visible = True
                strCasingJambsTrimCustomBackBandApproved = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Custom Back Band Approval", True, "")
                If CustomBackBandApprovedBy IsNot Nothing Then
                    strCasingCurrentUserValue = CustomBackBandApprovedBy.CurrentStringValue
                    ' As with the casing filter, Contains opens the approver group while the
                    ' profile questions below need an exact "Yes".
                    If strCasingJambsTrimCustomBackBandApproved.Contains("Yes") Then
                        CustomBackBandApprovedBy.Visible = True
                        CustomBackBandApprovedBy.Locked = True
                        CustomBackBandApprovedBy.CommonLocked = CommonLock.Lock_NoEnforce
                        ' An existing approver value is kept; only an empty field receives the
                        ' current user and time stamp.
                        If strCasingCurrentUserValue = "" Then
                            CustomBackBandApprovedBy.CurrentStringValue = CSSharedFunctions.CustomString("ReturnUserTimeStamp", oSMG.WIDs(0).ParentCommon, oSMG.WIDs(0))
                        End If
                        CustomBackBandApprovedByNotes.Visible = True
                        CustomBackBandApprovedByNotes.Locked = False
                        CustomBackBandApprovedByNotes.CommonLocked = 1
                        CustomBackBandVendor.Visible = True
                        CustomBackBandVendorQuote.Visible = True
                        ' Vendor and quote are shown and then hidden again for this series, so
                        ' they end up hidden for it.
                        If SourceWrap.Windows(0).SeriesName = "Heritage Series" Then
                            CustomBackBandVendor.Visible = False
                            CustomBackBandVendorQuote.Visible = False
                        End If
                        CustomBackBandListAddon.Visible = True
                        CustomBackBandLeadTime.Visible = True
                        CustomBackBandProfile.InfoLinkURL = CSSharedFunctions.GetInfoLinkURL("CustomWoodpartsProfileProcedure.pdf")
                        CustomBackBandProfile.InfoLinkToolTipMessage = "Custom Woodparts Profile Procedure"
                        CustomBackBandProfile.InfoLinkIconURL = "QA\Milenix\Images\General\InfoLinkIcon.ico"
                        ' Same series and server rule as the casing filter: the first series
                        ' always qualifies, the second series only on dev or test servers.
                        If SourceWrap.Windows(0).SeriesName = "Heritage Series" Or (SourceWrap.Windows(0).SeriesName = "Ultra Series" And (CSSharedFunctions.CC_IsUserOnDevServer(oSMG.WIDs(0)) Or CSSharedFunctions.CC_IsUserOnTestServer(oSMG.WIDs(0)))) Then
                            If strCasingJambsTrimCustomBackBandApproved = "Yes" Then
                                CustomBackBandProfile.Visible = True
                                CustomBackBandProfileProjection.Visible = True
                                CustomBackBandProfileThickness.Visible = True
                                CustomBackBandProfileWidth.Visible = True
                                ' Unlike the casing filter, the up/down offset question is shown
                                ' for both qualifying series, and back band has no joinery or
                                ' end-cap questions.
                                CustomBackBandProfileUDOffset.Visible = True
                            End If
                        End If
                    ElseIf strCasingJambsTrimCustomBackBandApproved = "No" Then
                        ' A "No" answer clears the stamp so a later "Yes" records a new approver.
                        CustomBackBandApprovedBy.CurrentStringValue = ""
                    End If
                End If
            Else
                ' Non-internal users read the approval with the fourth argument False and see only
                ' locked fields once it is "Yes".
                strCasingJambsTrimCustomBackBandApproved = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Custom Back Band Approval", False, "")
                If strCasingJambsTrimCustomBackBandApproved = "Yes" Then
                    CustomBackBandApprovedBy.Visible = True
                    CustomBackBandApprovedBy.Locked = True
                    CustomBackBandApprovedBy.CommonLocked = CommonLock.Lock_NoEnforce
                    CustomBackBandApprovedByNotes.Visible = True
                    CustomBackBandApprovedByNotes.Locked = True
                    CustomBackBandApprovedByNotes.CommonLocked = CommonLock.Lock_NoEnforce
                    ' External users see only the profile question, locked, under the same series
                    ' and server rule, while its detail questions remain hidden.
                    If SourceWrap.Windows(0).SeriesName = "Heritage Series" Or (SourceWrap.Windows(0).SeriesName = "Ultra Series" And (CSSharedFunctions.CC_IsUserOnDevServer(oSMG.WIDs(0)) Or CSSharedFunctions.CC_IsUserOnTestServer(oSMG.WIDs(0)))) Then
                        CustomBackBandProfile.Visible = True
                        CustomBackBandProfile.Locked = True
                        CustomBackBandProfile.CommonLocked = CommonLock.Lock_NoEnforce
                    End If
                End If
            End If
        End If

        ' Validation runs for all thirteen questions after the branches above, so each sees its
        ' final visibility and lock state.
        ValidateCurrentQuestion(CustomBackBandApproval, Nothing, Nothing)
        ValidateCurrentQuestion(CustomBackBandApprovedBy, Nothing, Nothing)
        ValidateCurrentQuestion(CustomBackBandApprovedByNotes, Nothing, Nothing)
        ValidateCurrentQuestion(CustomBackBandVendor, Nothing, Nothing)
        ValidateCurrentQuestion(CustomBackBandVendorQuote, Nothing, Nothing)
        ValidateCurrentQuestion(CustomBackBandListAddon, Nothing, Nothing)
        ValidateCurrentQuestion(CustomBackBandShipListAddon, Nothing, Nothing)
        ValidateCurrentQuestion(CustomBackBandLeadTime, Nothing, Nothing)
        ValidateCurrentQuestion(CustomBackBandProfile, Nothing, Nothing)
        ValidateCurrentQuestion(CustomBackBandProfileProjection, Nothing, Nothing)
        ValidateCurrentQuestion(CustomBackBandProfileThickness, Nothing, Nothing)
        ValidateCurrentQuestion(CustomBackBandProfileWidth, Nothing, Nothing)
        ValidateCurrentQuestion(CustomBackBandProfileUDOffset, Nothing, Nothing)
    End Sub

End Class
