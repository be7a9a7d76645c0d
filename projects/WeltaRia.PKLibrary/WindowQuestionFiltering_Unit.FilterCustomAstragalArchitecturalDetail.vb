' Filters the "Unit" question group of a window: each routine reads the current back-end answers
' of controlling questions, shows, locks or fills the dependent questions, and then passes each
' one to ValidateCurrentQuestion. The two approval routines share one flow: a trigger answer
' exposes the questions, the approval question is shown when CC_IsInternal returns True, a "Yes"
' approval locks ApprovedBy and stamps it once with CustomString("ReturnUserTimeStamp"), and a
' "No" approval clears that stamp. Other helpers push a unit answer to the other windows of the
' mull window groups and copy a corner window's answer onto its partner. Further helpers decide
' whether a component-part window matches the selected mull group and unit, and test a DataTable
' filter for any matching row. Most filters only set Visible to True when their conditions hold
' and leave a question's existing visibility alone otherwise.
Imports WeltaRia.PKLibrary.CommonConstants
Imports WeltaRia.CommonFunctions
Imports WeltaRia.CommonModule
Imports WeltaRia.PKSharedFunctions

Partial Public Class WindowQuestionFiltering_Unit
    Inherits WeltaRia.VSAPKLibrary

#Region "WindowFilter"

#Region "Unit"

#Region "Custom Astragal Architectural Detail"

    ''' <summary>
    ''' Exposes the custom astragal questions from the "Astragal Architectural Detail" answer, using
    ''' the approval answer to decide who is stamped and what is shown. The parameters are ByRef,
    ''' but only their properties change; the references themselves are never reassigned.
    ''' </summary>
    Private Sub FilterCustomAstragalArchitecturalDetail(ByVal SourceWindow As WeltaRia.Window, _
                                            ByRef CustomAstragalArchitecturalDetailDescription As WeltaRia.Question, _
                                            ByRef CustomAstragalArchitecturalDetailApproval As WeltaRia.Question, _
                                            ByRef CustomAstragalArchitecturalDetailApprovedBy As WeltaRia.Question, _
                                            ByRef CustomAstragalArchitectDetailApprovalComments As _
                                            WeltaRia.Question, ByRef CustomAstragalArchitecturalDetailListAddon As _
                                            WeltaRia.Question, ByRef CustAstragalArchitectDetailShipSetListAddon As _
                                            WeltaRia.Question)

        ' All six questions must exist. If any is Nothing, the routine returns before the
        ' validation block, so none of the six is validated on that call.
        If CustomAstragalArchitecturalDetailDescription Is Nothing Then Exit Sub
        If CustomAstragalArchitecturalDetailApproval Is Nothing Then Exit Sub
        If CustomAstragalArchitecturalDetailApprovedBy Is Nothing Then Exit Sub
        If CustomAstragalArchitectDetailApprovalComments Is Nothing Then Exit Sub
        If CustomAstragalArchitecturalDetailListAddon Is Nothing Then Exit Sub
        If CustAstragalArchitectDetailShipSetListAddon Is Nothing Then Exit Sub

        Dim strAstragalArchitecturalDetail As String
        strAstragalArchitecturalDetail = GetQuestionCurrentBackEndValue(SourceWindow, _
         "Unit", "Astragal Architectural Detail", True, "")
        ' A case-sensitive substring test, so "Custom Profile" matches and "custom profile" does
        ' not. The four approval questions are changed only inside this block.
        If strAstragalArchitecturalDetail.Contains("Custom") Then
            CustomAstragalArchitecturalDetailDescription.Visible = True

            ' When CC_IsInternal returns True, the approval question is shown and its answer
            ' drives the rest. Otherwise the approval answer is only read and can show nothing but
            ' ApprovedBy.
            If CC_IsInternal(SourceWindow) Then
                CustomAstragalArchitecturalDetailApproval.Visible = True

                Dim strApproval As String
                strApproval = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", _
                                                             "Custom Astragal Architectural Detail Approval", True, "")

                If Not (CustomAstragalArchitecturalDetailApprovedBy Is Nothing) Then
                    Dim strApprovedBy As String = CustomAstragalArchitecturalDetailApprovedBy.CurrentStringValue
                    ' Only the exact strings "Yes" and "No" act here. An empty or any other
                    ' approval answer leaves ApprovedBy and the follow-up questions as they were.
                    Select Case strApproval
                        Case "Yes"
                            CustomAstragalArchitecturalDetailApprovedBy.Visible = True
                            CustomAstragalArchitecturalDetailApprovedBy.Locked = True
                            CustomAstragalArchitecturalDetailApprovedBy.CommonLocked = CommonLock.Common
                            ' The timestamp is written only while ApprovedBy is empty. Running the
                            ' filter again keeps the first stamp instead of replacing it with the
                            ' current user and time.
                            If strApprovedBy = "" Then
                                CustomAstragalArchitecturalDetailApprovedBy.CurrentStringValue = _
                                 CustomString("ReturnUserTimeStamp", _
                                                                                                    SourceWindow.ParentCommon, _
                                                                                                    SourceWindow)
                            End If
                            ' The comments stay editable (unlocked), while ApprovedBy is locked to
                            ' the common lock so its stamp cannot be edited.
                            CustomAstragalArchitectDetailApprovalComments.Visible = True
                            CustomAstragalArchitectDetailApprovalComments.Locked = False
                            CustomAstragalArchitectDetailApprovalComments.CommonLocked = CommonLock.Unlocked
                            CustomAstragalArchitecturalDetailListAddon.Visible = True
                            CustAstragalArchitectDetailShipSetListAddon.Visible = True
                        Case "No"
                            ' Clearing the stamp on "No" means that switching back to "Yes" later
                            ' finds an empty value and writes a fresh timestamp.
                            CustomAstragalArchitecturalDetailApprovedBy.CurrentStringValue = ""
                    End Select
                End If
            Else
                ' This branch reads the approval answer with False as the fourth argument, where
                ' the internal branch passes True. It only shows and locks ApprovedBy; the
                ' comments and the two add-on questions stay as they were.
                Dim strApproval As String
                strApproval = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", _
                                                             "Custom Astragal Architectural Detail Approval", False, "")
                If strApproval = "Yes" Then
                    CustomAstragalArchitecturalDetailApprovedBy.Visible = True
                    CustomAstragalArchitecturalDetailApprovedBy.Locked = True
                    CustomAstragalArchitecturalDetailApprovedBy.CommonLocked = CommonLock.Common
                    CustomAstragalArchitecturalDetailApprovedBy.Visible = True
                    CustomAstragalArchitecturalDetailApprovedBy.Locked = True
                    CustomAstragalArchitecturalDetailApprovedBy.CommonLocked = CommonLock.Common
                End If
            End If
        End If
        ' Validation runs whether or not "Custom" matched, so hidden questions are validated in
        ' their current state.
        ValidateCurrentQuestion(CustomAstragalArchitecturalDetailDescription, Nothing)
        ValidateCurrentQuestion(CustomAstragalArchitecturalDetailApproval, Nothing)
        ValidateCurrentQuestion(CustomAstragalArchitecturalDetailApprovedBy, Nothing)
        ValidateCurrentQuestion(CustomAstragalArchitectDetailApprovalComments, Nothing)
        ValidateCurrentQuestion(CustomAstragalArchitecturalDetailListAddon, Nothing)
        ValidateCurrentQuestion(CustAstragalArchitectDetailShipSetListAddon, Nothing)
    End Sub

#End Region

#Region "Unit Notes"

    ''' <summary>
    ''' Sets up the "Additional Unit Notes" and "Unit Notes" pair, which it looks up by name in the
    ''' given group rather than receiving as parameters.
    ''' </summary>
    Private Sub ValidateUnitNotes(ByVal SourceWindow As AWindow, ByVal oUnitGroup As QuestionGroup)

        Dim booIsForgent As Boolean
        Dim booStandAloneComponentPartsAluminumExtrusion As Boolean
        Dim booStandAloneComponentPartsVinylExtrusion As Boolean
        Dim booStandAloneComponentPartsWoodPart As Boolean

        Dim questionAdditionalUnitNotes As Question = oUnitGroup.Questions("Additional Unit Notes")
        Dim questionUnitNotes As Question = oUnitGroup.Questions("Unit Notes")
        Dim oUnitNotesList As New List(Of String)
        booIsForgent = CC_IsAnyForgent(SourceWindow)

        booStandAloneComponentPartsWoodPart = CC_IsStandAloneComponentPartsWoodPart(SourceWindow)
        booStandAloneComponentPartsAluminumExtrusion = CC_IsStandAloneComponentPartsAluminumExtrusion(SourceWindow)
        booStandAloneComponentPartsVinylExtrusion = CC_IsStandAloneComponentPartsVinylExtrusion(SourceWindow)

        Dim strAddUnitNotes As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Additional Unit Notes", True, "")

        ' Visibility changes only for stand-alone component-part windows (wood part, aluminium or
        ' vinyl extrusion). For these, Unit Notes is shown only when Additional Unit Notes is
        ' exactly "Yes".
        If booStandAloneComponentPartsWoodPart _
          Or booStandAloneComponentPartsAluminumExtrusion _
          Or booStandAloneComponentPartsVinylExtrusion Then
            questionAdditionalUnitNotes.Visible = True
            If strAddUnitNotes = "Yes" Then
                questionUnitNotes.Visible = True
            Else
                questionUnitNotes.Visible = False
            End If
        End If

        ' The allowed-answer list gets "Yes" and "No" only when CC_IsAnyForgent is True. Otherwise
        ' the empty list is passed unchanged to ValidateInternalAnswers.
        If booIsForgent Then
            oUnitNotesList.Add("Yes")
            oUnitNotesList.Add("No")

        End If

        ValidateInternalAnswers(SourceWindow, questionAdditionalUnitNotes, oUnitNotesList)
        ValidateCurrentQuestion(questionAdditionalUnitNotes, Nothing)
        ValidateCurrentQuestion(questionUnitNotes, Nothing)
    End Sub

    ''' <summary>
    ''' Follows the same approval flow as the astragal routine, but the trigger is Additional Unit
    ''' Notes being exactly "Yes", not a substring match. Vendor, vendor quote and lead time become
    ''' visible only through an internal "Yes" approval.
    ''' </summary>
    Private Sub FilterUnitNotesApproval(ByVal SourceWindow As WeltaRia.Window, ByRef UnitNotesApproval As _
                                        WeltaRia.Question, ByRef UnitNotesApprovedBy As _
                                        WeltaRia.Question, ByRef UnitNotesApprovedByNotes As _
                                        WeltaRia.Question, ByRef UnitNotesVendor As WeltaRia.Question, _
                                        ByRef UnitNotesVendorQuote As WeltaRia.Question, ByRef UnitNotesLeadTime _
                                        As WeltaRia.Question)

        ' Any missing question ends the routine before validation, the same as in the astragal
        ' routine.
        If UnitNotesApproval Is Nothing Then Exit Sub
        If UnitNotesApprovedBy Is Nothing Then Exit Sub
        If UnitNotesApprovedByNotes Is Nothing Then Exit Sub
        If UnitNotesVendor Is Nothing Then Exit Sub
        If UnitNotesVendorQuote Is Nothing Then Exit Sub
        If UnitNotesLeadTime Is Nothing Then Exit Sub

        Dim strAdditionalUnitNotes As String
        strAdditionalUnitNotes = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", _
         "Additional Unit Notes", True, "")

        If strAdditionalUnitNotes = "Yes" Then

            If CC_IsInternal(SourceWindow) Then
                UnitNotesApproval.Visible = True

                Dim strApproval As String
                strApproval = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", _
                                                             "Unit Notes Approval", True, "")

                If Not (UnitNotesApprovedBy Is Nothing) Then
                    Dim strApprovedBy As String = UnitNotesApprovedBy.CurrentStringValue
                    Select Case strApproval
                        Case "Yes"
                            UnitNotesApprovedBy.Visible = True
                            UnitNotesApprovedBy.Locked = True
                            UnitNotesApprovedBy.CommonLocked = CommonLock.Common
                            ' The stamp is written only once; a later "No" approval clears it so
                            ' that a new "Yes" stamps again.
                            If strApprovedBy = "" Then
                                UnitNotesApprovedBy.CurrentStringValue = _
                                 CustomString("ReturnUserTimeStamp", _
                                                                                              SourceWindow.ParentCommon, _
                                                                                              SourceWindow)
                            End If
                            UnitNotesApprovedByNotes.Visible = True
                            UnitNotesApprovedByNotes.Locked = False
                            UnitNotesApprovedByNotes.CommonLocked = CommonLock.Unlocked
                            UnitNotesVendor.Visible = True
                            UnitNotesVendorQuote.Visible = True
                            UnitNotesLeadTime.Visible = True
                        Case "No"
                            UnitNotesApprovedBy.CurrentStringValue = ""
                    End Select
                End If

            Else
                Dim strApproval As String
                strApproval = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", _
                                                             "Unit Notes Approval", False, "")
                ' Unlike the astragal routine, the non-internal "Yes" also shows the approver
                ' notes, and locks them to the common lock instead of leaving them editable.
                If strApproval = "Yes" Then
                    UnitNotesApprovedBy.Visible = True
                    UnitNotesApprovedBy.Locked = True
                    UnitNotesApprovedBy.CommonLocked = CommonLock.Common
                    UnitNotesApprovedByNotes.Visible = True
                    UnitNotesApprovedByNotes.Locked = True
                    UnitNotesApprovedByNotes.CommonLocked = CommonLock.Common
                End If
            End If
        End If

        ' All six questions are validated, whether or not Additional Unit Notes was "Yes".
        ValidateCurrentQuestion(UnitNotesApproval, Nothing)
        ValidateCurrentQuestion(UnitNotesApprovedBy, Nothing)
        ValidateCurrentQuestion(UnitNotesApprovedByNotes, Nothing)
        ValidateCurrentQuestion(UnitNotesVendor, Nothing)
        ValidateCurrentQuestion(UnitNotesVendorQuote, Nothing)
        ValidateCurrentQuestion(UnitNotesLeadTime, Nothing)

    End Sub

#End Region

#Region "Component Part"

    ''' <summary>
    ''' Returns True only when a component-part window with a chosen mull group has a short unit
    ''' designation under that group. Example: group "2" with no unit accepts "2.3" because it
    ''' starts with "2.", and rejects "12.3". Group "2" with unit "3" accepts exactly "2.3".
    ''' </summary>
    Private Function RunComponentPartFilteringForWindow(ByVal SourceWindow As Window) As Boolean

        Dim booIsComponentParts As Boolean = CC_IsComponentParts(SourceWindow)
        Dim booIsFabComponentParts As Boolean = CC_IsComponentParts(SourceWindow)

        Dim strMullGroup As Object = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", _
                                                                    "For Which Mull Group", True, "")
        Dim strUnit As Object = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "For Which Unit", True, "")

        ' An empty mull group, or a window that is not a component part, returns False without
        ' building the designation.
        If (booIsComponentParts Or booIsFabComponentParts) And strMullGroup <> "" Then
            Dim strUnitDesignation As String = _
             CustomString("ReturnUnitDesignation_Short", Nothing, SourceWindow)
            ' A designation with no "." cannot belong to a mull group, so it falls through to
            ' False.
            If strUnitDesignation.Contains(".") Then
                If strUnit = "" Then
                    If strUnitDesignation.StartsWith(strMullGroup & ".") Then
                        Return True
                    End If
                ElseIf strUnitDesignation = strMullGroup & "." & strUnit Then
                    Return True
                End If
            End If

        End If

        Return False
    End Function

    ''' <summary>
    ''' Copies one unit answer from SourceWindow to the question with the same back-end name in
    ''' every other window of the parent window group's mull window groups.
    ''' </summary>
    Private Sub LockUnitComponentPartAnswers(ByVal SourceWindow As AWindow, ByRef oQuestion As Question)
        If Not oQuestion Is Nothing Then
            Dim strCurrentBackEndValue As String = ""
            Select Case oQuestion.QuestionType
                ' The value is read according to its type. List and file questions use the
                ' back-end answer, text questions use the string value, and numeric questions use
                ' the float value.
                Case QuestionTypes.File, QuestionTypes.List
                    strCurrentBackEndValue = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", _
                     oQuestion.BackendName, True, "")
                Case QuestionTypes.Text
                    strCurrentBackEndValue = oQuestion.CurrentStringValue
                Case QuestionTypes.Numeric
                    ' The float value is implicitly turned into a string here and turned back at
                    ' the numeric assignment below. For example, 12.5 is stored as "12.5" and
                    ' written back as 12.5.
                    strCurrentBackEndValue = oQuestion.CurrentFloatValue
            End Select

            ' Without mull window groups, nothing is copied.
            If Not SourceWindow.ParentWindowset.ParentWindowGroup.mullWindowGroups Is Nothing Then

                For Each oMullWindowGroup As MullWindowGroups In SourceWindow.ParentWindowset.ParentWindowGroup.mullWindowGroups
                    For Each oWindow As Window In oMullWindowGroup.Windows
                        ' Windows are compared by reference, so only the source object itself is
                        ' skipped.
                        If Not oWindow Is SourceWindow Then
                            If Not oWindow.QuestionGroups("Unit") Is Nothing Then
                                If Not oWindow.QuestionGroups("Unit").Questions(oQuestion.BackendName) _
                                 Is Nothing Then
                                    Dim oQuestionCP As Question = _
                                     oWindow.QuestionGroups("Unit").Questions(oQuestion.BackendName)

                                    ' List and file targets are set only when they hold an answer
                                    ' keyed by the copied value. Text and numeric targets always
                                    ' receive it, even when it is empty.
                                    If Not ((oQuestionCP.QuestionType = QuestionTypes.List _
                                     Or oQuestionCP.QuestionType = QuestionTypes.File) _
                                     And oQuestionCP.Answers(strCurrentBackEndValue) Is Nothing) Then
                                        Select Case oQuestionCP.QuestionType
                                            Case QuestionTypes.List, QuestionTypes.File
                                                oQuestionCP.SetCurrentAnswer(strCurrentBackEndValue)
                                            Case QuestionTypes.Text
                                                oQuestionCP.CurrentStringValue = strCurrentBackEndValue
                                            Case QuestionTypes.Numeric
                                                oQuestionCP.CurrentFloatValue = strCurrentBackEndValue
                                        End Select
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            End If

        End If
    End Sub

#Region "Unit Mulled to Radius Unit"

    ''' <summary>
    ''' Shows the question only when all of these hold: CC_IsSwingingDoorTransom is True;
    ''' CC_IsHeritage or CC_IsClassic is True; Operation is "Inswing"; Model is "Match Traditional
    ''' Profile"; Frame Type is "Sash Set"; CC_IsRadiusHead is False; and every attached mull is
    ''' Structural. Otherwise its visibility is left as it was.
    ''' </summary>
    Private Sub FilterUnitMulledtoRadiusUnit(ByVal Sourcewindow As AWindow, ByRef UnitMulledtoRadiusUnit As Question)

        If UnitMulledtoRadiusUnit Is Nothing Then Exit Sub

        Dim booIsCustomProduct As Boolean
        Dim booHasViewableProfileSeries As Boolean
        Dim booNotClassic As Boolean
        Dim CurrentModel, CurrentVintage, currentframetype As String
        Dim CurrentSashMaterial, currentoperation As String
        Dim CurrentPanelThickness, currentFrameThickness As String
        Dim booNotCustomMull As Boolean = False

        CurrentModel = CommonConstants.GetQuestionCurrentBackEndValue(Sourcewindow, "Unit", "Model", True, "")
        CurrentVintage = CommonConstants.GetQuestionCurrentBackEndValue(Sourcewindow, "Unit", "Vintage", True, "")
        currentframetype = CommonConstants.GetQuestionCurrentBackEndValue(Sourcewindow, "Unit", "Frame Type", True, "")
        CurrentSashMaterial = CommonConstants.GetQuestionCurrentBackEndValue(Sourcewindow, "Unit", _
         "Sash Material", True, "")
        currentoperation = CommonConstants.GetQuestionCurrentBackEndValue(Sourcewindow, "Unit", "Operation", True, "")
        CurrentPanelThickness = _
         CommonConstants.GetQuestionCurrentBackEndValue(Sourcewindow, "Unit", "Panel Thickness", True, "")
        currentFrameThickness = _
         CommonConstants.GetQuestionCurrentBackEndValue(Sourcewindow, "Unit", "Frame Thickness", True, "")

        booIsCustomProduct = CC_IsUltra(Sourcewindow)
        booHasViewableProfileSeries = CC_IsHeritage(Sourcewindow)
        booNotClassic = CC_IsClassic(Sourcewindow)
        Dim booisradiushead As Boolean = CC_IsRadiusHead(Sourcewindow)

        ' Mulls from all four sides are gathered into one list. The first non-structural mull sets
        ' booNotCustomMull and stops the loop. A window with no mulls keeps the flag False and
        ' passes this test.
        Dim allmulls As New MullList
        allmulls.AddRange(Sourcewindow.TopMulls)
        allmulls.AddRange(Sourcewindow.BottomMulls)
        allmulls.AddRange(Sourcewindow.LeftMulls)
        allmulls.AddRange(Sourcewindow.RightMulls)
        For Each Mull As Mull In allmulls
            If Mull.MullType <> MullTypes.Structural Then
                booNotCustomMull = True
                Exit For
            End If
        Next

        ' Each condition is nested, so a failure at any level skips the rest and goes straight to
        ' validation.
        If CC_IsSwingingDoorTransom(Sourcewindow) Then
            If (booHasViewableProfileSeries Or booNotClassic) And currentoperation = "Inswing" Then
                If CurrentModel = "Match Traditional Profile" Then
                    If currentframetype = "Sash Set" Then
                        If Not booisradiushead And Not booNotCustomMull Then
                            UnitMulledtoRadiusUnit.Visible = True
                        End If
                    End If
                End If
            End If
        End If

        ValidateCurrentQuestion(UnitMulledtoRadiusUnit, Nothing)
    End Sub

#End Region

#Region "Reverse Operation"
    ''' <summary>
    ''' Hides Reverse Operation for single-sliding, double-sliding and CC_IsForgent windows. For
    ''' other windows its visibility is left as it was.
    ''' </summary>
    Private Sub FilterReverseOperation(ByVal SourceWindow As AWindow, ByRef ReverseOperation As Question)

        If ReverseOperation Is Nothing Then Exit Sub

        If CC_IsSingleSliding(SourceWindow) Or _
         CC_IsDoubleSliding(SourceWindow) Or CC_IsForgent(SourceWindow) Then
            ReverseOperation.Visible = False
        End If

        ValidateCurrentQuestion(ReverseOperation, Nothing)
    End Sub
#End Region

#End Region

#Region "Sync Corner Unit QA"

    ''' <summary>
    ''' For a corner sub-unit in a box configuration, finds the partner corner window in the same
    ''' windowset. It then copies the named question's answer onto the partner and locks it with
    ''' CommonLock.Sync.
    ''' </summary>
    Private Sub SyncCornerUnitQA(ByVal SourceWindow As AWindow, ByRef strQuestionGroupName As String, ByRef strQuestionName As String)
        If SourceWindow.SubUnitType = SubUnitTypes.Corner AndAlso SourceWindow.ProductConfiguration = ProductConfigurations.Box Then
            Dim booIsCornerOnLeftSide As Boolean = CC_IsCornerOnLeftSide(SourceWindow)
            Dim booIsCornerOnRightSide As Boolean = CC_IsCornerOnRightSide(SourceWindow)
            If booIsCornerOnLeftSide Or booIsCornerOnRightSide Then
                Dim oCornerWindowLeft As AWindow = Nothing
                Dim oCornerWindowRight As AWindow = Nothing
                ' A window where CC_IsCornerOnRightSide is True always ends up in
                ' oCornerWindowLeft, and its partner goes in oCornerWindowRight. So the copy runs
                ' from the right-side window to the left-side window, whichever of the two calls
                ' this. The first matching window in the windowset is taken as the partner.
                If booIsCornerOnRightSide Then
                    oCornerWindowLeft = SourceWindow
                    For Each oWindow As AWindow In SourceWindow.ParentWindowset.Windows
                        If CC_IsCornerOnLeftSide(oWindow) Then
                            oCornerWindowRight = oWindow
                            Exit For
                        End If
                    Next
                ElseIf booIsCornerOnLeftSide Then
                    oCornerWindowRight = SourceWindow
                    For Each oWindow As AWindow In SourceWindow.ParentWindowset.Windows
                        If CC_IsCornerOnRightSide(oWindow) Then
                            oCornerWindowLeft = oWindow
                            Exit For
                        End If
                    Next
                End If
                ' Without a partner, nothing is synced.
                If Not oCornerWindowLeft Is Nothing AndAlso Not oCornerWindowRight Is Nothing Then
                    Dim oQuestionGroup As QuestionGroup = oCornerWindowRight.QuestionGroups(strQuestionGroupName)
                    If Not oQuestionGroup Is Nothing Then
                        Dim oQuestion As Question = oQuestionGroup.Questions(strQuestionName)
                        If Not oQuestion Is Nothing Then
                            ' The fourth argument is False here, where most other lookups in this
                            ' class pass True.
                            Dim strCurrentBackEndValue As String = GetQuestionCurrentBackEndValue(oCornerWindowLeft, strQuestionGroupName, strQuestionName, False, "")
                            ' An empty source value, or one the target has no answer for, leaves
                            ' the target question unchanged and unlocked.
                            If strCurrentBackEndValue <> "" Then
                                If Not oQuestion.Answers(strCurrentBackEndValue) Is Nothing Then
                                    oQuestion.SetCurrentAnswer(strCurrentBackEndValue)
                                    oQuestion.Locked = True
                                    oQuestion.CommonLocked = CommonLock.Sync
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

#End Region

#End Region

#End Region

#Region "Public Functions"

    ''' <summary>
    ''' Returns True when strFilter matches at least one row of oDT, and False for a Nothing table
    ''' or for no match.
    ''' </summary>
    Private Function ComponentPart_CheckIfAnswerValid(ByVal strFilter As String, ByVal oDT As DataTable) As Boolean
        If Not oDT Is Nothing Then
            Dim oDataTable As DataTable
            ' The test is case-insensitive and needs spaces around LIKE. "Color like 'Wh%'" goes
            ' through the DataView, which keeps only the first column in the result. "Color =
            ' 'White'" goes through DataTable.Select.
            If strFilter.ToUpper.Contains(" LIKE ") Then
                oDataTable = New DataView(oDT, strFilter, "", DataViewRowState.CurrentRows).ToTable("Results", False, _
                 New String() {oDT.Columns(0).ColumnName})
                If Not oDataTable Is Nothing AndAlso oDataTable.Rows.Count > 0 Then Return True
            Else
                Dim oRows As DataRow() = oDT.Select(strFilter)
                If Not oRows Is Nothing AndAlso oRows.Length > 0 Then Return True
            End If
        End If
        Return False
    End Function

#End Region
End Class
