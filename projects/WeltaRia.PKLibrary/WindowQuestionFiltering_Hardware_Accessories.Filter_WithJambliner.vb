' Filtering routines for the Hardware-Accessories questions decide, for one window, whether each
' question is shown and which of its answers stay offered. Each routine returns at once when its
' question is Nothing. Otherwise it reads the window's current back-end answers, mostly from the
' "Unit" group, together with the window-type checks in CSSharedFunctions. It then changes
' visibility and finishes by calling ValidateCurrentQuestion. The routines set a question visible
' but, apart from the Mantel panel-style case, never hide it, so a question that fails its test
' keeps whatever visibility it already had.
Imports System.Math
Imports WeltaRia

Partial Public Class WindowQuestionFiltering_Hardware_Accessories : Inherits VSAPKLibrary

#Region "Filtering"
    ''' <summary>
    ''' Shows With Jambliner only for non-vinyl Frame Only units and hides the "No Jambliner" answer
    ''' on full units.
    ''' </summary>
    Private Sub Filter_WithJambliner(ByVal SourceWindow As AWindow, ByRef WithJambliner As WeltaRia.Question)

        'If there is no question, get out
        If WithJambliner Is Nothing Then Exit Sub

        '9.13.131:Added the If condition and Filter for Frame Only condition.
        Dim UnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        Dim Model As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True)

        Dim isPocket As Boolean = CSSharedFunctions.CC_IsPocketWindow(SourceWindow)
        Dim isDH As Boolean = CSSharedFunctions.CC_IsDoubleHung(SourceWindow)
        Dim isDHBay As Boolean = CSSharedFunctions.CC_IsDoubleHungBay(SourceWindow)
        Dim isSH As Boolean = CSSharedFunctions.CC_IsSingleHung(SourceWindow)
        Dim isSHBay As Boolean = CSSharedFunctions.CC_IsSingleHungBay(SourceWindow)
        Dim isVinyl As Boolean = CSSharedFunctions.CC_IsVinyl(SourceWindow)
        ' In VB, And binds tighter than Or, so this reads as ((hung-type And model contains
        ' "Sterling") Or pocket), and both the vinyl and Frame Only tests apply to either branch.
        ' For example, a non-vinyl pocket window that is Frame Only is shown whatever its model.
        If ((isDH Or isSH Or isDHBay Or isSHBay) And Model.Contains("Sterling") Or isPocket) And isVinyl = False And UnitType = "Frame Only" Then
            WithJambliner.Visible = True
        End If
        If WithJambliner IsNot Nothing Then
            ' The answer is checked for Nothing before its Visible flag is set.
            If WithJambliner.Answers.Item("No Jambliner") IsNot Nothing Then
                ' "No Jambliner" stays offered only for Frame Only and Sash Only units, so a
                ' Complete Unit loses it.
                If UnitType <> "Frame Only" And UnitType <> "Sash Only" Then
                    WithJambliner.Answers("No Jambliner").Visible = False
                End If
            End If
        End If
        ValidateCurrentQuestion(WithJambliner)
    End Sub

    Private Sub Filter_WithHeadAndSillTrack(ByVal SourceWindow As AWindow, ByRef WithHeadAndSillTrack As WeltaRia.Question)
        '9.13.131: Added the condition for the Frame only and Sash Only condition because of the CR 23471
        ' If there is no question, get out
        If WithHeadAndSillTrack Is Nothing Then Exit Sub

        Dim UnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        Dim subUnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sub Unit Type", True)
        Dim isDblSlider As Boolean = CSSharedFunctions.CC_IsDoubleSlider(SourceWindow)
        Dim isTripleSlider As Boolean = CSSharedFunctions.CC_IsTripleSlider(SourceWindow)
        Dim isVinyl As Boolean = CSSharedFunctions.CC_IsVinyl(SourceWindow)
        ' Precedence groups this as Frame Only Or (Sash Only And sub unit "All"), so a Sash Only
        ' unit with any other sub unit type never reaches the Visible line.
        If (isDblSlider Or isTripleSlider) And isVinyl = False And (UnitType = "Frame Only" Or UnitType = "Sash Only" And subUnitType = "All") Then
            WithHeadAndSillTrack.Visible = True
            'for slider type windows, the other option (the radio should be set to visible false)
            If UnitType = "Sash Only" And subUnitType = "All" Then
                WithHeadAndSillTrack.Answers.SetVisible(False, "Yes")
            End If
        End If
        ValidateCurrentQuestion(WithHeadAndSillTrack, SourceWindow)
    End Sub

    Private Sub Filter_Class5Balance(ByVal SourceWindow As AWindow, ByRef Class5Balance As WeltaRia.Question)
        ' If there is no question, get out
        If Class5Balance Is Nothing Then Exit Sub

        Dim UnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        Dim Model As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True)
        Dim SubUnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sub Unit Type", True)

        '8.10.83 - add the short circuit for w/ balances
        Dim JamblinerIsYes As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "With Jambliner", True)

        '4.16.4 no user constants for these questions
        Dim Class5Balance2 As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Both Sash Stationary", True)

        ' AndAlso skips the unit-type tests when the model is neither Sterling nor XL Sterling.
        ' Inside, And binds first, giving Complete Unit Or Mull Kit Or (Frame Only And jambliner
        ' "Yes") Or (Jambliner Only And sub unit containing "w/ Balances").
        If (Model = "Sterling" Or Model = "XL Sterling") AndAlso (UnitType = "Complete Unit" Or UnitType = "Mull Kit" Or UnitType = "Frame Only" And JamblinerIsYes = "Yes" Or UnitType = "Jambliner Only" And SubUnitType.Contains("w/ Balances")) Then
            Class5Balance.Visible = True
            ' XL Sterling always loses "No". Plain Sterling loses "Yes" only when Both Sash
            ' Stationary is "Yes".
            If Model = "XL Sterling" Then
                If Class5Balance.Answers.Item("No") IsNot Nothing Then
                    Class5Balance.Answers("No").Visible = False
                End If
            Else
                'CR:23329
                If Class5Balance2 = "Yes" Then
                    If Class5Balance.Answers.Item("Yes") IsNot Nothing Then
                        Class5Balance.Answers("Yes").Visible = False
                    End If
                End If
            End If
        End If

        ValidateCurrentQuestion(Class5Balance, SourceWindow)
    End Sub
    '''<summary>
    '''Custom Filtering for Question "Hardware-Accessories": "Mantel"
    '''</summary>
    Private Sub Filter_Mantel(ByVal SourceWindow As AWindow, ByRef Mantel As WeltaRia.Question)
        ' If there is no question, get out
        If Mantel Is Nothing Then Exit Sub
        Dim UnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        Dim Model As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True)
        Dim PanelStyle As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Style", True)

        Dim isFoldingDoor As Boolean = CSSharedFunctions.CC_IsFoldingDoorOrWindow(SourceWindow)
        Dim isMultiSlide As Boolean = CSSharedFunctions.CC_IsMultiSlide(SourceWindow)
        Dim isSlidingDoor As Boolean = CSSharedFunctions.CC_IsSlidingDoor(SourceWindow)
        '11.2.509
        Dim isExteriorDoor As Boolean = CSSharedFunctions.CC_IsExteriorDoor(SourceWindow)

        Dim DoorHardware As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Hardware", True)
        Dim SashMaterial As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True)
        '11.2.509
        Dim isExteriorDoorVal As Boolean = isExteriorDoor And SashMaterial = "Wood" And (PanelStyle = "1 Lite Over 1 Panel" Or PanelStyle = "1 Lite Over 2 Panels" Or PanelStyle = "1 Lite Over Pet Portal")

        'CR:23323 -conditions added based on CR
        If Not Mantel Is Nothing And (Model = "Craftsman" Or isExteriorDoorVal) And PanelStyle <> "Full Lite" And PanelStyle <> "" And Not (isFoldingDoor Or isMultiSlide Or isSlidingDoor) And (UnitType = "Complete Unit" Or UnitType = "Mull Kit" Or UnitType = "Sash Only") Then
            'If it is not visible. Display it.
            '9.13.114: Added the condition
            Mantel.Visible = True
            ' For these listed panel styles the question is hidden again right after being shown.
            ' For example, a Craftsman "PA 4982" door whose hardware contains "Multi-Point" ends
            ' up hidden.
            Select Case PanelStyle
                Case "PA 4982", _
                     "PR 4982", _
                     "PL 4082", _
                     "S 4082", _
                     "R 4082", _
                     "T 4082"
                    ' Contains means any hardware value that includes either phrase matches, not
                    ' just an exact value.
                    If DoorHardware.Contains("Multi-Point") Or DoorHardware.Contains("Single Point") Then
                        Mantel.Visible = False
                    End If
            End Select
        End If
        ValidateCurrentQuestion(Mantel)
    End Sub

    Private Sub Filter_DentilShelf(ByVal SourceWindow As AWindow, ByRef DentilShelf As WeltaRia.Question)
        If DentilShelf Is Nothing Then Exit Sub
        Dim UnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        Dim SashMaterial As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True)
        Dim PanelStyle As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Style", True)
        Dim Hinge As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True)

        ' Precedence ties the Hinging <> "SDLT" test only to "3CSPRP". The "864" and "814"
        ' substring matches and the two 3CB styles ignore hinging, so a "3CB03P" with SDLT hinging
        ' still shows the question.
        If Not DentilShelf Is Nothing And SashMaterial = "Fiberglass" And (UnitType = "Complete Unit" Or UnitType = "Mull Kit" Or UnitType = "Sash Only") _
                    And (PanelStyle.Contains("864") Or PanelStyle.Contains("814") Or PanelStyle = "3CB03P" Or PanelStyle = "3CB06P" Or PanelStyle = "3CSPRP" And Hinge <> "SDLT") Then
            'If it is not visible. Display it.
            DentilShelf.Visible = True
        End If
        ' This is called whether or not the question was shown, so every path ends in validation.
        ValidateCurrentQuestion(DentilShelf)
    End Sub
#End Region
End Class
