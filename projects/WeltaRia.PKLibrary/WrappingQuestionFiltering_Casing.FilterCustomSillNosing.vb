' Sets visibility, locking and info-link properties on the question objects tied to a custom sill
' nosing or custom interior casing choice on the "Casing-Jambs-Trim" page, then validates each of
' those questions. Each method reads the chosen option from the wrapping's back-end values and
' then branches on CC_IsInternal for the group's first window ID. The internal branch shows the
' approval question and, once the approval contains "Yes", stamps the approver and shows the
' follow-up questions. The other branch shows a read-only subset when the stored approval is
' exactly "Yes". Apart from the Heritage vendor questions, this code only switches Visible on and
' never sets it to False.
Option Strict Off
Option Explicit On

Imports WeltaRia
Imports WeltaRia.VSAShared
Imports System.Windows.Forms

Partial Public Class WrappingQuestionFiltering_Casing
    Inherits VSAPKLibrary

#Region "Custom Sill Nosing"

    ''' <summary>
    ''' Takes sixteen sill nosing questions by reference and changes their properties in place,
    ''' using the wrapping for back-end answers and series names and the sub-mull group for role and
    ''' server checks.
    ''' </summary>
    Private Sub FilterCustomSillNosing(
        ByVal SourceWrap As AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup,
        ByRef CustomSillNosingApproval As Question, ByRef CustomSillNosingApprovedBy As Question, ByRef CustomSillNosingApprovedByNotes As Question,
        ByRef CustomSillNosingVendor As Question, ByRef CustomSillNosingVendorQuote As Question, ByRef CustomSillNosingListAddon As Question,
        ByRef CustomSillNosingShipListAddon As Question, ByRef CustomSillNosingLeadTime As Question,
        ByRef CustomSillNosingProfile As Question,
        ByRef CustomSillNosingProfileProjection As Question, ByRef CustomSillNosingProfileThickness As Question,
        ByRef CustomSillNosingProfileWidth As Question, ByRef CustomSillNosingProfileWidthAtProjection As Question,
        ByRef CustomSillNosingProfileUDOffset As Question, ByRef CustomSillNosingProfileSlope As Question,
        ByRef CustomSillNosingProfileEndCapThickness As Question)

        ' If any one of the sixteen arguments is Nothing, the method returns before any property
        ' change or validation, so none of the other questions get filtered or validated either.
        If CustomSillNosingApproval Is Nothing Then Exit Sub
        If CustomSillNosingApprovedBy Is Nothing Then Exit Sub
        If CustomSillNosingApprovedByNotes Is Nothing Then Exit Sub
        If CustomSillNosingVendor Is Nothing Then Exit Sub
        If CustomSillNosingVendorQuote Is Nothing Then Exit Sub
        If CustomSillNosingListAddon Is Nothing Then Exit Sub
        If CustomSillNosingShipListAddon Is Nothing Then Exit Sub
        If CustomSillNosingLeadTime Is Nothing Then Exit Sub
        If CustomSillNosingProfile Is Nothing Then Exit Sub
        If CustomSillNosingProfileProjection Is Nothing Then Exit Sub
        If CustomSillNosingProfileThickness Is Nothing Then Exit Sub
        If CustomSillNosingProfileWidth Is Nothing Then Exit Sub
        If CustomSillNosingProfileWidthAtProjection Is Nothing Then Exit Sub
        If CustomSillNosingProfileUDOffset Is Nothing Then Exit Sub
        If CustomSillNosingProfileSlope Is Nothing Then Exit Sub
        If CustomSillNosingProfileEndCapThickness Is Nothing Then Exit Sub

        ' The option is read with the fourth argument True. The read-only branch reads the
        ' approval with False, so the two branches do not look up values the same way.
        Dim CustomSillNosing As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Sill Nosing", True, "")
        Dim CustomSillNosingApprove, CustomSillNosingApprovedByUserName As String

        ' Only the exact answer "Custom Sill Nosing" enters the filtering. Any other answer,
        ' including an empty one, goes straight to validation with every property left as the
        ' caller supplied it.
        If CustomSillNosing = "Custom Sill Nosing" Then
            ' Only oSMG.WIDs(0) decides the role, so the group's first window ID speaks for the
            ' whole group, and an empty WIDs collection would throw here.
            If CSSharedFunctions.CC_IsInternal(oSMG.WIDs(0)) = True Then

                CustomSillNosingApproval.Visible = True

                CustomSillNosingApprove = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Custom Sill Nosing Approval", True, "")

                If CustomSillNosingApprovedBy IsNot Nothing Then
                    ' The existing value is captured before anything below writes to the question,
                    ' so the emptiness test later sees what the question held on entry.
                    CustomSillNosingApprovedByUserName = CustomSillNosingApprovedBy.CurrentStringValue

                    ' Contains("Yes") accepts any answer that includes that text, but the profile
                    ' block below needs exactly "Yes". For example, an answer such as "Yes -
                    ' pending" would show the approver, notes, vendor and pricing questions but no
                    ' profile dimensions.
                    If CustomSillNosingApprove.Contains("Yes") Then

                        ' The approver question is Locked with CommonLocked set to Unlocked, which
                        ' is the reverse of the notes question below (Locked False, CommonLocked
                        ' Locked).
                        CustomSillNosingApprovedBy.Visible = True
                        CustomSillNosingApprovedBy.Locked = True
                        CustomSillNosingApprovedBy.CommonLocked = CommonLock.Unlocked

                        ' A stamp is written only when the question is empty, so later passes keep
                        ' the first stamp rather than replacing it with the current user's.
                        If CustomSillNosingApprovedByUserName = "" Then
                            CustomSillNosingApprovedBy.CurrentStringValue = CSSharedFunctions.CustomString("ReturnUserTimeStamp", oSMG.WIDs(0).ParentCommon, oSMG.WIDs(0))
                        End If

                        CustomSillNosingApprovedByNotes.Visible = True
                        CustomSillNosingApprovedByNotes.Locked = False
                        CustomSillNosingApprovedByNotes.CommonLocked = CommonLock.Locked

                        CustomSillNosingVendor.Visible = True
                        CustomSillNosingVendorQuote.Visible = True

                        ' Only window 0's series is checked. Vendor and quote are shown just above
                        ' and then hidden again for "Heritage Series", so that series never sees
                        ' them.
                        If SourceWrap.Windows(0).SeriesName = "Heritage Series" Then
                            CustomSillNosingVendor.Visible = False
                            CustomSillNosingVendorQuote.Visible = False
                        End If

                        ' The ship list add-on question is not made visible in this branch; below
                        ' it is only validated.
                        CustomSillNosingListAddon.Visible = True
                        CustomSillNosingLeadTime.Visible = True

                        'Updating the Info Link within the Profile question
                        CustomSillNosingProfile.InfoLinkURL = CSSharedFunctions.GetInfoLinkURL("CustomWoodpartsProfileProcedure.pdf")
                        CustomSillNosingProfile.InfoLinkToolTipMessage = "Custom Woodparts Profile Procedure"
                        CustomSillNosingProfile.InfoLinkIconURL = "QA\Milenix\Images\General\InfoLinkIcon.ico"

                        ' Heritage gets the profile questions on any server, while Ultra gets them
                        ' only when either server check returns True. VB's Or and And do not
                        ' short-circuit, so both server checks run even for Heritage or other
                        ' series.
                        If SourceWrap.Windows(0).SeriesName = "Heritage Series" Or (SourceWrap.Windows(0).SeriesName = "Ultra Series" And (CSSharedFunctions.CC_IsUserOnDevServer(oSMG.WIDs(0)) Or CSSharedFunctions.CC_IsUserOnTestServer(oSMG.WIDs(0)))) Then

                            If CustomSillNosingApprove = "Yes" Then

                                CustomSillNosingProfile.Visible = True
                                CustomSillNosingProfileProjection.Visible = True
                                CustomSillNosingProfileThickness.Visible = True
                                CustomSillNosingProfileWidth.Visible = True
                                CustomSillNosingProfileSlope.Visible = True


                                ' Ultra adds three more questions: UD offset, width at projection
                                ' and end cap thickness. Heritage stops at the five above.
                                If SourceWrap.Windows(0).SeriesName = "Ultra Series" Then
                                    CustomSillNosingProfileUDOffset.Visible = True
                                    CustomSillNosingProfileWidthAtProjection.Visible = True
                                    CustomSillNosingProfileEndCapThickness.Visible = True
                                End If
                            End If
                        End If

                    ElseIf CustomSillNosingApprove = "No" Then

                        ' Only an explicit "No" clears the stamp, so a later "Yes" generates a
                        ' fresh one. An empty or other answer leaves any existing stamp in place.
                        CustomSillNosingApprovedBy.CurrentStringValue = ""
                    End If
                End If

            Else 'Read-only roles

                ' In the read-only path the approval question itself is never shown. The approver
                ' and notes questions are shown only when the stored approval is exactly "Yes",
                ' and both end up Locked with CommonLocked Unlocked.
                If CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Custom Sill Nosing Approval", False, "") = "Yes" Then

                    CustomSillNosingApprovedBy.Visible = True
                    CustomSillNosingApprovedBy.Locked = True
                    CustomSillNosingApprovedBy.CommonLocked = CommonLock.Unlocked

                    CustomSillNosingApprovedByNotes.Visible = True
                    CustomSillNosingApprovedByNotes.Locked = True
                    CustomSillNosingApprovedByNotes.CommonLocked = CommonLock.Unlocked

                    ' The same series and server rule as in the internal branch applies here, but
                    ' only the profile question itself is shown, locked, without any of its
                    ' dimension questions.
                    If SourceWrap.Windows(0).SeriesName = "Heritage Series" Or (SourceWrap.Windows(0).SeriesName = "Ultra Series" And (CSSharedFunctions.CC_IsUserOnDevServer(oSMG.WIDs(0)) Or CSSharedFunctions.CC_IsUserOnTestServer(oSMG.WIDs(0)))) Then

                        CustomSillNosingProfile.Visible = True
                        CustomSillNosingProfile.Locked = True
                        CustomSillNosingProfile.CommonLocked = CommonLock.Unlocked
                    End If
                End If
            End If
        End If

        ' Every path that gets past the null checks reaches this validation, including the
        ' non-custom case, and each call passes Nothing for the last two arguments.
        ValidateCurrentQuestion(CustomSillNosingApproval, Nothing, Nothing)
        ValidateCurrentQuestion(CustomSillNosingApprovedBy, Nothing, Nothing)
        ValidateCurrentQuestion(CustomSillNosingApprovedByNotes, Nothing, Nothing)
        ValidateCurrentQuestion(CustomSillNosingVendor, Nothing, Nothing)
        ValidateCurrentQuestion(CustomSillNosingVendorQuote, Nothing, Nothing)
        ValidateCurrentQuestion(CustomSillNosingListAddon, Nothing, Nothing)
        ValidateCurrentQuestion(CustomSillNosingShipListAddon, Nothing, Nothing)
        ValidateCurrentQuestion(CustomSillNosingLeadTime, Nothing, Nothing)
        ValidateCurrentQuestion(CustomSillNosingProfile, Nothing, Nothing)
        ValidateCurrentQuestion(CustomSillNosingProfileProjection, Nothing, Nothing)
        ValidateCurrentQuestion(CustomSillNosingProfileThickness, Nothing, Nothing)
        ValidateCurrentQuestion(CustomSillNosingProfileWidth, Nothing, Nothing)
        ValidateCurrentQuestion(CustomSillNosingProfileWidthAtProjection, Nothing, Nothing)
        ValidateCurrentQuestion(CustomSillNosingProfileUDOffset, Nothing, Nothing)
        ValidateCurrentQuestion(CustomSillNosingProfileSlope, Nothing, Nothing)
        ValidateCurrentQuestion(CustomSillNosingProfileEndCapThickness, Nothing, Nothing)
    End Sub

#End Region

#Region "Custom Interior Casing"

    ''' <summary>
    ''' Follows the sill nosing filter with twelve questions. It is triggered by the option "Custom"
    ''' on "Interior Casing/Accessories" and has no series or server conditions.
    ''' </summary>
    Private Sub FilterCustomInteriorCasing(
        ByVal SourceWrap As AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup,
        ByRef CustomInteriorCasingApproval As Question, ByRef CustomInteriorCasingApprovedBy As Question,
        ByRef CustomInteriorCasingApprovedByNotes As Question, ByRef CustomInteriorCasingVendor As Question,
        ByRef CustomInteriorCasingVendorQuote As Question, ByRef CustomInteriorCasingListAddon As Question,
        ByRef CustomInteriorCasingShipListAddon As Question, ByRef CustomInteriorCasingLeadTime As Question,
        ByRef CustomInteriorCasingProfile As Question, ByRef CustomInteriorCasingProfileProjection As Question,
        ByRef CustomInteriorCasingProfileThickness As Question, ByRef CustomInteriorCasingProfileWidth As Question)

        ' If any of the twelve arguments is Nothing, the method returns before any property is
        ' changed or any question is validated.
        If CustomInteriorCasingApproval Is Nothing Then Exit Sub
        If CustomInteriorCasingApprovedBy Is Nothing Then Exit Sub
        If CustomInteriorCasingApprovedByNotes Is Nothing Then Exit Sub
        If CustomInteriorCasingVendor Is Nothing Then Exit Sub
        If CustomInteriorCasingVendorQuote Is Nothing Then Exit Sub
        If CustomInteriorCasingListAddon Is Nothing Then Exit Sub
        If CustomInteriorCasingShipListAddon Is Nothing Then Exit Sub
        If CustomInteriorCasingLeadTime Is Nothing Then Exit Sub
        If CustomInteriorCasingProfile Is Nothing Then Exit Sub
        If CustomInteriorCasingProfileProjection Is Nothing Then Exit Sub
        If CustomInteriorCasingProfileThickness Is Nothing Then Exit Sub
        If CustomInteriorCasingProfileWidth Is Nothing Then Exit Sub

        Dim CustomInteriorCasing As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Interior Casing/Accessories", True, "")
        Dim CustomInteriorCasingApprove, CustomInteriorCasingApprovedByUserName As String

        If CustomInteriorCasing = "Custom" Then
            If CSSharedFunctions.CC_IsInternal(oSMG.WIDs(0)) = True Then 'editable roles

                CustomInteriorCasingApproval.Visible = True

                CustomInteriorCasingApprove = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Custom Interior Casing Approval", True, "")

                ' This tests the approval string rather than the approver question. If the lookup
                ' yields Nothing, the internal branch changes only the approval question's
                ' visibility.
                If CustomInteriorCasingApprove IsNot Nothing Then
                    'Custom Interior Casing Approval Answers = Yes, No
                    CustomInteriorCasingApprovedByUserName = CustomInteriorCasingApprovedBy.CurrentStringValue

                    ' The same split as for sill nosing applies: containing "Yes" shows the
                    ' approver, notes, vendor, pricing and lead-time questions, and only an exact
                    ' "Yes" adds the profile dimensions.
                    If CustomInteriorCasingApprove.Contains("Yes") Then

                        CustomInteriorCasingApprovedBy.Visible = True
                        CustomInteriorCasingApprovedBy.Locked = True
                        CustomInteriorCasingApprovedBy.CommonLocked = CommonLock.Unlocked

                        ' An existing stamp is kept, and a new one is generated from the first
                        ' window ID only when the question was empty on entry.
                        If CustomInteriorCasingApprovedByUserName = "" Then
                            CustomInteriorCasingApprovedBy.CurrentStringValue = CSSharedFunctions.CustomString("ReturnUserTimeStamp", oSMG.WIDs(0).ParentCommon, oSMG.WIDs(0))
                        End If

                        CustomInteriorCasingApprovedByNotes.Visible = True
                        CustomInteriorCasingApprovedByNotes.Locked = False
                        CustomInteriorCasingApprovedByNotes.CommonLocked = CommonLock.Locked

                        ' Unlike sill nosing, vendor and quote are shown for every series, and the
                        ' ship list add-on is shown as well.
                        CustomInteriorCasingVendor.Visible = True
                        CustomInteriorCasingVendorQuote.Visible = True
                        CustomInteriorCasingListAddon.Visible = True
                        CustomInteriorCasingShipListAddon.Visible = True
                        CustomInteriorCasingLeadTime.Visible = True

                        'Updating the Info Link within the Profile question
                        CustomInteriorCasingProfile.InfoLinkURL = CSSharedFunctions.GetInfoLinkURL("CustomWoodpartsProfileProcedure.pdf")
                        CustomInteriorCasingProfile.InfoLinkToolTipMessage = "Custom Woodparts Profile Procedure"
                        CustomInteriorCasingProfile.InfoLinkIconURL = "QA\Milenix\Images\General\InfoLinkIcon.ico"

                        ' An exact "Yes" shows the profile question and its projection, thickness
                        ' and width. There are no extra questions for any series here.
                        If CustomInteriorCasingApprove = "Yes" Then

                            CustomInteriorCasingProfile.Visible = True
                            CustomInteriorCasingProfileProjection.Visible = True
                            CustomInteriorCasingProfileThickness.Visible = True
                            CustomInteriorCasingProfileWidth.Visible = True

                        End If

                    ElseIf CustomInteriorCasingApprove = "No" Then

                        ' An explicit "No" clears the approver stamp so that a later approval
                        ' records a new one.
                        CustomInteriorCasingApprovedBy.CurrentStringValue = ""
                    End If
                End If
            Else 'Read-only roles

                ' For read-only roles, an exact stored "Yes" shows the approver, notes and profile
                ' questions as locked display. The profile question appears for every series, with
                ' no server check.
                If CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Custom Interior Casing Approval", False, "") = "Yes" Then

                    CustomInteriorCasingApprovedBy.Visible = True
                    CustomInteriorCasingApprovedBy.Locked = True
                    CustomInteriorCasingApprovedBy.CommonLocked = CommonLock.Unlocked

                    CustomInteriorCasingApprovedByNotes.Visible = True
                    CustomInteriorCasingApprovedByNotes.Locked = True
                    CustomInteriorCasingApprovedByNotes.CommonLocked = CommonLock.Unlocked

                    CustomInteriorCasingProfile.Visible = True
                    CustomInteriorCasingProfile.Locked = True
                    CustomInteriorCasingProfile.CommonLocked = CommonLock.Unlocked

                End If
            End If
        End If

        ' Validation runs for all twelve questions on every path past the null checks, whether or
        ' not the casing is custom.
        ValidateCurrentQuestion(CustomInteriorCasingApproval, Nothing, Nothing)
        ValidateCurrentQuestion(CustomInteriorCasingApprovedBy, Nothing, Nothing)
        ValidateCurrentQuestion(CustomInteriorCasingApprovedByNotes, Nothing, Nothing)
        ValidateCurrentQuestion(CustomInteriorCasingVendor, Nothing, Nothing)
        ValidateCurrentQuestion(CustomInteriorCasingVendorQuote, Nothing, Nothing)
        ValidateCurrentQuestion(CustomInteriorCasingListAddon, Nothing, Nothing)
        ValidateCurrentQuestion(CustomInteriorCasingShipListAddon, Nothing, Nothing)
        ValidateCurrentQuestion(CustomInteriorCasingLeadTime, Nothing, Nothing)
        ValidateCurrentQuestion(CustomInteriorCasingProfile, Nothing, Nothing)
        ValidateCurrentQuestion(CustomInteriorCasingProfileProjection, Nothing, Nothing)
        ValidateCurrentQuestion(CustomInteriorCasingProfileThickness, Nothing, Nothing)
        ValidateCurrentQuestion(CustomInteriorCasingProfileWidth, Nothing, Nothing)
    End Sub

#End Region

End Class
