' Drives the visibility, locking and validation of four groups of custom-choice questions on the
' "Species-Finish-Color" page of a window: custom species, custom exterior coating color, custom
' extension jamb color and custom GIA bar color. Validate_Species_CustomSpeciesQuestion reveals
' the custom species question when any of the listed species answers is "Custom".
' FilterCustomSpecies then branches on that question's Visible flag, so it sees the reveal only if
' the validator ran earlier in the same pass. The coating color and extension jamb filters
' likewise branch on the Visible flag of their lead question, which nothing in these methods sets,
' while the GIA filter decides visibility itself from the bar color answer. Each filter splits on
' CC_IsInternal: internal users get an editable approval flow that stamps the approver, and others
' see an approved result locked read-only. No method here ever sets Visible to False, and each one
' ends by passing its questions to ValidateCurrentQuestion.
Partial Public Class WindowQuestionFiltering_Species_Finish_Color
    Inherits VSAPKLibrary

#Region "Validation Events"

#Region "Sash"

#Region "Species"

#Region "Custom Species Question"

    ''' <summary>
    ''' Shows the custom species question when any of the sixteen species answers below is "Custom".
    ''' It marks the question as requiring all units in the window set to be selected only when the
    ''' extension jamb &amp; head and/or seat board species answer is "Custom".
    ''' </summary>
    Private Sub Validate_Species_CustomSpeciesQuestion(ByVal SourceWindow As ParadigmPlus.AWindow,
                                                       ByRef CustomSpecies As ParadigmPlus.Question)
        ' A missing question ends the call before ValidateCurrentQuestion, so nothing is validated
        ' on that pass.
        If CustomSpecies Is Nothing Then Exit Sub

        Dim ShowCustomSpeciesQuestion As Boolean = False
        Dim CustomSpeciesApprovalAnswer As String
        ' VB's Or does not short-circuit, so all sixteen lookups run on every call, even after an
        ' earlier one has matched.
        If GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Species", True) = "Custom" _
            Or GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Sash Species", True) = "Custom" _
            Or GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Frame Species", True) = "Custom" _
            Or GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Basic 4-9/16 Jamb Species", True) = "Custom" _
            Or GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Blindstop Species", True) = "Custom" _
            Or GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Inside 1/2 Head Jamb Species", True) = "Custom" _
            Or GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Inside Stops Species", True) = "Custom" _
            Or GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Outside Jamb Filler Species", True) = "Custom" _
            Or GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Extension Jamb Species", True) = "Custom" _
            Or GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Casing/Accessories Species", True) = "Custom" _
            Or GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Casing/Accessories Species", True) = "Custom" _
            Or GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Stop Species", True) = "Custom" _
            Or GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Pocket Filler Species", True) = "Custom" _
            Or GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Frame Nosing Cover Species", True) = "Custom" _
            Or GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Extension Jamb & Head and/or Seat Board Species", True) = "Custom" _
            Or GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Screen Species", True) = "Custom" Then

            ShowCustomSpeciesQuestion = True
        End If
        ' This repeats the lookup from the fifteenth condition above, so the requirement flag
        ' depends on that one answer only. For example, Sash Species "Custom" on its own shows the
        ' question but leaves RequireAllUnitsInWindowSetSelected untouched.
        CustomSpeciesApprovalAnswer = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Extension Jamb & Head and/or Seat Board Species", True)

        ' Visible and the requirement flag are only ever turned on here; when no answer is
        ' "Custom", both keep whatever value the question already had.
        If ShowCustomSpeciesQuestion Then
            CustomSpecies.Visible = True
            If CustomSpeciesApprovalAnswer = "Custom" Then
                CustomSpecies.RequireAllUnitsInWindowSetSelected = True
            End If
        End If
        ' Runs whether or not the question was shown.
        Call ValidateCurrentQuestion(CustomSpecies)
    End Sub

#End Region

#End Region

#Region "Exterior Coating Color"

#Region "Custom Exterior Coating Color Questions"

#Region "Custom Exterior Coating Color"

    ''' <summary>
    ''' Works only on a custom species question that is already visible. It shows and fills the
    ''' approval, approver, notes, vendor, quote, list add-on, ship list add-on and lead-time
    ''' questions according to the user type and the "Custom Species Approval" answer. It reads
    ''' CustomSpecies.Visible instead of re-checking the species answers, so its result follows
    ''' whatever Validate_Species_CustomSpeciesQuestion left in that flag.
    ''' </summary>
    Private Sub FilterCustomSpecies(ByVal SourceWindow As ParadigmPlus.Window,
                            ByRef CustomSpecies As ParadigmPlus.Question,
                            ByRef CustomSpeciesApproval As ParadigmPlus.Question,
                            ByRef CustomSpeciesApprovedBy As ParadigmPlus.Question,
                            ByRef CustomSpeciesApprovedByNotes As ParadigmPlus.Question,
                            ByRef CustomSpeciesVendor As ParadigmPlus.Question,
                            ByRef CustomSpeciesVendorQuote As ParadigmPlus.Question,
                            ByRef CustomSpeciesListAddon As ParadigmPlus.Question,
                            ByRef CustomSpeciesShipListAddon As ParadigmPlus.Question,
                            ByRef CustomSpeciesLeadTime As ParadigmPlus.Question)
        ' All nine questions are required. If any one is missing, the method returns before the
        ' validation calls at the end, so none of them is validated on that pass. The ByRef
        ' parameters are never reassigned, so the caller's references are unchanged.
        If CustomSpecies Is Nothing Then Exit Sub
        If CustomSpeciesApproval Is Nothing Then Exit Sub
        If CustomSpeciesApprovedBy Is Nothing Then Exit Sub
        If CustomSpeciesApprovedByNotes Is Nothing Then Exit Sub
        If CustomSpeciesVendor Is Nothing Then Exit Sub
        If CustomSpeciesVendorQuote Is Nothing Then Exit Sub
        If CustomSpeciesListAddon Is Nothing Then Exit Sub
        If CustomSpeciesShipListAddon Is Nothing Then Exit Sub
        If CustomSpeciesLeadTime Is Nothing Then Exit Sub


        ' When the custom species question is hidden, none of the dependent questions is changed,
        ' but all of them are still validated below.
        If CustomSpecies.Visible Then
            Dim CustomSpeciesApprovalAnswer As String
            Dim CustomSpeciesApprovedByAnswer As String

            ' Internal users work the approval itself; other users only see the outcome of an
            ' approval already recorded.
            If CC_IsInternal(SourceWindow) Then
                CustomSpeciesApproval.Visible = True

                ' The final argument is True here and False in the non-internal lookup further
                ' down.
                CustomSpeciesApprovalAnswer = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Custom Species Approval", True)
                If CustomSpeciesApprovedBy IsNot Nothing Then
                    CustomSpeciesApprovedByAnswer = CustomSpeciesApprovedBy.CurrentStringValue
                    ' Only "Yes" and "No" have effects. Any other answer, including an empty one,
                    ' leaves the approver text and the detail questions as they were.
                    If CustomSpeciesApprovalAnswer = "Yes" Then
                        CustomSpeciesApprovedBy.Visible = True
                        CustomSpeciesApprovedBy.Locked = True
                        CustomSpeciesApprovedBy.CommonLocked = ParadigmPlus.CommonLock.Locked
                        ' The approver field is locked against edits and filled from the
                        ' "ReturnUserTimeStamp" custom string only while it is empty, so the first
                        ' stamp is kept on later passes. For example, a first pass with "Yes" and
                        ' a blank approver writes the stamp; a second pass finds the field
                        ' non-empty and keeps it.
                        If CustomSpeciesApprovedByAnswer = "" Then CustomSpeciesApprovedBy.CurrentStringValue = CustomString("ReturnUserTimeStamp", SourceWindow.ParentCommon, SourceWindow)
                        CustomSpeciesApprovedByNotes.Visible = True
                        ' Notes stay editable for internal users, unlike the locked notes shown to
                        ' other users.
                        CustomSpeciesApprovedByNotes.Locked = False
                        CustomSpeciesApprovedByNotes.CommonLocked = ParadigmPlus.CommonLock.Unlocked

                        ' Vendor, quote, list add-on, ship list add-on and lead time appear only
                        ' after a "Yes" in the internal branch; the non-internal branch never
                        ' shows them.
                        CustomSpeciesVendor.Visible = True
                        CustomSpeciesVendorQuote.Visible = True
                        CustomSpeciesListAddon.Visible = True
                        CustomSpeciesShipListAddon.Visible = True
                        CustomSpeciesLeadTime.Visible = True
                    ElseIf CustomSpeciesApprovalAnswer = "No" Then
                        ' Clearing the approver on "No" means that a later change back to "Yes"
                        ' writes a fresh stamp.
                        CustomSpeciesApprovedBy.CurrentStringValue = ""
                    End If
                End If
            Else
                ' Non-internal users never see the approval question. On "Yes" they get the
                ' approver and notes questions locked at both levels, and nothing is filled in for
                ' them.
                If GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Custom Species Approval", False) = "Yes" Then
                    CustomSpeciesApprovedBy.Visible = True
                    CustomSpeciesApprovedBy.Locked = True
                    CustomSpeciesApprovedBy.CommonLocked = ParadigmPlus.CommonLock.Locked
                    CustomSpeciesApprovedByNotes.Visible = True
                    CustomSpeciesApprovedByNotes.Locked = True
                    CustomSpeciesApprovedByNotes.CommonLocked = ParadigmPlus.CommonLock.Locked
                End If
            End If
        End If

        ' Validation runs on every pass that gets past the null checks, whether or not the
        ' questions are visible. CustomSpecies is not in this list because
        ' Validate_Species_CustomSpeciesQuestion validates it.
        Call ValidateCurrentQuestion(CustomSpeciesApproval)
        Call ValidateCurrentQuestion(CustomSpeciesApprovedBy)
        Call ValidateCurrentQuestion(CustomSpeciesApprovedByNotes)
        Call ValidateCurrentQuestion(CustomSpeciesVendor)
        Call ValidateCurrentQuestion(CustomSpeciesVendorQuote)
        Call ValidateCurrentQuestion(CustomSpeciesListAddon)
        Call ValidateCurrentQuestion(CustomSpeciesShipListAddon)
        Call ValidateCurrentQuestion(CustomSpeciesLeadTime)
    End Sub

    ''' <summary>
    ''' Runs the same approval flow as FilterCustomSpecies for the custom exterior coating color
    ''' group, with a color-code question in place of the list and ship list add-ons. It acts only
    ''' when CustomExteriorCoatingColor is already visible on entry.
    ''' </summary>
    Private Sub FilterCustomExteriorCoatingColor(ByVal SourceWindow As ParadigmPlus.Window,
                                                 ByRef CustomExteriorCoatingColor As ParadigmPlus.Question,
                                                 ByRef CustomExteriorCoatingColorApproval As ParadigmPlus.Question,
                                                 ByRef CustomExteriorCoatingColorApprovedBy As ParadigmPlus.Question,
                                                 ByRef CustomExteriorCoatingColorApprovedByNotes As ParadigmPlus.Question,
                                                 ByRef CustomExteriorCoatingColorVendor As ParadigmPlus.Question,
                                                 ByRef CustomExteriorCoatingColorVendorQuote As ParadigmPlus.Question,
                                                 ByRef customExteriorCoatingColorCode As ParadigmPlus.Question,
                                                 ByRef CustomExteriorCoatingColorLeadTime As ParadigmPlus.Question)
        ' If any of the eight questions is missing, the call ends before any change or validation.
        If CustomExteriorCoatingColor Is Nothing Then Exit Sub
        If CustomExteriorCoatingColorApproval Is Nothing Then Exit Sub

        If CustomExteriorCoatingColorApprovedBy Is Nothing Then Exit Sub
        If CustomExteriorCoatingColorApprovedByNotes Is Nothing Then Exit Sub
        If CustomExteriorCoatingColorVendor Is Nothing Then Exit Sub
        If CustomExteriorCoatingColorVendorQuote Is Nothing Then Exit Sub
        If customExteriorCoatingColorCode Is Nothing Then Exit Sub
        If CustomExteriorCoatingColorLeadTime Is Nothing Then Exit Sub


        ' When the lead question is hidden, the dependent questions are left unchanged but still
        ' validated.
        If CustomExteriorCoatingColor.Visible Then
            Dim CustomExteriorCoatingColorApprovalAnswer As String
            Dim CustomExteriorCoatingColorApprovedByAnswer As String


            ' Internal users edit the approval; other users only see an approval already answered
            ' "Yes".
            If CC_IsInternal(SourceWindow) Then
                CustomExteriorCoatingColorApproval.Visible = True

                CustomExteriorCoatingColorApprovalAnswer = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Custom Exterior Coating Color Approval", True)
                If CustomExteriorCoatingColorApprovedBy IsNot Nothing Then
                    CustomExteriorCoatingColorApprovedByAnswer = CustomExteriorCoatingColorApprovedBy.CurrentStringValue
                    If CustomExteriorCoatingColorApprovalAnswer = "Yes" Then
                        CustomExteriorCoatingColorApprovedBy.Visible = True
                        CustomExteriorCoatingColorApprovedBy.Locked = True
                        CustomExteriorCoatingColorApprovedBy.CommonLocked = ParadigmPlus.CommonLock.Locked
                        ' The approver is stamped only while empty, so the first stamp survives
                        ' later passes. A "No" answer clears it, so a renewed "Yes" stamps again.
                        If CustomExteriorCoatingColorApprovedByAnswer = "" Then CustomExteriorCoatingColorApprovedBy.CurrentStringValue = CustomString("ReturnUserTimeStamp", SourceWindow.ParentCommon, SourceWindow)

                        CustomExteriorCoatingColorApprovedByNotes.Visible = True
                        CustomExteriorCoatingColorApprovedByNotes.Locked = False
                        CustomExteriorCoatingColorApprovedByNotes.CommonLocked = ParadigmPlus.CommonLock.Unlocked

                        ' The color code question appears together with vendor, quote and lead
                        ' time, and only after an internal "Yes".
                        CustomExteriorCoatingColorVendor.Visible = True
                        CustomExteriorCoatingColorVendorQuote.Visible = True
                        customExteriorCoatingColorCode.Visible = True
                        CustomExteriorCoatingColorLeadTime.Visible = True
                    ElseIf CustomExteriorCoatingColorApprovalAnswer = "No" Then
                        CustomExteriorCoatingColorApprovedBy.CurrentStringValue = ""
                    End If
                End If
            Else
                ' On "Yes" for a non-internal user, the approver and notes questions are shown
                ' locked; the vendor, quote, code and lead-time questions keep their previous
                ' state.
                If GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Custom Exterior Coating Color Approval", False) = "Yes" Then
                    CustomExteriorCoatingColorApprovedBy.Visible = True
                    CustomExteriorCoatingColorApprovedBy.Locked = True
                    CustomExteriorCoatingColorApprovedBy.CommonLocked = ParadigmPlus.CommonLock.Locked
                    CustomExteriorCoatingColorApprovedByNotes.Visible = True
                    CustomExteriorCoatingColorApprovedByNotes.Locked = True
                    CustomExteriorCoatingColorApprovedByNotes.CommonLocked = ParadigmPlus.CommonLock.Locked
                End If
            End If
        End If

        ' CustomExteriorCoatingColor itself is not validated here, only its dependent questions.
        Call ValidateCurrentQuestion(CustomExteriorCoatingColorApproval)
        Call ValidateCurrentQuestion(CustomExteriorCoatingColorApprovedBy)
        Call ValidateCurrentQuestion(CustomExteriorCoatingColorApprovedByNotes)
        Call ValidateCurrentQuestion(CustomExteriorCoatingColorVendor)
        Call ValidateCurrentQuestion(CustomExteriorCoatingColorVendorQuote)
        Call ValidateCurrentQuestion(customExteriorCoatingColorCode)
        Call ValidateCurrentQuestion(CustomExteriorCoatingColorLeadTime)
    End Sub

    ''' <summary>
    ''' Extension jamb color version of the same flow, with the smallest set of detail questions:
    ''' vendor, quote and lead time, and no add-on or code questions. Like the coating color filter,
    ''' it acts only when its lead question is already visible on entry.
    ''' </summary>
    Private Sub FilterCustomExtensionJambColor(ByVal SourceWindow As ParadigmPlus.Window,
                                               ByRef CustomExtensionJambColor As ParadigmPlus.Question,
                                               ByRef CustomExtensionJambColorApproval As ParadigmPlus.Question,
                                               ByRef CustomExtensionJambColorApprovedBy As ParadigmPlus.Question,
                                               ByRef CustomExtensionJambColorApprovedByNotes As ParadigmPlus.Question,
                                               ByRef CustomExtensionJambColorVendor As ParadigmPlus.Question,
                                               ByRef CustomExtensionJambColorVendorQuote As ParadigmPlus.Question,
                                               ByRef CustomExtensionJambColorLeadTime As ParadigmPlus.Question)
        ' All seven questions are required before any change or validation happens.
        If CustomExtensionJambColor Is Nothing Then Exit Sub
        If CustomExtensionJambColorApproval Is Nothing Then Exit Sub
        If CustomExtensionJambColorApprovedBy Is Nothing Then Exit Sub
        If CustomExtensionJambColorApprovedByNotes Is Nothing Then Exit Sub
        If CustomExtensionJambColorVendor Is Nothing Then Exit Sub
        If CustomExtensionJambColorVendorQuote Is Nothing Then Exit Sub
        If CustomExtensionJambColorLeadTime Is Nothing Then Exit Sub


        If CustomExtensionJambColor.Visible Then
            Dim CustomExtensionJambColorApprovalAnswer As String
            Dim CustomExtensionJambColorApprovedByAnswer As String

            ' The split between internal and other users matches the other groups; only the
            ' internal side reads the approval answer with True.
            If CC_IsInternal(SourceWindow) Then
                CustomExtensionJambColorApproval.Visible = True

                CustomExtensionJambColorApprovalAnswer = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Custom Extension Jamb Color Approval", True)
                If CustomExtensionJambColorApprovedBy IsNot Nothing Then
                    CustomExtensionJambColorApprovedByAnswer = CustomExtensionJambColorApprovedBy.CurrentStringValue
                    If CustomExtensionJambColorApprovalAnswer = "Yes" Then
                        CustomExtensionJambColorApprovedBy.Visible = True
                        CustomExtensionJambColorApprovedBy.Locked = True
                        CustomExtensionJambColorApprovedBy.CommonLocked = ParadigmPlus.CommonLock.Locked
                        ' Same stamping rule as the other groups: the approver is set only while
                        ' empty and is cleared below on "No".
                        If CustomExtensionJambColorApprovedByAnswer = "" Then CustomExtensionJambColorApprovedBy.CurrentStringValue = CustomString("ReturnUserTimeStamp", SourceWindow.ParentCommon, SourceWindow)
                        CustomExtensionJambColorApprovedByNotes.Visible = True
                        CustomExtensionJambColorApprovedByNotes.Locked = False
                        CustomExtensionJambColorApprovedByNotes.CommonLocked = ParadigmPlus.CommonLock.Unlocked

                        ' Vendor, quote and lead time become visible only after an internal
                        ' approval.
                        CustomExtensionJambColorVendor.Visible = True
                        CustomExtensionJambColorVendorQuote.Visible = True
                        CustomExtensionJambColorLeadTime.Visible = True
                    ElseIf CustomExtensionJambColorApprovalAnswer = "No" Then
                        CustomExtensionJambColorApprovedBy.CurrentStringValue = ""
                    End If
                End If
            Else
                ' Non-internal users get the approver and notes questions locked on "Yes";
                ' otherwise nothing changes.
                If GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Custom Extension Jamb Color Approval", False) = "Yes" Then
                    CustomExtensionJambColorApprovedBy.Visible = True
                    CustomExtensionJambColorApprovedBy.Locked = True
                    CustomExtensionJambColorApprovedBy.CommonLocked = ParadigmPlus.CommonLock.Locked
                    CustomExtensionJambColorApprovedByNotes.Visible = True
                    CustomExtensionJambColorApprovedByNotes.Locked = True
                    CustomExtensionJambColorApprovedByNotes.CommonLocked = ParadigmPlus.CommonLock.Locked
                End If
            End If
        End If

        ' The lead question CustomExtensionJambColor is not among the questions validated here.
        Call ValidateCurrentQuestion(CustomExtensionJambColorApproval)
        Call ValidateCurrentQuestion(CustomExtensionJambColorApprovedBy)
        Call ValidateCurrentQuestion(CustomExtensionJambColorApprovedByNotes)
        Call ValidateCurrentQuestion(CustomExtensionJambColorVendor)
        Call ValidateCurrentQuestion(CustomExtensionJambColorVendorQuote)
        Call ValidateCurrentQuestion(CustomExtensionJambColorLeadTime)
    End Sub

#End Region

#End Region

#Region "GIA Bar Color"

#Region "Custom GIA Bar Color Questions"

#Region "Custom GIA Bar Color"

    ''' <summary>
    ''' Unlike the other filters, this one decides its lead question's visibility itself from the
    ''' "Grids In Airspace Bar Color" answer, then runs the same approval flow with list and ship
    ''' list add-ons. Because it checks that answer directly, it does not depend on an earlier call
    ''' having set CustomGIABarColor.Visible.
    ''' </summary>
    Private Sub FilterCustomGIABarColor(ByVal SourceWindow As ParadigmPlus.Window,
                                        ByRef CustomGIABarColor As ParadigmPlus.Question,
                                        ByRef CustomGIABarColorApproval As ParadigmPlus.Question,
                                        ByRef CustomGIABarColorApprovedBy As ParadigmPlus.Question,
                                        ByRef CustomGIABarColorApprovedByNotes As ParadigmPlus.Question,
                                        ByRef CustomGIABarColorVendor As ParadigmPlus.Question,
                                        ByRef CustomGIABarColorVendorQuote As ParadigmPlus.Question,
                                        ByRef CustomGIABarColorListAddon As ParadigmPlus.Question,
                                        ByRef CustomGIABarColorShipListAddon As ParadigmPlus.Question,
                                        ByRef CustomGIABarColorLeadTime As ParadigmPlus.Question)
        ' There are nine required questions; if any one is missing, everything is skipped,
        ' including validation of CustomGIABarColor.
        If CustomGIABarColor Is Nothing Then Exit Sub
        If CustomGIABarColorApproval Is Nothing Then Exit Sub
        If CustomGIABarColorApprovedBy Is Nothing Then Exit Sub
        If CustomGIABarColorApprovedByNotes Is Nothing Then Exit Sub
        If CustomGIABarColorVendor Is Nothing Then Exit Sub
        If CustomGIABarColorVendorQuote Is Nothing Then Exit Sub
        If CustomGIABarColorListAddon Is Nothing Then Exit Sub
        If CustomGIABarColorShipListAddon Is Nothing Then Exit Sub
        If CustomGIABarColorLeadTime Is Nothing Then Exit Sub


        Dim GiaBarAnswer As String
        Dim CustomGIABarColorApprovalAnswer As String
        Dim CustomGIABarColorApprovedByAnswer As String


        ' Only an exact "Custom" reveals the group; any other value, including an empty one,
        ' leaves visibility as it was.
        GiaBarAnswer = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Grids In Airspace Bar Color", True)
        If GiaBarAnswer = "Custom" Then
            CustomGIABarColor.Visible = True
            ' Approval handling sits inside the "Custom" check, so with any other bar color
            ' nothing in the approval group changes.
            If CC_IsInternal(SourceWindow) Then
                CustomGIABarColorApproval.Visible = True
                CustomGIABarColorApprovalAnswer = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Custom GIA Bar Color Approval", True)
                If CustomGIABarColorApprovedBy IsNot Nothing Then
                    CustomGIABarColorApprovedByAnswer = CustomGIABarColorApprovedBy.CurrentStringValue
                    If CustomGIABarColorApprovalAnswer = "Yes" Then
                        CustomGIABarColorApprovedBy.Visible = True
                        CustomGIABarColorApprovedBy.Locked = True
                        CustomGIABarColorApprovedBy.CommonLocked = ParadigmPlus.CommonLock.Locked
                        ' The approver is stamped only when blank and is cleared on "No", the same
                        ' rule as in the other groups.
                        If CustomGIABarColorApprovedByAnswer = "" Then CustomGIABarColorApprovedBy.CurrentStringValue = CustomString("ReturnUserTimeStamp", SourceWindow.ParentCommon, SourceWindow)
                        CustomGIABarColorApprovedByNotes.Visible = True
                        CustomGIABarColorApprovedByNotes.Locked = False
                        CustomGIABarColorApprovedByNotes.CommonLocked = ParadigmPlus.CommonLock.Unlocked

                        CustomGIABarColorVendor.Visible = True
                        CustomGIABarColorVendorQuote.Visible = True
                        CustomGIABarColorListAddon.Visible = True
                        CustomGIABarColorShipListAddon.Visible = True
                        CustomGIABarColorLeadTime.Visible = True
                    ElseIf CustomGIABarColorApprovalAnswer = "No" Then
                        CustomGIABarColorApprovedBy.CurrentStringValue = ""
                    End If
                End If
            Else
                ' A non-internal "Yes" shows the approver and notes questions locked; the vendor,
                ' quote, add-on and lead-time questions keep their previous state.
                If GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Custom GIA Bar Color Approval", False) = "Yes" Then
                    CustomGIABarColorApprovedBy.Visible = True
                    CustomGIABarColorApprovedBy.Locked = True
                    CustomGIABarColorApprovedBy.CommonLocked = ParadigmPlus.CommonLock.Locked
                    CustomGIABarColorApprovedByNotes.Visible = True
                    CustomGIABarColorApprovedByNotes.Locked = True
                    CustomGIABarColorApprovedByNotes.CommonLocked = ParadigmPlus.CommonLock.Locked
                End If
            End If
        End If

        ' This is the only filter that also validates its lead question, in keeping with it being
        ' the only filter that sets that question's visibility.
        Call ValidateCurrentQuestion(CustomGIABarColor)
        Call ValidateCurrentQuestion(CustomGIABarColorApproval)
        Call ValidateCurrentQuestion(CustomGIABarColorApprovedBy)
        Call ValidateCurrentQuestion(CustomGIABarColorApprovedByNotes)
        Call ValidateCurrentQuestion(CustomGIABarColorVendor)
        Call ValidateCurrentQuestion(CustomGIABarColorVendorQuote)
        Call ValidateCurrentQuestion(CustomGIABarColorListAddon)
        Call ValidateCurrentQuestion(CustomGIABarColorShipListAddon)
        Call ValidateCurrentQuestion(CustomGIABarColorLeadTime)
    End Sub

#End Region


#End Region


#End Region

#End Region

#End Region

#End Region

End Class
