' Controls the Component Parts approval questions when the Keyed Alike answer is "Keyed to
' Customer Key". Back-end answers are read through CSSharedFunctions, and the path splits on
' CC_IsInternal. When approval reads "Yes", the internal path gives a locked approver field
' stamped via ReturnUserTimeStamp plus editable notes, while the other path shows both fields
' locked. All three questions are validated at the end.
Imports WeltaRia

Partial Public Class WindowQuestionFiltering_Unit
    Inherits VSAPKLibrary

#Region " Private Methodes "

#Region "Component Parts"

    Private Sub Filter_KeyedAlikeApproval(ByVal SourceWindow As AWindow, ByRef KeyedAlikeApproval As Question, ByRef KeyedAlikeApprovedBy As Question, ByRef KeyedAlikeApprovedByNotes As Question)
        ' All three questions are needed; if any is Nothing, the method returns before changing
        ' anything or validating.
        If KeyedAlikeApproval Is Nothing Then Exit Sub
        If KeyedAlikeApprovedBy Is Nothing Then Exit Sub
        If KeyedAlikeApprovedByNotes Is Nothing Then Exit Sub

        Dim KeyedAlike As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Keyed Alike", True, "")
        Dim KeyedAlikeApprovalValue As String
        Dim KeyedAlikeApprovedByTemp As String

        ' No branch sets Visible to False, so any other Keyed Alike value leaves the questions as
        ' they are and only validates them.
        If KeyedAlike = "Keyed to Customer Key" Then
            If CSSharedFunctions.CC_IsInternal(SourceWindow) Then
                KeyedAlikeApproval.Visible = True
                KeyedAlikeApprovalValue = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Keyed Alike Approval", True, "")
                If KeyedAlikeApprovalValue IsNot Nothing Then
                    KeyedAlikeApprovedByTemp = KeyedAlikeApprovedBy.CurrentStringValue
                    If KeyedAlikeApprovalValue = "Yes" Then
                        KeyedAlikeApprovedBy.Visible = True
                        KeyedAlikeApprovedBy.Locked = True
                        KeyedAlikeApprovedBy.CommonLocked = WeltaRia.CommonLock.Always

                        ' The stamp is written only while the field is empty, so an existing
                        ' approver value survives later runs.
                        If KeyedAlikeApprovedByTemp = "" Then
                            KeyedAlikeApprovedBy.CurrentStringValue = CSSharedFunctions.CustomString("ReturnUserTimeStamp", SourceWindow.ParentCommon, SourceWindow)
                        End If

                        KeyedAlikeApprovedByNotes.Visible = True
                        KeyedAlikeApprovedByNotes.Locked = False
                        KeyedAlikeApprovedByNotes.CommonLocked = WeltaRia.CommonLock.Never
                    End If
                End If
            Else
                ' This branch leaves KeyedAlikeApproval untouched and also locks the notes, making
                ' both follow-up fields read-only.
                If CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Keyed Alike Approval", False, "") = "Yes" Then
                    KeyedAlikeApprovedBy.Visible = True
                    KeyedAlikeApprovedBy.Locked = True
                    KeyedAlikeApprovedBy.CommonLocked = WeltaRia.CommonLock.Always
                    KeyedAlikeApprovedByNotes.Visible = True
                    KeyedAlikeApprovedByNotes.Locked = True
                    KeyedAlikeApprovedByNotes.CommonLocked = WeltaRia.CommonLock.Always
                End If
            End If
        End If

        ' Validation runs on every path that gets past the null checks, matching or not.
        ValidateCurrentQuestion(KeyedAlikeApproval, Nothing)
        ValidateCurrentQuestion(KeyedAlikeApprovedBy, Nothing)
        ValidateCurrentQuestion(KeyedAlikeApprovedByNotes, Nothing)
    End Sub

#End Region

#End Region

End Class
