' Decides which track, panel-location, panel-function, PTAC louver and sash-shipping questions of
' a window unit are shown, and for slide-type units picks their answers from lookup tables or from
' arithmetic on the panel count. The track and panel methods read the stacking direction and the
' hinging string from CustomString and work out a target back-end name. They then keep only the
' answer with that name visible and current, hide the question and pass it to
' ValidateCurrentQuestion. The PTAC and sash methods only ever set question visibility to True.
' ComputeNumberOfContinuousTracks copies the Total Number of Tracks value for multi-slide units,
' so that value must already be settled when it runs.
Imports Microsoft.VisualBasic

Imports WeltaRia
Imports TormeVex
Imports ZALDETIA.DataAccess
Imports System.Data.SqlClient

Partial Public Class WindowQuestionFiltering_Unit
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Sets the total track count for a lift-and-slide or multi-slide unit; for any other unit the
    ''' question is only hidden. The count comes from the leading S/L run of the hinging string for
    ''' multi-slide, from table 155 column TOTALTRK# for lift-and-slide, or from the panel width
    ''' when panels stack to center.
    ''' </summary>
    Private Sub ComputeNumberOfTracks(ByVal SourceWindow As AWindow, ByRef NumberOfTracks As Question)
        If NumberOfTracks Is Nothing Then Return

        Dim blnIsLiftandSlide As Boolean
        Dim blnIsMultiSlide As Boolean
        blnIsLiftandSlide = CC_IsLiftandSlide(SourceWindow)
        blnIsMultiSlide = CC_IsMultiSlide(SourceWindow)

        If Not (blnIsLiftandSlide Or blnIsMultiSlide) Then
            NumberOfTracks.Visible = False
        Else
            Dim strBackEndName As String = ""
            Dim sngPanelsWide As Single
            ' Panels wide stays 0 when there is no parent window set or it lacks the Number of
            ' Panels Wide layout question. The center-stacking formula then yields 0.5, and the
            ' multi-slide branch yields the S/L count itself.
            If SourceWindow.ParentWindowset IsNot Nothing AndAlso SourceWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide") IsNot Nothing Then
                sngPanelsWide = SourceWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide").CurrentFloatValue
            End If
            Dim strStackingDirection As String
            strStackingDirection = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Stacking Direction")
            Dim strUnitHinging As String
            strUnitHinging = CustomString("ReturnLSUnitHinging", SourceWindow.ParentCommon, SourceWindow)
            If Not strStackingDirection = "Stack to Center" Then
                If blnIsMultiSlide Then
                    Dim intCounter As Integer = 0
                    Dim intIndex As Integer
                    ' Mid is 1-based. The loop counts how many leading characters of the hinging
                    ' string are S or L and stops at the first other character, so an empty string
                    ' gives 0.
                    For intIndex = 1 To strUnitHinging.Length
                        If Not (Mid(strUnitHinging, intIndex, 1) = "S" Or Mid(strUnitHinging, intIndex, 1) = "L") Then
                            Exit For
                        End If
                        intCounter = intCounter + 1
                    Next
                    ' Takes the larger of the S/L run and the remaining panels. With a run of 2
                    ' and 5 panels wide, 5 - 2 = 3 is greater than 2, so the result is "3"; with 3
                    ' panels wide, 1 is not greater than 2, so it is "2". The number is stored as
                    ' text, and answers are later matched on that text.
                    If sngPanelsWide - intCounter > intCounter Then
                        strBackEndName = sngPanelsWide - intCounter
                    Else
                        strBackEndName = intCounter
                    End If
                Else
                    strBackEndName = PK_LookupAttribute(SourceWindow, "155", strUnitHinging, "TOTALTRK#", "-")
                End If
            Else
                ' With center stacking the count is half the panel width plus a half, so 5 panels
                ' give 3. An even width such as 4 gives "2.5", which only matches an answer whose
                ' back-end name is exactly that text.
                strBackEndName = (sngPanelsWide / 2) + 0.5
            End If
            Dim ansAnswer As Answer
            ' When a name was found, each answer is shown and then hidden again unless its
            ' back-end name matches, leaving only the match visible and selected. If no answer
            ' matches, every answer ends hidden and the current answer is unchanged; an empty name
            ' leaves all answers untouched.
            For Each ansAnswer In NumberOfTracks.Answers
                If strBackEndName <> "" Then
                    ansAnswer.Visible = True
                    If ansAnswer.BackendName = strBackEndName Then
                        NumberOfTracks.CurrentAnswer = ansAnswer
                    Else
                        ansAnswer.Visible = False
                    End If
                End If
            Next

            ' The question is hidden in every branch, so the value is computed rather than picked
            ' by the user, and validation runs whichever path was taken.
            NumberOfTracks.Visible = False
        End If

        ValidateCurrentQuestion(NumberOfTracks)
    End Sub

    ''' <summary>
    ''' Sets the continuous-track count for lift-and-slide or multi-slide units. Multi-slide copies
    ''' the current Total Number of Tracks back-end value as it stands at call time; lift-and-slide
    ''' uses table 155 column CONTTRK#, or 1 when panels stack to center.
    ''' </summary>
    Private Sub ComputeNumberOfContinuousTracks(ByVal SourceWindow As AWindow, ByRef NumberOfContinuousTracks As Question)
        If NumberOfContinuousTracks Is Nothing Then Return

        Dim blnIsLiftandSlide As Boolean
        Dim blnIsMultiSlide As Boolean
        blnIsLiftandSlide = CC_IsLiftandSlide(SourceWindow)
        blnIsMultiSlide = CC_IsMultiSlide(SourceWindow)

        If Not (blnIsLiftandSlide Or blnIsMultiSlide) Then
            NumberOfContinuousTracks.Visible = False
        Else
            Dim strBackEndName As String = ""
            Dim strStackingDirection As String
            strStackingDirection = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Stacking Direction")
            Dim strUnitHinging As String
            strUnitHinging = CustomString("ReturnLSUnitHinging", SourceWindow.ParentCommon, SourceWindow)
            If CC_IsMultiSlide(SourceWindow) Then
                strBackEndName = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Total Number of Tracks", False)
            Else
                If Not strStackingDirection = "Stack to Center" Then
                    strBackEndName = PK_LookupAttribute(SourceWindow, "155", strUnitHinging, "CONTTRK#", "-")
                Else
                    strBackEndName = 1
                End If
            End If
            ' Answers are filtered only when the chosen name parses as a number, so a non-numeric
            ' lookup result leaves the answers and the current answer as they were.
            If IsNumeric(strBackEndName) Then
                Dim ansAnswer As Answer
                For Each ansAnswer In NumberOfContinuousTracks.Answers
                    If strBackEndName <> "" Then
                        ansAnswer.Visible = True
                        If ansAnswer.BackendName = strBackEndName Then
                            NumberOfContinuousTracks.CurrentAnswer = ansAnswer
                        Else
                            ansAnswer.Visible = False
                        End If
                    End If
                Next
            End If

            NumberOfContinuousTracks.Visible = False
        End If

        ValidateCurrentQuestion(NumberOfContinuousTracks)
    End Sub

    ''' <summary>
    ''' Sets the left-hand track count: "0" for multi-slide, table 155 column LHTRK# otherwise, or 1
    ''' when panels stack to center. There is no lift-and-slide check here, so any unit that is not
    ''' multi-slide goes to the lookup.
    ''' </summary>
    Private Sub ComputeNumberOfLHTracks(ByVal SourceWindow As AWindow, ByRef NumberOfLHTracks As Question)
        If NumberOfLHTracks Is Nothing Then Return

        Dim strBackEndName As String = ""
        Dim strStackingDirection As String
        strStackingDirection = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Stacking Direction")
        Dim strUnitHinging As String
        strUnitHinging = CustomString("ReturnLSUnitHinging", SourceWindow.ParentCommon, SourceWindow)
        If CC_IsMultiSlide(SourceWindow) Then
            strBackEndName = "0"
        Else
            If Not strStackingDirection = "Stack to Center" Then
                strBackEndName = PK_LookupAttribute(SourceWindow, "155", strUnitHinging, "LHTRK#", "-")
            Else
                strBackEndName = 1
            End If
        End If
        If IsNumeric(strBackEndName) Then
            Dim ansAnswer As Answer
            For Each ansAnswer In NumberOfLHTracks.Answers
                If strBackEndName <> "" Then
                    ansAnswer.Visible = True
                    If ansAnswer.BackendName = strBackEndName Then
                        NumberOfLHTracks.CurrentAnswer = ansAnswer
                    Else
                        ansAnswer.Visible = False
                    End If
                End If
            Next
        End If

        ' Hidden and validated even when the count was not numeric and no answer was selected.
        NumberOfLHTracks.Visible = False

        ValidateCurrentQuestion(NumberOfLHTracks)
    End Sub

    ''' <summary>
    ''' Right-hand counterpart of ComputeNumberOfLHTracks, using column RHTRK#. With center stacking
    ''' it takes half the panel width minus a half, so 5 panels give 2; with the 1 left-hand track
    ''' that matches the total of 3 from ComputeNumberOfTracks.
    ''' </summary>
    Private Sub ComputeNumberOfRHTracks(ByVal SourceWindow As AWindow, ByRef NumberOfRHTracks As Question)
        If NumberOfRHTracks Is Nothing Then Return

        Dim sngPanelsWide As Single
        Dim strBackEndName As String = ""
        ' As in ComputeNumberOfTracks, a missing window set or layout question leaves the width at
        ' 0, so center stacking then gives -0.5.
        If SourceWindow.ParentWindowset IsNot Nothing AndAlso SourceWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide") IsNot Nothing Then
            sngPanelsWide = SourceWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide").CurrentFloatValue
        End If
        Dim strStackingDirection As String
        strStackingDirection = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Stacking Direction")
        Dim strUnitHinging As String
        strUnitHinging = CustomString("ReturnLSUnitHinging", SourceWindow.ParentCommon, SourceWindow)
        If CC_IsMultiSlide(SourceWindow) Then
            strBackEndName = "0"
        Else
            If Not strStackingDirection = "Stack to Center" Then
                strBackEndName = PK_LookupAttribute(SourceWindow, "155", strUnitHinging, "RHTRK#", "-")
            Else
                strBackEndName = (sngPanelsWide / 2) - 0.5
            End If
        End If
        If IsNumeric(strBackEndName) Then
            Dim ansAnswer As Answer
            For Each ansAnswer In NumberOfRHTracks.Answers
                If strBackEndName <> "" Then
                    ansAnswer.Visible = True
                    If ansAnswer.BackendName = strBackEndName Then
                        NumberOfRHTracks.CurrentAnswer = ansAnswer
                    Else
                        ansAnswer.Visible = False
                    End If
                End If
            Next
        End If

        NumberOfRHTracks.Visible = False

        ValidateCurrentQuestion(NumberOfRHTracks)
    End Sub

    ''' <summary>
    ''' For a lift-and-slide unit with sub-units, sets each panel sub-unit's track location through
    ''' FilterSashLocationsSub. A sub-unit named Panel 1 to Panel 10 is paired with the matching Nth
    ''' Panel Track Location question on the unit itself.
    ''' </summary>
    Private Sub GetPanelLocations(ByVal SourceWindow As AWindow)
        'only applies to L&S
        If Not CC_IsLiftandSlide(SourceWindow) Then
            Exit Sub
        End If

        'loop through subunits and filter Panel N Track Location based on each subunit
        'possible this is a subunit
        'We need to take the template and add the subunits, then re-process the L&S windows.
        If SourceWindow.SubUnits.Count = 0 Then
            Exit Sub
        End If

        Dim strStackingDirection As String
        strStackingDirection = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Stacking Direction")
        Dim strUnitHinging As String
        strUnitHinging = CustomString("ReturnLSUnitHinging", SourceWindow.ParentCommon, SourceWindow)

        Dim qPanel1TrackLocation As Question
        Dim qPanel2TrackLocation As Question
        Dim qPanel3TrackLocation As Question
        Dim qPanel4TrackLocation As Question
        Dim qPanel5TrackLocation As Question
        Dim qPanel6TrackLocation As Question
        Dim qPanel7TrackLocation As Question
        Dim qPanel8TrackLocation As Question
        Dim qPanel9TrackLocation As Question
        Dim qPanel10TrackLocation As Question

        ' Each question is passed on as fetched; FilterSashLocationsSub only filters a question
        ' that is not Nothing.
        qPanel1TrackLocation = SourceWindow.QuestionGroups("Unit").Questions("1st Panel Track Location")
        qPanel2TrackLocation = SourceWindow.QuestionGroups("Unit").Questions("2nd Panel Track Location")
        qPanel3TrackLocation = SourceWindow.QuestionGroups("Unit").Questions("3rd Panel Track Location")
        qPanel4TrackLocation = SourceWindow.QuestionGroups("Unit").Questions("4th Panel Track Location")
        qPanel5TrackLocation = SourceWindow.QuestionGroups("Unit").Questions("5th Panel Track Location")
        qPanel6TrackLocation = SourceWindow.QuestionGroups("Unit").Questions("6th Panel Track Location")
        qPanel7TrackLocation = SourceWindow.QuestionGroups("Unit").Questions("7th Panel Track Location")
        qPanel8TrackLocation = SourceWindow.QuestionGroups("Unit").Questions("8th Panel Track Location")
        qPanel9TrackLocation = SourceWindow.QuestionGroups("Unit").Questions("9th Panel Track Location")
        qPanel10TrackLocation = SourceWindow.QuestionGroups("Unit").Questions("10th Panel Track Location")

        ' Only Panel-type sub-units take part. Matching is by sub-unit name, not list position, so
        ' the order of the list does not matter and names outside Panel 1 to Panel 10 are skipped.
        Dim lstSubUnits As WindowList = SourceWindow.SubUnits.GetByType(SubUnitTypes.Panel)
        Dim intSubUnits As Integer
        Dim strSubUnitName As String

        For intSubUnits = 0 To lstSubUnits.Count - 1
            strSubUnitName = lstSubUnits.Item(intSubUnits).SubUnitName

            Select Case strSubUnitName
                Case Is = "Panel 1" : FilterSashLocationsSub(SourceWindow, qPanel1TrackLocation, strStackingDirection, strUnitHinging, strSubUnitName)
                Case Is = "Panel 2" : FilterSashLocationsSub(SourceWindow, qPanel2TrackLocation, strStackingDirection, strUnitHinging, strSubUnitName)
                Case Is = "Panel 3" : FilterSashLocationsSub(SourceWindow, qPanel3TrackLocation, strStackingDirection, strUnitHinging, strSubUnitName)
                Case Is = "Panel 4" : FilterSashLocationsSub(SourceWindow, qPanel4TrackLocation, strStackingDirection, strUnitHinging, strSubUnitName)
                Case Is = "Panel 5" : FilterSashLocationsSub(SourceWindow, qPanel5TrackLocation, strStackingDirection, strUnitHinging, strSubUnitName)
                Case Is = "Panel 6" : FilterSashLocationsSub(SourceWindow, qPanel6TrackLocation, strStackingDirection, strUnitHinging, strSubUnitName)
                Case Is = "Panel 7" : FilterSashLocationsSub(SourceWindow, qPanel7TrackLocation, strStackingDirection, strUnitHinging, strSubUnitName)
                Case Is = "Panel 8" : FilterSashLocationsSub(SourceWindow, qPanel8TrackLocation, strStackingDirection, strUnitHinging, strSubUnitName)
                Case Is = "Panel 9" : FilterSashLocationsSub(SourceWindow, qPanel9TrackLocation, strStackingDirection, strUnitHinging, strSubUnitName)
                Case Is = "Panel 10" : FilterSashLocationsSub(SourceWindow, qPanel10TrackLocation, strStackingDirection, strUnitHinging, strSubUnitName)
            End Select
        Next

        ' All ten are validated even when no sub-unit matched them, so questions already handled
        ' by FilterSashLocationsSub are validated a second time here.
        ValidateCurrentQuestion(qPanel1TrackLocation)
        ValidateCurrentQuestion(qPanel2TrackLocation)
        ValidateCurrentQuestion(qPanel3TrackLocation)
        ValidateCurrentQuestion(qPanel4TrackLocation)
        ValidateCurrentQuestion(qPanel5TrackLocation)
        ValidateCurrentQuestion(qPanel6TrackLocation)
        ValidateCurrentQuestion(qPanel7TrackLocation)
        ValidateCurrentQuestion(qPanel8TrackLocation)
        ValidateCurrentQuestion(qPanel9TrackLocation)
        ValidateCurrentQuestion(qPanel10TrackLocation)
    End Sub

    ''' <summary>
    ''' Selects one panel's track location; strSash receives the hinging string. For most stacking
    ''' directions it reads table 154 with the sub-unit name as column. For center, left-to-right or
    ''' right-to-left stacking it reads table 161, keyed by both the stacking direction and the
    ''' sub-unit name.
    ''' </summary>
    Private Sub FilterSashLocationsSub(ByVal SourceWindow As AWindow, ByRef PanelTrackLocation As Question, ByVal strStackingDirection As String, ByVal strSash As String, ByVal strSubUnitName As String)
        Dim strBackEndName As String
        Dim ansAnswer As Answer
        If PanelTrackLocation IsNot Nothing Then
            ' All answers start hidden here, so unlike the track methods an empty lookup result
            ' leaves every answer hidden.
            PanelTrackLocation.HideAllAnswers()
            strBackEndName = ""
            ' Stack to Center must match exactly, while the two directional values need only be
            ' contained in the stacking direction text.
            If Not (strStackingDirection = "Stack to Center") And Not strStackingDirection.Contains("Stack Left to Right") And Not strStackingDirection.Contains("Stack Right to Left") Then
                strBackEndName = PK_LookupAttribute(SourceWindow, "154", strSash, strSubUnitName, "-")
            Else
                strBackEndName = PK_LookupAttribute(SourceWindow, "161", strSash, strStackingDirection, strSubUnitName)
            End If
            For Each ansAnswer In PanelTrackLocation.Answers
                If strBackEndName <> "" Then
                    ansAnswer.Visible = True
                    If ansAnswer.BackendName = strBackEndName Then
                        PanelTrackLocation.CurrentAnswer = ansAnswer
                    Else
                        ansAnswer.Visible = False
                    End If
                End If
            Next

            PanelTrackLocation.Visible = False
        End If

        ' Runs even when the question is Nothing, so ValidateCurrentQuestion also receives Nothing
        ' in that case.
        ValidateCurrentQuestion(PanelTrackLocation)
    End Sub

    ''' <summary>
    ''' Fills the hidden, locked Panel Function of each panel sub-unit of a lift-and-slide or
    ''' multi-slide unit. The value comes from table 149, or from table 150 when panels stack to
    ''' center, and is written directly as the current string value.
    ''' </summary>
    Private Sub GetPanelFunction(ByRef SourceWindow As AWindow)
        If Not (CC_IsLiftandSlide(SourceWindow) Or CC_IsMultiSlide(SourceWindow)) Then
            Exit Sub
        End If

        ''Removed this sub from Update User Chosen Value because the
        ''sub unit window would not have the value.

        'this sub unit should always have a value, however if the value is wrong (since manual user changes are allowed)
        'then the current backend value on the subunit sashes will get the wrong value and cause a cascading change - 
        'If we want to disallow manually changing the values, we could change this for-next into an if-then-else


        Dim strStackingDirection As String
        strStackingDirection = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Stacking Direction")
        Dim strPanelFunction As String = Nothing
        Dim strUnitHinging As String = CustomString("ReturnLSUnitHinging", SourceWindow.ParentCommon, SourceWindow)

        Dim qPanelFunction As Question = Nothing
        Dim lstSubUnits As WindowList
        lstSubUnits = SourceWindow.SubUnits.GetByType(SubUnitTypes.Panel)

        Dim intSubUnits As Integer
        ' A window with no panel sub-units that is itself a panel sub-unit only has its own Panel
        ' Function hidden and locked, keeping its value. A window that is neither does nothing,
        ' since the loop below then runs zero times.
        If lstSubUnits.Count = 0 And SourceWindow.SubUnitType = SubUnitTypes.Panel Then
            qPanelFunction = SourceWindow.QuestionGroups("Unit").Questions("Panel Function")
            If qPanelFunction IsNot Nothing Then
                qPanelFunction.Visible = False
                qPanelFunction.Locked = True
            End If
            ValidateCurrentQuestion(qPanelFunction)
        Else
            For intSubUnits = 0 To lstSubUnits.Count - 1
                ' A sub-unit without a Unit group gets Nothing, so the previous sub-unit's
                ' question is not reused for it.
                If lstSubUnits.Item(intSubUnits).QuestionGroups.Item("Unit") IsNot Nothing Then
                    qPanelFunction = lstSubUnits.Item(intSubUnits).QuestionGroups.Item("Unit").Questions("Panel Function")
                Else
                    qPanelFunction = Nothing
                End If
                If qPanelFunction IsNot Nothing Then
                    If Not strStackingDirection = "Stack to Center" Then
                        ' The column comes from the sub-unit's position in the panel list, not its
                        ' name. Because & binds more loosely than +, the third panel (index 2)
                        ' gives "PANEL 3". The lookup keys on the parent window's hinging string.
                        strPanelFunction = PK_LookupAttribute(SourceWindow, "149", strUnitHinging, "PANEL " & intSubUnits + 1, "-")
                    Else
                        strPanelFunction = PK_LookupAttribute(SourceWindow, "150", strUnitHinging, "PANEL " & intSubUnits + 1, "-")
                    End If
                    qPanelFunction.Visible = False
                    qPanelFunction.Locked = True
                    qPanelFunction.CurrentStringValue = strPanelFunction
                End If
                ' Validated once per sub-unit, also when the question is Nothing.
                ValidateCurrentQuestion(qPanelFunction)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Shows the PTAC louver questions only for a 4500 fixed, rectangular complete unit or mull kit
    ''' whose performance class contains Commercial. Every one of the seventeen questions must
    ''' exist; if any is Nothing the method leaves without validating any of them.
    ''' </summary>
    Private Sub FilterPTACLouver(ByVal SourceWindow As AWindow, ByRef PTACLouver As Question, ByRef OtherBlankOffInfo As Question, ByRef ShipPTACLoose As Question, ByRef PTACLouverApproval As Question, ByRef PTACLouverApprovalComments As Question, ByRef ADimension As Question, ByRef BDimension As Question, ByRef CDimension As Question, ByRef DDimension As Question, ByRef EDimension As Question, ByRef FDimension As Question, ByRef PTACUnitType As Question, ByRef UnitModelNumber As Question, ByRef DrainOptions As Question, ByRef AdditionalDrainInfo As Question, ByRef AdditionalPTACRequirements As Question, ByRef PTACUnitListAddon As Question)
        If PTACLouver Is Nothing Then Exit Sub
        If OtherBlankOffInfo Is Nothing Then Exit Sub
        If ShipPTACLoose Is Nothing Then Exit Sub
        If PTACLouverApproval Is Nothing Then Exit Sub
        If PTACLouverApprovalComments Is Nothing Then Exit Sub
        If ADimension Is Nothing Then Exit Sub
        If BDimension Is Nothing Then Exit Sub
        If CDimension Is Nothing Then Exit Sub
        If DDimension Is Nothing Then Exit Sub
        If EDimension Is Nothing Then Exit Sub
        If FDimension Is Nothing Then Exit Sub
        If PTACUnitType Is Nothing Then Exit Sub
        If UnitModelNumber Is Nothing Then Exit Sub
        If DrainOptions Is Nothing Then Exit Sub
        If AdditionalDrainInfo Is Nothing Then Exit Sub
        If AdditionalPTACRequirements Is Nothing Then Exit Sub
        If PTACUnitListAddon Is Nothing Then Exit Sub

        Dim blnIs4500Fixed As Boolean
        Dim blnisRectangle As Boolean
        Dim blnIsInternal As Boolean
        Dim lstComponentBackOrder As New List(Of String)
        blnIs4500Fixed = CC_Is4500Fixed(SourceWindow)
        Dim strUnitType As String
        strUnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
        Dim strPerfClass As String
        strPerfClass = GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Performance")
        blnisRectangle = CC_IsRectangle(SourceWindow)
        blnIsInternal = CC_IsInternal(SourceWindow)

        ' Visibility is only ever set to True here, so a question that is not turned on keeps
        ' whatever visibility it had on entry.
        If blnIs4500Fixed And (strUnitType = "Complete Unit" Or strUnitType = "Mull Kit") And blnisRectangle And strPerfClass.Contains("Commercial") Then
            Dim strPTACLouver As String
            Dim strPTACLouverApproval As String
            Dim blnComponentBackOrder As Boolean
            PTACLouver.Visible = True
            strPTACLouver = GetQuestionCurrentBackEndValue(SourceWindow, "PTAC", "PTAC Louver")
            'display options to gather PTAC dimensions
            If Not strPTACLouver = "No" Then
                blnComponentBackOrder = CC_IsAuthComponentBackOrder(SourceWindow)
                If strPTACLouver.Contains("With Blank-Off") Then OtherBlankOffInfo.Visible = True
                ShipPTACLoose.Visible = True
                ADimension.Visible = True
                BDimension.Visible = True
                CDimension.Visible = True
                DDimension.Visible = True
                EDimension.Visible = True
                DrainOptions.Visible = True
                AdditionalDrainInfo.Visible = True
                PTACUnitType.Visible = True
                UnitModelNumber.Visible = True
                AdditionalPTACRequirements.Visible = True
                If strPTACLouver.Contains("With Blank-Off") Then FDimension.Visible = True
                ' This entry is the only content ValidateInternalAnswers receives for Ship PTAC
                ' Loose; when the louver conditions fail the list stays empty.
                lstComponentBackOrder.Add("Component Back-Order")
                ' Approval is asked only when CC_IsInternal is true, and a "Yes" approval then
                ' opens the add-on and comments questions.
                If blnIsInternal And Not strPTACLouver = "No" Then
                    PTACLouverApproval.Visible = True
                    strPTACLouverApproval = GetQuestionCurrentBackEndValue(SourceWindow, "PTAC", "PTAC Louver Approval")
                    If strPTACLouverApproval = "Yes" Then
                        PTACUnitListAddon.Visible = True
                        PTACLouverApprovalComments.Visible = True
                    End If
                End If
            End If
        End If

        ValidateInternalAnswers(SourceWindow, ShipPTACLoose, lstComponentBackOrder)
        ValidateCurrentQuestion(PTACLouver)
        ValidateCurrentQuestion(OtherBlankOffInfo)
        ' Ship PTAC Loose uses the overload that also takes the window.
        ValidateCurrentQuestion(ShipPTACLoose, SourceWindow)
        ValidateCurrentQuestion(PTACLouverApproval)
        ValidateCurrentQuestion(PTACLouverApprovalComments)
        ValidateCurrentQuestion(ADimension)
        ValidateCurrentQuestion(BDimension)
        ValidateCurrentQuestion(CDimension)
        ValidateCurrentQuestion(DDimension)
        ValidateCurrentQuestion(EDimension)
        ValidateCurrentQuestion(FDimension)
        ValidateCurrentQuestion(PTACUnitType)
        ValidateCurrentQuestion(UnitModelNumber)
        ValidateCurrentQuestion(DrainOptions)
        ValidateCurrentQuestion(AdditionalDrainInfo)
        ValidateCurrentQuestion(AdditionalPTACRequirements)
        ValidateCurrentQuestion(PTACUnitListAddon)
    End Sub

    ''' <summary>
    ''' Shows Both Sash Stationary for a single-hung Sterling complete unit. The model must equal
    ''' Sterling exactly, so XL Sterling does not qualify, and the question is never hidden here.
    ''' </summary>
    Private Sub FilterBothSashStationary(ByVal SourceWindow As Window, ByRef BothSashStationary As Question)
        If BothSashStationary Is Nothing Then Exit Sub
        'If Sterling
        'And Single Hung
        'And Complete Unit
        'Then make BothSashStationary visible
        Dim blnIsSingleHung As Boolean
        Dim blnComplete As Boolean
        Dim strModel As String
        strModel = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model")
        Dim strUnitType As String
        strUnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
        blnIsSingleHung = CC_IsSingleHung(SourceWindow)
        blnComplete = CC_IsCompleteUnit(SourceWindow)

        If blnIsSingleHung And strModel = "Sterling" And blnComplete Then BothSashStationary.Visible = True

        ValidateCurrentQuestion(BothSashStationary)
    End Sub

    Private Sub FilterShipSashLoose(ByVal SourceWindow As Window, ByRef ShipSashLoose As Question)
        If ShipSashLoose Is Nothing Then Exit Sub
        Dim blnCustomFabUnit As Boolean
        Dim blnCustomFabUnitDirectSet As Boolean
        Dim strModel As String
        strModel = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model")
        Dim strUnitType As String
        strUnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
        blnCustomFabUnit = CC_IsForgent(SourceWindow)
        blnCustomFabUnitDirectSet = CC_IsForgentDirectSet(SourceWindow)

        ' Complete units and mull kits of the XL Sterling and Majesta models show the question
        ' with only the answer keyed Yes visible, so an answer with that key must exist.
        If (strUnitType = "Complete Unit" Or strUnitType = "Mull Kit") And (strModel = "XL Sterling" Or strModel = "Majesta") Then
            ShipSashLoose.Visible = True
            ShipSashLoose.HideAllAnswers()
            ShipSashLoose.Answers.Item("Yes").Visible = True
        End If
        ' hide the question for direct set i.e. when performance is OFB for custom fab
        If blnCustomFabUnit And (strUnitType = "Complete Unit" Or strUnitType = "Mull Kit") And Not blnCustomFabUnitDirectSet Then
            ShipSashLoose.Visible = True
        End If
        ValidateCurrentQuestion(ShipSashLoose)
    End Sub

End Class
