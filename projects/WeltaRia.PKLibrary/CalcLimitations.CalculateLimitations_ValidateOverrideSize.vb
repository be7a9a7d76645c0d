Imports WeltaRia

Partial Public Class CalcLimitations
    Inherits GeneratedScript_CalcLimitations

#Region "Limitation Messages"

    ''' <summary>
    ''' Only the four listed values change anything; any other value leaves every window's
    ''' approval answer as it was. Windows without the Milenix Size Approval question are
    ''' skipped.
    ''' </summary>
    Private Sub CalculateLimitations_ValidateOverrideSize(ByVal common As VSACommon, ByRef strOverrideSize As String)
        For Each win As Window In common.Windows
            If win.QuestionGroups("Unit").Questions("Milenix Size Approval") IsNot Nothing Then
                If strOverrideSize = "None Required" Then
                    For Each an As Answer In win.QuestionGroups("Unit").Questions("Milenix Size Approval").Answers
                        If an.BackendName = "None Required" Then
                            'This handles the issue with the Validate Cabinet Size routine thinking the window is invalid, and throwing hard limitations even though the
                            'limitations are overridden by the Milenix Size Approval question.  Since size override is set to none required, we have a valid window.
                            'Making the answer visible is all that's needed here.
                            an.Visible = True
                            win.QuestionGroups("Unit").Questions("Milenix Size Approval").CurrentAnswer = an
                        End If
                    Next
                ElseIf strOverrideSize = "Not Approved" Then
                    For Each an As Answer In win.QuestionGroups("Unit").Questions("Milenix Size Approval").Answers
                        If an.BackendName = "Not Approved" Then
                            'This handles the issue with the Validate Cabinet Size routine thinking the window is valid, when it's not. The limits aren't
                            'shown since the options for it in the Milenix Size Approval question are turned off. Do that here.
                            an.Visible = True
                            win.QuestionGroups("Unit").Questions("Milenix Size Approval").CurrentAnswer = an
                        End If
                    Next
                ElseIf strOverrideSize = "Needs Approval" Then
                    For Each an As Answer In win.QuestionGroups("Unit").Questions("Milenix Size Approval").Answers
                        If an.BackendName = "Needs Approval" Then
                            'This handles the issue with the Validate Cabinet Size routine thinking the window is valid, when it's not. The limits aren't
                            'shown since the options for it in the Milenix Size Approval question are turned off. Do that here.
                            an.Visible = True
                            win.QuestionGroups("Unit").Questions("Milenix Size Approval").CurrentAnswer = an
                        End If
                    Next
                ElseIf strOverrideSize = "Approved" Then
                    For Each an As Answer In win.QuestionGroups("Unit").Questions("Milenix Size Approval").Answers
                        If an.BackendName = "Approved" Then
                            'This handles the issue with the Validate Cabinet Size routine thinking the window is invalid, and throwing hard limitations even though the
                            'limitations are overridden by the Milenix Size Approval question.  Since size override is set to approved, we have a valid window.
                            'Making the answer visible is all that's needed here.
                            an.Visible = True
                            win.QuestionGroups("Unit").Questions("Milenix Size Approval").CurrentAnswer = an
                        End If
                    Next
                End If
            End If
        Next
    End Sub

    Private Sub CalculateLimitations_DebugAndTesting(ByVal common As VSACommon)
        DisplayMiscMessages(common)
        DisplayMiscMessagesRob(common)

        ' These are Hard limitations, so any of these null flags surfaces as a blocking error.
        If CommonConstants.bMeIsnothing Then AddWindowLimitation_Hard("Me object is null.  There is a problem with the GetWindowCallSizeAnswers routine.  Please contact ProQuote Support immediately to provide this information.", common)
        If CommonConstants.bDataAccessIsnothing Then AddWindowLimitation_Hard("DataAccess object is null.  There is a problem with the GetWindowCallSizeAnswers routine.  Please contact ProQuote Support immediately to provide this information.", common)
        If CommonConstants.bSourceWindowIsnothing Then AddWindowLimitation_Hard("SourceWindow object is null.  There is a problem with the GetWindowCallSizeAnswers routine.  Please contact ProQuote Support immediately to provide this information.", common)
    End Sub

#End Region

#Region "Add Limitations"

    Private Sub AddLimitation(ByVal Message As String, ByVal common As VSACommon, ByVal LimitationLevel As LimitationLevels, ByVal LimitationType As LimitationTypes, ByVal ReferenceToSource As Object)
        Dim limit As New Limitations
        limit.LimitationLevel = LimitationLevel
        limit.LimitationType = LimitationType
        limit.Message = Message
        limit.ReferenceToSource = ReferenceToSource
        common.LimitationErrors.Add(limit)
    End Sub

    Private Sub AddWindowLimitation_Soft(ByVal strMessageText As String, ByVal common As VSACommon)
        AddLimitation(strMessageText, common, LimitationLevels.Soft, LimitationTypes.Window, Nothing)
    End Sub

    Private Sub AddWindowLimitation_ManufacturerNote(ByVal strMessageText As String, ByVal common As VSACommon)
        ' Manufacturer notes are Soft limitations told apart only by this message prefix.
        AddLimitation("Manufacturer Note: " & strMessageText, common, LimitationLevels.Soft, LimitationTypes.Window, Nothing)
    End Sub

    Private Sub AddWindowLimitation_Hard(ByVal strMessageText As String, ByVal common As VSACommon)
        AddLimitation(strMessageText, common, LimitationLevels.Hard, LimitationTypes.Window, Nothing)
    End Sub

    ''' <summary>
    ''' strOverrideSize is an output, set on every call, and is what
    ''' CalculateLimitations_ValidateOverrideSize reads back.
    ''' </summary>
    Private Sub AddWindowLimitation_Sizing_Overrideable(ByVal strMessageText As String, ByVal common As VSACommon, ByRef strOverrideSize As String)
        Dim ci As Boolean
        Dim strFullText As String
        Dim win As AWindow
        Dim strOverride As String
        Dim strCurrent As String
        Dim bFirstWindow As Boolean = True

        ' The message is always added as Soft, even when the size is approved; only
        ' strOverrideSize reflects the approval state.
        strFullText = "Sizing Limitation: " & strMessageText & "  The availability and price of this size will not be guaranteed until reviewed and approved by Milenix."
        AddLimitation(strFullText, common, LimitationLevels.Soft, LimitationTypes.Window, Nothing)

        strOverride = ""
        For Each win In common.Windows
            ' strOverride ends as "Yes" only when every window answers "Yes"; otherwise it
            ' holds the last non-"Yes" answer. For windows answering "Yes", "No", "Yes" it
            ' ends as "No", so one unapproved window in the group keeps the whole group from
            ' counting as approved.
            strCurrent = CSSharedFunctions.GetQuestionCurrentBackEndValue(win, "Internal Use", "Approve Size Limitations", False, "")
            'If it hasn't been set to true already, then set it now, because one window in the mix might be good with the override, but others in the group might not.
            If bFirstWindow Or strCurrent <> "Yes" Then strOverride = strCurrent
            bFirstWindow = False
        Next win

        'Override the size check
        ci = CSSharedFunctions.CC_IsInternal(DirectCast(common.Windows(0), Window))
        ' Precedence: a non-internal user without full approval gets "Needs Approval", full
        ' approval gives "Approved" for anyone, and an internal user without full approval
        ' gets "Not Approved".
        If Not ci And strOverride <> "Yes" Then
            strOverrideSize = "Needs Approval"
        ElseIf strOverride = "Yes" Then
            strOverrideSize = "Approved"
        Else
            strOverrideSize = "Not Approved"
        End If
    End Sub

    Private Sub AddWindowLimitation_Sizing_Hard(ByVal strMessageText As String, ByVal common As VSACommon)
        AddLimitation("Sizing Limitation: " & strMessageText, common, LimitationLevels.Hard, LimitationTypes.Window, Nothing)
    End Sub

#End Region

    Private Sub CalculateLimitations_ValidateCustomProcess(ByVal oCommon As VSACommon)
        Dim bCustomOption As Boolean = False
        Dim bPrimedJamb As Boolean
        Dim bVentingShape As Boolean = False
        bPrimedJamb = False
        Dim bVinylBowBayJamb As Boolean = False
        Dim bIsBay, bIsCasementBow, bIsInteriorDoor, bIsVinyl As Boolean
        Dim dblJambDepth As Double
        Dim win As Window
        Dim strFrameSpecies, strJambDepth, strJambType, strNominalSize, strHeight As String

        For Each win In oCommon.Windows
            ' Reset for each window so a previous window's nominal height cannot carry over
            ' when this one matches none of the three.
            strHeight = ""
            strJambType = CSSharedFunctions.GetQuestionCurrentBackEndValue(win, "Species-Finish-Color", "Jamb Type", True, "")
            strFrameSpecies = CSSharedFunctions.GetQuestionCurrentBackEndValue(win, "Species-Finish-Color", "Frame Species", True, "")
            bIsInteriorDoor = CSSharedFunctions.CC_IsInteriorDoor(win)
            strNominalSize = CSSharedFunctions.GetQuestionCurrentBackEndValue(win, "Unit", "Nominal Size", False, "")
            If strNominalSize.Contains("6-8") Then
                strHeight = "68"
            ElseIf strNominalSize.Contains("7-0") Then
                strHeight = "70"
            ElseIf strNominalSize.Contains("8-0") Then
                strHeight = "80"
            End If
            ' Jamb depth comes from the parent wrapping, so every window in one wrapping is
            ' checked against the same depth.
            strJambDepth = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(win.ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Jamb Depth", True, "")
            ' Reset for each window for the same reason; an unanswered depth must read as 0,
            ' not the previous window's value.
            dblJambDepth = 0
            If strJambDepth <> "" Then
                dblJambDepth = CommonConstants.Frac2Num(strJambDepth)
            End If
            ' For 6-8 and 7-0 heights the depth range is 4-7/8 to 5-1/4 inclusive; for 8-0 it
            ' starts just above 4-9/16. An empty jamb depth stays 0 and never matches.
            If bIsInteriorDoor AndAlso (strJambType = "Veneered" And strFrameSpecies = "Primed" And ((dblJambDepth >= 4.875 And dblJambDepth <= 5.25 And (strHeight = "68" Or strHeight = "70")) Or (strHeight = "80" And (dblJambDepth > 4.5625 And dblJambDepth <= 5.25)))) Then
                bPrimedJamb = True
            End If
            bIsVinyl = CSSharedFunctions.CC_IsVinyl(win)
            bIsCasementBow = CSSharedFunctions.CC_IsCasementBow(win)
            bIsBay = CSSharedFunctions.CC_IsBay(win)
            ' 7.5625 is 7-9/16", the limit quoted in the note below; a depth of exactly
            ' 7-9/16" does not trigger it.
            If bIsVinyl And (bIsCasementBow Or bIsBay) And dblJambDepth > 7.5625 Then
                bVinylBowBayJamb = True
            End If
        Next win

        ' The flags accumulate over all windows, so one qualifying window marks the whole set
        ' as custom process.
        If bCustomOption Or bVentingShape Or bPrimedJamb Or bVinylBowBayJamb Then
            oCommon.CustomProcess = True
        ElseIf Not oCommon.UserSelectedCustomProcess Then
            oCommon.CustomProcess = False
        End If

        ' At most one note is added, in this priority order, even when several conditions
        ' hold.
        If bCustomOption Then
            AddWindowLimitation_ManufacturerNote("One or more custom options have been selected which will require review and approval from Milenix. For firm availability and pricing, submit detailed requirements prior to sending to Milenix.", oCommon)
        ElseIf bVentingShape Then
            AddWindowLimitation_ManufacturerNote("One or more venting units in an Octagon, Clipped Corner, Pentoid, or Gothic shape have been selected which will require review and approval from Milenix.  For firm availability and pricing, submit detailed requirements prior to sending to Milenix.", oCommon)
        ElseIf bPrimedJamb Then
            AddWindowLimitation_ManufacturerNote("Jamb size selected with a Primed Frame Species will require an estimate from Milenix's supplier.", oCommon)
        ElseIf bVinylBowBayJamb Then
            AddWindowLimitation_ManufacturerNote("Vinyl Bow/Bay jamb size over 7-9/16"" will require review, approval and pricing from Milenix.", oCommon)
        End If
    End Sub

End Class
