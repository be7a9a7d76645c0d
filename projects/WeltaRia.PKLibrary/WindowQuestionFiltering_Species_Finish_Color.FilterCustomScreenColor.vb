' Decides which follow-up questions for custom colors on the "Species-Finish-Color" tab are shown,
' locked and filled in. It covers four cases: screen color, screen finish color, extension jamb
' head/seat color and interior casing color. Each method null-checks its questions and tests a
' trigger, which is either a back-end answer or the Visible flag of a parent question. It then
' splits on CC_IsInternal: internal users get the approval question and an automatically stamped
' approver, while other users see the approver fields read-only once approval is "Yes". Every
' method ends by calling ValidateCurrentQuestion on its questions, and none of them sets Visible
' to False.
Option Strict Off
Option Explicit On

Imports System
Imports System.Math
Imports ZALDETIA.Foundation.Core
Imports ZALDETIA.Language
Imports ZALDETIA.Foundation.Controls
Imports WeltaRia.CommonLibrary
Imports WeltaRia.Interface
Imports WeltaRia.ClassLibrary
Imports WeltaRia.WindowClassLibrary
Imports WeltaRia.PK200.PK200Window
Imports WeltaRia.PK100Library

Partial Public Class WindowQuestionFiltering_Species_Finish_Color
    Inherits WeltaRia.VSAPKLibrary

#Region "'Resident' Window Question Filtering"


#Region "Main Screen Color"
    ''' <summary>
    ''' Shows the custom screen color question when Screen Color is a custom one ("Custom" or "1st"
    ''' to "5th Custom Color"), then the approval questions that follow it. Returns before any
    ''' change or validation if one of the null-checked questions is Nothing. This method only
    ''' ever sets Visible to True and never hides a question.
    ''' </summary>
    Private Sub FilterCustomScreenColor(ByVal SourceWindow As Window, ByRef CustomScreenColor As Question, ByRef FirstCustomExteriorMilenixColorCode As Question, _
                                        ByRef SecondCustomExteriorMilenixColorCode As Question, ByRef ThirdCustomExteriorMilenixColorCode As Question, ByRef FourthCustomExteriorMilenixColorCode As Question, ByRef FifthCustomExteriorMilenixColorCode As Question, _
                                        ByRef FirstCustomInteriorMilenixColorCode As Question, ByRef SecondCustomInteriorMilenixColorCode As Question, ByRef ThirdCustomInteriorMilenixCode As Question, ByRef FourthCustomInteriorMilenixCode As Question, ByRef FifthCustomInteriorMilenixCode As Question, _
                                        ByRef CustomScreenColorApproval As Question, ByRef CustomScreenColorApprovedBy As Question, ByRef CustomScreenColorApprovedByNotes As Question, ByRef CustomScreenColorVendor As Question, ByRef CustomScreenColorVendorQuote As Question, ByRef CustomScreenColorListAddon As Question, ByRef CustomScreenColorShipListAddon As Question, _
                                        ByRef CustomScreenColorLeadTime As Question)

        ' A missing question ends the method before the validation calls, so nothing is validated
        ' for a partial set. CustomScreenColorVendor, CustomScreenColorVendorQuote and
        ' CustomScreenColorLeadTime are not guarded here and can reach ValidateCurrentQuestion as
        ' Nothing.
        If FirstCustomExteriorMilenixColorCode Is Nothing Then Exit Sub
        If SecondCustomExteriorMilenixColorCode Is Nothing Then Exit Sub
        If ThirdCustomExteriorMilenixColorCode Is Nothing Then Exit Sub
        If FourthCustomExteriorMilenixColorCode Is Nothing Then Exit Sub
        If FifthCustomExteriorMilenixColorCode Is Nothing Then Exit Sub
        If FirstCustomInteriorMilenixColorCode Is Nothing Then Exit Sub
        If SecondCustomInteriorMilenixColorCode Is Nothing Then Exit Sub
        If ThirdCustomInteriorMilenixCode Is Nothing Then Exit Sub
        If FourthCustomInteriorMilenixCode Is Nothing Then Exit Sub
        If FifthCustomInteriorMilenixCode Is Nothing Then Exit Sub
        If CustomScreenColor Is Nothing Then Exit Sub
        If CustomScreenColorApproval Is Nothing Then Exit Sub
        If CustomScreenColorApprovedBy Is Nothing Then Exit Sub
        If CustomScreenColorApprovedByNotes Is Nothing Then Exit Sub
        If CustomScreenColorListAddon Is Nothing Then Exit Sub
        If CustomScreenColorShipListAddon Is Nothing Then Exit Sub

        'DETERMINE IF THE EXTERIOR OR THE INTERIOR MILENIX COLOR CODES ARE FILTERED
        Dim IsExteriorMilenixColorCodeDisplayed As Boolean = False
        ' OrElse stops at the first product test that returns True. The last two groups use And
        ' and Or, which evaluate both sides, and And binds tighter than Or. So the final group
        ' reads TiltTurn Or (TiltSlideDoor And 4500): a tilt-turn window gets the exterior set
        ' through it whatever CC_Is4500 returns, while a tilt-slide door also needs CC_Is4500.
        If CSSharedFunctions.CC_IsInswingCasement(SourceWindow) = True OrElse CSSharedFunctions.CC_IsInswingFrenchCasement(SourceWindow) = True OrElse CSSharedFunctions.CC_IsDoubleHung(SourceWindow) = True OrElse CSSharedFunctions.CC_IsSingleHung(SourceWindow) = True OrElse CSSharedFunctions.CC_IsDoubleHungBay(SourceWindow) = True OrElse CSSharedFunctions.CC_IsSingleHungBay(SourceWindow) = True OrElse CSSharedFunctions.CC_IsDoubleSlider(SourceWindow) = True OrElse CSSharedFunctions.CC_IsTripleSlider(SourceWindow) = True OrElse CSSharedFunctions.CC_IsSingleSlider(SourceWindow) = True OrElse CSSharedFunctions.CC_IsSingleSliding(SourceWindow) = True OrElse CSSharedFunctions.CC_IsDoubleSliding(SourceWindow) = True OrElse CSSharedFunctions.CC_IsTripleSliding(SourceWindow) = True OrElse CSSharedFunctions.CC_IsQuadSliding(SourceWindow) = True OrElse CSSharedFunctions.CC_IsForgentSlidingWindow(SourceWindow) = True OrElse CSSharedFunctions.CC_IsForgentTripleSlidingWindow(SourceWindow) = True OrElse CSSharedFunctions.CC_IsExteriorDoor(SourceWindow) = True OrElse CSSharedFunctions.CC_IsSlidingDoor(SourceWindow) = True OrElse CSSharedFunctions.CC_IsPocketWindow(SourceWindow) = True OrElse (CSSharedFunctions.CC_IsTiltTurn(SourceWindow) = True And CSSharedFunctions.CC_IsUltra(SourceWindow) = True) OrElse (CSSharedFunctions.CC_IsTiltTurn(SourceWindow) = True Or CSSharedFunctions.CC_IsTiltSlideDoor(SourceWindow) = True And CSSharedFunctions.CC_Is4500(SourceWindow) = True) Then

            ' Chooses the exterior set of Milenix color code questions; every other product type
            ' gets the interior set.
            IsExteriorMilenixColorCodeDisplayed = True
        End If

        ' Read once and reused by every comparison below, so the whole method works from one
        ' Screen Color answer.
        Dim ScreenColorValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Screen Color", True, "")

        ' Contains is a case-sensitive substring test, so "Custom" and each of "1st" to "5th
        ' Custom Color" pass. Any value without that exact text skips straight to validation and
        ' changes no visibility.
        If ScreenColorValue.Contains("Custom") Then
            CustomScreenColor.Visible = True

            ' Internal users get the editable approval flow. Anyone else only gets read-only
            ' approver fields, and only when approval is already "Yes".
            If CC_IsInternal(SourceWindow) Then
                CustomScreenColorApproval.Visible = True
                ' This is the same approval question the non-internal branch reads, but this
                ' lookup passes True as the fourth argument where that branch passes False.
                Dim CustomScreenColorApprovalValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Custom Screen Color Approval", True, "")

                ' VB evaluates Is Nothing before the = comparison, so this reads as
                ' CustomScreenColorApprovedBy IsNot Nothing.
                If CustomScreenColorApprovedBy Is Nothing = False Then
                    ' Captured before any write, so the stamp below is applied only when the field
                    ' was empty on entry. An existing approver value survives every later run of
                    ' this filter.
                    Dim CustomCustomScreenColorApprovedByPreviousStringValue As String = CustomScreenColorApprovedBy.CurrentStringValue

                    If CustomScreenColorApprovalValue = "Yes" Then
                        CustomScreenColorApprovedBy.Visible = True
                        CustomScreenColorApprovedBy.Locked = True
                        CustomScreenColorApprovedBy.CommonLocked = CommonLock.Locked_by_Filtering

                        ' Worked cycle: approval "Yes" with an empty field stores the CustomString
                        ' result. The next run sees a non-empty value and keeps it. Approval "No"
                        ' clears it in the ElseIf branch, and a later "Yes" stamps it again.
                        If CustomCustomScreenColorApprovedByPreviousStringValue = "" Then CustomScreenColorApprovedBy.CurrentStringValue = CustomString("ReturnUserTimeStamp", SourceWindow.ParentCommon, SourceWindow)

                        ' Notes stay editable for internal users once approved, whereas the
                        ' non-internal branch locks them.
                        CustomScreenColorApprovedByNotes.Visible = True
                        CustomScreenColorApprovedByNotes.Locked = False
                        CustomScreenColorApprovedByNotes.CommonLocked = CommonLock.Unlocked

                        ' Both add-on questions are shown only on the internal, approved path.
                        CustomScreenColorListAddon.Visible = True
                        CustomScreenColorShipListAddon.Visible = True

                        ' Which Milenix code question appears depends on the product group found
                        ' above and on the Screen Color value.
                        If IsExteriorMilenixColorCodeDisplayed = True Then 'Exterior

                            If ScreenColorValue = "Custom" Then CustomScreenColor.Visible = True

                            ' Equality here is exact, unlike the Contains test above. A value such
                            ' as "1st Custom Color" shows only the first exterior code question,
                            ' and plain "Custom" shows none of the numbered code questions.
                            If ScreenColorValue = "1st Custom Color" Then
                                CustomScreenColor.Visible = True
                                FirstCustomExteriorMilenixColorCode.Visible = True
                            End If
                            If ScreenColorValue = "2nd Custom Color" Then
                                CustomScreenColor.Visible = True
                                SecondCustomExteriorMilenixColorCode.Visible = True
                                SecondCustomInteriorMilenixColorCode.Visible = True
                            End If
                            If ScreenColorValue = "3rd Custom Color" Then
                                CustomScreenColor.Visible = True
                                ThirdCustomExteriorMilenixColorCode.Visible = True
                            End If
                            If ScreenColorValue = "4th Custom Color" Then
                                CustomScreenColor.Visible = True
                                FourthCustomExteriorMilenixColorCode.Visible = True
                            End If
                            If ScreenColorValue = "5th Custom Color" Then
                                CustomScreenColor.Visible = True
                                FifthCustomExteriorMilenixColorCode.Visible = True
                            End If

                        Else 'Interior
                            ' Same mapping as the exterior branch but onto the interior code
                            ' questions; "Custom" again maps to no numbered question.
                            If ScreenColorValue = "Custom" Then CustomScreenColor.Visible = True

                            If ScreenColorValue = "1st Custom Color" Then
                                FirstCustomInteriorMilenixColorCode.Visible = True
                            End If
                            If ScreenColorValue = "2nd Custom Color" Then
                                SecondCustomInteriorMilenixColorCode.Visible = True
                            End If
                            If ScreenColorValue = "3rd Custom Color" Then
                                ThirdCustomInteriorMilenixCode.Visible = True
                            End If
                            If ScreenColorValue = "4th Custom Color" Then
                                FourthCustomInteriorMilenixCode.Visible = True
                            End If
                            If ScreenColorValue = "5th Custom Color" Then
                                FifthCustomInteriorMilenixCode.Visible = True
                            End If

                        End If

                    ElseIf CustomScreenColorApprovalValue = "No" Then
                        ' Only an exact "No" clears the approver. Any other answer, including
                        ' none, leaves the value and its visibility untouched.
                        CustomScreenColorApprovedBy.CurrentStringValue = ""
                    End If
                End If
            Else
                ' On the non-internal path the approval question itself is not made visible, and
                ' the lookup passes False as the fourth argument.
                If GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Custom Screen Color Approval", False, "") = "Yes" Then
                    CustomScreenColorApprovedBy.Visible = True
                    CustomScreenColorApprovedBy.Locked = True
                    CustomScreenColorApprovedBy.CommonLocked = CommonLock.Locked_by_Filtering

                    CustomScreenColorApprovedByNotes.Visible = True
                    ' Both questions are locked with Locked_by_Filtering, so non-internal users
                    ' can see the approver and the notes but edit neither.
                    CustomScreenColorApprovedByNotes.Locked = True
                    CustomScreenColorApprovedByNotes.CommonLocked = CommonLock.Locked_by_Filtering
                End If
            End If
        End If

        ' Runs after every visibility and value change, so validation sees the final state. It
        ' runs even when Screen Color is not custom, but not when a guard above has exited early.
        ValidateCurrentQuestion(FirstCustomExteriorMilenixColorCode, Nothing)
        ValidateCurrentQuestion(SecondCustomExteriorMilenixColorCode, Nothing)
        ValidateCurrentQuestion(ThirdCustomExteriorMilenixColorCode, Nothing)
        ValidateCurrentQuestion(FourthCustomExteriorMilenixColorCode, Nothing)
        ValidateCurrentQuestion(FifthCustomExteriorMilenixColorCode, Nothing)

        ValidateCurrentQuestion(FirstCustomInteriorMilenixColorCode, Nothing)
        ValidateCurrentQuestion(SecondCustomInteriorMilenixColorCode, Nothing)
        ValidateCurrentQuestion(ThirdCustomInteriorMilenixCode, Nothing)
        ValidateCurrentQuestion(FourthCustomInteriorMilenixCode, Nothing)
        ValidateCurrentQuestion(FifthCustomInteriorMilenixCode, Nothing)

        ValidateCurrentQuestion(CustomScreenColor, Nothing)
        ValidateCurrentQuestion(CustomScreenColorApproval, Nothing)
        ValidateCurrentQuestion(CustomScreenColorApprovedBy, Nothing)
        ValidateCurrentQuestion(CustomScreenColorApprovedByNotes, Nothing)
        ' Vendor, vendor quote and lead time are validated here, but this method never makes them
        ' visible.
        ValidateCurrentQuestion(CustomScreenColorVendor, Nothing)
        ValidateCurrentQuestion(CustomScreenColorVendorQuote, Nothing)
        ValidateCurrentQuestion(CustomScreenColorListAddon, Nothing)
        ValidateCurrentQuestion(CustomScreenColorShipListAddon, Nothing)
        ValidateCurrentQuestion(CustomScreenColorLeadTime, Nothing)
    End Sub
#End Region

#Region "Custom Screen Finish Color"
    ''' <summary>
    ''' Follows the same approval flow as FilterCustomScreenColor but for the "Screen Finish Color"
    ''' answer. The trigger is an exact match on "Custom", there are no numbered code questions, and
    ''' lead time is the only extra question shown on approval. All five questions are null-guarded,
    ''' so any Nothing also skips validation.
    ''' </summary>
    Private Sub FilterCustomScreenFinishColor(ByVal SourceWindow As Window, ByRef CustomScreenFinishColor As Question, ByRef CustomScreenFinishColorApproval As Question, ByRef CustomScreenFinishColorApprovedBy As Question, ByRef CustomScreenFinishColorApprovedByNotes As Question, ByRef CustomScreenFinishColorLeadTime As Question)

        If CustomScreenFinishColor Is Nothing Then Exit Sub
        If CustomScreenFinishColorApproval Is Nothing Then Exit Sub
        If CustomScreenFinishColorApprovedBy Is Nothing Then Exit Sub
        If CustomScreenFinishColorApprovedByNotes Is Nothing Then Exit Sub
        If CustomScreenFinishColorLeadTime Is Nothing Then Exit Sub

        ' Exact equality, so only the value "Custom" starts this flow, unlike the Contains test
        ' used for Screen Color.
        If GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Screen Finish Color", True, "") = "Custom" Then
            CustomScreenFinishColor.Visible = True

            If CC_IsInternal(SourceWindow) Then
                CustomScreenFinishColorApproval.Visible = True
                ' Declared As Object, unlike the other methods. The comparisons with "Yes" and
                ' "No" below rely on Option Strict Off allowing a late-bound comparison.
                Dim CustomScreenFinishColorApprovalValue As Object = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Custom Screen Finish Color Approval", True, "")

                If CustomScreenFinishColorApprovedBy Is Nothing = False Then
                    Dim CustomScreenFinishColorApprovedByPreviousStringValue As String = CustomScreenFinishColorApprovedBy.CurrentStringValue

                    If CustomScreenFinishColorApprovalValue = "Yes" Then
                        CustomScreenFinishColorApprovedBy.Visible = True
                        CustomScreenFinishColorApprovedBy.Locked = True
                        CustomScreenFinishColorApprovedBy.CommonLocked = CommonLock.Locked_by_Filtering

                        ' Stamped only when the field is empty on entry, so the first approval's
                        ' stamp is kept across reruns until a "No" clears it.
                        If CustomScreenFinishColorApprovedByPreviousStringValue = "" Then CustomScreenFinishColorApprovedBy.CurrentStringValue = CustomString("ReturnUserTimeStamp", SourceWindow.ParentCommon, SourceWindow)

                        CustomScreenFinishColorApprovedByNotes.Visible = True
                        CustomScreenFinishColorApprovedByNotes.Locked = False
                        CustomScreenFinishColorApprovedByNotes.CommonLocked = CommonLock.Unlocked

                        ' Lead time appears only on the internal, approved path.
                        CustomScreenFinishColorLeadTime.Visible = True

                    ElseIf CustomScreenFinishColorApprovalValue = "No" Then
                        ' Clearing on "No" lets a later "Yes" write a fresh stamp. Any other
                        ' answer leaves the approver value alone.
                        CustomScreenFinishColorApprovedBy.CurrentStringValue = ""
                    End If
                End If
            Else
                ' Read-only display for non-internal users. Nothing is written to the approver
                ' field on this path.
                If GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Custom Screen Finish Color Approval", False, "") = "Yes" Then
                    CustomScreenFinishColorApprovedBy.Visible = True
                    CustomScreenFinishColorApprovedBy.Locked = True
                    CustomScreenFinishColorApprovedBy.CommonLocked = CommonLock.Locked_by_Filtering

                    CustomScreenFinishColorApprovedByNotes.Visible = True
                    CustomScreenFinishColorApprovedByNotes.Locked = True
                    CustomScreenFinishColorApprovedByNotes.CommonLocked = CommonLock.Locked_by_Filtering
                End If
            End If
        End If

        ' Validation runs whether or not the finish color is custom.
        ValidateCurrentQuestion(CustomScreenFinishColor, Nothing)
        ValidateCurrentQuestion(CustomScreenFinishColorApproval, Nothing)
        ValidateCurrentQuestion(CustomScreenFinishColorApprovedBy, Nothing)
        ValidateCurrentQuestion(CustomScreenFinishColorApprovedByNotes, Nothing)
        ValidateCurrentQuestion(CustomScreenFinishColorLeadTime, Nothing)
    End Sub
#End Region

#Region "Custom Extension Jamb Head Seat Color"
    ''' <summary>
    ''' Unlike the screen methods, this one is triggered by CustomHeadSeatColor.Visible rather than
    ''' by a back-end answer. Its result therefore depends on the visibility that question has at
    ''' the moment of the call, so calling it before that question's own filtering uses its earlier
    ''' state.
    ''' </summary>
    Private Sub FilterCustomExtensionJambHeadSeatColor(ByVal SourceWindow As Window, ByRef CustomHeadSeatColor As Question, ByRef CustomExtensionJambHeadSeatColorApproval As Question, ByRef CustomExtensionJambHeadSeatColorApprovedBy As Question, ByRef CustomExtensionJambHeadSeatColorApprovedByNotes As Question, ByRef CustomExtensionJambHeadSeatColorVendor As Question, ByRef CustomExtensionJambHeadSeatColorVendorQuote As Question, ByRef CustomExtensionJambHeadSeatColorLeadTime As Question)

        If CustomHeadSeatColor Is Nothing Then Exit Sub
        If CustomExtensionJambHeadSeatColorApproval Is Nothing Then Exit Sub
        If CustomExtensionJambHeadSeatColorApprovedBy Is Nothing Then Exit Sub
        If CustomExtensionJambHeadSeatColorApprovedByNotes Is Nothing Then Exit Sub
        If CustomExtensionJambHeadSeatColorVendor Is Nothing Then Exit Sub
        If CustomExtensionJambHeadSeatColorVendorQuote Is Nothing Then Exit Sub
        If CustomExtensionJambHeadSeatColorLeadTime Is Nothing Then Exit Sub

        ' If the parent question is hidden, no follow-up is shown, but the six follow-ups are
        ' still validated below.
        If CustomHeadSeatColor.Visible Then
            If CC_IsInternal(SourceWindow) Then
                CustomExtensionJambHeadSeatColorApproval.Visible = True
                Dim CustomExtensionJambHeadSeatColorApprovalValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Custom Jamb & Head/Seat Color Approval", True, "")

                If CustomExtensionJambHeadSeatColorApprovedBy Is Nothing = False Then
                    ' Captured before any change, so the stamp below is applied only to an
                    ' approver field that was empty on entry.
                    Dim CustomCustomExtensionJambHeadSeatColorApprovedByPreviousStringValue As String = CustomExtensionJambHeadSeatColorApprovedBy.CurrentStringValue

                    If CustomExtensionJambHeadSeatColorApprovalValue = "Yes" Then
                        CustomExtensionJambHeadSeatColorApprovedBy.Visible = True
                        CustomExtensionJambHeadSeatColorApprovedBy.Locked = True
                        CustomExtensionJambHeadSeatColorApprovedBy.CommonLocked = CommonLock.Locked_by_Filtering

                        If CustomCustomExtensionJambHeadSeatColorApprovedByPreviousStringValue = "" Then CustomExtensionJambHeadSeatColorApprovedBy.CurrentStringValue = CustomString("ReturnUserTimeStamp", SourceWindow.ParentCommon, SourceWindow)

                        CustomExtensionJambHeadSeatColorApprovedByNotes.Visible = True
                        CustomExtensionJambHeadSeatColorApprovedByNotes.Locked = False
                        CustomExtensionJambHeadSeatColorApprovedByNotes.CommonLocked = CommonLock.Unlocked

                        ' Vendor, vendor quote and lead time are shown together, and only after
                        ' internal approval.
                        CustomExtensionJambHeadSeatColorVendor.Visible = True
                        CustomExtensionJambHeadSeatColorVendorQuote.Visible = True
                        CustomExtensionJambHeadSeatColorLeadTime.Visible = True

                    ElseIf CustomExtensionJambHeadSeatColorApprovalValue = "No" Then
                        ' Clearing on "No" lets a later "Yes" write a fresh stamp.
                        CustomExtensionJambHeadSeatColorApprovedBy.CurrentStringValue = ""
                    End If
                End If
            Else
                ' Non-internal users never see the approval question; the approver and notes
                ' appear read-only only once it is "Yes".
                If GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Custom Jamb & Head/Seat Color Approval", False, "") = "Yes" Then
                    CustomExtensionJambHeadSeatColorApprovedBy.Visible = True
                    CustomExtensionJambHeadSeatColorApprovedBy.Locked = True
                    CustomExtensionJambHeadSeatColorApprovedBy.CommonLocked = CommonLock.Locked_by_Filtering

                    CustomExtensionJambHeadSeatColorApprovedByNotes.Visible = True
                    CustomExtensionJambHeadSeatColorApprovedByNotes.Locked = True
                    CustomExtensionJambHeadSeatColorApprovedByNotes.CommonLocked = CommonLock.Locked_by_Filtering
                End If
            End If
        End If

        'DO NOT check to see if the control is nothing here because the method prevents it if it is.
        ValidateCurrentQuestion(CustomExtensionJambHeadSeatColorApproval, Nothing)
        ' CustomHeadSeatColor itself is not among the questions validated by this method.
        ValidateCurrentQuestion(CustomExtensionJambHeadSeatColorApprovedBy, Nothing)
        ValidateCurrentQuestion(CustomExtensionJambHeadSeatColorApprovedByNotes, Nothing)
        ValidateCurrentQuestion(CustomExtensionJambHeadSeatColorVendor, Nothing)
        ValidateCurrentQuestion(CustomExtensionJambHeadSeatColorVendorQuote, Nothing)
        ValidateCurrentQuestion(CustomExtensionJambHeadSeatColorLeadTime, Nothing)
    End Sub
#End Region

#Region "Custom Interior Casing Color"
    ''' <summary>
    ''' Same structure as FilterCustomExtensionJambHeadSeatColor, keyed on
    ''' CustomInteriorCasingColor.Visible. The vendor question is passed ByVal, but the method only
    ''' sets its properties and never reassigns the parameter, so ByVal and ByRef behave the same
    ''' here.
    ''' </summary>
    Private Sub FilterCustomInteriorCasingColor(ByVal SourceWindow As Window, ByRef CustomInteriorCasingColor As Question, ByRef CustomInteriorCasingColorApproval As Question, ByRef CustomInteriorCasingColorApprovedBy As Question, ByRef CustomInteriorCasingColorApprovedByNotes As Question, ByVal CustomInteriorCasingColorVendor As Question, ByRef CustomInteriorCasingColorVendorQuote As Question, ByRef CustomInteriorCasingColorLeadTime As Question)

        If CustomInteriorCasingColor Is Nothing Then Exit Sub
        If CustomInteriorCasingColorApproval Is Nothing Then Exit Sub
        If CustomInteriorCasingColorApprovedBy Is Nothing Then Exit Sub
        If CustomInteriorCasingColorApprovedByNotes Is Nothing Then Exit Sub
        If CustomInteriorCasingColorVendor Is Nothing Then Exit Sub
        If CustomInteriorCasingColorVendorQuote Is Nothing Then Exit Sub
        If CustomInteriorCasingColorLeadTime Is Nothing Then Exit Sub

        ' The casing color question's visibility must already be decided when this runs. If it is
        ' hidden, the follow-ups keep their current state but are still validated.
        If CustomInteriorCasingColor.Visible Then
            If CC_IsInternal(SourceWindow) Then
                CustomInteriorCasingColorApproval.Visible = True
                Dim CustomInteriorCasingColorApprovalValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Custom Interior Casing Color Approval", True, "")

                If CustomInteriorCasingColorApprovedBy Is Nothing = False Then
                    ' Read before any write, so an existing approver value is never overwritten by
                    ' the stamp.
                    Dim CustomInteriorCasingColorApprovedByPreviousStringValue As String = CustomInteriorCasingColorApprovedBy.CurrentStringValue

                    If CustomInteriorCasingColorApprovalValue = "Yes" Then
                        CustomInteriorCasingColorApprovedBy.Visible = True
                        CustomInteriorCasingColorApprovedBy.Locked = True
                        CustomInteriorCasingColorApprovedBy.CommonLocked = CommonLock.Locked_by_Filtering

                        If CustomInteriorCasingColorApprovedByPreviousStringValue = "" Then CustomInteriorCasingColorApprovedBy.CurrentStringValue = CustomString("ReturnUserTimeStamp", SourceWindow.ParentCommon, SourceWindow)

                        CustomInteriorCasingColorApprovedByNotes.Visible = True
                        CustomInteriorCasingColorApprovedByNotes.Locked = False
                        CustomInteriorCasingColorApprovedByNotes.CommonLocked = CommonLock.Unlocked

                        ' These three questions are shown only on the internal, approved path.
                        CustomInteriorCasingColorVendor.Visible = True
                        CustomInteriorCasingColorVendorQuote.Visible = True
                        CustomInteriorCasingColorLeadTime.Visible = True

                    ElseIf CustomInteriorCasingColorApprovalValue = "No" Then
                        ' Only an exact "No" clears the approver value; its visibility and lock
                        ' are left as they were.
                        CustomInteriorCasingColorApprovedBy.CurrentStringValue = ""
                    End If
                End If
            Else
                ' Non-internal path: approver and notes are shown and locked by filtering, and no
                ' value is written.
                If GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Custom Interior Casing Color Approval", False, "") = "Yes" Then
                    CustomInteriorCasingColorApprovedBy.Visible = True
                    CustomInteriorCasingColorApprovedBy.Locked = True
                    CustomInteriorCasingColorApprovedBy.CommonLocked = CommonLock.Locked_by_Filtering

                    CustomInteriorCasingColorApprovedByNotes.Visible = True
                    CustomInteriorCasingColorApprovedByNotes.Locked = True
                    CustomInteriorCasingColorApprovedByNotes.CommonLocked = CommonLock.Locked_by_Filtering
                End If
            End If
        End If

        'DO NOT check to see if the control is nothing here because the method prevents it if it is.
        ValidateCurrentQuestion(CustomInteriorCasingColorApproval, Nothing)
        ' As in the jamb method, the trigger question is not validated here, only its six
        ' follow-ups.
        ValidateCurrentQuestion(CustomInteriorCasingColorApprovedBy, Nothing)
        ValidateCurrentQuestion(CustomInteriorCasingColorApprovedByNotes, Nothing)
        ValidateCurrentQuestion(CustomInteriorCasingColorVendor, Nothing)
        ValidateCurrentQuestion(CustomInteriorCasingColorVendorQuote, Nothing)
        ValidateCurrentQuestion(CustomInteriorCasingColorLeadTime, Nothing)
    End Sub
#End Region

#End Region

#Region "'Mulled' Window Question Filtering"

#End Region

#Region "'Mezzanine Stair Enclosure (MSE)' Window Question Filtering"

#End Region

End Class
