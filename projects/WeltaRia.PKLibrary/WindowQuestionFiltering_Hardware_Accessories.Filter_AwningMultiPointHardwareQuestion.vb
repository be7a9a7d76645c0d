' Sets which hardware answers a window's questions offer, for awning multi-point locks and
' Sterling lock styles. The awning filter reads unit, hardware and production-date answers from
' the source window and picks a lookup key (MPT, YN or NOMPT) from series, size, impact and
' vintage. It then shows only the answers that attribute table "132" marks True for that key,
' after which later steps may add the No Multi-Point Lock answer or hide everything. The Sterling
' filter returns unless the model contains "Sterling", then hides no-lock answers by unit type and
' sub unit type. Both end with ValidateCurrentQuestion, after every visibility change has been
' made.
Partial Public Class WindowQuestionFiltering_Hardware_Accessories
    Inherits VSAPKLibrary


#Region "Awning MultiPt Hdw "
    ''' <summary>
    ''' Works on the passed question in place; the ByRef reference itself is never reassigned.
    ''' </summary>
    Private Sub Filter_AwningMultiPointHardwareQuestion(ByVal SourceWindow As AWindow, _
                                       ByVal strSeries As String, ByRef AwningMultiPointHardware As Question)

        If AwningMultiPointHardware Is Nothing Then Return

        Dim blnHasAwningHinges As Boolean = False, strAppValue As String, strUsrValue As String = "", strBackEndValue As String, strResultValue As String = "", strCondition As String
        Dim blnIsCompPartWindow As Boolean = False, blnIsCompPartsHdwCode As Boolean = False, blnIsAlco As Boolean = False
        Dim blnIsImpact As Boolean = False
        Dim blnIsSpringKit As Boolean = False, blnNoMPLock As Boolean
        Dim intMonthProduced As Single, intYearProduced As Single
        Dim objMoPrd As Question, objYrPrd As Question, objAnswer As Answer
        Dim strProdVersion As String

        strProdVersion = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True, "")

        strBackEndValue = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
        strAppValue = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Window Hardware", True, "")
        strCondition = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Vintage", True, "")

        'Update the Component Parts Hardware flag.
        If CSSharedFunctions.CC_IsComponentPartsHardware(SourceWindow) Then blnIsCompPartsHdwCode = True

        'Update the Component Parts Flag
        If CSSharedFunctions.CC_IsComponentParts(SourceWindow) Then blnIsCompPartWindow = True

        'Update the Awning Hinges flag.
        If CSSharedFunctions.CC_IsAwning(SourceWindow) Then blnHasAwningHinges = True
        If CSSharedFunctions.CC_IsImpact(SourceWindow) Then blnIsImpact = True

        If CSSharedFunctions.CC_IsSpringScreenConversionKit(SourceWindow) Then blnIsSpringKit = True

        ' These defaults apply when either production answer or its current answer is missing;
        ' year 9999 is not below 2010, so the No Multi-Point Lock flag stays False.
        intMonthProduced = 99
        intYearProduced = 9999
        objMoPrd = SourceWindow.QuestionGroups("Unit").Questions("Month Produced")
        objYrPrd = SourceWindow.QuestionGroups("Unit").Questions("Year Produced")

        If Not objMoPrd Is Nothing AndAlso Not objMoPrd.CurrentAnswer Is Nothing Then intMonthProduced = objMoPrd.CurrentAnswer.FloatValue
        If Not objYrPrd Is Nothing AndAlso Not objYrPrd.CurrentAnswer Is Nothing Then intYearProduced = objYrPrd.CurrentAnswer.FloatValue
        blnNoMPLock = False
        ' Units built before May 2010 get the flag: year 2009 with any month, or 2010 with month
        ' 4, gives True, while 2010 with month 5 gives False.
        If intYearProduced < 2010 Or (intYearProduced = 2010 And intMonthProduced < 5) Then blnNoMPLock = True

        ' Only awning-hinged units whose model is not "Push Out" get a key; otherwise
        ' strResultValue stays empty and the answer loop below reveals nothing.
        If blnHasAwningHinges And Not strProdVersion.Contains("Push Out") Then
            If strSeries.Contains("Latitude") Then
                ' Latitude keys on height alone: 36 gives MPT, 33 gives YN, and 31.5 or less gives
                ' NOMPT.
                If SourceWindow.Height > 35.5 Then
                    strResultValue = "MPT"
                ElseIf SourceWindow.Height > 31.5 Then
                    strResultValue = "YN"
                Else
                    strResultValue = "NOMPT"
                End If
            ElseIf Not strSeries.Contains("Windquest") And Not strSeries = "Forgent Series" Then
                If blnIsImpact Then
                    strResultValue = "MPT"
                ElseIf strCondition = "Lock Box" Then
                    strResultValue = "NOMPT"
                ElseIf SourceWindow.Width <= 48 And SourceWindow.Height <= 36 And SourceWindow.Height >= 16 And SourceWindow.Width <> -1 And SourceWindow.Height <> -1 Then
                    strResultValue = "MPT"
                ElseIf (SourceWindow.Width > 48 Or SourceWindow.Height > 36) And SourceWindow.Height >= 16 And SourceWindow.Width <> -1 And SourceWindow.Height <> -1 Then
                    strResultValue = "MPT"
                Else : strResultValue = "NOMPT"
                End If
            End If

            ' Arch shape overrides every series branch above, Latitude included.
            If SourceWindow.Shape = WindowTypes.Arch Then strResultValue = "NOMPT"
        End If

        If Not AwningMultiPointHardware Is Nothing Then
            'Hide all of the answers
            AwningMultiPointHardware.HideAllAnswers()
            If strResultValue <> "" Then
                'Loop through each answer, setting its Hide state to "False".
                For Each objAnswer In AwningMultiPointHardware.Answers
                    'Get the visibility value for that answer.
                    strUsrValue = CommonConstants.PK_LookupAttribute(SourceWindow, "132", strResultValue, objAnswer.BackendName, "-")
                    If strUsrValue = "True" Then objAnswer.Visible = True
                Next
            End If
        End If

        ' This runs even when no key was chosen, so older units can show this answer alone.
        If blnNoMPLock = True Then AwningMultiPointHardware.Answers.SetVisible(True, "No Multi-Point Lock")

        ' Partial unit types or an electronic operator hide every answer, including the No
        ' Multi-Point Lock answer shown just above.
        If strBackEndValue = "Screen Only" Or _
            strBackEndValue = "Grille Only" Or _
            strBackEndValue = "Combination Only" Or _
            strBackEndValue = "Glass Only" Or _
            strAppValue.Contains("Electronic Operator") Then
            AwningMultiPointHardware.HideAllAnswers()
        End If

        If Not AwningMultiPointHardware Is Nothing Then
            ' Component-part windows lose the whole question unless they carry the component-parts
            ' hardware code or a spring screen conversion kit.
            If blnIsCompPartWindow And Not blnIsCompPartsHdwCode And Not blnIsSpringKit And Not blnIsAlco Then AWningMultiPointHardware.Visible = False
        End If

        ' Runs last, so validation sees the final set of visible answers.
        ValidateCurrentQuestion(AwningMultiPointHardware, Nothing)
    End Sub

#End Region
#Region "Sterling Hinge Hdw"
    ''' <summary>
    ''' Only ever sets the question itself visible, never hidden, so any earlier visibility is kept
    ''' when the conditions below fail.
    ''' </summary>
    Private Sub Filter_SterlingLockStyleQuestion(ByVal Sourcewindow As AWindow, ByRef SterlingLockStyle As Question)

        If SterlingLockStyle Is Nothing Then Return
        Dim strappvalue As String, strtypevalue As String, strsubtypevalue As String, strgrillevalue As String
        Dim blnIsDH As Boolean, blnIsSH As Boolean, blnIsPocketWin As Boolean
        Dim ColInternalAnswersToHide As New List(Of String)
        strappvalue = CSSharedFunctions.GetQuestionCurrentBackEndValue(Sourcewindow, "Unit", "Model", True, "")
        strtypevalue = CSSharedFunctions.GetQuestionCurrentBackEndValue(Sourcewindow, "Unit", "Unit Type", True, "")
        strsubtypevalue = CSSharedFunctions.GetQuestionCurrentBackEndValue(Sourcewindow, "Unit", "Sub Unit Type", True, "")
        strgrillevalue = CSSharedFunctions.GetGrilleAppBackEndValue(Sourcewindow)
        'Update the Double Hung Group Boolean.
        blnIsDH = CSSharedFunctions.CC_IsDHGroup(Sourcewindow)
        blnIsSH = CSSharedFunctions.CC_IsSHGroup(Sourcewindow)
        blnIsPocketWin = CSSharedFunctions.CC_IsPocketWindow(Sourcewindow)

        If strappvalue.Contains("Sterling") = False Then Return
        ' Shows the question for non-pocket double-hung or single-hung units that are complete
        ' units, mull kits or sashes only.
        If ((blnIsDH = True) Or (blnIsSH = True)) And (strappvalue.Contains("Sterling") = True) Then
            If blnIsPocketWin = False Then
                If strtypevalue = "Complete Unit" Or strtypevalue = "Mull Kit" Or strtypevalue = "Sash Only" Then
                    SterlingLockStyle.Visible = True
                End If
            End If
        End If
        'Do not show the Spoon lock with wood removable grilles.
        If strgrillevalue = "Wood Removable" Then
            ' Each answer is checked for Nothing before hiding, so a missing answer name is
            ' skipped without error.
            If Not SterlingLockStyle.Answers("Spoon") Is Nothing Then SterlingLockStyle.Answers("Spoon").Visible = False
        End If
        '1) For CU and MK, the No Lock answers should not be seen
        '2) For SO and TOB, the No Lock answer should not be visible
        If strtypevalue = "Complete Unit" Or strtypevalue = "Mull Kit" Then
            If Not SterlingLockStyle.Answers("No Lock w/ Hardware Channel") Is Nothing Then SterlingLockStyle.Answers("No Lock w/ Hardware Channel").Visible = False
            If Not SterlingLockStyle.Answers("No Lock w/o Hardware Channel") Is Nothing Then SterlingLockStyle.Answers("No Lock w/o Hardware Channel").Visible = False
            If Not SterlingLockStyle.Answers("No Lock") Is Nothing Then SterlingLockStyle.Answers("No Lock").Visible = False
            If Not SterlingLockStyle.Answers("No Lock No Prep") Is Nothing Then SterlingLockStyle.Answers("No Lock No Prep").Visible = False
        ElseIf strtypevalue = "Sash Only" And (strsubtypevalue = "Bottom" Or strsubtypevalue = "All") Then
            If Not SterlingLockStyle.Answers("No Lock") Is Nothing Then SterlingLockStyle.Answers("No Lock").Visible = False
            If Not SterlingLockStyle.Answers("No Lock No Prep") Is Nothing Then SterlingLockStyle.Answers("No Lock No Prep").Visible = False
            ColInternalAnswersToHide.Add("No Lock w/ Hardware Channel")
            ColInternalAnswersToHide.Add("No Lock w/o Hardware Channel")
        ElseIf strtypevalue = "Sash Only" And strsubtypevalue = "Top" Then
            If Not SterlingLockStyle.Answers("No Lock w/ Hardware Channel") Is Nothing Then SterlingLockStyle.Answers("No Lock w/ Hardware Channel").Visible = False
            If Not SterlingLockStyle.Answers("No Lock w/o Hardware Channel") Is Nothing Then SterlingLockStyle.Answers("No Lock w/o Hardware Channel").Visible = False
        End If
        ' For complete units, mull kits and top sashes the list is empty when passed here.
        CSSharedFunctions.ValidateInternalAnswers(Sourcewindow, SterlingLockStyle, ColInternalAnswersToHide)
        ValidateCurrentQuestion(SterlingLockStyle, Sourcewindow)

    End Sub

#End Region

End Class
