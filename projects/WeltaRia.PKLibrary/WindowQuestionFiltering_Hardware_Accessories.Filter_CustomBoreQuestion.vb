' Sets the visibility, locking and approver stamp of five groups of custom-hardware questions on a
' Hardware-Accessories window: bore, deadlock bore, edge bore, mortise and strike. Each routine
' takes the window and seven questions, reads a selector answer from the back end, and acts only
' when that answer names the custom option. When CC_IsInternal is true, the approval question is
' shown, and a "Yes" locks and stamps the approver field, leaves its notes editable and reveals
' the list, ship-list and lead-time add-ons. Otherwise a "Yes" only shows the approver and notes,
' both locked. Each routine ends by validating all seven questions unless it exited early on a
' missing one.
Imports WeltaRia

Partial Public Class WindowQuestionFiltering_Hardware_Accessories
    Inherits WeltaRia.VSAPKLibrary

#Region "Nested filtering routines"

#Region "Hardware-Accessories Window Filtering - Boring"

    ''' <summary>
    ''' Handles the custom bore group, keyed off the "Boring" answer. All work goes through the
    ''' questions' properties; no parameter is reassigned, so passing them ByRef has no effect on
    ''' the caller's variables here.
    ''' </summary>
    Private Sub Filter_CustomBoreQuestion(ByVal SourceWindow As AWindow, _
                                          ByRef CustomBore As Question, _
                                          ByRef CustomBoreApproval As Question, _
                                          ByRef CustomBoreApprovedBy As Question, _
                                          ByRef CustomBoreApprovedByNotes As Question, _
                                          ByRef CustomBoreListAddon As Question, _
                                          ByRef CustomBoreShipListAddon As Question, _
                                          ByRef CustomBoreLeadTime As Question)
        ' If any of the seven questions is Nothing the routine returns at once, so nothing is
        ' shown, stamped or validated, not even the questions that do exist.
        If CustomBore Is Nothing Then Exit Sub
        If CustomBoreApproval Is Nothing Then Exit Sub
        If CustomBoreApprovedBy Is Nothing Then Exit Sub
        If CustomBoreApprovedByNotes Is Nothing Then Exit Sub
        If CustomBoreListAddon Is Nothing Then Exit Sub
        If CustomBoreShipListAddon Is Nothing Then Exit Sub
        If CustomBoreLeadTime Is Nothing Then Exit Sub

        Dim CurrentValue As String
        Dim ApprovalValue As String
        Dim CurrentUserTimeStamp As String

        ' Internal lookups pass True as the fourth argument and the non-internal lookup below
        ' passes False. The same "Hardware-Accessories" category is used for the selector and the
        ' approval question.
        CurrentValue = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Boring", True, "")

        ' Only the exact answer "Custom Bore" opens the group. Any other answer skips straight to
        ' validation. This routine only ever sets Visible to True, so it never hides a question
        ' that is already showing.
        If CurrentValue = "Custom Bore" Then
            CustomBore.Visible = True

            ' Chooses between the editable approval path and the read-only path. Only the first
            ' path can write the approver stamp.
            If CC_IsInternal(SourceWindow) Then
                CustomBoreApproval.Visible = True

                ' The approval answer is read fresh from the back end on every call rather than
                ' taken from CustomBoreApproval, so it reflects the stored answer.
                ApprovalValue = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Custom Bore Approval", True, "")

                ' In this routine the guard tests the approval value itself, so a Nothing answer
                ' leaves every approval field untouched. Any answer other than "Yes", including
                ' "No", also leaves the approver field's existing value in place.
                If ApprovalValue IsNot Nothing Then
                    ' The approver value is captured before anything is written, so the emptiness
                    ' test below sees what was stored before this call.
                    CurrentUserTimeStamp = CustomBoreApprovedBy.CurrentStringValue

                    If ApprovalValue = "Yes" Then
                        CustomBoreApprovedBy.Visible = True
                        CustomBoreApprovedBy.Locked = True
                        CustomBoreApprovedBy.CommonLocked = CommonLock.agsLocked
                        ' The stamp is written only when the field is empty, and VB string
                        ' equality treats Nothing as "". Example: first call with "Yes" and an
                        ' empty field writes the user timestamp; every later call finds it
                        ' non-empty and keeps the original stamp. Both Locked and CommonLocked are
                        ' set so the stamp cannot be edited.
                        If CurrentUserTimeStamp = "" Then CustomBoreApprovedBy.CurrentStringValue = CustomString("ReturnUserTimeStamp", SourceWindow.ParentCommon, SourceWindow)

                        ' On the internal path the notes stay editable, unlike the non-internal
                        ' path where they are locked.
                        CustomBoreApprovedByNotes.Visible = True
                        CustomBoreApprovedByNotes.Locked = False
                        CustomBoreApprovedByNotes.CommonLocked = CommonLock.agsUnlocked

                        ' The three add-on questions appear only on the internal "Yes" path. The
                        ' non-internal path never reveals them.
                        CustomBoreListAddon.Visible = True
                        CustomBoreShipListAddon.Visible = True
                        CustomBoreLeadTime.Visible = True
                    End If
                End If

            Else

                ' Non-internal path: shows the approver and notes read-only when approval is
                ' "Yes". It never writes the stamp, so it shows whatever the internal path stored.
                If GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Custom Bore Approval", False, "") = "Yes" Then
                    CustomBoreApprovedBy.Visible = True
                    CustomBoreApprovedBy.Locked = True
                    CustomBoreApprovedBy.CommonLocked = CommonLock.agsLocked

                    CustomBoreApprovedByNotes.Visible = True
                    CustomBoreApprovedByNotes.Locked = True
                    CustomBoreApprovedByNotes.CommonLocked = CommonLock.agsLocked
                End If

            End If

        End If

        ' Validation runs for every question whether or not it was revealed, including when the
        ' selector is not the custom value.
        ValidateCurrentQuestion(CustomBore, Nothing)
        ValidateCurrentQuestion(CustomBoreApproval, Nothing)
        ValidateCurrentQuestion(CustomBoreApprovedBy, Nothing)
        ValidateCurrentQuestion(CustomBoreApprovedByNotes, Nothing)
        ValidateCurrentQuestion(CustomBoreListAddon, Nothing)
        ValidateCurrentQuestion(CustomBoreShipListAddon, Nothing)
        ValidateCurrentQuestion(CustomBoreLeadTime, Nothing)
    End Sub

    ''' <summary>
    ''' Same flow as the bore routine, but for the "Deadlock Bore" selector and the "Custom Deadlock
    ''' Bore Approval" answer. Here an internal "No" also empties the approver stamp.
    ''' </summary>
    Private Sub Filter_CustomDeadlockBoreQuestion(ByVal SourceWindow As AWindow, _
                                                  ByRef CustomDeadlockBore As Question, _
                                                  ByRef CustomDeadlockBoreApproval As Question, _
                                                  ByRef CustomDeadlockBoreApprovedBy As Question, _
                                                  ByRef CustomDeadlockBoreApprovedByNotes As Question, _
                                                  ByRef CustomDeadlockBoreListAddon As Question, _
                                                  ByRef CustomDeadlockBoreShipListAddon As Question, _
                                                  ByRef CustomDeadlockBoreLeadTime As Question)
        ' Any missing question ends the routine before validation, as in the other routines.
        If CustomDeadlockBore Is Nothing Then Exit Sub
        If CustomDeadlockBoreApproval Is Nothing Then Exit Sub
        If CustomDeadlockBoreApprovedBy Is Nothing Then Exit Sub
        If CustomDeadlockBoreApprovedByNotes Is Nothing Then Exit Sub
        If CustomDeadlockBoreListAddon Is Nothing Then Exit Sub
        If CustomDeadlockBoreShipListAddon Is Nothing Then Exit Sub
        If CustomDeadlockBoreLeadTime Is Nothing Then Exit Sub

        Dim CurrentValue As String
        Dim ApprovalValue As String
        Dim CurrentUserTimeStamp As String

        ' The selector answer must equal "Custom Deadlock Bore" exactly, not the bore routine's
        ' "Custom Bore".
        CurrentValue = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Deadlock Bore", True, "")

        If CurrentValue = "Custom Deadlock Bore" Then
            CustomDeadlockBore.Visible = True

            If CC_IsInternal(SourceWindow) Then
                CustomDeadlockBoreApproval.Visible = True

                ApprovalValue = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Custom Deadlock Bore Approval", True, "")

                ' The top guard has already rejected a missing approver question, so this block
                ' runs whenever CC_IsInternal is true. A Nothing approval value reaches it and
                ' simply matches neither "Yes" nor "No".
                If CustomDeadlockBoreApprovedBy IsNot Nothing Then
                    CurrentUserTimeStamp = CustomDeadlockBoreApprovedBy.CurrentStringValue
                    If ApprovalValue = "Yes" Then
                        CustomDeadlockBoreApprovedBy.Visible = True
                        CustomDeadlockBoreApprovedBy.Locked = True
                        CustomDeadlockBoreApprovedBy.CommonLocked = CommonLock.agsLocked
                        ' The stamp is written only when blank. Because "No" clears it below,
                        ' approving again after a "No" writes a new stamp instead of keeping the
                        ' old one.
                        If CurrentUserTimeStamp = "" Then CustomDeadlockBoreApprovedBy.CurrentStringValue = CustomString("ReturnUserTimeStamp", SourceWindow.ParentCommon, SourceWindow)

                        CustomDeadlockBoreApprovedByNotes.Visible = True
                        CustomDeadlockBoreApprovedByNotes.Locked = False
                        CustomDeadlockBoreApprovedByNotes.CommonLocked = CommonLock.agsUnlocked

                        CustomDeadlockBoreListAddon.Visible = True
                        CustomDeadlockBoreShipListAddon.Visible = True
                        CustomDeadlockBoreLeadTime.Visible = True
                    ElseIf ApprovalValue = "No" Then


                        ' Example: "Yes" stamps the field, a later "No" blanks it, and the next
                        ' "Yes" restamps it. The approver's visibility and lock flags are not
                        ' changed on this branch.
                        CustomDeadlockBoreApprovedBy.CurrentStringValue = ""
                    End If
                End If
            Else

                ' Read-only mirror for non-internal windows. It uses the False lookup flag and
                ' locks both the approver and the notes.
                If GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Custom Deadlock Bore Approval", False, "") = "Yes" Then
                    CustomDeadlockBoreApprovedBy.Visible = True
                    CustomDeadlockBoreApprovedBy.Locked = True
                    CustomDeadlockBoreApprovedBy.CommonLocked = CommonLock.agsLocked

                    CustomDeadlockBoreApprovedByNotes.Visible = True
                    CustomDeadlockBoreApprovedByNotes.Locked = True
                    CustomDeadlockBoreApprovedByNotes.CommonLocked = CommonLock.agsLocked
                End If

            End If

        End If

        ' All seven questions are validated in the same order as the parameters.
        ValidateCurrentQuestion(CustomDeadlockBore, Nothing)
        ValidateCurrentQuestion(CustomDeadlockBoreApproval, Nothing)
        ValidateCurrentQuestion(CustomDeadlockBoreApprovedBy, Nothing)
        ValidateCurrentQuestion(CustomDeadlockBoreApprovedByNotes, Nothing)
        ValidateCurrentQuestion(CustomDeadlockBoreListAddon, Nothing)
        ValidateCurrentQuestion(CustomDeadlockBoreShipListAddon, Nothing)
        ValidateCurrentQuestion(CustomDeadlockBoreLeadTime, Nothing)
    End Sub

    ''' <summary>
    ''' Same flow as the bore routine for the "Edge Bore" selector and the "Custom Edge Bore
    ''' Approval" answer. Like the bore routine, it has no "No" branch, so a "No" answer leaves an
    ''' earlier stamp in the approver field.
    ''' </summary>
    Private Sub Filter_CustomEdgeBoreQuestion(ByVal SourceWindow As AWindow, _
                                              ByRef CustomEdgeBore As Question, _
                                              ByRef CustomEdgeBoreApproval As Question, _
                                              ByRef CustomEdgeBoreApprovedBy As Question, _
                                              ByRef CustomEdgeBoreApprovedByNotes As Question, _
                                              ByRef CustomEdgeBoreListAddon As Question, _
                                              ByRef CustomEdgeBoreShipListAddon As Question, _
                                              ByRef CustomEdgeBoreLeadTime As Question)
        ' Any missing question ends the routine with nothing validated.
        If CustomEdgeBore Is Nothing Then Exit Sub
        If CustomEdgeBoreApproval Is Nothing Then Exit Sub
        If CustomEdgeBoreApprovedBy Is Nothing Then Exit Sub
        If CustomEdgeBoreApprovedByNotes Is Nothing Then Exit Sub
        If CustomEdgeBoreListAddon Is Nothing Then Exit Sub
        If CustomEdgeBoreShipListAddon Is Nothing Then Exit Sub
        If CustomEdgeBoreLeadTime Is Nothing Then Exit Sub

        Dim CurrentValue As String
        Dim ApprovalValue As String
        Dim CurrentUserTimeStamp As String

        CurrentValue = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Edge Bore", True, "")

        ' Only "Custom Edge Bore" opens the group. Other answers fall through to validation with
        ' no visibility change.
        If CurrentValue = "Custom Edge Bore" Then
            CustomEdgeBore.Visible = True

            If CC_IsInternal(SourceWindow) Then
                CustomEdgeBoreApproval.Visible = True

                ApprovalValue = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Custom Edge Bore Approval", True, "")

                ' As in the deadlock routine, this test is on the approver question, which the
                ' guard above already checked.
                If CustomEdgeBoreApprovedBy IsNot Nothing Then
                    CurrentUserTimeStamp = CustomEdgeBoreApprovedBy.CurrentStringValue
                    If ApprovalValue = "Yes" Then
                        CustomEdgeBoreApprovedBy.Visible = True
                        CustomEdgeBoreApprovedBy.Locked = True
                        CustomEdgeBoreApprovedBy.CommonLocked = CommonLock.agsLocked
                        ' The stamp is written only when the field is blank, so re-running with
                        ' "Yes" keeps the first stamp.
                        If CurrentUserTimeStamp = "" Then CustomEdgeBoreApprovedBy.CurrentStringValue = CustomString("ReturnUserTimeStamp", SourceWindow.ParentCommon, SourceWindow)

                        CustomEdgeBoreApprovedByNotes.Visible = True
                        CustomEdgeBoreApprovedByNotes.Locked = False
                        CustomEdgeBoreApprovedByNotes.CommonLocked = CommonLock.agsUnlocked

                        CustomEdgeBoreListAddon.Visible = True
                        CustomEdgeBoreShipListAddon.Visible = True
                        CustomEdgeBoreLeadTime.Visible = True
                    End If
                End If

            Else

                ' The non-internal "Yes" shows the approver and notes locked. The add-ons stay as
                ' they are.
                If GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Custom Edge Bore Approval", False, "") = "Yes" Then
                    CustomEdgeBoreApprovedBy.Visible = True
                    CustomEdgeBoreApprovedBy.Locked = True
                    CustomEdgeBoreApprovedBy.CommonLocked = CommonLock.agsLocked

                    CustomEdgeBoreApprovedByNotes.Visible = True
                    CustomEdgeBoreApprovedByNotes.Locked = True
                    CustomEdgeBoreApprovedByNotes.CommonLocked = CommonLock.agsLocked
                End If

            End If

        End If

        ' Validation runs on every call that passed the guard.
        ValidateCurrentQuestion(CustomEdgeBore, Nothing)
        ValidateCurrentQuestion(CustomEdgeBoreApproval, Nothing)
        ValidateCurrentQuestion(CustomEdgeBoreApprovedBy, Nothing)
        ValidateCurrentQuestion(CustomEdgeBoreApprovedByNotes, Nothing)
        ValidateCurrentQuestion(CustomEdgeBoreListAddon, Nothing)
        ValidateCurrentQuestion(CustomEdgeBoreShipListAddon, Nothing)
        ValidateCurrentQuestion(CustomEdgeBoreLeadTime, Nothing)
    End Sub

    ''' <summary>
    ''' Same flow as the deadlock routine for the "Mortise" selector and the "Custom Mortise
    ''' Approval" answer, including clearing the stamp when approval is "No".
    ''' </summary>
    Private Sub Filter_CustomMortiseQuestion(ByVal SourceWindow As AWindow, _
                                             ByRef CustomMortise As Question, _
                                             ByRef CustomMortiseApproval As Question, _
                                             ByRef CustomMortiseApprovedBy As Question, _
                                             ByRef CustomMortiseApprovedByNotes As Question, _
                                             ByRef CustomMortiseListAddon As Question, _
                                             ByRef CustomMortiseShipListAddon As Question, _
                                             ByRef CustomMortiseLeadTime As Question)

        ' Returns before validation if any of the seven questions is missing.
        If CustomMortise Is Nothing Then Exit Sub
        If CustomMortiseApproval Is Nothing Then Exit Sub
        If CustomMortiseApprovedBy Is Nothing Then Exit Sub
        If CustomMortiseApprovedByNotes Is Nothing Then Exit Sub
        If CustomMortiseListAddon Is Nothing Then Exit Sub
        If CustomMortiseShipListAddon Is Nothing Then Exit Sub
        If CustomMortiseLeadTime Is Nothing Then Exit Sub

        Dim CurrentValue As String
        Dim ApprovalValue As String
        Dim CurrentUserTimeStamp As String

        CurrentValue = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Mortise", True, "")

        ' The selector must read exactly "Custom Mortise".
        If CurrentValue = "Custom Mortise" Then
            CustomMortise.Visible = True

            If CC_IsInternal(SourceWindow) Then
                CustomMortiseApproval.Visible = True

                ApprovalValue = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Custom Mortise Approval", True, "")

                ' Always reached on the internal path, since the guard already rejected a missing
                ' approver question.
                If CustomMortiseApprovedBy IsNot Nothing Then
                    CurrentUserTimeStamp = CustomMortiseApprovedBy.CurrentStringValue

                    If ApprovalValue = "Yes" Then
                        CustomMortiseApprovedBy.Visible = True
                        CustomMortiseApprovedBy.Locked = True
                        CustomMortiseApprovedBy.CommonLocked = CommonLock.agsLocked
                        ' The first "Yes" with a blank field writes the user timestamp. Later
                        ' calls keep it until a "No" clears it.
                        If CurrentUserTimeStamp = "" Then CustomMortiseApprovedBy.CurrentStringValue = CustomString("ReturnUserTimeStamp", SourceWindow.ParentCommon, SourceWindow)

                        CustomMortiseApprovedByNotes.Visible = True
                        CustomMortiseApprovedByNotes.Locked = False
                        CustomMortiseApprovedByNotes.CommonLocked = CommonLock.agsUnlocked

                        CustomMortiseListAddon.Visible = True
                        CustomMortiseShipListAddon.Visible = True
                        CustomMortiseLeadTime.Visible = True

                    ElseIf ApprovalValue = "No" Then

                        ' Blanking the stamp here means the next "Yes" records a new approver and
                        ' time.
                        CustomMortiseApprovedBy.CurrentStringValue = ""
                    End If
                End If

            Else

                ' Non-internal "Yes": approver and notes are shown read-only, and the stamp is
                ' displayed but not written.
                If GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Custom Mortise Approval", False, "") = "Yes" Then
                    CustomMortiseApprovedBy.Visible = True
                    CustomMortiseApprovedBy.Locked = True
                    CustomMortiseApprovedBy.CommonLocked = CommonLock.agsLocked

                    CustomMortiseApprovedByNotes.Visible = True
                    CustomMortiseApprovedByNotes.Locked = True
                    CustomMortiseApprovedByNotes.CommonLocked = CommonLock.agsLocked
                End If

            End If

        End If

        ' Validation covers all seven questions even when the group stayed hidden.
        ValidateCurrentQuestion(CustomMortise, Nothing)
        ValidateCurrentQuestion(CustomMortiseApproval, Nothing)
        ValidateCurrentQuestion(CustomMortiseApprovedBy, Nothing)
        ValidateCurrentQuestion(CustomMortiseApprovedByNotes, Nothing)
        ValidateCurrentQuestion(CustomMortiseListAddon, Nothing)
        ValidateCurrentQuestion(CustomMortiseShipListAddon, Nothing)
        ValidateCurrentQuestion(CustomMortiseLeadTime, Nothing)
    End Sub

    ''' <summary>
    ''' Same flow as the deadlock and mortise routines for the "Strike Type" selector and the
    ''' "Custom Strike Approval" answer, including clearing the stamp on "No".
    ''' </summary>
    Private Sub Filter_CustomStrikeQuestion(ByVal SourceWindow As AWindow, _
                                            ByRef CustomStrike As Question, _
                                            ByRef CustomStrikeApproval As Question, _
                                            ByRef CustomStrikeApprovedBy As Question, _
                                            ByRef CustomStrikeApprovedByNotes As Question, _
                                            ByRef CustomStrikeListAddon As Question, _
                                            ByRef CustomStrikeShipListAddon As Question, _
                                            ByRef CustomStrikeLeadTime As Question)
        ' Any missing question aborts the routine before validation.
        If CustomStrike Is Nothing Then Exit Sub
        If CustomStrikeApproval Is Nothing Then Exit Sub
        If CustomStrikeApprovedBy Is Nothing Then Exit Sub
        If CustomStrikeApprovedByNotes Is Nothing Then Exit Sub
        If CustomStrikeListAddon Is Nothing Then Exit Sub
        If CustomStrikeShipListAddon Is Nothing Then Exit Sub
        If CustomStrikeLeadTime Is Nothing Then Exit Sub

        Dim CurrentValue As String
        Dim ApprovalValue As String
        Dim CurrentUserTimeStamp As String

        CurrentValue = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Strike Type", True, "")

        ' Only the exact answer "Custom Strike" opens the group.
        If CurrentValue = "Custom Strike" Then
            CustomStrike.Visible = True

            If CC_IsInternal(SourceWindow) Then
                CustomStrikeApproval.Visible = True

                ApprovalValue = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Custom Strike Approval", True, "")

                ' The approval value may be Nothing here. In that case neither comparison matches
                ' and no field changes.
                If CustomStrikeApprovedBy IsNot Nothing Then
                    CurrentUserTimeStamp = CustomStrikeApprovedBy.CurrentStringValue
                    If ApprovalValue = "Yes" Then
                        CustomStrikeApprovedBy.Visible = True
                        CustomStrikeApprovedBy.Locked = True
                        CustomStrikeApprovedBy.CommonLocked = CommonLock.agsLocked
                        ' The stamp is written only when blank, so repeated "Yes" calls keep the
                        ' first approver and time.
                        If CurrentUserTimeStamp = "" Then CustomStrikeApprovedBy.CurrentStringValue = CustomString("ReturnUserTimeStamp", SourceWindow.ParentCommon, SourceWindow)

                        CustomStrikeApprovedByNotes.Visible = True
                        CustomStrikeApprovedByNotes.Locked = False
                        CustomStrikeApprovedByNotes.CommonLocked = CommonLock.agsUnlocked

                        CustomStrikeListAddon.Visible = True
                        CustomStrikeShipListAddon.Visible = True
                        CustomStrikeLeadTime.Visible = True
                    ElseIf ApprovalValue = "No" Then


                        ' A "No" empties the stamp, so a later "Yes" records a new one.
                        CustomStrikeApprovedBy.CurrentStringValue = ""
                    End If
                End If
            Else

                ' Non-internal path: locks and shows the approver and notes on "Yes", and never
                ' reveals the add-ons.
                If GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Custom Strike Approval", False, "") = "Yes" Then
                    CustomStrikeApprovedBy.Visible = True
                    CustomStrikeApprovedBy.Locked = True
                    CustomStrikeApprovedBy.CommonLocked = CommonLock.agsLocked

                    CustomStrikeApprovedByNotes.Visible = True
                    CustomStrikeApprovedByNotes.Locked = True
                    CustomStrikeApprovedByNotes.CommonLocked = CommonLock.agsLocked
                End If

            End If

        End If

        ' Every call that passed the guard ends by validating all seven strike questions.
        ValidateCurrentQuestion(CustomStrike, Nothing)
        ValidateCurrentQuestion(CustomStrikeApproval, Nothing)
        ValidateCurrentQuestion(CustomStrikeApprovedBy, Nothing)
        ValidateCurrentQuestion(CustomStrikeApprovedByNotes, Nothing)
        ValidateCurrentQuestion(CustomStrikeListAddon, Nothing)
        ValidateCurrentQuestion(CustomStrikeShipListAddon, Nothing)
        ValidateCurrentQuestion(CustomStrikeLeadTime, Nothing)
    End Sub

#End Region

#End Region

End Class
