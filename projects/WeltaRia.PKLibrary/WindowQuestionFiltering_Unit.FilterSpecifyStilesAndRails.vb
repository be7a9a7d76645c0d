' Filters the stile and rail questions of a window unit and copies their answers between glass
' sub-units. FilterSpecifyStilesAndRails reads unit answers from the root window and sorts the
' unit by type. It then picks an attribute column for each of the four sides and shows only the
' answers that attribute table "320" marks "True". It then copies the chosen answers from the
' first glass sub-unit. FilterCustomStilesAndRails shows the numeric custom questions whose side
' is answered as custom and copies their values from that same first glass unit. It reads the
' Specify answers already stored on the unit.
Imports System.Math
Imports WeltaRia
Imports TormeVex

Partial Public Class WindowQuestionFiltering_Unit
    Inherits VSAPKLibrary

#Region "Quest Filter"
#Region "ADD BACKEND CODE HERE"
    ''' <summary>
    ''' Shows and filters the four Specify questions, then copies and optionally locks answers for
    ''' sliding and multi-slide glass units. The questions are passed ByRef, but only their
    ''' properties and answers are changed, never the references themselves.
    ''' </summary>
    Private Sub FilterSpecifyStilesAndRails(ByVal SourceWindow As AWindow, ByVal strSeries As String, ByRef SpecifyTopRail As Question, ByRef SpecifyLeftStile As Question, ByRef SpecifyRightStile As Question, ByRef SpecifyBottomRail As Question)
        ' The four questions are handled as a set: if any one is Nothing the method returns before
        ' doing anything, including the validation at the end.
        If SpecifyTopRail Is Nothing Then Exit Sub
        If SpecifyLeftStile Is Nothing Then Exit Sub
        If SpecifyRightStile Is Nothing Then Exit Sub
        If SpecifyBottomRail Is Nothing Then Exit Sub

        Dim bIsSlidingDoorTransom As Boolean = False
        Dim bIsSwingingDoorTransom As Boolean = False
        Dim bIsSlidingDoor As Boolean = False
        Dim bIsMultiSlide As Boolean = False

        '----Get Window object----
        Dim SourceWin As WeltaRia.Window
        ' Climbs to the top window, the one with no ParentWindow; if SourceWindow has no parent it
        ' is its own root. Unit-level answers are read from this root, while the type checks and
        ' attribute lookups below use SourceWindow itself.
        SourceWin = SourceWindow
        Do Until SourceWin.ParentWindow Is Nothing
            SourceWin = SourceWin.ParentWindow
        Loop

        '----Get Question Values----
        Dim strFrameStyle As String = GetQuestionCurrentBackEndValue(SourceWin, "Unit", "Model", True)
        ' These four root answers drive everything below. The modify flag and panel style decide
        ' whether the section runs, sash material picks the base codes, and the model refines
        ' swinging-transom codes.
        Dim strPanelStyle As String = GetQuestionCurrentBackEndValue(SourceWin, "Unit", "Panel Style", True)
        Dim strSashMaterial As String = GetQuestionCurrentBackEndValue(SourceWin, "Unit", "Sash Material", True)
        Dim strModifyStilesRails As String = GetQuestionCurrentBackEndValue(SourceWin, "Unit", "Modify Window Stiles and Rails", True)

        ' The flags are independent checks, but the If/ElseIf chain below gives sliding door
        ' transom priority over swinging door transom, and that over multi-slide.
        bIsSlidingDoorTransom = CC_IsSlidingDoorTransom(SourceWindow)
        bIsSwingingDoorTransom = CC_IsSwingingDoorTransom(SourceWindow)
        bIsSlidingDoor = CC_IsSlidingDoor(SourceWindow)
        bIsMultiSlide = CC_IsMultiSlide(SourceWindow)

        '---Initialize variables---
        Dim strTRAtt As String = ""
        ' An empty code means no attribute column was chosen; if any of the four stays empty, the
        ' answer filtering below is skipped and the answers keep their current visibility.
        Dim strLSAtt As String = ""
        Dim strRSAtt As String = ""
        Dim strBRAtt As String = ""

        ' When neither condition holds, the whole section is skipped. The questions' Visible flags
        ' are not changed here, and only the validation at the end runs.
        If strModifyStilesRails = "Yes" Or strPanelStyle = "Specify Stiles and Rails" Then

            SpecifyTopRail.Visible = True
            SpecifyLeftStile.Visible = True
            SpecifyRightStile.Visible = True
            SpecifyBottomRail.Visible = True

            ' These are the base codes from sash material alone. Any other material leaves them
            ' empty unless a unit-type branch below fills them in.
            If strSashMaterial = "Wood" Then

                strTRAtt = "HTR"
                strLSAtt = "HLS"
                strRSAtt = "HRS"
                strBRAtt = "HBR"

            ElseIf strSashMaterial = "Extruded" Then

                strTRAtt = "UTR"
                strLSAtt = "ULS"
                strRSAtt = "URS"
                strBRAtt = "UBR"

            End If

            ' The unit-type branches override the base codes. Example: a sliding door transom in
            ' Ultra Series with Extruded sash first gets UTR/ULS/URS/UBR, then TR1/LS1/RS1/BR3,
            ' and finally TR2/LS2/RS2/BR4.
            If bIsSlidingDoorTransom = True Then
                strTRAtt = "TR1"
                strLSAtt = "LS1"
                strRSAtt = "RS1"
                strBRAtt = "BR3"
                If strSeries = "Ultra Series" And strSashMaterial = "Extruded" Then      '---newly added Ultra
                    strTRAtt = "TR2"
                    strLSAtt = "LS2"
                    strRSAtt = "RS2"
                    strBRAtt = "BR4"
                End If
            ElseIf bIsSwingingDoorTransom = True Then
                ' Swinging transoms change codes only for the listed frame styles; any other model
                ' keeps the base codes from sash material. For Wood with Match Traditional
                ' Profile, only the stiles change; top and bottom stay HTR and HBR.
                If strSashMaterial = "Wood" Then
                    If strFrameStyle = "Match Traditional Profile" Then
                        strTRAtt = "HTR"
                        strLSAtt = "LS6"
                        strRSAtt = "RS6"
                        strBRAtt = "HBR"
                    End If
                ElseIf strSashMaterial = "Extruded" Then
                    If strFrameStyle = "Match Traditional Profile" Then
                        strTRAtt = "UTR1"
                        strLSAtt = "ULS1"
                        strRSAtt = "URS1"
                        strBRAtt = "UBR1"
                    ElseIf strFrameStyle = "Match Inswing Door Profile" Then
                        strTRAtt = "UTR2"
                        strLSAtt = "ULS2"
                        strRSAtt = "URS2"
                        strBRAtt = "UBR2"
                    End If
                End If
            ElseIf bIsMultiSlide = True Then
                ' The order of tests matters. Ultra with Extruded wins first, then VistaLuxe for
                ' any material, then Wood. So VistaLuxe with Wood gets TR5, not TR3. An Extruded
                ' multi-slide outside both series keeps the base U codes.
                If strSeries = "Ultra Series" And strSashMaterial = "Extruded" Then
                    strTRAtt = "TR4"
                    strLSAtt = "LS4"
                    strRSAtt = "RS4"
                    strBRAtt = "BR6"
                ElseIf strSeries = "VistaLuxe Collection" Then
                    strTRAtt = "TR5"
                    strLSAtt = "LS5"
                    strRSAtt = "RS5"
                    strBRAtt = "BR7"
                ElseIf strSashMaterial = "Wood" Then
                    strTRAtt = "TR3"
                    strLSAtt = "LS3"
                    strRSAtt = "RS3"
                    strBRAtt = "BR5"
                End If
            End If

            '----If answers equal, filter all answers----
            If (SpecifyTopRail IsNot Nothing And SpecifyLeftStile IsNot Nothing And SpecifyRightStile IsNot Nothing And SpecifyBottomRail IsNot Nothing) And (strTRAtt <> "" And strLSAtt <> "" And strRSAtt <> "" And strBRAtt <> "") Then
                ' The null checks in this condition repeat the guard at the top, so entry depends
                ' only on all four codes being non-empty. Every answer is hidden first, and only
                ' those that pass the lookup are shown again.
                Dim strTRAnswer As String
                Dim strLSAnswer As String
                Dim strRSAnswer As String
                Dim strBRAnswer As String

                '---Hide all answer choices---
                SpecifyTopRail.HideAllAnswers()
                SpecifyLeftStile.HideAllAnswers()
                SpecifyRightStile.HideAllAnswers()
                SpecifyBottomRail.HideAllAnswers()

                '----Specify Top Rail----
                '----filter out visible answers----
                For Each mOpt As Answer In SpecifyTopRail.Answers
                    ' Looks up table "320" in the chosen top-rail column, keyed by the answer's
                    ' back-end name. Only the exact string "True" reveals the answer; any other
                    ' returned string leaves it hidden.
                    strTRAnswer = PK_LookupAttribute(SourceWindow, "320", strTRAtt, mOpt.BackendName, "-")
                    If strTRAnswer = "True" Then
                        mOpt.Visible = True
                    End If
                Next

                '----Specify Left Stile----
                '----filter out visible answers----
                For Each mOpt As Answer In SpecifyLeftStile.Answers
                    ' Each side is filtered on its own, so one question can end with no visible
                    ' answers while the others keep some.
                    strLSAnswer = PK_LookupAttribute(SourceWindow, "320", strLSAtt, mOpt.BackendName, "-")
                    If strLSAnswer = "True" Then
                        mOpt.Visible = True
                    End If
                Next

                '----Specify Right Stile----
                '----filter out visible answers----
                For Each mOpt As Answer In SpecifyRightStile.Answers
                    ' Same lookup against the right-stile column chosen above.
                    strRSAnswer = PK_LookupAttribute(SourceWindow, "320", strRSAtt, mOpt.BackendName, "-")
                    If strRSAnswer = "True" Then
                        mOpt.Visible = True
                    End If
                Next

                '----Specify Bottom Rail----
                '----filter out visible answers----
                For Each mOpt As Answer In SpecifyBottomRail.Answers
                    ' Same lookup against the bottom-rail column chosen above.
                    strBRAnswer = PK_LookupAttribute(SourceWindow, "320", strBRAtt, mOpt.BackendName, "-")
                    If strBRAnswer = "True" Then
                        mOpt.Visible = True
                    End If
                Next

            End If

            '----Set Glass Commonality for SDT & Multi-slide----
            If (bIsSlidingDoor = True) Or (bIsMultiSlide = True) Then

                ' The glass sub-units of the root are gathered in the order FindSubUnits returns
                ' them. The first one is the reference unit whose answers the others copy.
                Dim w As Window = SourceWin
                Dim slideGlassUnitList As New WeltaRia.WindowList
                For Each u As WeltaRia.Window In CommonConstants.FindSubUnits(w, "Glass")
                    slideGlassUnitList.Add(u)
                Next
                '----Get answers----
                If slideGlassUnitList.Count > 0 Then
                    '----Get answers for remaining Slide Glass----
                    Dim strTRAttAnswer As String
                    Dim strLSAttAnswer As String
                    Dim strRSAttAnswer As String
                    Dim strBRAttAnswer As String
                    ' This is a reference comparison. A unit other than the reference copies all
                    ' four Specify answers from the reference unit.
                    If SourceWindow IsNot slideGlassUnitList.Item(0) Then

                        ' These back-end values become answer keys for this unit's questions, so
                        ' they match only if both units use the same back-end names.
                        strTRAttAnswer = GetQuestionCurrentBackEndValue(slideGlassUnitList.Item(0), "Unit", "Specify Top Rail", True)
                        strBRAttAnswer = GetQuestionCurrentBackEndValue(slideGlassUnitList.Item(0), "Unit", "Specify Bottom Rail", True)
                        strLSAttAnswer = GetQuestionCurrentBackEndValue(slideGlassUnitList.Item(0), "Unit", "Specify Left Stile", True)
                        strRSAttAnswer = GetQuestionCurrentBackEndValue(slideGlassUnitList.Item(0), "Unit", "Specify Right Stile", True)

                        '----Set answers----
                        If strTRAttAnswer <> "" Then
                            ' A copied answer is applied only if it exists in this question and
                            ' survived the filtering above; otherwise the current answer is left
                            ' as is. Multi-slide units take the value but stay editable, while
                            ' sliding doors are also locked.
                            If SpecifyTopRail.Answers(strTRAttAnswer) IsNot Nothing Then
                                If SpecifyTopRail.Answers(strTRAttAnswer).Visible = True Then
                                    SpecifyTopRail.SetCurrentAnswer(strTRAttAnswer)
                                    If bIsMultiSlide = False Then
                                        ' Locked and CommonLocked are set together, so the copied
                                        ' answer cannot be changed locally.
                                        SpecifyTopRail.Locked = True
                                        SpecifyTopRail.CommonLocked = WeltaRia.CommonLock.Locked
                                    End If
                                End If
                            End If
                        End If

                        '----Set answers----
                        If strBRAttAnswer <> "" Then
                            ' Same copy-and-lock rule for the bottom rail.
                            If SpecifyBottomRail.Answers(strBRAttAnswer) IsNot Nothing Then
                                If SpecifyBottomRail.Answers(strBRAttAnswer).Visible = True Then
                                    SpecifyBottomRail.SetCurrentAnswer(strBRAttAnswer)
                                    If bIsMultiSlide = False Then
                                        SpecifyBottomRail.Locked = True
                                        SpecifyBottomRail.CommonLocked = WeltaRia.CommonLock.Locked
                                    End If
                                End If
                            End If
                        End If

                        '----Set answers----
                        If strLSAttAnswer <> "" Then
                            ' Same copy-and-lock rule for the left stile.
                            If SpecifyLeftStile.Answers(strLSAttAnswer) IsNot Nothing Then
                                If SpecifyLeftStile.Answers(strLSAttAnswer).Visible = True Then
                                    SpecifyLeftStile.SetCurrentAnswer(strLSAttAnswer)
                                    If bIsMultiSlide = False Then
                                        SpecifyLeftStile.Locked = True
                                        SpecifyLeftStile.CommonLocked = WeltaRia.CommonLock.Locked
                                    End If
                                End If
                            End If
                        End If

                        '----Set answers----
                        If strRSAttAnswer <> "" Then
                            ' Same copy-and-lock rule for the right stile.
                            If SpecifyRightStile.Answers(strRSAttAnswer) IsNot Nothing Then
                                If SpecifyRightStile.Answers(strRSAttAnswer).Visible = True Then
                                    SpecifyRightStile.SetCurrentAnswer(strRSAttAnswer)
                                    If bIsMultiSlide = False Then
                                        SpecifyRightStile.Locked = True
                                        SpecifyRightStile.CommonLocked = WeltaRia.CommonLock.Locked
                                    End If
                                End If
                            End If
                        End If
                    Else
                        'Sliding and Multislide transoms, the Right Stile answer copies from the Glass below answer
                        strRSAttAnswer = GetQuestionCurrentBackEndValue(slideGlassUnitList.Item(0), "Unit", "Specify Left Stile", True)

                        '-- Select corresponding stile for sliding doors
                        If bIsSlidingDoor = True Then

                            '-- Select Standard Left Stile 3
                            If strRSAttAnswer = "Standard Left Stile (3"")" Then
                                ' Here SourceWindow is itself the reference unit. Its right stile
                                ' mirrors its own left stile, so "Standard Left Stile (3")"
                                ' becomes "Standard Right Stile (3")". Any other left-stile value
                                ' is tried unchanged as a right-stile key.
                                strRSAttAnswer = "Standard Right Stile (3"")"
                                '-- Select Custom Left Stile
                            ElseIf strRSAttAnswer = "Custom Left Stile" Then
                                strRSAttAnswer = "Custom Right Stile"
                            End If

                            'Applicable for Multi slide
                        ElseIf bIsMultiSlide = True Then
                            '-- Select Standard Left Stile 4 9/16
                            If strRSAttAnswer = "Standard Left Stile (4 9/16"")" Then
                                ' Multi-slide maps the 4 9/16 standard size instead of the 3 inch
                                ' one. A left-stile value that matches neither size is still
                                ' passed on unchanged.
                                strRSAttAnswer = "Standard Right Stile (4 9/16"")"
                                '-- Select Custom Left Stile
                            ElseIf strRSAttAnswer = "Custom Left Stile" Then
                                strRSAttAnswer = "Custom Right Stile"
                            End If
                        End If

                        '-- Set Answer
                        If strRSAttAnswer <> "" Then
                            ' Only the right stile is set on the reference unit; its other three
                            ' answers are left as the user chose them.
                            If SpecifyRightStile.Answers(strRSAttAnswer) IsNot Nothing Then
                                If SpecifyRightStile.Answers(strRSAttAnswer).Visible = True Then
                                    SpecifyRightStile.SetCurrentAnswer(strRSAttAnswer)
                                    If bIsMultiSlide = False Then
                                        SpecifyRightStile.Locked = True
                                        SpecifyRightStile.CommonLocked = WeltaRia.CommonLock.Locked
                                    End If
                                End If
                            End If
                        End If

                    End If

                End If

            End If

            '----Set Glass Commonality for Swing Door transom----
            If (bIsSwingingDoorTransom = True) Then
                '----Extruded----
                If (strSashMaterial = "Extruded") Then
                    '----Hide Custom Stile & Rail answers----
                    SpecifyTopRail.Answers.SetVisible(False, "Custom Top Rail")
                    ' For extruded swinging door transoms, the custom choices are hidden after
                    ' filtering and copying. This overrides a "True" lookup result for those four
                    ' answers.
                    SpecifyLeftStile.Answers.SetVisible(False, "Custom Left Stile")
                    SpecifyRightStile.Answers.SetVisible(False, "Custom Right Stile")
                    SpecifyBottomRail.Answers.SetVisible(False, "Custom Bottom Rail")
                End If
            End If
        End If

        ' Validation runs whether or not the Specify section ran, but not after the early exit at
        ' the top. SourceWindow is passed here, unlike the custom method below, which passes
        ' Nothing.
        ValidateCurrentQuestion(SpecifyTopRail, SourceWindow)
        ValidateCurrentQuestion(SpecifyLeftStile, SourceWindow)
        ValidateCurrentQuestion(SpecifyRightStile, SourceWindow)
        ValidateCurrentQuestion(SpecifyBottomRail, SourceWindow)

    End Sub
    ''' <summary>
    ''' Shows each numeric custom question whose Specify side is answered as custom, then copies the
    ''' reference glass unit's values into them. Like the method above, it returns early, without
    ''' validation, if any question is Nothing.
    ''' </summary>
    Private Sub FilterCustomStilesAndRails(ByVal SourceWindow As AWindow, ByRef CustomTopRail As Question, ByRef CustomLeftStile As Question, ByRef CustomRightStile As Question, ByRef CustomBottomRail As Question)
        If CustomTopRail Is Nothing Then Exit Sub
        If CustomLeftStile Is Nothing Then Exit Sub
        If CustomRightStile Is Nothing Then Exit Sub
        If CustomBottomRail Is Nothing Then Exit Sub

        Dim bIsSwingingDoorTransom As Boolean = False
        Dim bIsSlidingDoor As Boolean = False
        Dim bIsMultiSlide As Boolean = False

        '----Get Window object----
        Dim SourceWin As WeltaRia.Window
        ' Finds the root window the same way as above. Here the unit-type checks use this root,
        ' while the method above checks SourceWindow.
        SourceWin = SourceWindow
        Do Until SourceWin.ParentWindow Is Nothing
            SourceWin = SourceWin.ParentWindow
        Loop

        '----Get Answer Values----
        Dim strTRAnswer As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Specify Top Rail", True)
        ' The Specify answers are read from SourceWindow itself, so this method reflects whatever
        ' the Specify questions on this unit currently hold.
        Dim strLSAnswer As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Specify Left Stile", True)
        Dim strRSAnswer As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Specify Right Stile", True)
        Dim strBRAnswer As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Specify Bottom Rail", True)

        bIsSlidingDoor = CC_IsSlidingDoor(SourceWin)
        bIsMultiSlide = CC_IsMultiSlide(SourceWin)
        bIsSwingingDoorTransom = CC_IsSwingingDoorTransom(SourceWin)

        ' This only shows the question. A non-custom answer does not hide it here, so any earlier
        ' visibility stays.
        If strTRAnswer = "Custom Top Rail" Then
            CustomTopRail.Visible = True
        End If

        If strLSAnswer = "Custom Left Stile" Then
            CustomLeftStile.Visible = True
        End If

        If strRSAnswer = "Custom Right Stile" Then
            CustomRightStile.Visible = True
        End If

        If strBRAnswer = "Custom Bottom Rail" Then
            CustomBottomRail.Visible = True
        End If

        '----Set Glass Commonality for SDT, Multi-slide & Swing Door transom----
        If (bIsSlidingDoor = True) Or (bIsMultiSlide = True) Or (bIsSwingingDoorTransom = True) Then
            ' Unlike the Specify method, swinging door transoms also join the glass commonality
            ' here.
            Dim w As Window = SourceWin
            Dim slideGlassUnitList As New WeltaRia.WindowList
            For Each u As WeltaRia.Window In CommonConstants.FindSubUnits(w, "Glass")
                slideGlassUnitList.Add(u)
            Next
            '----Get answers----
            If slideGlassUnitList.Count > 0 Then
                ' A unit other than the reference copies all four numeric custom values from the
                ' reference unit.
                If SourceWindow IsNot slideGlassUnitList.Item(0) Then
                    '----Get answers for remaining Slide Glass----
                    Dim intCTRAnswer As Single = 0.0
                    ' Zero is the "nothing found" default, and only positive values are copied, so
                    ' a zero or negative reference value leaves this unit's field untouched.
                    Dim intCBRAnswer As Single = 0.0
                    Dim intCLSAnswer As Single = 0.0
                    Dim intCRSAnswer As Single = 0.0
                    ' Each level is checked for Nothing before it is read, so a reference unit
                    ' missing the group or a question simply yields 0.
                    If slideGlassUnitList.Item(0).QuestionGroups.Item("Unit") IsNot Nothing Then
                        If slideGlassUnitList.Item(0).QuestionGroups.Item("Unit").Questions.Item("Custom Top Rail") IsNot Nothing Then
                            intCTRAnswer = slideGlassUnitList.Item(0).QuestionGroups.Item("Unit").Questions.Item("Custom Top Rail").CurrentFloatValue
                        End If
                        If slideGlassUnitList.Item(0).QuestionGroups.Item("Unit").Questions.Item("Custom Bottom Rail") IsNot Nothing Then
                            intCBRAnswer = slideGlassUnitList.Item(0).QuestionGroups.Item("Unit").Questions.Item("Custom Bottom Rail").CurrentFloatValue
                        End If
                        If slideGlassUnitList.Item(0).QuestionGroups.Item("Unit").Questions.Item("Custom Left Stile") IsNot Nothing Then
                            intCLSAnswer = slideGlassUnitList.Item(0).QuestionGroups.Item("Unit").Questions.Item("Custom Left Stile").CurrentFloatValue
                        End If
                        If slideGlassUnitList.Item(0).QuestionGroups.Item("Unit").Questions.Item("Custom Right Stile") IsNot Nothing Then
                            intCRSAnswer = slideGlassUnitList.Item(0).QuestionGroups.Item("Unit").Questions.Item("Custom Right Stile").CurrentFloatValue
                        End If
                    End If

                    '----Set answers----
                    If intCTRAnswer > 0 Then
                        ' Example: a reference Custom Top Rail of 2.5 sets this unit's value to
                        ' 2.5 and locks it unless it is multi-slide. Values are copied whether or
                        ' not this custom question is visible.
                        CustomTopRail.CurrentFloatValue = intCTRAnswer
                        If bIsMultiSlide = False Then
                            CustomTopRail.Locked = True
                            CustomTopRail.CommonLocked = WeltaRia.CommonLock.Locked
                        End If
                    End If

                    '----Set answers----
                    If intCBRAnswer > 0 Then
                        ' Same copy-and-lock rule for the custom bottom rail.
                        CustomBottomRail.CurrentFloatValue = intCBRAnswer
                        If bIsMultiSlide = False Then
                            CustomBottomRail.Locked = True
                            CustomBottomRail.CommonLocked = WeltaRia.CommonLock.Locked
                        End If
                    End If

                    '----Set answers----
                    If intCLSAnswer > 0 Then
                        ' Same copy-and-lock rule for the custom left stile.
                        CustomLeftStile.CurrentFloatValue = intCLSAnswer
                        If bIsMultiSlide = False Then
                            CustomLeftStile.Locked = True
                            CustomLeftStile.CommonLocked = WeltaRia.CommonLock.Locked
                        End If
                    End If

                    '----Set answers----
                    If intCRSAnswer > 0 Then
                        ' Same copy-and-lock rule for the custom right stile.
                        CustomRightStile.CurrentFloatValue = intCRSAnswer
                        If bIsMultiSlide = False Then
                            CustomRightStile.Locked = True
                            CustomRightStile.CommonLocked = WeltaRia.CommonLock.Locked
                        End If
                    End If
                Else
                    ' Here SourceWindow is the reference unit. Its custom right stile takes its
                    ' own custom left stile value, for example 3.0 on the left gives 3.0 on the
                    ' right. This matches the stile mirroring done in the Specify method.
                    Dim intCLS1Answer As Single = 0.0
                    If slideGlassUnitList.Item(0).QuestionGroups.Item("Unit") IsNot Nothing Then
                        If slideGlassUnitList.Item(0).QuestionGroups.Item("Unit").Questions.Item("Custom Left Stile") IsNot Nothing Then
                            intCLS1Answer = slideGlassUnitList.Item(0).QuestionGroups.Item("Unit").Questions.Item("Custom Left Stile").CurrentFloatValue
                        End If
                    End If

                    '----Set answers----
                    If intCLS1Answer > 0 Then
                        CustomRightStile.CurrentFloatValue = intCLS1Answer
                        If bIsMultiSlide = False Then
                            CustomRightStile.Locked = True
                            CustomRightStile.CommonLocked = WeltaRia.CommonLock.Locked
                        End If
                    End If
                End If
            End If
        End If

        ' These four questions are validated with Nothing in place of a window, unlike the
        ' SourceWindow argument in the Specify method.
        ValidateCurrentQuestion(CustomTopRail, Nothing)
        ValidateCurrentQuestion(CustomLeftStile, Nothing)
        ValidateCurrentQuestion(CustomRightStile, Nothing)
        ValidateCurrentQuestion(CustomBottomRail, Nothing)

    End Sub
#End Region
#End Region

End Class
