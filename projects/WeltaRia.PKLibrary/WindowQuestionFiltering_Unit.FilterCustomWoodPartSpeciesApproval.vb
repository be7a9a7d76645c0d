' These members of WindowQuestionFiltering_Unit decide which approval questions on the Component
' Parts window are shown, locked or stamped, for three cases: a custom wood species, a custom
' profile and a radius or geometric unit. Each method reads answers from the window's back end
' through GetQuestionCurrentBackEndValue, then branches on CC_IsInternal. The internal branch
' shows the approval question and, once its answer is "Yes", stamps the approved-by question with
' a user timestamp and reveals follow-up questions. The other branch shows the approval details
' read-only. No method here ever sets Visible to False, so a question keeps whatever hidden state
' it already had unless a branch reveals it. Each method ends by validating its questions, after
' all visibility and lock changes are made.
Imports System.IO.Directory
Imports System.Windows.Forms
Imports ZALDETIA.DataLayer
Imports ZALDETIA.Services
Imports WeltaRia
Imports ZALDETIA.ProcedureKingHelperFunctions

Partial Public Class WindowQuestionFiltering_Unit
    Inherits VSAPKLibrary

#Region "Component Part Windows"
#Region "Filtering"
    ''' <summary>
    ''' Depending on the Component Parts window - show or hide certain questions to the end user
    ''' </summary>
    Private Sub FilterCustomWoodPartSpeciesApproval(ByVal SourceWindow As AWindow, ByRef species As Question, ByRef CustomWoodPartSpeciesApproval As Question, ByRef CustomWoodPartSpeciesApprovedBy As Question, ByRef CustomWoodPartSpeciesApprovalComments As Question, ByRef CustomWoodPartSpeciesVendor As Question, ByRef CustomWoodPartSpeciesQuotefromVendor As Question, ByRef CustomWoodPartSpeciesListAddon As Question, ByRef CustomWoodPartSpeciesShippingListAddon As Question, ByRef CustomWoodPartSpeciesLeadTime As Question)
        ' The eight nested checks cover every Question argument except species. If any of them is
        ' Nothing, the method changes nothing and validates nothing.
        If Not IsNothing(CustomWoodPartSpeciesApproval) Then
            If Not IsNothing(CustomWoodPartSpeciesApprovedBy) Then
                If Not IsNothing(CustomWoodPartSpeciesApprovalComments) Then
                    If Not IsNothing(CustomWoodPartSpeciesVendor) Then
                        If Not IsNothing(CustomWoodPartSpeciesQuotefromVendor) Then
                            If Not IsNothing(CustomWoodPartSpeciesListAddon) Then
                                If Not IsNothing(CustomWoodPartSpeciesShippingListAddon) Then
                                    If Not IsNothing(CustomWoodPartSpeciesLeadTime) Then
                                        ' Only an exact "Custom" answer to Species enters the
                                        ' filtering. Any other value, including the empty default,
                                        ' goes straight to validation.
                                        Dim dpsName As String = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Species", True, "")
                                        If dpsName = "Custom" Then

                                            ' Internal users get the editable approval workflow
                                            ' below. All others only see approval details once
                                            ' they exist.
                                            If CC_IsInternal(SourceWindow) = True Then
                                                CustomWoodPartSpeciesApproval.Visible = True

                                                Dim GenericSpecies As String = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Species", True, "")
                                                ' The approved-by value is captured before any
                                                ' change so that an existing stamp can be kept. The
                                                ' stamp is written only when this captured value is
                                                ' empty.
                                                Dim CustoomSpeciesApprovedByStampValue As String
                                                If Not IsNothing(CustomWoodPartSpeciesApprovedBy) Then
                                                    CustoomSpeciesApprovedByStampValue = CustomWoodPartSpeciesApprovedBy.CurrentStringValue
                                                    ' The approval answer must be exactly "Yes". Any
                                                    ' other value, including empty, leaves the
                                                    ' approved-by question and the follow-up questions
                                                    ' as they were.
                                                    If GenericSpecies = "Custom" AndAlso GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Custom WoodPart Species Approval", True, "") = "Yes" Then
                                                        CustomWoodPartSpeciesApprovedBy.Visible = True
                                                        'Stamp it
                                                        CustomWoodPartSpeciesApprovedBy.Locked = True
                                                        ' The lock set here is overwritten a few lines
                                                        ' below. After the block, the approved-by question
                                                        ' is visible, Locked is False and CommonLocked is
                                                        ' Unlocked.
                                                        CustomWoodPartSpeciesApprovedBy.CommonLocked = CommonLock.Locked
                                                        If CustoomSpeciesApprovedByStampValue = "" Then
                                                            ' The stamp text comes from
                                                            ' CSSharedFunctions.CustomString with the
                                                            ' "ReturnUserTimeStamp" key, the window's
                                                            ' ParentCommon and the window. For example, the
                                                            ' first pass after approval finds an empty value and
                                                            ' writes the stamp; later passes see the stamp and
                                                            ' leave it unchanged.
                                                            CustomWoodPartSpeciesApprovedBy.CurrentStringValue = CSSharedFunctions.CustomString("ReturnUserTimeStamp", SourceWindow.ParentCommon, SourceWindow)
                                                        End If
                                                        CustomWoodPartSpeciesApprovedBy.Visible = True
                                                        CustomWoodPartSpeciesApprovedBy.Locked = False
                                                        CustomWoodPartSpeciesApprovedBy.CommonLocked = CommonLock.Unlocked
                                                        'Reveal the rest
                                                        CustomWoodPartSpeciesVendor.Visible = True
                                                        CustomWoodPartSpeciesQuotefromVendor.Visible = True
                                                        CustomWoodPartSpeciesListAddon.Visible = True
                                                        CustomWoodPartSpeciesShippingListAddon.Visible = True
                                                        CustomWoodPartSpeciesLeadTime.Visible = True

                                                    ElseIf GenericSpecies <> "Custom" Then
                                                        ' Clearing the value empties the stamp, so a later
                                                        ' approval would write a fresh one.
                                                        CustomWoodPartSpeciesApprovedBy.CurrentStringValue = ""
                                                    End If
                                                End If
                                            Else
                                                ' This branch reads "WoodPart Species" under
                                                ' "Component Part", with the boolean flag False
                                                ' rather than True, and needs an exact "Custom"
                                                ' match.
                                                Dim CustomSpeciesBackEndValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Component Part", "WoodPart Species", False, "")
                                                If CustomSpeciesBackEndValue = "Custom" Then
                                                    ' Both the approver and the comments are shown
                                                    ' locked, so the user can read the approval but not
                                                    ' change it. The approval question and the vendor
                                                    ' questions are not revealed here.
                                                    CustomWoodPartSpeciesApprovedBy.Visible = True
                                                    CustomWoodPartSpeciesApprovedBy.Locked = True
                                                    CustomWoodPartSpeciesApprovedBy.CommonLocked = CommonLock.Locked

                                                    CustomWoodPartSpeciesApprovalComments.Visible = True
                                                    CustomWoodPartSpeciesApprovalComments.Locked = True
                                                    CustomWoodPartSpeciesApprovalComments.CommonLocked = CommonLock.Locked

                                                End If
                                            End If

                                        End If

                                        ' Validation runs whenever the null checks pass, even when
                                        ' Species is not "Custom". The same eight questions are
                                        ' validated on every such call.
                                        ValidateCurrentQuestion(CustomWoodPartSpeciesApproval, Nothing)
                                        ValidateCurrentQuestion(CustomWoodPartSpeciesApprovedBy, Nothing)
                                        ValidateCurrentQuestion(CustomWoodPartSpeciesApprovalComments, Nothing)
                                        ValidateCurrentQuestion(CustomWoodPartSpeciesVendor, Nothing)
                                        ValidateCurrentQuestion(CustomWoodPartSpeciesQuotefromVendor, Nothing)
                                        ValidateCurrentQuestion(CustomWoodPartSpeciesListAddon, Nothing)
                                        ValidateCurrentQuestion(CustomWoodPartSpeciesShippingListAddon, Nothing)
                                        ValidateCurrentQuestion(CustomWoodPartSpeciesLeadTime, Nothing)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' This method follows the species pattern for a custom profile. The outer test is a substring
    ''' match on the Component Profile answer, not an exact one.
    ''' </summary>
    Private Sub FilterCustomWoodPartProfileApproval(ByVal SourceWindow As AWindow, ByRef ComponentProfile As Question, ByRef CustomWoodPartProfile As Question, ByRef CustomWoodPartProfileDescription As Question, ByRef CustomWoodPartProfileApproval As Question, ByRef CustomWoodPartProfileApprovedBy As Question, ByRef CustomWoodPartProfileApprovalComments As Question, ByRef CustomWoodPartProfileVendor As Question, ByRef CustomWoodPartProfileQuotefromVendor As Question, ByRef CustomWoodPartProfileListAddon As Question, ByRef CustomWoodPartProfileShippingListAddon As Question, ByRef CustomWoodPartProfileLeadTime As Question)
        ' Nine Question arguments are null-checked here. If any of them is Nothing, nothing is
        ' shown, stamped or validated.
        If Not IsNothing(CustomWoodPartProfile) Then
            If Not IsNothing(CustomWoodPartProfileDescription) Then
                If Not IsNothing(CustomWoodPartProfileApproval) Then
                    If Not IsNothing(CustomWoodPartProfileApprovedBy) Then
                        If Not IsNothing(CustomWoodPartProfileApprovalComments) Then
                            If Not IsNothing(CustomWoodPartProfileVendor) Then
                                If Not IsNothing(CustomWoodPartProfileQuotefromVendor) Then
                                    If Not IsNothing(CustomWoodPartProfileListAddon) Then
                                        If Not IsNothing(CustomWoodPartProfileLeadTime) Then
                                            Dim existdpsName As String = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Profile", True, "")
                                            ' The Contains match is case-sensitive. For example,
                                            ' "Not Listed / Custom" passes and reveals the profile
                                            ' and description questions for every user, while
                                            ' "custom" would not.
                                            If existdpsName.Contains("Custom") Then
                                                CustomWoodPartProfile.Visible = True
                                                CustomWoodPartProfileDescription.Visible = True
                                                If CC_IsInternal(SourceWindow) = True Then
                                                    CustomWoodPartProfileApproval.Visible = True
                                                    ' The approval answer is read before the approved-by
                                                    ' question is touched. Only "Yes" goes further, so
                                                    ' any other answer leaves an existing stamp in
                                                    ' place.
                                                    Dim CustComponentProDownHingesApproval As String = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Custom WoodPart Profile Approval", True, "")
                                                    ' The profile answer is read again with the same
                                                    ' arguments, and the stamp-clearing branch below
                                                    ' depends on this copy.
                                                    Dim dpsName As String = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Profile", True, "")
                                                    Dim CustComponentProDownHingesApprovedByStampValue As String
                                                    If CustComponentProDownHingesApproval = "Yes" Then
                                                        If Not IsNothing(CustomWoodPartProfileApprovedBy) Then
                                                            CustComponentProDownHingesApprovedByStampValue = CustomWoodPartProfileApprovedBy.CurrentStringValue
                                                            If dpsName.Contains("Custom") Then
                                                                CustomWoodPartProfileApprovedBy.Visible = True
                                                                'Stamp it
                                                                CustomWoodPartProfileApprovedBy.Locked = True
                                                                CustomWoodPartProfileApprovedBy.CommonLocked = CommonLock.Locked
                                                                ' The stamp is written only when the approved-by
                                                                ' value was empty before this pass, so a re-run
                                                                ' keeps the original approver and time.
                                                                If CustComponentProDownHingesApprovedByStampValue = "" Then
                                                                    CustomWoodPartProfileApprovedBy.CurrentStringValue = CSSharedFunctions.CustomString("ReturnUserTimeStamp", SourceWindow.ParentCommon, SourceWindow)
                                                                End If
                                                                CustomWoodPartProfileApprovedBy.Visible = True
                                                                ' As in the species method, the approved-by question
                                                                ' ends visible and unlocked after the stamp is
                                                                ' written.
                                                                CustomWoodPartProfileApprovedBy.Locked = False
                                                                CustomWoodPartProfileApprovedBy.CommonLocked = CommonLock.Unlocked

                                                                ' On the internal path the comments become editable,
                                                                ' unlike the read-only comments on the other branch.
                                                                CustomWoodPartProfileApprovalComments.Visible = True
                                                                CustomWoodPartProfileApprovalComments.Locked = False
                                                                CustomWoodPartProfileApprovalComments.CommonLocked = CommonLock.Unlocked

                                                                'Reveal the rest
                                                                CustomWoodPartProfileListAddon.Visible = True
                                                                CustomWoodPartProfileLeadTime.Visible = True
                                                            ElseIf Not dpsName.Contains("Custom") Then
                                                                ' This runs only when the approval answer is "Yes"
                                                                ' and the profile no longer contains "Custom", and
                                                                ' it clears the stamp.
                                                                CustomWoodPartProfileApprovedBy.CurrentStringValue = ""
                                                            End If
                                                        End If
                                                    End If
                                                Else
                                                    ' This skips the visibility check the internal path
                                                    ' makes. It also
                                                    ' requires an exact match on "Not Listed / Custom",
                                                    ' not a substring.
                                                    Dim CustomProfileBackEndValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Profile", False, "")
                                                    ' For example, an answer of just "Custom" passes the
                                                    ' outer Contains test, so the profile and
                                                    ' description questions are shown, but it fails
                                                    ' here, so the approver and comments stay as they
                                                    ' were.
                                                    If CustomProfileBackEndValue = "Not Listed / Custom" Then
                                                        CustomWoodPartProfile.Visible = True
                                                        ' The approver and comments are shown locked, so the
                                                        ' user can read the approval but not edit it.
                                                        CustomWoodPartProfileApprovedBy.Visible = True
                                                        CustomWoodPartProfileApprovedBy.Locked = True
                                                        CustomWoodPartProfileApprovedBy.CommonLocked = CommonLock.Locked

                                                        CustomWoodPartProfileApprovalComments.Visible = True
                                                        CustomWoodPartProfileApprovalComments.Locked = True
                                                        CustomWoodPartProfileApprovalComments.CommonLocked = CommonLock.Locked

                                                    End If

                                                End If
                                            End If

                                            ' Validation runs whenever the nine null checks pass,
                                            ' whatever the profile answer. The same seven
                                            ' questions are validated each time.
                                            ValidateCurrentQuestion(CustomWoodPartProfile, Nothing)
                                            ValidateCurrentQuestion(CustomWoodPartProfileDescription, Nothing)
                                            ValidateCurrentQuestion(CustomWoodPartProfileApproval, Nothing)
                                            ValidateCurrentQuestion(CustomWoodPartProfileApprovedBy, Nothing)
                                            ValidateCurrentQuestion(CustomWoodPartProfileApprovalComments, Nothing)
                                            ValidateCurrentQuestion(CustomWoodPartProfileListAddon, Nothing)
                                            ValidateCurrentQuestion(CustomWoodPartProfileLeadTime, Nothing)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' This method applies the same approval workflow to radius or geometric units, keyed on the
    ''' "For Radius/Geometric Unit" answer.
    ''' </summary>
    Private Sub FilterWoodPartRadiusApproval(ByVal SourceWindow As AWindow, ByRef WoodPartRadiusApproval As Question, ByRef WoodPartRadiusApprovedBy As Question, ByRef WoodPartRadiusApprovedByComments As Question, ByRef WoodPartRadiusListAddon As Question, ByRef WoodPartRadiusLeadTime As Question)
        ' If any of the five Question arguments is Nothing, the method does nothing, including
        ' validation.
        If Not IsNothing(WoodPartRadiusApproval) Then
            If Not IsNothing(WoodPartRadiusApprovedBy) Then
                If Not IsNothing(WoodPartRadiusApprovedByComments) Then
                    If Not IsNothing(WoodPartRadiusListAddon) Then
                        If Not IsNothing(WoodPartRadiusLeadTime) Then
                            Dim RadiusQuestion As String = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "For Radius/Geometric Unit", True, "")
                            Dim UnitShape As String = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Unit Shape", True, "")
                            ' Only an exact "Yes" enters the filtering. Any other value skips
                            ' straight to validation.
                            If RadiusQuestion = "Yes" Then

                                If CC_IsInternal(SourceWindow) = True Then
                                    WoodPartRadiusApproval.Visible = True

                                    ' The approval answer is read with the flag True here, and
                                    ' with False on the other branch.
                                    Dim RadiusApprovalBackEndValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "WoodPart Radius/Geo Approval", True, "")
                                    Dim RadiusApprovedByStampValue As String
                                    If Not IsNothing(WoodPartRadiusApprovedBy) Then
                                        RadiusApprovedByStampValue = WoodPartRadiusApprovedBy.CurrentStringValue
                                        If RadiusApprovalBackEndValue = "Yes" Then
                                            ' Unlike the other two methods, the approved-by
                                            ' question stays locked after stamping, so only the
                                            ' comments become editable.
                                            WoodPartRadiusApprovedBy.Visible = True

                                            'Stamp it
                                            WoodPartRadiusApprovedBy.Locked = True
                                            WoodPartRadiusApprovedBy.CommonLocked = CommonLock.Locked
                                            ' The stamp is written only when the approved-by value
                                            ' was empty at the start of this pass, so a re-run
                                            ' keeps the first approver's stamp.
                                            If RadiusApprovedByStampValue = "" Then
                                                WoodPartRadiusApprovedBy.CurrentStringValue = CSSharedFunctions.CustomString("ReturnUserTimeStamp", SourceWindow.ParentCommon, SourceWindow)
                                            End If

                                            ' The comments are editable here, so an internal
                                            ' approver can annotate the approval.
                                            WoodPartRadiusApprovedByComments.Visible = True
                                            WoodPartRadiusApprovedByComments.Locked = False
                                            WoodPartRadiusApprovedByComments.CommonLocked = CommonLock.Unlocked

                                            'reveal the rest of the questions
                                            WoodPartRadiusListAddon.Visible = True
                                            WoodPartRadiusLeadTime.Visible = True
                                        ElseIf RadiusApprovalBackEndValue = "No" Then
                                            ' The stamp is cleared only on an explicit "No". An
                                            ' empty or other answer keeps any existing stamp.
                                            WoodPartRadiusApprovedBy.CurrentStringValue = ""

                                        End If
                                    End If
                                Else
                                    ' For non-internal users a "Yes" approval shows the approver
                                    ' and comments locked, so they can see the approval without
                                    ' changing it.
                                    Dim RadiusApprovalBackEndValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "WoodPart Radius/Geo Approval", False, "")
                                    If RadiusApprovalBackEndValue = "Yes" Then
                                        WoodPartRadiusApprovedBy.Visible = True
                                        WoodPartRadiusApprovedBy.Locked = True
                                        WoodPartRadiusApprovedBy.CommonLocked = CommonLock.Locked

                                        WoodPartRadiusApprovedByComments.Visible = True
                                        WoodPartRadiusApprovedByComments.Locked = True
                                        WoodPartRadiusApprovedByComments.CommonLocked = CommonLock.Locked

                                    End If
                                End If


                            End If

                            ' Validation runs for all five questions whenever the null checks
                            ' pass, regardless of the radius answer.
                            ValidateCurrentQuestion(WoodPartRadiusApproval, Nothing)
                            ValidateCurrentQuestion(WoodPartRadiusApprovedBy, Nothing)
                            ValidateCurrentQuestion(WoodPartRadiusApprovedByComments, Nothing)
                            ValidateCurrentQuestion(WoodPartRadiusListAddon, Nothing)
                            ValidateCurrentQuestion(WoodPartRadiusLeadTime, Nothing)
                        End If
                    End If
                End If
            End If
        End If
    End Sub


#End Region
#End Region
End Class
