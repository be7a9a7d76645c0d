' Filters and defaults the wrapping questions for one sub-mull group. Each routine reads current
' back-end answers from the wrapping or from the group's windows (oSMG.WIDs), then sets question
' visibility, locking, values or answer visibility, and passes the questions to
' ValidateCurrentQuestion. The approval questions follow one pattern. Internal users see the
' approval question: a "Yes" stamps the approved-by question through
' CustomString("ReturnUserTimeStamp") when it is empty, and a "No" clears it. Other users only see
' the locked approved-by and comment questions once a "Yes" is stored. Most routines index
' oSMG.WIDs(0), so the group needs at least one window, and none of them sets a question's Visible
' to False.
#Region "Imports"

Imports System.Reflection
Imports TormeVex
Imports TormeVex.BaseClasses
Imports WeltaRia
Imports System.Collections.Generic
Imports System.Text.RegularExpressions
Imports System.Linq
Imports System.String

#End Region

Partial Public Class WrappingQuestionFiltering_Casing
    Inherits VSAPKLibrary

#Region "Mull Assembly Questions"
    ''' <summary>
    ''' Shows the mull-limitation approval questions and the overall PG and performance questions,
    ''' but only when the group has at least one real mull. A Nothing group exits before any work is
    ''' done.
    ''' </summary>
    Private Sub FilterMullAssembly(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup,
                          ByRef oMullAssemblyGroup As QuestionGroup)
        ' Currently using for performance value validation
        If oMullAssemblyGroup Is Nothing Then Exit Sub
        ' Each flag is raised by any single window or mull in the loops below and is never lowered
        ' again, so one matching unit is enough.
        Dim blnArgonPresent As Boolean = False
        Dim blnOtherPerformanceValueChosen As Boolean = False
        Dim blnMullRequested As Boolean = False
        Dim blnInternalMullRequested As Boolean = False
        Dim i As Integer = 0
        For i = 0 To oSMG.WIDs.Count - 1
            If CC_IsVinyl(oSMG.WIDs(i)) Then
                blnArgonPresent = True
            End If
            If CC_IsInternal(oSMG.WIDs(i)) Then
                blnInternalMullRequested = True
            End If

            ' Reads each window's own Performance answer rather than the wrapping's. Only
            ' "Standard Performance" and "Non-Impact" leave the flag down, so one window with any
            ' other value raises it for the whole group.
            Dim perfValue As String = GetQuestionCurrentBackEndValue(oSMG.WIDs(i), "Performance", "Performance")
            If perfValue <> "Standard Performance" And perfValue <> "Non-Impact" Then
                blnOtherPerformanceValueChosen = True
            End If
        Next

        ' A group with no mulls, or with only MullTypes.NoMull entries, leaves blnMullRequested
        ' False, and then none of the questions below is touched.
        If oSMG.Mulls IsNot Nothing AndAlso oSMG.Mulls.Count > 0 Then
            For Each m As Mull In oSMG.Mulls
                If m.MullType <> MullTypes.NoMull Then
                    blnMullRequested = True
                End If
            Next
        End If
        If blnMullRequested Then
            ' Group lookups can return Nothing, so each of these questions is checked before use
            ' and a missing one is simply skipped.
            Dim oMullLimApprovedBy As Question = oMullAssemblyGroup.Questions("Mull Limitations Approved By")
            Dim oMullLimApprovedByComments As Question = oMullAssemblyGroup.Questions("Mull Limitations Approval Comments")

            ' The approved-by questions are handled in this branch only when the "Approve Mull
            ' Limitations" question itself exists in the group.
            If blnInternalMullRequested Then
                Dim oApproveMullLimitations As Question = oMullAssemblyGroup.Questions("Approve Mull Limitations")
                If oApproveMullLimitations IsNot Nothing Then
                    oApproveMullLimitations.Visible = True
                    ValidateCurrentQuestion(oApproveMullLimitations)
                    ' The decision uses the value stored on SourceWrap, read after the approval
                    ' question has been made visible and validated.
                    Dim currentApprovedValue As String = GetQuestionCurrentBackEndValue(SourceWrap, "Mull Assembly", "Approve Mull Limitations")
                    If oMullLimApprovedBy IsNot Nothing Then
                        Dim MullLimitationsApprovedBy As String = oMullLimApprovedBy.CurrentStringValue
                        If currentApprovedValue = "Yes" Then
                            oMullLimApprovedBy.Visible = True
                            oMullLimApprovedBy.Locked = True
                            ' The stamp is written only when the field is empty, so later
                            ' filtering passes keep the original approver text instead of
                            ' overwriting it.
                            If MullLimitationsApprovedBy = "" Then
                                oMullLimApprovedBy.CurrentStringValue = CustomString("ReturnUserTimeStamp", oSMG.WIDs(0).ParentCommon, oSMG.WIDs(0))
                            End If
                            If oMullLimApprovedByComments IsNot Nothing Then oMullLimApprovedByComments.Visible = True
                        ElseIf currentApprovedValue = "No" Then
                            ' Clearing on "No" means that switching back to "Yes" writes a fresh
                            ' stamp. Any other value leaves the stored text as it is.
                            oMullLimApprovedBy.CurrentStringValue = ""
                        End If
                    End If
                End If

            Else
                ' When no window in the group is internal, the approval question stays hidden. The
                ' existing result is shown locked only when the stored answer is "Yes".
                If GetQuestionCurrentBackEndValue(SourceWrap, "Mull Assembly", "Approve Mull Limitations", False) = "Yes" Then
                    If oMullLimApprovedBy IsNot Nothing Then
                        oMullLimApprovedBy.Visible = True
                        oMullLimApprovedBy.Locked = True
                    End If
                    If oMullLimApprovedByComments IsNot Nothing Then
                        oMullLimApprovedByComments.Visible = True
                        oMullLimApprovedByComments.Locked = True
                    End If
                End If
            End If

            ' Example: with two windows, one "Standard Performance" and one with another value,
            ' both questions appear. If CC_IsVinyl is true for either window, neither question
            ' appears.
            If Not blnArgonPresent And blnOtherPerformanceValueChosen Then
                Dim PGOverallQuestion As Question
                PGOverallQuestion = oMullAssemblyGroup.Questions("Desired Overall PG Rating")
                If PGOverallQuestion IsNot Nothing Then
                    PGOverallQuestion.Visible = True
                    ValidateCurrentQuestion(PGOverallQuestion)
                End If

                PGOverallQuestion = oMullAssemblyGroup.Questions("Desired Overall Performance")
                If PGOverallQuestion IsNot Nothing Then
                    PGOverallQuestion.Visible = True
                    ValidateCurrentQuestion(PGOverallQuestion)
                End If
            End If
        End If

    End Sub
#End Region

#Region "Mull Group Misc. Questions"
    ''' <summary>
    ''' Mull Group Notes - Approval, Approved By, Approved By Notes, Vendor, Vendor Quote, Lead Time.
    ''' </summary>
    ''' <param name="SourceWrap">The wrapping (as AVSAWrapping) to be validated.</param>
    ''' <param name="oSMG">The SubMullGroup, currently passed in as oSMG in the calling function (as SubMullGroup).</param>
    ''' <remarks></remarks>
    Private Sub FilterMullGroupNotes(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup,
            ByRef MullGroupNotesApproval As Question, ByRef MullGroupNotesApprovedBy As Question,
            ByRef MullGroupNotesApprovedByNotes As Question, ByRef MullGroupNotesVendor As Question,
            ByRef MullGroupNotesVendorQuote As Question, ByRef MullGroupNotesLeadTime As Question)

        ' All six questions must exist. If any is missing, the routine returns before even the
        ' validation calls at the end.
        If MullGroupNotesApproval Is Nothing Then Exit Sub
        If MullGroupNotesApprovedBy Is Nothing Then Exit Sub
        If MullGroupNotesApprovedByNotes Is Nothing Then Exit Sub
        If MullGroupNotesVendor Is Nothing Then Exit Sub
        If MullGroupNotesVendorQuote Is Nothing Then Exit Sub
        If MullGroupNotesLeadTime Is Nothing Then Exit Sub

        Dim blnNotesApprovalValue As String = GetQuestionCurrentBackEndValue(SourceWrap, "Miscellaneous", "Additional Mull Group Notes")
        ' The approval chain opens only when "Additional Mull Group Notes" is "Yes", and the
        ' internal check uses the first window of the group only.
        If blnNotesApprovalValue = "Yes" Then
            If CC_IsInternal(oSMG.WIDs(0)) Then
                MullGroupNotesApproval.Visible = True
                Dim currentApprovedValue As String = GetQuestionCurrentBackEndValue(SourceWrap, "Miscellaneous", "Mull Group Notes Approval")
                If MullGroupNotesApprovedBy IsNot Nothing Then
                    Dim MullGroupNotesApprovedByNameDate As String = MullGroupNotesApprovedBy.CurrentStringValue
                    If currentApprovedValue = "Yes" Then
                        MullGroupNotesApprovedBy.Visible = True
                        MullGroupNotesApprovedBy.Locked = True
                        ' Besides Locked, CommonLocked is set to CommonLock.UnlockedByAccess on
                        ' the approved-by question, as Validate_RushRequest also does.
                        MullGroupNotesApprovedBy.CommonLocked = CommonLock.UnlockedByAccess
                        If MullGroupNotesApprovedByNameDate = "" Then
                            MullGroupNotesApprovedBy.CurrentStringValue = CustomString("ReturnUserTimeStamp", oSMG.WIDs(0).ParentCommon, oSMG.WIDs(0))
                        End If
                        ' The notes, vendor, quote and lead-time questions are shown only after an
                        ' internal "Yes" approval. A "No" or an empty approval leaves them hidden.
                        MullGroupNotesApprovedByNotes.Visible = True
                        MullGroupNotesVendor.Visible = True
                        MullGroupNotesVendorQuote.Visible = True
                        MullGroupNotesLeadTime.Visible = True
                    ElseIf currentApprovedValue = "No" Then
                        MullGroupNotesApprovedBy.CurrentStringValue = ""
                    End If
                End If
            End If
        End If

        ' Validation runs for all six questions on every path, including when the notes answer is
        ' not "Yes".
        ValidateCurrentQuestion(MullGroupNotesApproval)
        ValidateCurrentQuestion(MullGroupNotesApprovedBy)
        ValidateCurrentQuestion(MullGroupNotesApprovedByNotes)
        ValidateCurrentQuestion(MullGroupNotesVendor)
        ValidateCurrentQuestion(MullGroupNotesVendorQuote)
        ValidateCurrentQuestion(MullGroupNotesLeadTime)
    End Sub
#End Region

#Region "Misc. Mull Group Questions"
    ''' <summary>
    ''' Crating - Should only be available to Internal.
    ''' </summary>
    ''' <param name="SourceWrap">The wrapping (as AVSAWrapping) to be validated.</param>
    ''' <param name="oSMG">The SubMullGroup, currently passed in as oSMG in the calling function (as SubMullGroup).</param>
    ''' <param name="Crating">The question to be filtered (as Question).</param>
    ''' <remarks></remarks>
    Private Sub Validate_Crating(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup,
                          ByRef Crating As Question)

        If Crating Is Nothing Then Exit Sub
        Dim limitedlist As List(Of String) = New List(Of String)
        Dim defaultList As List(Of String) = New List(Of String)
        ' Crating is shown before the internal-answer filtering, so the list and default below
        ' decide what a user who is not internal can pick.
        Crating.Visible = True
        limitedlist.Add("Yes")
        limitedlist.Add("No")
        defaultList.Add("No")
        ' Yes and No are internal answers, with No as the default, so a user who is not
        ' internal is not shown Crating unless an internal user chose Yes.
        ValidateInternalAnswers(oSMG.WIDs(0), Crating, limitedlist, defaultList)
        ' Unlike the rush-request questions, this call passes the wrapping and the group on to
        ' validation.
        ValidateCurrentQuestion(Crating, SourceWrap, oSMG)

    End Sub

    ''' <summary>
    ''' Drives the rush request and its approval chain, but only for users that CC_IsUserOnDevServer
    ''' or CC_IsUserOnTestServer reports for the first window.
    ''' </summary>
    Private Sub Validate_RushRequest(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup,
                          ByRef RushRequest As Question, ByRef RushRequestApproval As Question,
                          ByRef RushRequestApprovedBy As Question, ByRef RushRequestApprovalComments As Question)

        ' All four questions must exist, or the routine returns without validating any of them.
        If RushRequest Is Nothing Then Exit Sub
        If RushRequestApproval Is Nothing Then Exit Sub
        If RushRequestApprovedBy Is Nothing Then Exit Sub
        If RushRequestApprovalComments Is Nothing Then Exit Sub

        Dim blnDevServerQuestions As Boolean = CC_IsUserOnDevServer(oSMG.WIDs(0))
        Dim blnTestServerQuestions As Boolean = CC_IsUserOnTestServer(oSMG.WIDs(0))
        ' Outside the dev and test servers, nothing is made visible here, yet the four validations
        ' at the end still run.
        If blnDevServerQuestions Or blnTestServerQuestions Then
            RushRequest.Visible = True
            ' The info link points at "ShipMethodLimitation.pdf" through GetInfoLinkURL, with a
            ' fixed tooltip and icon path.
            RushRequest.InfoLinkURL = GetInfoLinkURL("ShipMethodLimitation.pdf")
            RushRequest.InfoLinkToolTipMessage = "Rush Request"
            RushRequest.InfoLinkIconURL = "QA\Milenix\Images\General\InfoLinkIcon.ico"
            Dim requestForRushValue As String = GetQuestionCurrentBackEndValue(SourceWrap, "Miscellaneous", "Request Rush for this Item")
            If requestForRushValue = "Yes" Then

                ' Only internal users see the approval question itself, and that is where the
                ' stamp-or-clear logic on approved-by runs.
                If CC_IsInternal(oSMG.WIDs(0)) Then
                    RushRequestApproval.Visible = True
                    Dim currentApprovedValue As String = GetQuestionCurrentBackEndValue(SourceWrap, "Miscellaneous", "Request Rush Approval")
                    If RushRequestApprovedBy IsNot Nothing Then
                        Dim approvedBy As String = RushRequestApprovedBy.CurrentStringValue
                        If currentApprovedValue = "Yes" Then
                            RushRequestApprovedBy.Visible = True
                            RushRequestApprovedBy.Locked = True
                            RushRequestApprovedBy.CommonLocked = CommonLock.UnlockedByAccess
                            If approvedBy = "" Then
                                RushRequestApprovedBy.CurrentStringValue = CustomString("ReturnUserTimeStamp", oSMG.WIDs(0).ParentCommon, oSMG.WIDs(0))
                            End If
                            RushRequestApprovalComments.Visible = True
                        ElseIf currentApprovedValue = "No" Then
                            RushRequestApprovedBy.CurrentStringValue = ""

                        End If
                    End If

                Else
                    'External
                    If GetQuestionCurrentBackEndValue(SourceWrap, "Miscellaneous", "Request Rush Approval", False) = "Yes" Then
                        ' Users who are not internal get approved-by and comments only when a
                        ' "Yes" approval is already stored, and both are locked.
                        RushRequestApprovedBy.Visible = True
                        RushRequestApprovedBy.Locked = True
                        RushRequestApprovedBy.CommonLocked = CommonLock.UnlockedByAccess
                        RushRequestApprovalComments.Visible = True
                        RushRequestApprovalComments.Locked = True
                        RushRequestApprovalComments.CommonLocked = CommonLock.UnlockedByAccess
                    End If
                End If
            End If
        End If

        ' Nothing is passed for the wrapping and group here, unlike Validate_Crating, which passes
        ' both.
        ValidateCurrentQuestion(RushRequest, Nothing, Nothing)
        ValidateCurrentQuestion(RushRequestApproval, Nothing, Nothing)
        ValidateCurrentQuestion(RushRequestApprovedBy, Nothing, Nothing)
        ValidateCurrentQuestion(RushRequestApprovalComments, Nothing, Nothing)

    End Sub
    ''' <summary>
    ''' Sets CustomProcess on the first window's ParentCommon from a test answer, and only on dev or
    ''' test servers. This routine never calls ValidateCurrentQuestion.
    ''' </summary>
    Private Sub Validate_SetSpecialOrderFlag(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup,
                           ByRef SetSpecialOrderFlag As Question)
        If SetSpecialOrderFlag Is Nothing Then Exit Sub

        Dim blnDevServerQuestions As Boolean = CC_IsUserOnDevServer(oSMG.WIDs(0))
        Dim blnTestServerQuestions As Boolean = CC_IsUserOnTestServer(oSMG.WIDs(0))
        If blnDevServerQuestions Or blnTestServerQuestions Then
            SetSpecialOrderFlag.Visible = True

            Dim OSOFvalue As String = GetQuestionCurrentBackEndValue(SourceWrap, "Miscellaneous", "Set Special Order Flag Test")
            ' "Set as No" always forces False. The "Yes" options set True only in a matching web
            ' context, and an unrecognised value leaves the flag unchanged.
            If OSOFvalue = "Set as No" Then
                oSMG.WIDs(0).ParentCommon.CustomProcess = False
            ElseIf OSOFvalue = "Set as Yes for Desktop" Then
                ' Example: "Set as Yes for Desktop" in the WebDealerEntry context does nothing,
                ' and the earlier CustomProcess value stays in place rather than being reset to
                ' False.
                If oSMG.WIDs(0).ParentWindowset.ParentWindowGroup.WebContext <> WebConfiguratorContext.WebDealerEntry Then
                    oSMG.WIDs(0).ParentCommon.CustomProcess = True
                End If
            ElseIf OSOFvalue = "Set as Yes for WebCP" Then
                If oSMG.WIDs(0).ParentWindowset.ParentWindowGroup.WebContext = WebConfiguratorContext.WebDealerEntry Then
                    oSMG.WIDs(0).ParentCommon.CustomProcess = True
                End If
            ElseIf OSOFvalue = "Set as Yes for Desktop and WebCP" Then
                oSMG.WIDs(0).ParentCommon.CustomProcess = True
            End If
        End If

    End Sub
    ''' <summary>
    ''' Milenix Installation Assist - Visible when conditions are met.
    ''' </summary>
    ''' <param name="SourceWrap">The wrapping (as AVSAWrapping) to be validated.</param>
    ''' <param name="oSMG">The SubMullGroup, currently passed in as oSMG in the calling function (as SubMullGroup).</param>
    ''' <param name="MilenixInstallationAssist">The question to be filtered (as Question).</param>
    ''' <remarks></remarks>
    Private Sub FilterMilenixInstallationAssist(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup,
                                ByRef MilenixInstallationAssist As Question)
        ' The question is shown when no window in the group is flagged by CC_IsVinyl and the first
        ' window's Unit Type is "Complete Unit".
        If MilenixInstallationAssist Is Nothing Then Exit Sub
        Dim UnitArgonPresent As Boolean = False
        ' Unit Type comes from the first window only, while the CC_IsVinyl check below covers
        ' every window.
        Dim UnitType As String = GetQuestionCurrentBackEndValue(oSMG.WIDs(0), "Unit", "Unit Type")
        Dim i As Integer
        For i = 0 To oSMG.WIDs.Count - 1
            If CC_IsVinyl(oSMG.WIDs(i)) Then
                UnitArgonPresent = True
            End If
        Next
        If Not UnitArgonPresent And UnitType = "Complete Unit" Then
            MilenixInstallationAssist.Visible = True
        End If
        '1. Satisfy all other conditions you need to.
        '2. Validate('filter') the Milenix Installation Assist question.

        ValidateCurrentQuestion(MilenixInstallationAssist, SourceWrap, oSMG)
    End Sub

    ''' <summary>
    ''' Filter permitted values in Ship Mull Covers Loose question given multiple conditions.
    ''' </summary>
    ''' <param name="SourceWrap">The wrapping (as AVSAWrapping) to be validated.</param>
    ''' <param name="oSMG">The SubMullGroup, currently passed in as oSMG in the calling function (as SubMullGroup).</param>
    ''' <param name="strSeries">Used to specify what the Series of oSMG.WIDS(0) of the SubMullGroup is for each Series Type if statement (as String).</param>
    ''' <param name="ShipMullCoversLoose">The question to be filtered (as Question).</param>
    ''' <remarks></remarks>
    Private Sub FilterShipMullCoversLoose(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup,
                                ByVal strSeries As String, ByRef ShipMullCoversLoose As Question)
        ' Shows Ship Mull Covers Loose when there is a qualifying vertical mull, and trims or
        ' marks its answers by series. Every answer's help text is rewritten on each pass.
        If ShipMullCoversLoose Is Nothing Then Exit Sub
        ' This list starts empty and is filled only in the Ultra Series or VistaLuxe Collection
        ' branch. It drives both the help-text prefix and the internal-answer filtering.
        Dim listNoMullCovers As New List(Of String)
        Dim blnArgonPresent As Boolean = False
        Dim blnBowOrBayPresent As Boolean = False
        Dim i As Integer
        For i = 0 To oSMG.WIDs.Count - 1
            If CC_IsVinyl(oSMG.WIDs(i)) Then
                blnArgonPresent = True
            End If
            If CC_IsBowBay(oSMG.WIDs(i)) Then
                blnBowOrBayPresent = True
            End If
        Next

        If oSMG.Mulls IsNot Nothing AndAlso oSMG.Mulls.Count > 0 Then
            Dim booVerticalMull As Boolean = False
            Dim booVerticalMullRequiringApproval As Boolean = False
            ' When any window is bow/bay or flagged by CC_IsVinyl, the mull loop is skipped
            ' entirely and the question stays hidden.
            If Not blnBowOrBayPresent And Not blnArgonPresent Then
                For Each m As Mull In oSMG.Mulls
                    If m.MullType = MullTypes.Vertical Then
                        ' A vertical mull counts when it has no selected option, or when the
                        ' option's back-end name lacks "Corner". Corner vertical mulls never
                        ' qualify.
                        If m.SelectedMullOption Is Nothing OrElse Not m.SelectedMullOption.BackendName.Contains("Corner") Then
                            booVerticalMull = True
                            booVerticalMullRequiringApproval = True
                        End If
                    End If
                Next
            End If
            If booVerticalMull Then
                ShipMullCoversLoose.Visible = True

                ' Classic Series hides both exterior-cover answers outright instead of marking
                ' them for approval.
                If strSeries = "Classic Series" Then
                    ShipMullCoversLoose.Answers.SetVisible(False, "Interior & Exterior Mull Covers")
                    ShipMullCoversLoose.Answers.SetVisible(False, "Exterior Mull Cover")
                ElseIf strSeries = "Ultra Series" Or strSeries = "VistaLuxe Collection" Then
                    ' The loop raises both flags together, so reaching this point means
                    ' booVerticalMullRequiringApproval is True. The two cover answers are then
                    ' added to listNoMullCovers, and their help text gains the approval prefix
                    ' below.
                    If Not booVerticalMullRequiringApproval Then
                        ShipMullCoversLoose.Answers.SetVisible(False, "Interior & Exterior Mull Covers")
                        ShipMullCoversLoose.Answers.SetVisible(False, "Exterior Mull Cover")
                    Else
                        listNoMullCovers.Add("Exterior Mull Cover")
                        listNoMullCovers.Add("Interior & Exterior Mull Covers")
                    End If
                End If
            End If
        End If

        ' Answers not in the list get their plain back-end name, which removes any prefix left by
        ' an earlier pass.
        For Each ans As Answer In ShipMullCoversLoose.Answers
            If listNoMullCovers.Contains(ans.BackendName) Then
                ans.HelpDescription = "***VP APPROVAL******VP APPROVAL******VP APPROVAL******VP APPROVAL******VP APPROVAL******VP APPROVAL******VP APPROVAL******VP APPROVAL******VP APPROVAL******VP APPROVAL******VP APPROVAL******VP APPROVAL******VP APPROVAL******VP APPROVAL******VP APPROVAL******VP APPROVAL******VP APPROVAL******VP APPROVAL***" + ans.BackendName
            Else
                ans.HelpDescription = ans.BackendName
            End If
        Next

        ' When the list is empty, for example for Classic Series or when no vertical mull
        ' qualifies, no answers are passed as internal here.
        ValidateInternalAnswers(oSMG.WIDs(0), ShipMullCoversLoose, listNoMullCovers)
        ValidateCurrentQuestion(ShipMullCoversLoose, SourceWrap, oSMG)
    End Sub
#End Region

#Region " Casing-Jambs-Trim "
    ''' <summary>
    ''' Defaults Casing, Jamb Depth and Jambs Applied from the series in the group and the
    ''' wrapping's Jamb Default. A value is written only when the question has no preferred answer,
    ''' so a user's choice is never replaced.
    ''' </summary>
    Public Overridable Sub WrappingQuestionDefaulting(ByVal SourceWrap As AVSAWrapping,
                                                        ByRef Casing As Question,
                                                      ByRef JambDepth As Question,
                                                      ByRef JambsApplied As Question)

        ' The group is found from the wrapping's first window, so the wrapping must contain one.
        ' Unlike the filter routines, the three questions are used without Nothing checks.
        Dim SMG As MullHelpers.SubMullGroup = GetSMGFromWindow(SourceWrap.Windows(0))
        If SMG Is Nothing Then Exit Sub

        ' Booleans to determine which window processes ar in the submullgroup
        Dim blnHeritageUsed As Boolean = False
        Dim blnClassicUsed As Boolean = False
        Dim blnUltraUsed As Boolean = False
        Dim blnLatitudeUsed As Boolean = False
        Dim blnWindquestUsed As Boolean = False
        Dim blnAdvantageUsed As Boolean = False
        Dim blnOneUnitCladProfileSelected As Boolean = False

        ' Loop through each window in the submullgroup and set the appropriate boolean
        For Each w As Window In SMG.WIDs
            ' The ElseIf chain gives each window at most one series flag, and the first match
            ' wins. A name containing both "Heritage" and "Ultra" counts only as Heritage.
            If w.SeriesName.ToString.Contains("Heritage") Then
                blnHeritageUsed = True
            ElseIf w.SeriesName.ToString.Contains("Classic") Then
                blnClassicUsed = True
            ElseIf w.SeriesName.ToString.Contains("Ultra") Then
                blnUltraUsed = True
            ElseIf w.SeriesName.ToString.Contains("Latitude") Then
                blnLatitudeUsed = True
            ElseIf w.SeriesName.ToString.Contains("Windquest") Then
                blnWindquestUsed = True
            ElseIf w.SeriesName.ToString.Contains("Advantage") Then
                blnAdvantageUsed = True
            End If
        Next

        ' Add a check to see if any units have Yes selected for Clad Profile. 
        ' If so, set the bool to True.
        For i As Integer = 0 To SMG.WIDs.Count - 1
            ' One window with Clad Profile "Yes" is enough to stop the Heritage casing default for
            ' the whole group.
            Dim CladProfile As String = GetQuestionCurrentBackEndValue(SMG.WIDs(i), "Unit", "Clad Profile")
            If CladProfile = "Yes" Then
                blnOneUnitCladProfileSelected = True
            End If
        Next

        ' Heritage Windows without a Clad Profile selected
        If blnHeritageUsed And Not blnOneUnitCladProfileSelected Then
            ' Heritage has priority. A group mixing Heritage and Ultra without any clad profile
            ' gets "Standard Brickmould", while Heritage with a clad profile plus Ultra falls
            ' through to "No Casing".
            If Casing.PreferredAnswer = "" Then
                Casing.SetCurrentAnswer("Standard Brickmould")
            End If

            ' Ultra, Latitude, Windquest
        ElseIf blnUltraUsed Or blnLatitudeUsed Or blnWindquestUsed Then
            If Casing.PreferredAnswer = "" Then
                Casing.SetCurrentAnswer("No Casing")
            End If

        End If

        ' Set the Jamb Depth based on Jamb Default
        Dim JambDefault As String = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Jamb Default", False)

        ' Jamb Depth takes the wrapping's Jamb Default only when that default has a value and the
        ' user has not chosen a depth.
        If JambDefault <> "" And JambDepth.PreferredAnswer = "" Then
            JambDepth.SetCurrentAnswer(JambDefault)
        End If

        ' Set Jambs Applied for Latitude and Windquest
        If (blnLatitudeUsed Or blnWindquestUsed) And JambsApplied.PreferredAnswer = "" Then
            ' Jambs Applied defaults to "No" when any Latitude or Windquest unit is in the group,
            ' whatever the other series are.
            JambsApplied.SetCurrentAnswer("No")
        End If

        ' Validation runs after defaulting, so it sees the answers just set.
        ValidateCurrentQuestion(Casing)
        ValidateCurrentQuestion(JambDepth)
        ValidateCurrentQuestion(JambsApplied)

    End Sub

#End Region

#Region " Vistalux Door Wrapping Question "
    ''' <summary>
    ''' Returns whether the VistaLuxe inswing doors of the group are mulled to other units on the left, right and top
    ''' </summary>
    ''' <remarks></remarks>
    Private Function IsVistaLuxeInswingDoorSurroundedByNonInswings(ByVal oSMG As MullHelpers.SubMullGroup) As Boolean
        ' Returns True only for a VistaLuxe group where the qualifying inswing doors are some but
        ' not all of the units, and each of those doors has a real group mull on its left, right
        ' and top. The bottom is not checked, and neither is the operation of the neighbouring
        ' units.
        Dim IsSurroundedByNonInswings As Boolean = False
        ' The first window's series decides the VistaLuxe check. oSMG.Mulls is counted without a
        ' Nothing check here, so the group must carry a mull list.
        If oSMG.WIDs(0).SeriesName.Contains("VistaLuxe") AndAlso (oSMG.WIDs.Count > 1) AndAlso (oSMG.Mulls.Count > 0) Then
            ' Only mulls that are not NoMull go into this list, so a side touching only a NoMull
            ' entry counts as unmulled.
            Dim sMullsInSSMG As New MullList
            For i As Integer = 0 To oSMG.Mulls.Count - 1
                If oSMG.Mulls(i).MullType <> MullTypes.NoMull Then
                    sMullsInSSMG.Add(oSMG.Mulls(i))
                End If
            Next
            Dim wList As New WindowList
            For Each w As AWindow In oSMG.WIDs
                Dim isExteriorDoor As Boolean = CC_IsExteriorDoor(w)
                Dim isSwingingDoorT As Boolean = CC_IsSwingingDoorTransom(w)
                Dim doorOp As String = GetQuestionCurrentBackEndValue(w, "Unit", "Operation")
                Dim doorFrameType As String = GetQuestionCurrentBackEndValue(w, "Unit", "Frame Type")
                Dim isDoorComp As Boolean = CC_IsComplementaryProducts(w)
                ' Since And binds tighter than Or, this reads as exterior door, or transom that is
                ' not Direct Set. It also requires Inswing and excludes complementary products.
                If doorOp = "Inswing" AndAlso (isExteriorDoor Or isSwingingDoorT And Not doorFrameType = "Direct Set") AndAlso Not isDoorComp Then
                    wList.Add(w)
                End If
            Next
            ' Example: three units with one qualifying door pass, since 1 > 0 and 1 < 3. Three
            ' qualifying doors out of three fail, because then there are no other units.
            If wList.Count > 0 And wList.Count < oSMG.WIDs.Count Then
                Dim eligibleInSwingDoor As Boolean = True
                Dim condition As Boolean = False
                ' Every window is scanned, but only a door in wList can clear the flag. The scan
                ' stops at the first door missing a group mull on any checked side.
                For Each w As AWindow In oSMG.WIDs
                    condition = False
                    If w.LeftMulls.Count > 0 Then
                        For Each oMull As WeltaRia.Mull In w.LeftMulls
                            If sMullsInSSMG.Contains(oMull) Then
                                condition = True
                                Exit For
                            End If
                        Next
                    End If
                    If Not condition AndAlso wList.Contains(w) Then
                        eligibleInSwingDoor = False
                    End If
                    condition = False
                    If w.RightMulls.Count > 0 Then
                        For Each oMull As WeltaRia.Mull In w.RightMulls
                            If sMullsInSSMG.Contains(oMull) Then
                                condition = True
                                Exit For
                            End If
                        Next
                    End If
                    If Not condition AndAlso wList.Contains(w) Then
                        eligibleInSwingDoor = False
                    End If
                    condition = False
                    If w.TopMulls.Count > 0 Then
                        For Each oMull As WeltaRia.Mull In w.TopMulls
                            If sMullsInSSMG.Contains(oMull) Then
                                condition = True
                                Exit For
                            End If
                        Next
                    End If
                    If Not condition AndAlso wList.Contains(w) Then
                        eligibleInSwingDoor = False
                    End If
                    If Not eligibleInSwingDoor Then
                        Exit For
                    End If
                Next
                ' Stays False when any door lacked a group mull on its left, right or top, or when
                ' the earlier guards were not met.
                If eligibleInSwingDoor Then
                    IsSurroundedByNonInswings = True
                End If
            End If
        End If
        Return IsSurroundedByNonInswings
    End Function
#End Region

End Class
