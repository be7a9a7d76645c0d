''' <summary>
''' Turns answers on the configured windows into limitation entries and appends them to
''' Common.LimitationErrors. ValidateApproval walks every window. It clears grille stop types, works
''' out pricing and free-text approval statuses from back-end answer values, and copies a combined
''' status onto an approval-process answer. After the loop it adds note-level messages based on the
''' statuses the last windows left. The miles, hard-copy and RMA line number validators share one
''' pattern: each checks a visible question in every window, builds a message for the current
''' window, and adds a single Required limitation for the first window that fails. All working state
''' lives in locals, so nothing carries over from one call to the next.
''' </summary>
Public Class CalcLimitations
    Inherits GeneratedScript_CalcLimitations

#Region " Run Time Calculations "



    ''' <summary>
    ''' Statuses use four strings: "None Required", "Needs Approval", "Not Approved" and "Approved".
    ''' They are declared outside the window loop, so a status set by one window carries into the
    ''' next window unless that window overwrites it. Nothing is added when Common.Windows is
    ''' Nothing.
    ''' </summary>
    Private Sub ValidateApproval(ByVal Common As VSACommon)
        'This procedure checks to see if the window has approval questions on it
        'if so, it makes the correct approval visible
        'then it sets the appropriate limitation
        If Common.Windows Is Nothing Then Exit Sub
        Dim wdw As Window
        Dim blnPriceApproval As Boolean = False
        Dim ShowPriceLimit As Boolean
        Dim FreeText As String
        ' Only pricingAprovalStatus and freetextAprovalStatus are reassigned in this method; every
        ' other status keeps "None Required", so those never affect which answer the combined
        ' check below selects.
        Dim pricingAprovalStatus As String = "None Required"
        Dim freetextAprovalStatus As String = "None Required"
        Dim orderAprovalStatus As String = "None Required"
        Dim informationApprovStatus As String = "None Required"
        Dim pricingApprovChangeAprovalStatus As String = "None Required"
        Dim informationApprovChangeAprovalStatus As String = "None Required"
        Dim orderApprovChangeAprovalStatus As String = "None Required"
        Dim freeTextApprovChangeAprovalStatus As String = "None Required"
        Dim grilleAprovalStatus As String = "None Required"
        Dim limitMessage As String = "None Required"
        Dim specJobAprovalStatus As String = "None Required"
        Dim specJobApprovChangeAprovalStatus As String = "None Required"
        ShowPriceLimit = False
        Dim limit42 As Limitations
        Dim limit10 As Limitations
        Dim limit43 As Limitations
        Dim blnInternal As Boolean
        For Each wdw In Common.Windows
            ' The internal flag is recomputed for each window and decides which branch of each
            ' approval check runs below.
            blnInternal = CSSharedFunctions.CC_IsInternal(wdw)
            ' Every grille question on the window has its stop type reset to None on each run,
            ' whatever the approval outcome turns out to be.
            For Each theGrilleQuestion As GrilleQuestion In wdw.GrilleQuestionGroup.GrilleQuestions
                theGrilleQuestion.StopType = TormeVex.StopTypeEnum.None
            Next theGrilleQuestion

            ' The windowset name is read from the first window rather than the current one, so
            ' every window in the loop is judged by the same name. For these five forms, pricing
            ' becomes "Approved" only when the Internal Use approval answer is "Yes". Any other
            ' answer gives "Needs Approval" for internal and external users alike, so "Not
            ' Approved" is never produced here. Each window overwrites the status, so the last
            ' window decides it.
            If Common.Windows(0).ParentWindowset.Name = "Job Site Delivery Requirements / Form" Or _
            Common.Windows(0).ParentWindowset.Name = "Competitive Discount Request" Or _
            Common.Windows(0).ParentWindowset.Name = "Request For Drawings" Or _
            Common.Windows(0).ParentWindowset.Name = "Site Visit Request Form" Or _
            Common.Windows(0).ParentWindowset.Name = "Special Delivery Request Form" Then
                If (Not blnInternal And CSSharedFunctions.GetQuestionCurrentBackEndValue(wdw, "Internal Use", "Milenix Approval", False, "") <> "Yes") Then
                    pricingAprovalStatus = "Needs Approval"
                Else
                    ' user is internal or it is approved
                    If CSSharedFunctions.GetQuestionCurrentBackEndValue(wdw, "Internal Use", "Milenix Approval", False, "") = "Yes" Then
                        pricingAprovalStatus = "Approved"
                    Else
                        'Not Approved
                        pricingAprovalStatus = "Needs Approval"
                    End If
                End If
            End If
            ' Same rule as the block above for two further forms; both blocks test the same
            ' first-window name, so at most one of them applies on a run.
            If Common.Windows(0).ParentWindowset.Name = "Installation Consulting Form" Or _
            Common.Windows(0).ParentWindowset.Name = "On-Site Performance Testing Form" Then
                If (Not blnInternal And CSSharedFunctions.GetQuestionCurrentBackEndValue(wdw, "Internal Use", "Milenix Approval", False, "") <> "Yes") Then
                    pricingAprovalStatus = "Needs Approval"
                Else
                    ' user is internal or it is approved
                    If CSSharedFunctions.GetQuestionCurrentBackEndValue(wdw, "Internal Use", "Milenix Approval", False, "") = "Yes" Then
                        pricingAprovalStatus = "Approved"
                    Else
                        'Not Approved
                        pricingAprovalStatus = "Needs Approval"
                    End If
                End If
            End If
            ' The free-text status is set only when this answer is "Yes"; otherwise it keeps
            ' whatever an earlier window left.
            Dim PopupApprovAnswer As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(wdw, "Hand Samples", "Additional Unit Notes", True, "")
            If PopupApprovAnswer = "Yes" Then
                ' Unlike pricing, the result depends on the user. Approval "Yes" gives "Approved";
                ' otherwise an external user gets "Needs Approval" and an internal user gets "Not
                ' Approved". Example: an internal user with approval "No" skips this branch, fails
                ' the "Yes" test below, and ends at "Not Approved".
                If (Not blnInternal And CSSharedFunctions.GetQuestionCurrentBackEndValue(wdw, "Hand Samples", "Unit Notes Approval", False, "") <> "Yes") Then
                    freetextAprovalStatus = "Needs Approval"
                Else
                    ' user is internal or it is approved
                    If CSSharedFunctions.GetQuestionCurrentBackEndValue(wdw, "Hand Samples", "Unit Notes Approval", False, "") = "Yes" Then
                        freetextAprovalStatus = "Approved"
                    Else
                        'Not Approved
                        freetextAprovalStatus = "Not Approved"
                    End If
                End If
            End If

            ' The If/ElseIf chain ranks the statuses: all "None Required" first, then any "Not
            ' Approved", then any "Needs Approval", then any "Approved". Example: pricing
            ' "Approved" with free text "Needs Approval" selects "Needs Approval". Because
            ' statuses accumulate across windows, the choice reflects this window and the ones
            ' before it.
            If Not wdw.QuestionGroups("Bogus Group").Questions("Milenix Approval Process") Is Nothing Then
                ' check if all of the question statuses are "None Required"
                If pricingAprovalStatus = "None Required" And _
                freetextAprovalStatus = "None Required" And _
                orderAprovalStatus = "None Required" And _
                informationApprovStatus = "None Required" And _
                pricingApprovChangeAprovalStatus = "None Required" And _
                informationApprovChangeAprovalStatus = "None Required" And _
                orderApprovChangeAprovalStatus = "None Required" And _
                freeTextApprovChangeAprovalStatus = "None Required" And _
                grilleAprovalStatus = "None Required" And _
                specJobAprovalStatus = "None Required" And _
                specJobApprovChangeAprovalStatus = "None Required" Then
                    ' Selecting an answer also makes it visible; the Visible flags of the other
                    ' answers are left as they were. If no answer carries the matching back-end
                    ' name, CurrentAnswer is not changed.
                    For Each ans As Answer In wdw.QuestionGroups("Bogus Group").Questions("Milenix Approval Process").Answers
                        If ans.BackendName = "None Required" Then
                            ans.Visible = True
                            wdw.QuestionGroups("Bogus Group").Questions("Milenix Approval Process").CurrentAnswer = ans
                        End If
                    Next
                ElseIf pricingAprovalStatus = "Not Approved" Or _
                freetextAprovalStatus = "Not Approved" Or _
                orderAprovalStatus = "Not Approved" Or _
                informationApprovStatus = "Not Approved" Or _
                pricingApprovChangeAprovalStatus = "Not Approved" Or _
                informationApprovChangeAprovalStatus = "Not Approved" Or _
                orderApprovChangeAprovalStatus = "Not Approved" Or _
                freeTextApprovChangeAprovalStatus = "Not Approved" Or _
                grilleAprovalStatus = "Not Approved" Or _
                specJobAprovalStatus = "Not Approved" Or _
                specJobApprovChangeAprovalStatus = "Not Approved" Then
                    ' any of the question statuses is "Not Approved"
                    For Each ans As Answer In wdw.QuestionGroups("Bogus Group").Questions("Milenix Approval Process").Answers
                        If ans.BackendName = "Not Approved" Then
                            ans.Visible = True
                            wdw.QuestionGroups("Bogus Group").Questions("Milenix Approval Process").CurrentAnswer = ans
                        End If
                    Next
                ElseIf pricingAprovalStatus = "Needs Approval" Or _
                   freetextAprovalStatus = "Needs Approval" Or _
                   orderAprovalStatus = "Needs Approval" Or _
                   informationApprovStatus = "Needs Approval" Or _
                   pricingApprovChangeAprovalStatus = "Needs Approval" Or _
                   informationApprovChangeAprovalStatus = "Needs Approval" Or _
                   orderApprovChangeAprovalStatus = "Needs Approval" Or _
                   freeTextApprovChangeAprovalStatus = "Needs Approval" Or _
                   grilleAprovalStatus = "Needs Approval" Or _
                   specJobAprovalStatus = "Needs Approval" Or _
                   specJobApprovChangeAprovalStatus = "Needs Approval" Then
                    ' any of the question statuses is "Needs Approval"
                    For Each ans As Answer In wdw.QuestionGroups("Bogus Group").Questions("Milenix Approval Process").Answers
                        If ans.BackendName = "Needs Approval" Then
                            ans.Visible = True
                            wdw.QuestionGroups("Bogus Group").Questions("Milenix Approval Process").CurrentAnswer = ans
                        End If
                    Next
                ElseIf pricingAprovalStatus = "Approved" Or _
                   freetextAprovalStatus = "Approved" Or _
                   orderAprovalStatus = "Approved" Or _
                   informationApprovStatus = "Approved" Or _
                   pricingApprovChangeAprovalStatus = "Approved" Or _
                   informationApprovChangeAprovalStatus = "Approved" Or _
                   orderApprovChangeAprovalStatus = "Approved" Or _
                   freeTextApprovChangeAprovalStatus = "Approved" Or _
                   grilleAprovalStatus = "Approved" Or _
                   specJobAprovalStatus = "Approved" Or _
                   specJobApprovChangeAprovalStatus = "Approved" Then
                    ' Reached only when no status is "Not Approved" or "Needs Approval" and at
                    ' least one is "Approved".
                    For Each ans As Answer In wdw.QuestionGroups("Bogus Group").Questions("Milenix Approval Process").Answers
                        If ans.BackendName = "Approved" Then
                            ans.Visible = True
                            wdw.QuestionGroups("Bogus Group").Questions("Milenix Approval Process").CurrentAnswer = ans
                        End If
                    Next
                End If
            End If
        Next wdw

        ' This suffix is appended only to the free-text note for unapproved notes, so the approved
        ' note carries no review warning.
        FreeText = "  The availability of free text notes will not be guaranteed until reviewed and approved by Milenix.  Notes may extend the leadtime."
        ' Uses the pricing status left by the last window processed. "Site Visit Request Form" can
        ' set "Needs Approval" above but is excluded from this note. At most one pricing note is
        ' added per call.
        If pricingAprovalStatus = "Needs Approval" And Common.Windows(0).ParentWindowset.Name <> "Site Visit Request Form" Then
            limit10 = New Limitations
            limit10.LimitationLevel = LimitationLevels.Note
            limit10.LimitationType = LimitationTypes.Information
            limit10.Message = "Manufacturer Note: This option chosen will be reviewed and approved by Milenix.  Note that there may be an additional charge for this option.  Please contact Milenix Customer Service for any needed assistance."
            limit10.ReferenceToSource = Nothing
            Common.LimitationErrors.Add(limit10)
        End If

        ' At most one free-text note is added. "Needs Approval" or "Not Approved" gets the message
        ' plus the review text, "Approved" gets the short message, and "None Required" adds
        ' nothing.
        If freetextAprovalStatus = "Needs Approval" Or freetextAprovalStatus = "Not Approved" Then
            limit42 = New Limitations
            limit42.LimitationLevel = LimitationLevels.Note
            limit42.LimitationType = LimitationTypes.Information
            limit42.Message = "Additional Unit Notes:  Free text notes added." & FreeText
            limit42.ReferenceToSource = Nothing
            Common.LimitationErrors.Add(limit42)
        ElseIf freetextAprovalStatus = "Approved" Then
            limit43 = New Limitations
            limit43.LimitationLevel = LimitationLevels.Note
            limit43.LimitationType = LimitationTypes.Information
            limit43.Message = "Additional Unit Notes:  Free text notes added."
            limit43.ReferenceToSource = Nothing
            Common.LimitationErrors.Add(limit43)
        End If

    End Sub


#End Region

#Region " Validate Custom Note Window "
#End Region 'Validate Custom Note Window

#Region " Validate Custom Addon Price Window "

#End Region 'Validate Custom Addon Price Window

#Region " Validate Miles Outside Normal Region "
    ''' <summary>
    ''' The named question is checked only in windows where both its group and the question exist
    ''' and the question is visible. Each failing window builds a message, but only the first
    ''' failure becomes a Required limitation; later failures are not reported.
    ''' </summary>
    Private Sub ValidateMilesOutsideNormalRegion(ByRef Common As VSACommon, ByVal strMilesOutsideNormalRegionQuestionGroup As String, ByVal strMilesOutsideNormalRegionQuestion As String)
        Dim bolPricedQuestionsEntered As Boolean = False
        Dim bolValidationFailure As Boolean = False
        Dim desiredQ As Question = Nothing
        Dim desiredLim As Limitations = Nothing

        For i As Integer = 0 To Common.Windows.Count - 1
            Dim strMessage As String = ""
            Dim desiredGroup As QuestionGroup = Common.Windows(i).QuestionGroups(strMilesOutsideNormalRegionQuestionGroup)
            If Not desiredGroup Is Nothing Then
                Dim desiredQuestion As Question = desiredGroup.Questions(strMilesOutsideNormalRegionQuestion)
                If Not desiredQuestion Is Nothing Then
                    If desiredQuestion.Visible Then
                        ' The value is read as a Decimal and tested in two steps. Examples: 12.5
                        ' gives Int 12, which differs from 12.5, so the integer message is set. 0
                        ' passes the integer test and then fails the greater-than-zero test. -3.5
                        ' gives Int -4 and gets the integer message. 7 produces no message.
                        Dim decMilesOutsideNormalRegion As Decimal = desiredQuestion.CurrentFloatValue
                        If IsNumeric(decMilesOutsideNormalRegion) Then
                            If Int(decMilesOutsideNormalRegion) <> decMilesOutsideNormalRegion Then
                                ' Not an integer
                                strMessage = "Miles entered in the " & strMilesOutsideNormalRegionQuestion & " question must be an integer (miles)"
                                desiredQ = desiredQuestion
                            Else
                                If Int(decMilesOutsideNormalRegion) <= 0 Then
                                    ' Less than or equal to zero
                                    strMessage = "Miles entered in the " & strMilesOutsideNormalRegionQuestion & " question must be greater than zero"
                                    desiredQ = desiredQuestion
                                End If
                            End If
                        Else
                            ' Not numeric
                            strMessage = "Miles entered in the " & strMilesOutsideNormalRegionQuestion & " question is not a valid number"
                            desiredQ = desiredQuestion
                        End If
                    End If
                End If
            End If
            ' bolValidationFailure stays True once set, and bolPricedQuestionsEntered blocks a
            ' second entry, so the call adds at most one limitation, carrying the first failing
            ' window's message.
            If Not strMessage = "" Then bolValidationFailure = True
            If bolValidationFailure And Not bolPricedQuestionsEntered Then
                bolPricedQuestionsEntered = True
                desiredLim = New Limitations
                desiredLim.LimitationLevel = LimitationLevels.Required
                desiredLim.LimitationType = LimitationTypes.Information
                desiredLim.Message = strMessage
                desiredLim.ReferenceToSource = Nothing
                Common.LimitationErrors.Add(desiredLim)
            End If
        Next
    End Sub

#End Region 'Validate Miles Outside Normal Region

#Region " Validate Number Hard Copies Needed "
    ''' <summary>
    ''' Same validation as the miles check, applied to the hard-copy count: for example, 2 passes,
    ''' 1.5 gets the integer message and 0 gets the greater-than-zero message.
    ''' </summary>
    Private Sub ValidateNumberHardCopiesNeeded(ByRef Common As VSACommon, ByVal strNumberHardCopiesNeededQuestionGroup As String, ByVal strNumberHardCopiesNeededQuestion As String)
        Dim bolPricedQuestionsEntered As Boolean = False
        Dim bolValidationFailure As Boolean = False
        Dim desiredQ As Question = Nothing
        Dim desiredLim As Limitations = Nothing

        For i As Integer = 0 To Common.Windows.Count - 1
            Dim strMessage As String = ""
            Dim desiredGroup As QuestionGroup = Common.Windows(i).QuestionGroups(strNumberHardCopiesNeededQuestionGroup)
            If Not desiredGroup Is Nothing Then
                Dim desiredQuestion As Question = desiredGroup.Questions(strNumberHardCopiesNeededQuestion)
                If Not desiredQuestion Is Nothing Then
                    If desiredQuestion.Visible Then
                        Dim decNumberHardCopiesNeeded As Decimal = desiredQuestion.CurrentFloatValue
                        If IsNumeric(decNumberHardCopiesNeeded) Then
                            If Int(decNumberHardCopiesNeeded) <> decNumberHardCopiesNeeded Then
                                ' Not an integer
                                strMessage = "Number entered in the " & strNumberHardCopiesNeededQuestion & " question must be an integer (number of hard copies)"
                                desiredQ = desiredQuestion
                            Else
                                If Int(decNumberHardCopiesNeeded) <= 0 Then
                                    ' Less than or equal to zero
                                    strMessage = "Number entered in the " & strNumberHardCopiesNeededQuestion & " question must be greater than zero"
                                    desiredQ = desiredQuestion
                                End If
                            End If
                        Else
                            ' Not numeric
                            strMessage = "Number entered in the " & strNumberHardCopiesNeededQuestion & " question is not a valid number"
                            desiredQ = desiredQuestion
                        End If
                    End If
                End If
            End If
            ' Same one-limitation rule as the miles check: only the message from the first window
            ' that fails is added.
            If Not strMessage = "" Then bolValidationFailure = True
            If bolValidationFailure And Not bolPricedQuestionsEntered Then
                bolPricedQuestionsEntered = True
                desiredLim = New Limitations
                desiredLim.LimitationLevel = LimitationLevels.Required
                desiredLim.LimitationType = LimitationTypes.Information
                desiredLim.Message = strMessage
                desiredLim.ReferenceToSource = Nothing
                Common.LimitationErrors.Add(desiredLim)
            End If
        Next
    End Sub
#End Region 'Validate Number Hard Copies Needed

#Region " Validate RMA Line Number "
    ''' <summary>
    ''' The group looked up is always "Return Materials Authorization", whatever strRMAQuestionGroup
    ''' holds; strRMALineNumberQ names the question inside it. The message and the invalid flag are
    ''' reset for each window, and only the first failing window is reported.
    ''' </summary>
    Private Sub ValidateRMALineNumber(ByRef Common As VSACommon, ByVal strRMAQuestionGroup As String, ByVal strRMALineNumberQ As String)
        Dim bolPricedQuestionsEntered As Boolean = False
        Dim bolValidationFailure As Boolean = False
        Dim blnInvalidEntry As Boolean = False
        Dim desiredQ As Question = Nothing
        Dim desiredLim As Limitations = Nothing
        Dim strMessage As String = ""

        For intControl As Integer = 0 To Common.Windows.Count - 1
            strMessage = ""
            blnInvalidEntry = False
            Dim desiredGroup As QuestionGroup = Common.Windows(intControl).QuestionGroups("Return Materials Authorization")
            If Not desiredGroup Is Nothing Then
                Dim desiredQuestion As Question = desiredGroup.Questions(strRMALineNumberQ)
                If Not desiredQuestion Is Nothing Then

                    If desiredQuestion.Visible Then
                        Dim decRMALine As Decimal = desiredQuestion.CurrentFloatValue
                        Dim strRMALine As String = desiredQuestion.CurrentStringValue
                        Dim strIsNumeric As String = strRMALine
                        'Check whether the entry contains a '-'; if it doesn't, raise a limitation
                        If Not strRMALine.Contains("-") Then
                            blnInvalidEntry = True
                            strMessage = "Information entered in the " & strRMALineNumberQ & " question is not valid. Must be a combination of numbers and dashes (For Example 1-1)"
                        End If

                        If Not strRMALine = "" Then
                            ' Splitting "1-1" gives "1" and "1", both numeric, so the entry is
                            ' valid. "1-a" fails on "a". "1-" leaves an empty trailing part, which
                            ' IsNumeric rejects. The numeric message replaces the dash message, so
                            ' an entry such as "ab" reports the numeric-format message.
                            Dim strParts As String() = Split(strIsNumeric, "-")

                            'If the array contains more than 1 entry, check that there are at least two parts
                            If UBound(strParts) > 0 Then
                                If strParts.Length < 2 Then
                                    strMessage = strRMALineNumberQ & " must be 3 characters or greater."
                                End If
                            End If

                            Dim strValidNumbers As String = "1234567890-"

                            'Check each value in the split array; if any is not numeric, raise the alert
                            For Each pc As String In strParts
                                ' Exit For stops at the first non-numeric part; the message is the
                                ' same whichever part fails.
                                If Not IsNumeric(pc) Then
                                    ' if any of the values is not numeric
                                    strMessage = "Number entered in the " & strRMALineNumberQ & " question is not a valid number. Only numbers and dashes '-' are allowed. (For Example 1-1)"
                                    desiredQ = desiredQuestion
                                    Exit For
                                End If
                            Next

                        End If
                    End If
                End If
            End If
            ' Either the dash flag or a message marks the window as failed. As in the other
            ' validators, only the first failure is turned into a limitation.
            If Not strMessage = "" Or blnInvalidEntry = True Then bolValidationFailure = True
            If bolValidationFailure And Not bolPricedQuestionsEntered Then
                bolPricedQuestionsEntered = True
                desiredLim = New Limitations
                desiredLim.LimitationLevel = LimitationLevels.Required
                desiredLim.LimitationType = LimitationTypes.Information
                desiredLim.Message = strMessage
                desiredLim.ReferenceToSource = Nothing
                Common.LimitationErrors.Add(desiredLim)
            End If
        Next
    End Sub
#End Region 'Validate RMA Line Number

End Class
