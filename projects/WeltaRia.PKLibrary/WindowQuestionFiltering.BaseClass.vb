' Decides which architectural-detail questions on a window are shown, from the window's current
' back-end answers, and then revalidates them. FilterArchitecturalDetailPackage reads the package
' answer, the unit type and several product checks such as casement, French casement, exterior
' door, two-wide and direct set. From these it turns on up to five sub-detail questions. Each of
' the other four methods serves one sub-detail: when that sub-detail's answer contains "Custom",
' it runs an approval flow that shows, locks and stamps the related description, approval and
' add-on questions. Every method exits early if any of its questions is Nothing, and otherwise
' ends by calling ValidateCurrentQuestion on all of them. Nothing here sets Visible to False, so
' these methods can only reveal questions, never hide them.
Imports WeltaRia
Imports ZALDETIA.Paradigm.PKLibrary
Imports WeltaRia.CommonLibrary


Partial Public Class WindowQuestionFiltering_Unit
    Inherits VSAPKLibrary

#Region "10-27-2010 Filtering from the spreadsheet"

    ''' <summary>
    ''' Turns on the exterior sticking, glazing bead, interior stops, interior mull casing and
    ''' astragal questions from the unit's product checks, then validates all six questions against
    ''' an allowed list.
    ''' </summary>
    Private Sub FilterArchitecturalDetailPackage(ByVal SourceWindow As Window, ByRef ArchitecturalDetailPackage As Question, ByRef ExteriorStickingArchitecturalDetail As Question, ByRef GlazingBeadArchitecturalDetail As Question, ByRef InteriorStopsArchitecturalDetail As Question, ByRef InteriorMullCasingArchitecturalDetail As Question, ByRef AstragalArchitecturalDetail As Question)

        ' All six questions are needed; if any one is Nothing, no question is shown or validated.
        If ArchitecturalDetailPackage Is Nothing Then Exit Sub
        If ExteriorStickingArchitecturalDetail Is Nothing Then Exit Sub
        If GlazingBeadArchitecturalDetail Is Nothing Then Exit Sub
        If InteriorStopsArchitecturalDetail Is Nothing Then Exit Sub
        If InteriorMullCasingArchitecturalDetail Is Nothing Then Exit Sub
        If AstragalArchitecturalDetail Is Nothing Then Exit Sub

        ' Allowed-answer lists, one per question in parameter order; each holds just "Custom" by
        ' the time it is used.
        Dim OKVals As New List(Of String)
        Dim OKEXTSTICK As New List(Of String)
        Dim OKGLZBD As New List(Of String)
        Dim OKINTSTOP As New List(Of String)
        Dim OKINTMULL As New List(Of String)
        Dim OKASTRA As New List(Of String)

        ' Each flag controls one sub-detail: AATWO exterior sticking, BATWO glazing bead, CasYes
        ' interior stops, bVridaYes interior mull casing, FrenchYes astragal. ATWO holds whether
        ' the window is connected to a non-visual mull.
        Dim AATWO As Boolean
        Dim BATWO As Boolean
        Dim ATWO As Boolean
        Dim aTwoWide As Boolean
        Dim aUnittype As String
        Dim aSubUnitType As String
        Dim aOP As String
        Dim aHinging As String
        Dim aHingingAttribute As String
        Dim aVRDS As Boolean
        Dim aFC As Boolean
        Dim aCAS As Boolean
        Dim aExtDoor As Boolean

        Dim bVridaYes As Boolean
        Dim FrenchYes As Boolean
        Dim CasYes As Boolean


        ' Only this package answer decides whether any sub-detail question can appear.
        Dim aTest As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Architectural Detail Package", True)

        ' Any package answer other than "Specify" or "Custom" skips every rule below, so no
        ' sub-detail is made visible. The validation after the If still runs.
        If aTest = "Specify" Or aTest = "Custom" Then

            ' The five result flags start False on each call, so only the rules below can raise
            ' them.
            AATWO = False
            BATWO = False
            CasYes = False
            bVridaYes = False
            FrenchYes = False

            aUnittype = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)

            aSubUnitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sub Unit Type", True)
            aOP = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation", True)
            aHinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True)

            ' The hinging attribute is used only by the astragal rule for sash-only exterior
            ' doors, where it is compared with "Inactive".
            aHingingAttribute = CommonConstants.PK_LookupAttribute(SourceWindow, "287", aHinging, aSubUnitType, aOP) 'HINGING ATTR

            aVRDS = CSSharedFunctions.CC_IsVivanteDirectSet(SourceWindow)
            aFC = CSSharedFunctions.CC_IsFrenchCasement(SourceWindow)
            aCAS = CSSharedFunctions.CC_IsCasement(SourceWindow)
            aExtDoor = CSSharedFunctions.CC_IsExteriorDoor(SourceWindow)
            aTwoWide = CSSharedFunctions.CC_IsTwoWide(SourceWindow)
            ATWO = CSSharedFunctions.CC_IsConnectedToNonVisualMull(SourceWindow)


            ' Exterior sticking applies to casement, French casement or exterior door in Complete
            ' Unit, Mull Kit or Sash Only. For example, a casement ordered as Sash Only sets
            ' AATWO, but the same casement as Frame Only does not.
            If (aCAS Or aFC Or aExtDoor) And (aUnittype = "Complete Unit" Or aUnittype = "Mull Kit" Or aUnittype = "Sash Only") Then
                AATWO = True
            End If


            ' A direct set adds a second route to exterior sticking that covers Frame Only but not
            ' Sash Only. For example, a direct set ordered as Frame Only sets AATWO but leaves
            ' BATWO False.
            If aVRDS And (aUnittype = "Complete Unit" Or aUnittype = "Mull Kit" Or aUnittype = "Frame Only") Then
                AATWO = True
            End If


            ' Glazing bead uses the same test as the first exterior sticking rule, without the
            ' direct-set route, so a direct set alone never shows it.
            If (aCAS Or aFC Or aExtDoor) And (aUnittype = "Complete Unit" Or aUnittype = "Mull Kit" Or aUnittype = "Sash Only") Then
                BATWO = True
            End If


            ' Interior stops also count the direct set, and cover Frame Only instead of Sash Only.
            ' A casement ordered as Sash Only therefore gets exterior sticking and glazing bead
            ' but no interior stops.
            If (aCAS Or aFC Or aVRDS Or aExtDoor) And (aUnittype = "Complete Unit" Or aUnittype = "Mull Kit" Or aUnittype = "Frame Only") Then
                CasYes = True
            End If


            ' The three astragal rules are combined by OR. This one covers French casements, and
            ' exterior doors only when two-wide, for Complete Unit or Mull Kit.
            If (aFC Or (aExtDoor And aTwoWide)) And (aUnittype = "Complete Unit" Or aUnittype = "Mull Kit") Then
                FrenchYes = True
            End If

            ' A French casement ordered as Frame Only also gets the astragal. An exterior door
            ' ordered as Frame Only does not.
            If (aFC) And (aUnittype = "Frame Only") Then
                FrenchYes = True
            End If

            ' A sash-only exterior door gets the astragal when the sub unit type is "All" or the
            ' hinging attribute is "Inactive". For example, a single-wide door sash with inactive
            ' hinging shows the astragal even though the two-wide rule above failed.
            If (aExtDoor And aUnittype = "Sash Only") And (aSubUnitType = "All" Or aHingingAttribute = "Inactive") Then
                FrenchYes = True
            End If

            ' Interior mull casing needs the non-visual mull connection on top of the product and
            ' unit-type test. Unlike interior stops, it does not count the direct set and does not
            ' cover Sash Only.
            If (aCAS Or aFC Or aExtDoor) And (aUnittype = "Complete Unit" Or aUnittype = "Mull Kit" Or aUnittype = "Frame Only") And ATWO Then
                bVridaYes = True
            End If

            ' Each flag can only switch its question on. A False flag leaves the question's
            ' visibility as it already was.
            If AATWO = True Then
                ExteriorStickingArchitecturalDetail.Visible = True
            End If

            If BATWO = True Then
                GlazingBeadArchitecturalDetail.Visible = True
            End If

            If CasYes = True Then
                InteriorStopsArchitecturalDetail.Visible = True
            End If

            If bVridaYes = True Then
                InteriorMullCasingArchitecturalDetail.Visible = True
            End If

            If FrenchYes = True Then
                AstragalArchitecturalDetail.Visible = True
            End If


        End If

        ' "Custom" is added to every list whether or not the rules above ran, so validation always
        ' gets the same one-item list.
        OKVals.Add("Custom")
        OKEXTSTICK.Add("Custom")
        OKGLZBD.Add("Custom")
        OKINTSTOP.Add("Custom")
        OKINTMULL.Add("Custom")
        OKASTRA.Add("Custom")

        ' Each question goes to ValidateInternalAnswers with its own list, in the same order as
        ' the parameters.
        CSSharedFunctions.ValidateInternalAnswers(SourceWindow, ArchitecturalDetailPackage, OKVals)
        CSSharedFunctions.ValidateInternalAnswers(SourceWindow, ExteriorStickingArchitecturalDetail, OKEXTSTICK)
        CSSharedFunctions.ValidateInternalAnswers(SourceWindow, GlazingBeadArchitecturalDetail, OKGLZBD)
        CSSharedFunctions.ValidateInternalAnswers(SourceWindow, InteriorStopsArchitecturalDetail, OKINTSTOP)
        CSSharedFunctions.ValidateInternalAnswers(SourceWindow, InteriorMullCasingArchitecturalDetail, OKINTMULL)
        CSSharedFunctions.ValidateInternalAnswers(SourceWindow, AstragalArchitecturalDetail, OKASTRA)

        ' The final validation runs after the visibility changes, so it sees the questions as this
        ' call left them.
        ValidateCurrentQuestion(ArchitecturalDetailPackage)
        ValidateCurrentQuestion(ExteriorStickingArchitecturalDetail)
        ValidateCurrentQuestion(GlazingBeadArchitecturalDetail)
        ValidateCurrentQuestion(InteriorStopsArchitecturalDetail)
        ValidateCurrentQuestion(InteriorMullCasingArchitecturalDetail)
        ValidateCurrentQuestion(AstragalArchitecturalDetail)


    End Sub

    ''' <summary>
    ''' Approval flow for a custom exterior sticking detail. The description appears whenever the
    ''' chosen detail contains "Custom". Internal users get the editable approval path; other users
    ''' only see the approval results, locked, once approval is "Yes".
    ''' </summary>
    Private Sub FilterCustomExteriorStickingArchitecturalDetail(ByVal SourceWindow As Window, ByRef CustomExtStickingArchitectDetailDesc As Question, ByRef CustomExtStickingArchitecturalDetailApproval As Question, ByRef CustomExtStickingArchitectDetailApprovedBy As Question, ByRef CustExtStickingArchitectDetailAppvlComments As Question, ByRef CustomExtStickingArchitectDetailListAddon As Question, ByRef CustExtStickArchitDetailShipSetListAddon As Question)
        ' All six questions must exist; a single Nothing skips the whole flow, including
        ' validation.
        If CustomExtStickingArchitectDetailDesc Is Nothing Then Exit Sub
        If CustomExtStickingArchitecturalDetailApproval Is Nothing Then Exit Sub
        If CustomExtStickingArchitectDetailApprovedBy Is Nothing Then Exit Sub
        If CustExtStickingArchitectDetailAppvlComments Is Nothing Then Exit Sub
        If CustomExtStickingArchitectDetailListAddon Is Nothing Then Exit Sub
        If CustExtStickArchitDetailShipSetListAddon Is Nothing Then Exit Sub

        ' Contains matches any answer that includes "Custom" anywhere, with matching case, not
        ' only the exact word.
        Dim txtValue As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Exterior Sticking Architectural Detail", True)
        If txtValue.Contains("Custom") Then
            CustomExtStickingArchitectDetailDesc.Visible = True
            ' The internal check picks between the editable approval path and the read-only view
            ' below.
            If CSSharedFunctions.CC_IsInternal(SourceWindow) Then
                CustomExtStickingArchitecturalDetailApproval.Visible = True
                ' The approval answer is read with True here, but the read-only branch reads it
                ' with False.
                Dim currentQuestionBackEndValue As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Custom Ext Sticking Architectural Detail Approval", True)
                If Not CustomExtStickingArchitectDetailApprovedBy Is Nothing Then
                    ' The approver value is saved before any change, so the user and time stamp is
                    ' written only when the field is empty.
                    Dim wentBefore As String = CustomExtStickingArchitectDetailApprovedBy.CurrentStringValue
                    If currentQuestionBackEndValue = "Yes" Then
                        CustomExtStickingArchitectDetailApprovedBy.Visible = True
                        CustomExtStickingArchitectDetailApprovedBy.Locked = True
                        CustomExtStickingArchitectDetailApprovedBy.CommonLocked = CommonLock.Locked
                        ' On the first pass with approval "Yes" and an empty approver, the field
                        ' gets the current user stamp. Later passes keep that first stamp, and the
                        ' field stays locked so it cannot be edited.
                        If wentBefore = "" Then CustomExtStickingArchitectDetailApprovedBy.CurrentStringValue = CSSharedFunctions.CustomString("ReturnUserTimeStamp", SourceWindow.ParentCommon, SourceWindow)
                        CustExtStickingArchitectDetailAppvlComments.Visible = True
                        ' Internal users can edit approval comments. The read-only branch below
                        ' locks them instead.
                        CustExtStickingArchitectDetailAppvlComments.Locked = False
                        CustExtStickingArchitectDetailAppvlComments.CommonLocked = CommonLock.Unlocked
                        ' Both add-on questions appear only on the internal path after approval is
                        ' "Yes".
                        CustomExtStickingArchitectDetailListAddon.Visible = True
                        CustExtStickArchitDetailShipSetListAddon.Visible = True
                    ElseIf currentQuestionBackEndValue = "No" Then
                        ' "No" clears the stamp, so a later "Yes" writes a fresh one. Any other
                        ' approval value leaves the existing stamp alone.
                        CustomExtStickingArchitectDetailApprovedBy.CurrentStringValue = ""
                    End If
                End If
            Else
                ' Outside the internal path, the approval question itself and the add-on questions
                ' stay as they were. Only the approver and comments are shown, both locked.
                If CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Custom Ext Sticking Architectural Detail Approval", False) = "Yes" Then
                    CustomExtStickingArchitectDetailApprovedBy.Visible = True
                    CustomExtStickingArchitectDetailApprovedBy.Locked = True
                    CustomExtStickingArchitectDetailApprovedBy.CommonLocked = CommonLock.Locked
                    CustExtStickingArchitectDetailAppvlComments.Visible = True
                    CustExtStickingArchitectDetailAppvlComments.Locked = True
                    CustExtStickingArchitectDetailAppvlComments.CommonLocked = CommonLock.Locked
                End If
            End If
        End If

        ' Validation runs for all six questions whether or not the detail is custom.
        ValidateCurrentQuestion(CustomExtStickingArchitectDetailDesc)
        ValidateCurrentQuestion(CustomExtStickingArchitecturalDetailApproval)
        ValidateCurrentQuestion(CustomExtStickingArchitectDetailApprovedBy)
        ValidateCurrentQuestion(CustExtStickingArchitectDetailAppvlComments)
        ValidateCurrentQuestion(CustomExtStickingArchitectDetailListAddon)
        ValidateCurrentQuestion(CustExtStickArchitDetailShipSetListAddon)
    End Sub

    ''' <summary>
    ''' Same approval flow as the exterior sticking method, driven by the glazing bead answer and
    ''' the glazing bead approval question.
    ''' </summary>
    Private Sub FilterCustomGlazingBeadArchitecturalDetail(ByVal SourceWindow As Window, ByRef CustomGlazingBeadArchitectDetailDesc As Question, ByRef CustomGlazingBeadArchitecturalDetailApproval As Question, ByRef CustomGlazingBeadArchitectDetailApprovedBy As Question, ByRef CustGlazingBeadArchitectDetailAppvlComments As Question, ByRef CustomGlazingBeadArchitectDetailListAddon As Question, ByRef CustGlazBeadArchitDetailShipSetListAddon As Question)
        If CustomGlazingBeadArchitectDetailDesc Is Nothing Then Exit Sub
        If CustomGlazingBeadArchitecturalDetailApproval Is Nothing Then Exit Sub
        If CustomGlazingBeadArchitectDetailApprovedBy Is Nothing Then Exit Sub
        If CustGlazingBeadArchitectDetailAppvlComments Is Nothing Then Exit Sub
        If CustomGlazingBeadArchitectDetailListAddon Is Nothing Then Exit Sub
        If CustGlazBeadArchitDetailShipSetListAddon Is Nothing Then Exit Sub

        ' Any glazing bead answer that contains "Custom", with matching case, starts the flow.
        Dim txtValue As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Glazing Bead Architectural Detail", True)
        If txtValue.Contains("Custom") Then
            CustomGlazingBeadArchitectDetailDesc.Visible = True
            If CSSharedFunctions.CC_IsInternal(SourceWindow) Then
                CustomGlazingBeadArchitecturalDetailApproval.Visible = True
                ' The internal path reads the approval with True, while the read-only branch below
                ' uses False.
                Dim currentQuestionBackEndValue As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Custom Glazing Bead Architectural Detail Approval", True)
                If Not CustomGlazingBeadArchitectDetailApprovedBy Is Nothing Then
                    Dim wentBefore As String = CustomGlazingBeadArchitectDetailApprovedBy.CurrentStringValue
                    If currentQuestionBackEndValue = "Yes" Then
                        CustomGlazingBeadArchitectDetailApprovedBy.Visible = True
                        CustomGlazingBeadArchitectDetailApprovedBy.Locked = True
                        CustomGlazingBeadArchitectDetailApprovedBy.CommonLocked = CommonLock.Locked
                        ' The stamp is written only when the approver was empty before this call,
                        ' so an existing stamp is never overwritten.
                        If wentBefore = "" Then CustomGlazingBeadArchitectDetailApprovedBy.CurrentStringValue = CSSharedFunctions.CustomString("ReturnUserTimeStamp", SourceWindow.ParentCommon, SourceWindow)
                        CustGlazingBeadArchitectDetailAppvlComments.Visible = True
                        CustGlazingBeadArchitectDetailAppvlComments.Locked = False
                        CustGlazingBeadArchitectDetailAppvlComments.CommonLocked = CommonLock.Unlocked
                        CustomGlazingBeadArchitectDetailListAddon.Visible = True
                        CustGlazBeadArchitDetailShipSetListAddon.Visible = True
                    ElseIf currentQuestionBackEndValue = "No" Then
                        ' A "No" approval clears the approver, which lets a later "Yes" stamp
                        ' again.
                        CustomGlazingBeadArchitectDetailApprovedBy.CurrentStringValue = ""
                    End If
                End If
            Else
                ' Users on the read-only path see the approver and comments locked, and only after
                ' approval is "Yes". The approval question and add-ons stay as they were.
                If CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Custom Glazing Bead Architectural Detail Approval", False) = "Yes" Then
                    CustomGlazingBeadArchitectDetailApprovedBy.Visible = True
                    CustomGlazingBeadArchitectDetailApprovedBy.Locked = True
                    CustomGlazingBeadArchitectDetailApprovedBy.CommonLocked = CommonLock.Locked
                    CustGlazingBeadArchitectDetailAppvlComments.Visible = True
                    CustGlazingBeadArchitectDetailAppvlComments.Locked = True
                    CustGlazingBeadArchitectDetailAppvlComments.CommonLocked = CommonLock.Locked
                End If
            End If
        End If

        ' All six questions are validated on every call that passes the Nothing checks.
        ValidateCurrentQuestion(CustomGlazingBeadArchitectDetailDesc)
        ValidateCurrentQuestion(CustomGlazingBeadArchitecturalDetailApproval)
        ValidateCurrentQuestion(CustomGlazingBeadArchitectDetailApprovedBy)
        ValidateCurrentQuestion(CustGlazingBeadArchitectDetailAppvlComments)
        ValidateCurrentQuestion(CustomGlazingBeadArchitectDetailListAddon)
        ValidateCurrentQuestion(CustGlazBeadArchitDetailShipSetListAddon)
    End Sub

    ''' <summary>
    ''' Same approval flow again, driven by the interior stops answer and its approval question.
    ''' </summary>
    Private Sub FilterCustomIntStopsArchitecturalDetail(ByVal SourceWindow As Window, ByRef CustomIntStopsArchitecturalDetailDesc As Question, ByRef CustomIntStopsArchitecturalDetailApproval As Question, ByRef CustomIntStopsArchitecturalDetailApprovedBy As Question, ByRef CustIntStopsArchitectDetailApprovalComments As Question, ByRef CustInteriorStopsArchitectDetailListAddon As Question, ByRef CustIntStopArchitectDetailShipSetListAddon As Question)
        If CustomIntStopsArchitecturalDetailDesc Is Nothing Then Exit Sub
        If CustomIntStopsArchitecturalDetailApproval Is Nothing Then Exit Sub
        If CustomIntStopsArchitecturalDetailApprovedBy Is Nothing Then Exit Sub
        If CustIntStopsArchitectDetailApprovalComments Is Nothing Then Exit Sub
        If CustInteriorStopsArchitectDetailListAddon Is Nothing Then Exit Sub
        If CustIntStopArchitectDetailShipSetListAddon Is Nothing Then Exit Sub

        ' The interior stops answer must contain "Custom" before any related question is shown.
        Dim txtValue As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Interior Stops Architectural Detail", True)
        If txtValue.Contains("Custom") Then
            CustomIntStopsArchitecturalDetailDesc.Visible = True
            If CSSharedFunctions.CC_IsInternal(SourceWindow) Then
                CustomIntStopsArchitecturalDetailApproval.Visible = True
                ' The approval answer on the internal path is read with True, unlike the False
                ' read in the read-only branch.
                Dim currentQuestionBackEndValue As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Custom Int Stops Architectural Detail Approval", True)
                If Not CustomIntStopsArchitecturalDetailApprovedBy Is Nothing Then
                    Dim wentBefore As String = CustomIntStopsArchitecturalDetailApprovedBy.CurrentStringValue
                    If currentQuestionBackEndValue = "Yes" Then
                        CustomIntStopsArchitecturalDetailApprovedBy.Visible = True
                        CustomIntStopsArchitecturalDetailApprovedBy.Locked = True
                        CustomIntStopsArchitecturalDetailApprovedBy.CommonLocked = CommonLock.Locked
                        ' The first "Yes" stamps the approver when it is empty; later calls keep
                        ' that stamp.
                        If wentBefore = "" Then CustomIntStopsArchitecturalDetailApprovedBy.CurrentStringValue = CSSharedFunctions.CustomString("ReturnUserTimeStamp", SourceWindow.ParentCommon, SourceWindow)
                        CustIntStopsArchitectDetailApprovalComments.Visible = True
                        CustIntStopsArchitectDetailApprovalComments.Locked = False
                        CustIntStopsArchitectDetailApprovalComments.CommonLocked = CommonLock.Unlocked
                        CustInteriorStopsArchitectDetailListAddon.Visible = True
                        CustIntStopArchitectDetailShipSetListAddon.Visible = True
                    ElseIf currentQuestionBackEndValue = "No" Then
                        ' Setting approval to "No" empties the approver; other approval values
                        ' keep it.
                        CustomIntStopsArchitecturalDetailApprovedBy.CurrentStringValue = ""
                    End If
                End If
            Else
                ' Read-only users get the approver and comments locked; the add-on questions are
                ' not shown on this path.
                If CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Custom Int Stops Architectural Detail Approval", False) = "Yes" Then
                    CustomIntStopsArchitecturalDetailApprovedBy.Visible = True
                    CustomIntStopsArchitecturalDetailApprovedBy.Locked = True
                    CustomIntStopsArchitecturalDetailApprovedBy.CommonLocked = CommonLock.Locked
                    CustIntStopsArchitectDetailApprovalComments.Visible = True
                    CustIntStopsArchitectDetailApprovalComments.Locked = True
                    CustIntStopsArchitectDetailApprovalComments.CommonLocked = CommonLock.Locked
                End If
            End If
        End If

        ' Validation follows regardless of which branch ran.
        ValidateCurrentQuestion(CustomIntStopsArchitecturalDetailDesc)
        ValidateCurrentQuestion(CustomIntStopsArchitecturalDetailApproval)
        ValidateCurrentQuestion(CustomIntStopsArchitecturalDetailApprovedBy)
        ValidateCurrentQuestion(CustIntStopsArchitectDetailApprovalComments)
        ValidateCurrentQuestion(CustInteriorStopsArchitectDetailListAddon)
        ValidateCurrentQuestion(CustIntStopArchitectDetailShipSetListAddon)
    End Sub

    ''' <summary>
    ''' Same approval flow, driven by the interior mull casing answer and the interior mull approval
    ''' question.
    ''' </summary>
    Private Sub FilterCustomInteriorMullArchitecturalDetail(ByVal SourceWindow As Window, ByRef CustomIntMullArchitecturalDetailDescription As Question, ByRef CustomIntMullArchitecturalDetailApproval As Question, ByRef CustomIntMullArchitecturalDetailApprovedBy As Question, ByRef CustIntMullArchitectDetailApprovalComments As Question, ByRef CustInteriorMullArchitectDetailListAddon As Question, ByRef CustIntMullArchitectDetailShipSetListAddon As Question)
        If CustomIntMullArchitecturalDetailDescription Is Nothing Then Exit Sub
        If CustomIntMullArchitecturalDetailApproval Is Nothing Then Exit Sub
        If CustomIntMullArchitecturalDetailApprovedBy Is Nothing Then Exit Sub
        If CustIntMullArchitectDetailApprovalComments Is Nothing Then Exit Sub
        If CustInteriorMullArchitectDetailListAddon Is Nothing Then Exit Sub
        If CustIntMullArchitectDetailShipSetListAddon Is Nothing Then Exit Sub

        ' The flow starts only when the interior mull casing answer contains "Custom".
        Dim txtValue As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Interior Mull Casing Architectural Detail", True)
        If txtValue.Contains("Custom") Then
            CustomIntMullArchitecturalDetailDescription.Visible = True
            If CSSharedFunctions.CC_IsInternal(SourceWindow) Then
                CustomIntMullArchitecturalDetailApproval.Visible = True
                ' The internal path reads approval with True; the read-only branch uses False.
                Dim currentQuestionBackEndValue As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Custom Int Mull Architectural Detail Approval", True)
                If Not CustomIntMullArchitecturalDetailApprovedBy Is Nothing Then
                    Dim wentBefore As String = CustomIntMullArchitecturalDetailApprovedBy.CurrentStringValue
                    If currentQuestionBackEndValue = "Yes" Then
                        CustomIntMullArchitecturalDetailApprovedBy.Visible = True
                        CustomIntMullArchitecturalDetailApprovedBy.Locked = True
                        CustomIntMullArchitecturalDetailApprovedBy.CommonLocked = CommonLock.Locked
                        ' The approver is stamped only when it was empty at the start of this
                        ' pass, so an existing stamp is never replaced.
                        If wentBefore = "" Then CustomIntMullArchitecturalDetailApprovedBy.CurrentStringValue = CSSharedFunctions.CustomString("ReturnUserTimeStamp", SourceWindow.ParentCommon, SourceWindow)
                        CustIntMullArchitectDetailApprovalComments.Visible = True
                        CustIntMullArchitectDetailApprovalComments.Locked = False
                        CustIntMullArchitectDetailApprovalComments.CommonLocked = CommonLock.Unlocked
                        CustInteriorMullArchitectDetailListAddon.Visible = True
                        CustIntMullArchitectDetailShipSetListAddon.Visible = True
                    ElseIf currentQuestionBackEndValue = "No" Then
                        ' "No" clears the approver, so re-approving writes a new stamp.
                        CustomIntMullArchitecturalDetailApprovedBy.CurrentStringValue = ""
                    End If
                End If
            Else
                ' Read-only users see a locked approver and locked comments once approval is
                ' "Yes".
                If CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Custom Int Mull Architectural Detail Approval", False) = "Yes" Then
                    CustomIntMullArchitecturalDetailApprovedBy.Visible = True
                    CustomIntMullArchitecturalDetailApprovedBy.Locked = True
                    CustomIntMullArchitecturalDetailApprovedBy.CommonLocked = CommonLock.Locked
                    CustIntMullArchitectDetailApprovalComments.Visible = True
                    CustIntMullArchitectDetailApprovalComments.Locked = True
                    CustIntMullArchitectDetailApprovalComments.CommonLocked = CommonLock.Locked
                End If
            End If
        End If

        ' All six questions are validated at the end, whichever branch ran.
        ValidateCurrentQuestion(CustomIntMullArchitecturalDetailDescription)
        ValidateCurrentQuestion(CustomIntMullArchitecturalDetailApproval)
        ValidateCurrentQuestion(CustomIntMullArchitecturalDetailApprovedBy)
        ValidateCurrentQuestion(CustIntMullArchitectDetailApprovalComments)
        ValidateCurrentQuestion(CustInteriorMullArchitectDetailListAddon)
        ValidateCurrentQuestion(CustIntMullArchitectDetailShipSetListAddon)
    End Sub

#End Region

End Class
