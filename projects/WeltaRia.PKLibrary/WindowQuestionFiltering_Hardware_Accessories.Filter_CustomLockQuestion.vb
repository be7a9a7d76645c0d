' Decides which follow-up questions for custom hardware items are shown, locked and filled on a
' window, with one method each for the custom lock, custom door handle type, custom window handle
' type and custom window escutcheon plate. Each method takes its group of questions by reference
' and changes only their properties, never reassigning a parameter. It leaves at once if any
' question in the group is Nothing, reads the triggering answers from the "Hardware-Accessories"
' section through GetQuestionCurrentBackEndValue, and then reveals the vendor, approval and
' pricing questions in stages. When CC_IsInternal is true, a "Yes" approval stamps the approver
' through CustomString("ReturnUserTimeStamp", ...) and opens the notes for editing; otherwise a
' "Yes" approval only shows the approver and notes read-only. Each method ends by passing every
' question in its group to ValidateCurrentQuestion.
Imports WeltaRia.VSACommon
Imports WeltaRia.WinCommon
Partial Public Class WindowQuestionFiltering_Hardware_Accessories
    Inherits VSAPKLibrary
#Region "Hardware & Accessories"

    ''' <summary>
    ''' Shows the custom lock questions when either the door hardware answer or the window hardware
    ''' answer selects a custom lock, then runs the approval stages described in the overview.
    ''' Visible is only ever set to True in this method, so a question hidden before the call stays
    ''' hidden unless a branch below turns it on.
    ''' </summary>
    Private Sub Filter_CustomLockQuestion(ByVal SourceWindow As AWindow, ByRef CustomLock As Question, ByRef CustomLockApproval As Question, ByRef CustomLockApprovedBy As Question, ByRef CustomLockApprovedByNotes As Question, ByRef CustomLockVendor As Question, ByRef CustomLockVendorPartNumber As Question, ByRef CustomLockVendorQuote As Question, ByRef CustomLockListAddon As Question, ByRef CustomLockShipListAddon As Question, ByRef CustomLockLeadTime As Question)
        ' All ten questions are required: if any one is Nothing the method returns before the
        ' validation block at the end, so none of the group is validated on that call.
        If CustomLock Is Nothing Then Exit Sub
        If CustomLockApproval Is Nothing Then Exit Sub
        If CustomLockApprovedBy Is Nothing Then Exit Sub
        If CustomLockApprovedByNotes Is Nothing Then Exit Sub
        If CustomLockVendor Is Nothing Then Exit Sub
        If CustomLockVendorPartNumber Is Nothing Then Exit Sub
        If CustomLockVendorQuote Is Nothing Then Exit Sub
        If CustomLockListAddon Is Nothing Then Exit Sub
        If CustomLockShipListAddon Is Nothing Then Exit Sub
        If CustomLockLeadTime Is Nothing Then Exit Sub

        ' Both answers are read with the same section name and default, so one method covers a
        ' custom lock chosen for either door hardware or window hardware.
        Dim CustomPrepItem As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Hardware", True, "")
        Dim CustomPrepItemWin As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Window Hardware", True, "")
        ' The door answer is a case-sensitive substring test and the window answer an exact match.
        ' For example, a door answer of "Custom Prep" passes, "custom prep" does not, and a window
        ' answer passes only when it is exactly "Custom Lock".
        If CustomPrepItem.Contains("Custom") Or CustomPrepItemWin = "Custom Lock" Then
            ' These three questions appear for every user as soon as a custom lock is chosen,
            ' before any approval exists.
            CustomLock.Visible = True
            CustomLockVendor.Visible = True
            CustomLockVendorPartNumber.Visible = True
            ' The approval question itself is shown only on this branch; on the other branch the
            ' approval is still read below but never shown.
            If CC_IsInternal(SourceWindow) Then
                CustomLockApproval.Visible = True
                ' Read with True as the fourth argument, whereas the non-internal branch reads the
                ' same approval question with False.
                Dim CustomPrepApproval As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Custom Prep Approval", True, "")
                If CustomLockApprovedBy Is Nothing = False Then
                    ' The current approver text is captured before the approval test so that an
                    ' existing stamp can be kept rather than overwritten.
                    Dim CurrentName As String = CustomLockApprovedBy.CurrentStringValue
                    If CustomPrepApproval = "Yes" Then
                        CustomLockApprovedBy.Visible = True
                        ' The approver is locked and marked Uncommon, so users cannot type into
                        ' it; its value comes only from the stamp below or from clearing it on
                        ' "No".
                        CustomLockApprovedBy.Locked = True
                        CustomLockApprovedBy.CommonLocked = CommonLock.Uncommon
                        ' A stamp is written only into an empty approver, so reopening an approved
                        ' window keeps the first stamp. For example, an approver already holding a
                        ' stamp is left as is, while an empty one gets a fresh value from
                        ' ReturnUserTimeStamp.
                        If CurrentName = "" Then
                            CustomLockApprovedBy.CurrentStringValue = CustomString("ReturnUserTimeStamp", SourceWindow.ParentCommon, SourceWindow)
                        End If
                        ' Unlike the approver, the notes stay editable and are marked Common on
                        ' this branch.
                        CustomLockApprovedByNotes.Visible = True
                        CustomLockApprovedByNotes.Locked = False
                        CustomLockApprovedByNotes.CommonLocked = CommonLock.Common
                        ' The quote, list add-on, ship list add-on and lead time questions appear
                        ' only once an internal user sees a "Yes" approval; nothing in this method
                        ' shows them on any other path.
                        CustomLockVendorQuote.Visible = True
                        CustomLockListAddon.Visible = True
                        CustomLockShipListAddon.Visible = True
                        CustomLockLeadTime.Visible = True
                    ElseIf CustomPrepApproval = "No" Then
                        ' Clearing the approver on "No" means a later "Yes" finds it empty and
                        ' writes a new stamp. Any other approval value, including empty, leaves
                        ' the approver text unchanged and the question not turned visible here.
                        CustomLockApprovedBy.CurrentStringValue = ""
                    End If
                End If
            Else
                ' The other branch only reveals the approver and notes, and only when the approval
                ' is already "Yes"; vendor quote and pricing questions are not turned on here.
                If GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Custom Prep Approval", False, "") = "Yes" Then
                    CustomLockApprovedBy.Visible = True
                    CustomLockApprovedBy.Locked = True
                    CustomLockApprovedBy.CommonLocked = CommonLock.Uncommon
                    CustomLockApprovedByNotes.Visible = True
                    ' The notes are locked and Uncommon here, in contrast to the editable Common
                    ' notes on the CC_IsInternal branch.
                    CustomLockApprovedByNotes.Locked = True
                    CustomLockApprovedByNotes.CommonLocked = CommonLock.Uncommon
                End If
            End If
        End If
        ' Validation runs for the whole group whether or not the custom condition matched, so
        ' hidden questions are validated as well.
        ValidateCurrentQuestion(CustomLock, Nothing)
        ValidateCurrentQuestion(CustomLockApproval, Nothing)
        ValidateCurrentQuestion(CustomLockApprovedBy, Nothing)
        ValidateCurrentQuestion(CustomLockApprovedByNotes, Nothing)
        ValidateCurrentQuestion(CustomLockVendor, Nothing)
        ValidateCurrentQuestion(CustomLockVendorPartNumber, Nothing)
        ValidateCurrentQuestion(CustomLockVendorQuote, Nothing)
        ValidateCurrentQuestion(CustomLockListAddon, Nothing)
        ValidateCurrentQuestion(CustomLockShipListAddon, Nothing)
        ValidateCurrentQuestion(CustomLockLeadTime, Nothing)
    End Sub
    ''' <summary>
    ''' Same staged reveal as the custom lock method, triggered by the door handle type answer and
    ''' adding an "Other" vendor question that appears only for a specific vendor answer.
    ''' </summary>
    Private Sub Filter_CustomDoorHandleTypeQuestion(ByVal SourceWindow As AWindow, ByRef CustomDoorHandleType As Question, ByRef CustomDoorHandleTypeApproval As Question, ByRef CustomDoorHandleTypeApprovedBy As Question, ByRef CustomDoorHandleTypeApprovedByNotes As Question, ByRef CustomDoorHandleTypeVendor As Question, ByRef OtherDoorHandleTypeVendor As Question, ByRef CustomDoorHandleTypeVendorPartNumber As Question, ByRef CustomDoorHandleTypeVendorQuote As Question, ByRef CustomDoorHandleTypeListAddon As Question, ByRef CustomDoorHandleTypeShipListAddon As Question, ByRef CustomDoorHandleTypeLeadTime As Question)
        ' Eleven questions are required here; any Nothing ends the call before validation, exactly
        ' as in the lock method.
        If CustomDoorHandleType Is Nothing Then Exit Sub
        If CustomDoorHandleTypeApproval Is Nothing Then Exit Sub
        If CustomDoorHandleTypeApprovedBy Is Nothing Then Exit Sub
        If CustomDoorHandleTypeApprovedByNotes Is Nothing Then Exit Sub
        If CustomDoorHandleTypeVendor Is Nothing Then Exit Sub
        If OtherDoorHandleTypeVendor Is Nothing Then Exit Sub
        If CustomDoorHandleTypeVendorPartNumber Is Nothing Then Exit Sub
        If CustomDoorHandleTypeVendorQuote Is Nothing Then Exit Sub
        If CustomDoorHandleTypeListAddon Is Nothing Then Exit Sub
        If CustomDoorHandleTypeShipListAddon Is Nothing Then Exit Sub
        If CustomDoorHandleTypeLeadTime Is Nothing Then Exit Sub

        Dim CustomPrep As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Handle Type", True, "")
        ' A case-sensitive substring test, so for example any door handle type answer containing
        ' "Custom" opens the group, while a lower-case "custom" does not.
        If CustomPrep.Contains("Custom") Then
            CustomDoorHandleType.Visible = True
            CustomDoorHandleTypeVendor.Visible = True
            ' The extra vendor question appears only when the vendor answer equals "Other"
            ' exactly; for example, "Other Vendor" does not open it.
            If GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Custom Door Handle Type Vendor", True, "") = "Other" Then
                OtherDoorHandleTypeVendor.Visible = True
            End If
            CustomDoorHandleTypeVendorPartNumber.Visible = True
            ' The approval question becomes visible only for internal users; its value drives the
            ' approver stamp and the pricing questions below.
            If CC_IsInternal(SourceWindow) Then
                CustomDoorHandleTypeApproval.Visible = True
                Dim CustomPrepApproval As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Custom Door Handle Type Approval", True, "")
                If CustomDoorHandleTypeApprovedBy Is Nothing = False Then
                    Dim CurrentName As String = CustomDoorHandleTypeApprovedBy.CurrentStringValue
                    If CustomPrepApproval = "Yes" Then
                        CustomDoorHandleTypeApprovedBy.Visible = True
                        CustomDoorHandleTypeApprovedBy.Locked = True
                        CustomDoorHandleTypeApprovedBy.CommonLocked = CommonLock.Uncommon
                        ' An existing approver value is kept, so only the first "Yes" seen with an
                        ' empty approver writes the timestamp.
                        If CurrentName = "" Then
                            CustomDoorHandleTypeApprovedBy.CurrentStringValue = CustomString("ReturnUserTimeStamp", SourceWindow.ParentCommon, SourceWindow)
                        End If
                        CustomDoorHandleTypeApprovedByNotes.Visible = True
                        CustomDoorHandleTypeApprovedByNotes.Locked = False
                        CustomDoorHandleTypeApprovedByNotes.CommonLocked = CommonLock.Common
                        CustomDoorHandleTypeVendorQuote.Visible = True
                        CustomDoorHandleTypeListAddon.Visible = True
                        CustomDoorHandleTypeShipListAddon.Visible = True
                        CustomDoorHandleTypeLeadTime.Visible = True
                    ElseIf CustomPrepApproval = "No" Then
                        ' A "No" empties the approver so the next "Yes" stamps it again; other
                        ' values leave it unchanged.
                        CustomDoorHandleTypeApprovedBy.CurrentStringValue = ""
                    End If
                End If
            Else
                ' Outside the internal branch the approval is read with False as the fourth
                ' argument, and a "Yes" shows the approver and notes locked and Uncommon.
                If GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Custom Door Handle Type Approval", False, "") = "Yes" Then
                    CustomDoorHandleTypeApprovedBy.Visible = True
                    CustomDoorHandleTypeApprovedBy.Locked = True
                    CustomDoorHandleTypeApprovedBy.CommonLocked = CommonLock.Uncommon
                    CustomDoorHandleTypeApprovedByNotes.Visible = True
                    CustomDoorHandleTypeApprovedByNotes.Locked = True
                    CustomDoorHandleTypeApprovedByNotes.CommonLocked = CommonLock.Uncommon
                End If
            End If
        End If
        ' Every question in the group, including the "Other" vendor question, is validated even
        ' when the door handle type is not custom.
        ValidateCurrentQuestion(CustomDoorHandleType, Nothing)
        ValidateCurrentQuestion(CustomDoorHandleTypeApproval, Nothing)
        ValidateCurrentQuestion(CustomDoorHandleTypeApprovedBy, Nothing)
        ValidateCurrentQuestion(CustomDoorHandleTypeApprovedByNotes, Nothing)
        ValidateCurrentQuestion(CustomDoorHandleTypeVendor, Nothing)
        ValidateCurrentQuestion(OtherDoorHandleTypeVendor, Nothing)
        ValidateCurrentQuestion(CustomDoorHandleTypeVendorPartNumber, Nothing)
        ValidateCurrentQuestion(CustomDoorHandleTypeVendorQuote, Nothing)
        ValidateCurrentQuestion(CustomDoorHandleTypeListAddon, Nothing)
        ValidateCurrentQuestion(CustomDoorHandleTypeShipListAddon, Nothing)
        ValidateCurrentQuestion(CustomDoorHandleTypeLeadTime, Nothing)
    End Sub
    ''' <summary>
    ''' Same staged reveal as the door handle method, but the group opens only when CC_IsVivante is
    ''' true and the window handle type answer contains "Custom". The ship question here is the
    ''' set-up list add-on.
    ''' </summary>
    Private Sub Filter_CustomWindowHandleTypeQuestion(ByVal SourceWindow As AWindow, ByRef CustomWindowHandleType As Question, ByRef CustomWindowHandleTypeApproval As Question, ByRef CustomWindowHandleTypeApprovedBy As Question, ByRef CustomWindowHandleTypeApprovedByNotes As Question, ByRef CustomWindowHandleTypeVendor As Question, ByRef CustomWindowHandleTypeOtherVendor As Question, ByRef CustomWindowHandleTypeVendorPartNumber As Question, ByRef CustomWindowHandleTypeVendorQuote As Question, ByRef CustomWindowHandleTypeListAddon As Question, ByRef CustomWindowHandleTypeShipSetUpListAddon As Question, ByRef CustomWindowHandleTypeLeadTime As Question)
        If CustomWindowHandleType Is Nothing Then Exit Sub
        If CustomWindowHandleTypeApproval Is Nothing Then Exit Sub
        If CustomWindowHandleTypeApprovedBy Is Nothing Then Exit Sub
        If CustomWindowHandleTypeApprovedByNotes Is Nothing Then Exit Sub
        If CustomWindowHandleTypeVendor Is Nothing Then Exit Sub
        If CustomWindowHandleTypeOtherVendor Is Nothing Then Exit Sub
        If CustomWindowHandleTypeVendorPartNumber Is Nothing Then Exit Sub
        If CustomWindowHandleTypeVendorQuote Is Nothing Then Exit Sub
        If CustomWindowHandleTypeListAddon Is Nothing Then Exit Sub
        If CustomWindowHandleTypeShipSetUpListAddon Is Nothing Then Exit Sub
        If CustomWindowHandleTypeLeadTime Is Nothing Then Exit Sub

        Dim CustomPrep As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Window Handle Type", True, "")
        Dim blnIsVivante As Boolean = CC_IsVivante(SourceWindow)
        ' Both conditions must hold; for example, a window handle type containing "Custom" on a
        ' window where CC_IsVivante is false leaves every question in this group untouched before
        ' validation.
        If CC_IsVivante(SourceWindow) And CustomPrep.Contains("Custom") Then
            CustomWindowHandleType.Visible = True
            CustomWindowHandleTypeVendor.Visible = True
            ' As with door handles, the extra vendor question opens only on an exact "Other"
            ' vendor answer.
            If GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Custom Window Handle Type Vendor", True, "") = "Other" Then
                CustomWindowHandleTypeOtherVendor.Visible = True
            End If
            CustomWindowHandleTypeVendorPartNumber.Visible = True
            If CC_IsInternal(SourceWindow) Then
                CustomWindowHandleTypeApproval.Visible = True
                ' Only the "Yes" and "No" values below change anything; any other approval value
                ' leaves the approver and pricing questions as they were.
                Dim CustomPrepApproval As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Custom Window Handle Type Approval", True, "")
                If CustomWindowHandleTypeApprovedBy Is Nothing = False Then
                    Dim CurrentName As String = CustomWindowHandleTypeApprovedBy.CurrentStringValue
                    If CustomPrepApproval = "Yes" Then
                        CustomWindowHandleTypeApprovedBy.Visible = True
                        CustomWindowHandleTypeApprovedBy.Locked = True
                        CustomWindowHandleTypeApprovedBy.CommonLocked = CommonLock.Uncommon
                        ' The approver is written only when empty, so an earlier stamp survives
                        ' repeated filtering passes.
                        If CurrentName = "" Then
                            CustomWindowHandleTypeApprovedBy.CurrentStringValue = CustomString("ReturnUserTimeStamp", SourceWindow.ParentCommon, SourceWindow)
                        End If
                        CustomWindowHandleTypeApprovedByNotes.Visible = True
                        CustomWindowHandleTypeApprovedByNotes.Locked = False
                        CustomWindowHandleTypeApprovedByNotes.CommonLocked = CommonLock.Common
                        CustomWindowHandleTypeVendorQuote.Visible = True
                        CustomWindowHandleTypeListAddon.Visible = True
                        CustomWindowHandleTypeShipSetUpListAddon.Visible = True
                        CustomWindowHandleTypeLeadTime.Visible = True
                    ElseIf CustomPrepApproval = "No" Then
                        ' Clearing on "No" resets the approver so that a later "Yes" stamps it
                        ' again.
                        CustomWindowHandleTypeApprovedBy.CurrentStringValue = ""
                    End If
                End If
            Else
                ' Non-internal path: a "Yes" approval shows the approver and notes but locks both,
                ' with no quote or pricing questions revealed.
                If GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Custom Window Handle Type Approval", False, "") = "Yes" Then
                    CustomWindowHandleTypeApprovedBy.Visible = True
                    CustomWindowHandleTypeApprovedBy.Locked = True
                    CustomWindowHandleTypeApprovedBy.CommonLocked = CommonLock.Uncommon
                    CustomWindowHandleTypeApprovedByNotes.Visible = True
                    CustomWindowHandleTypeApprovedByNotes.Locked = True
                    CustomWindowHandleTypeApprovedByNotes.CommonLocked = CommonLock.Uncommon
                End If
            End If
        End If
        ' Validation covers all eleven questions on every call that passes the Nothing checks,
        ' regardless of which branch ran.
        ValidateCurrentQuestion(CustomWindowHandleType, Nothing)
        ValidateCurrentQuestion(CustomWindowHandleTypeApproval, Nothing)
        ValidateCurrentQuestion(CustomWindowHandleTypeApprovedBy, Nothing)
        ValidateCurrentQuestion(CustomWindowHandleTypeApprovedByNotes, Nothing)
        ValidateCurrentQuestion(CustomWindowHandleTypeVendor, Nothing)
        ValidateCurrentQuestion(CustomWindowHandleTypeOtherVendor, Nothing)
        ValidateCurrentQuestion(CustomWindowHandleTypeVendorPartNumber, Nothing)
        ValidateCurrentQuestion(CustomWindowHandleTypeVendorQuote, Nothing)
        ValidateCurrentQuestion(CustomWindowHandleTypeListAddon, Nothing)
        ValidateCurrentQuestion(CustomWindowHandleTypeShipSetUpListAddon, Nothing)
        ValidateCurrentQuestion(CustomWindowHandleTypeLeadTime, Nothing)
    End Sub
    ''' <summary>
    ''' Same staged reveal for the window escutcheon plate, gated by CC_IsVivante and a "Custom"
    ''' answer, with an approval comments question in the role the other methods give to the
    ''' approver notes.
    ''' </summary>
    Private Sub Filter_CustomWindowEscutcheonPlateQuestion(ByVal SourceWindow As AWindow, ByRef CustomWindowEscutcheonPlate As Question, ByRef CustomWindowEscutcheonPlateApproval As Question, ByRef CustomWindowEscutcheonPlateApprovedBy As Question, ByRef CustomWindowEscutcheonPlateApprovalComments As Question, ByRef CustomWindowEscutcheonPlateVendor As Question, ByRef CustomWindowEscutcheonPlateOtherVendor As Question, ByRef CustomWindowEscutcheonPlateVendorPartNumber As Question, ByRef CustomWindowEscutcheonPlateVendorQuote As Question, ByRef CustomWindowEscutcheonPlateListAddon As Question, ByRef CustomWindowEscutcheonShipSetUpListAddon As Question, ByRef CustomWindowEscutcheonLeadTime As Question)
        If CustomWindowEscutcheonPlate Is Nothing Then Exit Sub
        If CustomWindowEscutcheonPlateApproval Is Nothing Then Exit Sub
        If CustomWindowEscutcheonPlateApprovedBy Is Nothing Then Exit Sub
        If CustomWindowEscutcheonPlateApprovalComments Is Nothing Then Exit Sub
        If CustomWindowEscutcheonPlateVendor Is Nothing Then Exit Sub
        If CustomWindowEscutcheonPlateOtherVendor Is Nothing Then Exit Sub
        If CustomWindowEscutcheonPlateVendorPartNumber Is Nothing Then Exit Sub
        If CustomWindowEscutcheonPlateVendorQuote Is Nothing Then Exit Sub
        If CustomWindowEscutcheonPlateListAddon Is Nothing Then Exit Sub
        If CustomWindowEscutcheonShipSetUpListAddon Is Nothing Then Exit Sub
        If CustomWindowEscutcheonLeadTime Is Nothing Then Exit Sub

        Dim CustomPrep As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Window Escutcheon Plate", True, "")
        Dim blnIsVivante As Boolean = CC_IsVivante(SourceWindow)
        ' Both CC_IsVivante and the "Custom" substring must be true; otherwise only the validation
        ' block runs.
        If CC_IsVivante(SourceWindow) And CustomPrep.Contains("Custom") Then
            CustomWindowEscutcheonPlate.Visible = True
            CustomWindowEscutcheonPlateVendor.Visible = True
            ' The extra vendor question is shown only for an exact "Other" vendor answer.
            If GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Custom Window Escutcheon Plate Vendor", True, "") = "Other" Then
                CustomWindowEscutcheonPlateOtherVendor.Visible = True
            End If
            CustomWindowEscutcheonPlateVendorPartNumber.Visible = True
            If CC_IsInternal(SourceWindow) Then
                CustomWindowEscutcheonPlateApproval.Visible = True
                Dim CustomPrepApproval As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Custom Window Escutcheon Plate Approval", True, "")
                If CustomWindowEscutcheonPlateApprovedBy Is Nothing = False Then
                    Dim CurrentName As String = CustomWindowEscutcheonPlateApprovedBy.CurrentStringValue
                    If CustomPrepApproval = "Yes" Then
                        CustomWindowEscutcheonPlateApprovedBy.Visible = True
                        CustomWindowEscutcheonPlateApprovedBy.Locked = True
                        CustomWindowEscutcheonPlateApprovedBy.CommonLocked = CommonLock.Uncommon
                        If CurrentName = "" Then
                            ' The stamp is written only into an empty approver, keeping any
                            ' earlier approver text.
                            CustomWindowEscutcheonPlateApprovedBy.CurrentStringValue = CustomString("ReturnUserTimeStamp", SourceWindow.ParentCommon, SourceWindow)
                        End If
                        CustomWindowEscutcheonPlateApprovalComments.Visible = True
                        CustomWindowEscutcheonPlateApprovalComments.Locked = False
                        CustomWindowEscutcheonPlateApprovalComments.CommonLocked = CommonLock.Common
                        CustomWindowEscutcheonPlateVendorQuote.Visible = True
                        CustomWindowEscutcheonPlateListAddon.Visible = True
                        CustomWindowEscutcheonShipSetUpListAddon.Visible = True
                        CustomWindowEscutcheonLeadTime.Visible = True
                    ElseIf CustomPrepApproval = "No" Then
                        ' A "No" clears the approver, so a later "Yes" writes a new stamp.
                        CustomWindowEscutcheonPlateApprovedBy.CurrentStringValue = ""
                    End If
                End If
            Else
                ' Without CC_IsInternal, a "Yes" shows the approver and approval comments, both
                ' locked and Uncommon.
                If GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Custom Window Escutcheon Plate Approval", False, "") = "Yes" Then
                    CustomWindowEscutcheonPlateApprovedBy.Visible = True
                    CustomWindowEscutcheonPlateApprovedBy.Locked = True
                    CustomWindowEscutcheonPlateApprovedBy.CommonLocked = CommonLock.Uncommon
                    CustomWindowEscutcheonPlateApprovalComments.Visible = True
                    CustomWindowEscutcheonPlateApprovalComments.Locked = True
                    CustomWindowEscutcheonPlateApprovalComments.CommonLocked = CommonLock.Uncommon
                End If
            End If
        End If
        ' All eleven questions are validated on each call that gets past the Nothing checks,
        ' including those left hidden.
        ValidateCurrentQuestion(CustomWindowEscutcheonPlate, Nothing)
        ValidateCurrentQuestion(CustomWindowEscutcheonPlateApproval, Nothing)
        ValidateCurrentQuestion(CustomWindowEscutcheonPlateApprovedBy, Nothing)
        ValidateCurrentQuestion(CustomWindowEscutcheonPlateApprovalComments, Nothing)
        ValidateCurrentQuestion(CustomWindowEscutcheonPlateVendor, Nothing)
        ValidateCurrentQuestion(CustomWindowEscutcheonPlateOtherVendor, Nothing)
        ValidateCurrentQuestion(CustomWindowEscutcheonPlateVendorPartNumber, Nothing)
        ValidateCurrentQuestion(CustomWindowEscutcheonPlateVendorQuote, Nothing)
        ValidateCurrentQuestion(CustomWindowEscutcheonPlateListAddon, Nothing)
        ValidateCurrentQuestion(CustomWindowEscutcheonShipSetUpListAddon, Nothing)
        ValidateCurrentQuestion(CustomWindowEscutcheonLeadTime, Nothing)
    End Sub
#End Region
End Class
