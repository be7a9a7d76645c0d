' Sets which hardware and accessory questions and answers a window shows, locks, pre-fills or
' selects, based on the back-end values of other questions read through
' GetQuestionCurrentBackEndValue and on CC_ checks of the window. Each Filter_ method takes the
' question it governs, returns early when that question is Nothing, changes visibility or answers,
' and then calls ValidateCurrentQuestion on what it touched. Lift_SlideHardwareforPanels reads
' panel-wide values once and hands each sash sub-unit to FilterSashHardwareSub, which picks one
' answer per panel, selects it and hides the question. Outside the sash code and
' Filter_CustodialLock's last step, these methods only turn questions on or hide single answers,
' so visibility set before a call remains wherever no branch applies.
Imports TormeVex
Imports WeltaRia
Imports WeltaRia.PKLibrary.CSSharedFunctions

Partial Public Class WindowQuestionFiltering_Hardware_Accessories : Inherits VSAPKLibrary


    ''' <summary>
    ''' All four questions must exist: if any is Nothing the method returns before any visibility
    ''' change or validation. Questions are only ever made visible here and never hidden, so they
    ''' keep whatever visibility they had when no branch applies.
    ''' </summary>
    Private Sub Filter_KeyedAlikeApproval(ByVal SourceWindow As AWindow, ByRef KeyedAlikeApproval As Question, ByRef KeyedAlikeApprovedBy As Question, ByRef KeyedAlikeSalesOrderNumber As Question, ByRef KeyedAlikeApprovedByNotes As Question)
        If KeyedAlikeApproval Is Nothing Then Exit Sub

        If KeyedAlikeApprovedBy Is Nothing Then Exit Sub

        If KeyedAlikeApprovedByNotes Is Nothing Then Exit Sub

        If KeyedAlikeSalesOrderNumber Is Nothing Then Exit Sub

        Dim lockingAns As String
        Dim lockingAns2 As String
        Dim lockingAnsKA As String


        lockingAns = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Keyed Alike")
        lockingAns2 = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Keyed Alike to a different Sales Order")


        ' The outer branch applies when the window is keyed to a customer key or keyed alike to
        ' another sales order. Example: "Keyed Alike" = "Keyed to Customer Key" with the second
        ' answer "No" still enters the branch. Both values are read before the test, so the
        ' non-short-circuit Or costs nothing extra.
        If lockingAns = "Keyed to Customer Key" Or lockingAns2 = "Yes" Then
            If CC_IsInternal(SourceWindow) Then
                KeyedAlikeApproval.Visible = True

                lockingAnsKA = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Keyed Alike Approval")
                ' On the internal path nothing happens when the approval answer is Nothing. The
                ' approval question itself was already made visible above, so it can still be
                ' answered.
                If Not (lockingAnsKA Is Nothing) Then
                    Dim ApprovedBy As String = KeyedAlikeApprovedBy.CurrentStringValue
                    If lockingAnsKA = "Yes" Then

                        KeyedAlikeApprovedBy.Visible = True
                        KeyedAlikeApprovedBy.Locked = True
                        KeyedAlikeApprovedBy.CommonLocked = CommonLock.Locked

                        ' The user and time stamp is written only into an empty field, so an
                        ' approver recorded earlier is kept on later passes. The field is locked,
                        ' so the stamp is the only way this method fills it.
                        If ApprovedBy = "" Then
                            KeyedAlikeApprovedBy.CurrentStringValue = CustomString("ReturnUserTimeStamp", SourceWindow.ParentCommon, SourceWindow)

                        End If
                        KeyedAlikeApprovedByNotes.Visible = True
                        KeyedAlikeApprovedByNotes.Locked = False
                        KeyedAlikeApprovedByNotes.CommonLocked = CommonLock.Editable

                        ' The sales order number is shown only on the internal path, and only when
                        ' keying alike to a different sales order was the reason for entering the
                        ' branch.
                        If lockingAns2 = "Yes" Then
                            KeyedAlikeSalesOrderNumber.Visible = True
                        End If
                    End If
                End If

            Else

                ' The non-internal path passes False as an extra argument and has no Nothing
                ' check. In VB a Nothing string compares equal to "", so a missing value simply
                ' fails the "Yes" test.
                lockingAnsKA = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Keyed Alike Approval", False)
                ' Here the notes are locked as well as the approver. Only internal users get
                ' editable notes; other users see the approval read-only.
                If lockingAnsKA = "Yes" Then

                    KeyedAlikeApprovedBy.Visible = True
                    KeyedAlikeApprovedBy.Locked = True
                    KeyedAlikeApprovedBy.CommonLocked = CommonLock.Locked

                    KeyedAlikeApprovedByNotes.Visible = True
                    KeyedAlikeApprovedByNotes.Locked = True
                    KeyedAlikeApprovedByNotes.CommonLocked = CommonLock.Locked

                End If
            End If

        End If

        ' Validation runs on all four questions whether or not any branch matched.
        ValidateCurrentQuestion(KeyedAlikeApproval)
        ValidateCurrentQuestion(KeyedAlikeApprovedBy)
        ValidateCurrentQuestion(KeyedAlikeApprovedByNotes)
        ValidateCurrentQuestion(KeyedAlikeSalesOrderNumber)
    End Sub

    ''' <summary>
    ''' Runs only for lift-and-slide units. Panel N's hardware question is filled from the sash
    ''' sub-unit named "Panel N", for N from 1 to 10.
    ''' </summary>
    Private Sub Lift_SlideHardwareforPanels(ByRef SourceWindow As AWindow)
        If CC_IsLiftandSlide(SourceWindow) = False Then
            Exit Sub
        Else
            Dim SashHardware As Question
            Dim SashHardware1 As Question
            Dim SashHardware2 As Question
            Dim SashHardware3 As Question
            Dim SashHardware4 As Question
            Dim SashHardware5 As Question
            Dim SashHardware6 As Question
            Dim SashHardware7 As Question
            Dim SashHardware8 As Question
            Dim SashHardware9 As Question
            Dim SLSashType As String = Nothing
            Dim SLSashHinging As String = Nothing
            Dim StrPrimaryPanel As String
            Dim tmp As String
            Dim SLArrSashHinging As WindowList
            Dim I As Integer
            Dim SashGoes As String

            ' The primary panel and the CustomString hinging result are read once, outside the
            ' loop, and passed unchanged to every panel. The CustomString result reaches
            ' FilterSashHardwareSub as its strSash argument.
            StrPrimaryPanel = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Primary Panel")
            tmp = CustomString("ReturnLSUnitHinging", SourceWindow.ParentCommon, SourceWindow)


            SashHardware1 = SourceWindow.QuestionGroups("Hardware-Accessories").Questions("Hardware for 1st Sash")
            SashHardware2 = SourceWindow.QuestionGroups("Hardware-Accessories").Questions("Hardware for 2nd Sash")
            SashHardware3 = SourceWindow.QuestionGroups("Hardware-Accessories").Questions("Hardware for 3rd Sash")
            SashHardware4 = SourceWindow.QuestionGroups("Hardware-Accessories").Questions("Hardware for 4th Sash")
            SashHardware5 = SourceWindow.QuestionGroups("Hardware-Accessories").Questions("Hardware for 5th Sash")
            SashHardware6 = SourceWindow.QuestionGroups("Hardware-Accessories").Questions("Hardware for 6th Sash")
            SashHardware7 = SourceWindow.QuestionGroups("Hardware-Accessories").Questions("Hardware for 7th Sash")
            SashHardware8 = SourceWindow.QuestionGroups("Hardware-Accessories").Questions("Hardware for 8th Sash")
            SashHardware9 = SourceWindow.QuestionGroups("Hardware-Accessories").Questions("Hardware for 9th Sash")
            ' The tenth question is held in the variable without a numeric suffix. Panel 10 in the
            ' Select below maps to it.
            SashHardware = SourceWindow.QuestionGroups("Hardware-Accessories").Questions("Hardware for 10th Sash")

            SLArrSashHinging = SourceWindow.SubUnits.GetByType(SubUnitTypes.Sash)

            ' With no sash sub-units the loop does nothing, but all ten questions are still
            ' validated below.
            For I = 0 To SLArrSashHinging.Count - 1
                SLSashType = SLArrSashHinging(I).QuestionGroups("Unit").Questions("Panel Function").CurrentStringValue
                SLSashHinging = GetPanelHinging(SLArrSashHinging(I))

                SashGoes = SLArrSashHinging(I).SubUnitName
                ' Sub-units whose names are not "Panel 1" to "Panel 10" match no case and are
                ' skipped. Their questions are then only validated.
                Select Case SashGoes

                    Case "Panel 1"

                        FilterSashHardwareSub(SourceWindow, SashHardware1, SLSashType, SLSashHinging, StrPrimaryPanel, tmp, SashGoes)

                    Case "Panel 2"

                        FilterSashHardwareSub(SourceWindow, SashHardware2, SLSashType, SLSashHinging, StrPrimaryPanel, tmp, SashGoes)

                    Case "Panel 3"

                        FilterSashHardwareSub(SourceWindow, SashHardware3, SLSashType, SLSashHinging, StrPrimaryPanel, tmp, SashGoes)

                    Case "Panel 4"

                        FilterSashHardwareSub(SourceWindow, SashHardware4, SLSashType, SLSashHinging, StrPrimaryPanel, tmp, SashGoes)

                    Case "Panel 5"

                        FilterSashHardwareSub(SourceWindow, SashHardware5, SLSashType, SLSashHinging, StrPrimaryPanel, tmp, SashGoes)

                    Case "Panel 6"

                        FilterSashHardwareSub(SourceWindow, SashHardware6, SLSashType, SLSashHinging, StrPrimaryPanel, tmp, SashGoes)

                    Case "Panel 7"

                        FilterSashHardwareSub(SourceWindow, SashHardware7, SLSashType, SLSashHinging, StrPrimaryPanel, tmp, SashGoes)

                    Case "Panel 8"

                        FilterSashHardwareSub(SourceWindow, SashHardware8, SLSashType, SLSashHinging, StrPrimaryPanel, tmp, SashGoes)

                    Case "Panel 9"

                        FilterSashHardwareSub(SourceWindow, SashHardware9, SLSashType, SLSashHinging, StrPrimaryPanel, tmp, SashGoes)

                    Case "Panel 10"

                        FilterSashHardwareSub(SourceWindow, SashHardware, SLSashType, SLSashHinging, StrPrimaryPanel, tmp, SashGoes)

                End Select
            Next

            ' Questions that were not found may be Nothing here. FilterSashHardwareSub already
            ' skips those, and each one is still passed to validation.
            ValidateCurrentQuestion(SashHardware1)
            ValidateCurrentQuestion(SashHardware2)
            ValidateCurrentQuestion(SashHardware3)
            ValidateCurrentQuestion(SashHardware4)
            ValidateCurrentQuestion(SashHardware5)
            ValidateCurrentQuestion(SashHardware6)
            ValidateCurrentQuestion(SashHardware7)
            ValidateCurrentQuestion(SashHardware8)
            ValidateCurrentQuestion(SashHardware9)
            ValidateCurrentQuestion(SashHardware)

        End If

    End Sub

    ''' <summary>
    ''' Hides every answer, works out the one back-end answer name this panel should have, shows and
    ''' selects only that answer, and finally hides the question. If no name is derived, every
    ''' answer stays hidden and the current answer is left as it was.
    ''' </summary>
    Private Sub FilterSashHardwareSub(ByVal SourceWindow As AWindow, ByRef SashHardware As Question, ByVal PanelFunction As String, ByVal strPanelHinging As String, ByVal strPrimaryPanel As String, ByVal strSash As String, ByVal strSubUnitName As String)
        If Not SashHardware Is Nothing Then
            SashHardware.HideAllAnswers()

            ' Starts as "" and stays so when the panel function matches no case. For example, an
            ' "MTG_ACT" panel on an ISV unit whose hinging is neither "L" nor "R" keeps "".
            Dim SLCurrentSashSelection As Object = ""
            Dim CurrentAns As Answer
            Select Case PanelFunction
                Case "MTG_ACT", "MTG_PKT", "MTG_STAT", "MTG_STAT_END"

                    ' VB's And binds tighter than Or, so the branch tests below read as (Left ISV
                    ' and hinging L) or (Right ISV and hinging R). Example: "Left Panel - ISV"
                    ' with hinging "L" reads Primary Panel Hardware; the same unit with hinging
                    ' "R" reads Secondary Panel Hardware.
                    If Not strPrimaryPanel = "Left Panel - ISV" And Not strPrimaryPanel = "Right Panel - ISV" Then
                        SLCurrentSashSelection = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Panel Hardware", False)

                    ElseIf strPrimaryPanel = "Left Panel - ISV" And strPanelHinging = "L" Or strPrimaryPanel = "Right Panel - ISV" And strPanelHinging = "R" Then

                        SLCurrentSashSelection = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Primary Panel Hardware", False)

                    ElseIf strPrimaryPanel = "Left Panel - ISV" And strPanelHinging = "R" Or strPrimaryPanel = "Right Panel - ISV" And strPanelHinging = "L" Then

                        SLCurrentSashSelection = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Secondary Panel Hardware", False)

                    End If

                ' The least-active-panel choices use the same primary and secondary split by
                ' hinging side on ISV units. Non-ISV units use the single shared question.
                Case "INTRLCK_ACT", "PKT"

                    If strPrimaryPanel = "Left Panel - ISV" Or strPrimaryPanel = "Right Panel - ISV" Then
                        If strPrimaryPanel = "Left Panel - ISV" And strPanelHinging = "L" Or strPrimaryPanel = "Right Panel - ISV" And strPanelHinging = "R" Then

                            SLCurrentSashSelection = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hardware for Least Active Panels (Primary Side)", False)

                        ElseIf strPrimaryPanel = "Left Panel - ISV" And strPanelHinging = "R" Or strPrimaryPanel = "Right Panel - ISV" And strPanelHinging = "L" Then
                            SLCurrentSashSelection = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hardware for Least Active Panels (Secondary Side)", False)
                        End If

                    Else
                        SLCurrentSashSelection = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hardware for Least Active Panels", False)
                    End If

                Case "END_STAT"
                    ' The stationary end panel takes its hardware from the stationary-panel
                    ' question only when strSash has no "L", "R" or "A" and is not "S". Example:
                    ' "LR" contains "L", so the panel gets "Escutcheon with Swing Covers".
                    If Not strSash.Contains("L") And Not strSash.Contains("R") And Not strSash.Contains("A") And Not strSash = "S" Then

                        SLCurrentSashSelection = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hardware for Stationary Panels", False)
                        ' The unit-level choice is mapped to a per-panel answer. "2 Fixed Handles"
                        ' gives "Fixed Handle Only". "2 Escutcheons with 1 Removable Handle" gives
                        ' the removable handle only on Panel 1. Any other case, including that
                        ' choice on another panel, gives escutcheon with swing covers.
                        If SLCurrentSashSelection = "2 Fixed Handles" Then
                            SLCurrentSashSelection = "Fixed Handle Only"
                        ElseIf SLCurrentSashSelection = "2 Escutcheons with 1 Removable Handle" And strSubUnitName = "Panel 1" Then
                            SLCurrentSashSelection = "Removable Handle with Escutcheon"
                        Else
                            SLCurrentSashSelection = "Escutcheon with Swing Covers"
                        End If

                    Else
                        SLCurrentSashSelection = "Escutcheon with Swing Covers"

                    End If

                ' Stationary interlock, centre and one-way panels are always set to "No Hardware".
                Case "INTRLK_STAT", "CTR_STAT", "1WD_STAT"

                    SLCurrentSashSelection = "No Hardware"

            End Select


            ' Each answer is made visible and then hidden again unless its back-end name matches,
            ' so only the matching answer ends up visible. If several answers share that name, the
            ' last one checked becomes the current answer.
            For Each CurrentAns In SashHardware.Answers
                If Not SLCurrentSashSelection = "" Then
                    CurrentAns.Visible = True
                    If CurrentAns.BackendName = SLCurrentSashSelection Then
                        SashHardware.CurrentAnswer = CurrentAns
                    Else
                        CurrentAns.Visible = False
                    End If
                End If
            Next

            ' The question is hidden after its answer is set, so the panel's hardware is chosen
            ' without the user picking it.
            SashHardware.Visible = False

        End If

    End Sub

    ''' <summary>
    ''' Exactly one of the three If/ElseIf branches can show the question, checked in order with the
    ''' first match winning. A final Wood_Cardinal casement or awning check then overrides any of
    ''' them and hides it.
    ''' </summary>
    Private Sub Filter_CustodialLock(ByVal SourceWindow As AWindow, ByRef CustodialLock As Question)

        If CustodialLock Is Nothing Then Exit Sub

        Dim Is4500 As Boolean, IsHeritage As Boolean, IsClassic As Boolean, IsUltra As Boolean, IsVistaLuxe As Boolean, IsCasement As Boolean, IsAwning As Boolean, IsFrenchCasement As Boolean, IsTiltTurn As Boolean, IsCasementBow As Boolean, IsCasementBay As Boolean, IsUserOnDevServer As Boolean, IsDoubleHung As Boolean, IsUserOnTestServer As Boolean

        Is4500 = CC_Is4500(SourceWindow)
        IsHeritage = CC_IsHeritage(SourceWindow)
        IsClassic = CC_IsClassic(SourceWindow)
        IsUltra = CC_IsUltra(SourceWindow)
        IsVistaLuxe = CC_IsVistaLuxe(SourceWindow)
        IsCasement = CC_IsCasement(SourceWindow)
        IsAwning = CC_IsAwning(SourceWindow)
        IsFrenchCasement = CC_IsFrenchCasement(SourceWindow)
        IsTiltTurn = CC_IsTiltTurn(SourceWindow)
        IsCasementBow = CC_IsCasementBow(SourceWindow)
        IsCasementBay = CC_IsCasementBay(SourceWindow)
        IsUserOnDevServer = CC_IsUserOnDevServer(SourceWindow)
        IsDoubleHung = CC_IsDoubleHung(SourceWindow)
        IsUserOnTestServer = CC_IsUserOnTestServer(SourceWindow)


        Dim strUnitType, strModel, tmp, StrWindowHardware, StrHardwareColor As String
        Dim WindowType As WindowTypes

        strUnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
        strModel = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model")
        tmp = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging")
        StrWindowHardware = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Window Hardware")
        StrHardwareColor = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hardware Color")
        WindowType = SourceWindow.WindowType

        ' Branch 1: 4500 tilt-turn units with one of six hinging codes. The SMTN codes also lose
        ' the keyed-alike answer. Example: hinging "SMTNL" shows the question without "Yes - Keyed
        ' Alike", while "TNL" keeps every answer.
        If Is4500 And (strUnitType = "Complete Unit" Or strUnitType = "Mull Kit" Or strUnitType = "Sash Only") And (IsTiltTurn And (tmp = "TNL" Or tmp = "TNR" Or tmp = "SMTNL" Or tmp = "SMTNR" Or tmp = "IL" Or tmp = "IR")) Then

            CustodialLock.Visible = True

            If tmp = "SMTNL" Or tmp = "SMTNR" Then
                CustodialLock.Answers.SetVisible(False, "Yes - Keyed Alike")
            End If

        ElseIf StrWindowHardware.Contains("Ashlar") And (strUnitType = "Complete Unit" Or strUnitType = "Mull Kit" Or strUnitType = "Frame Only") Then

            ' Branch 2: hardware whose name contains the tested text, on complete units, mull kits
            ' or frames, shows the question with the plain "Yes" answer hidden.
            CustodialLock.Visible = True
            CustodialLock.Answers.SetVisible(False, "Yes")

        ElseIf strModel.Contains("Crank Out") And (strUnitType = "Complete Unit" Or strUnitType = "Mull Kit" Or strUnitType = "Frame Only") And (IsCasement Or IsAwning Or IsFrenchCasement Or IsCasementBay Or IsCasementBow) And (IsHeritage Or IsClassic Or IsUltra Or (IsVistaLuxe And StrWindowHardware = "Standard - Encore")) And (Not tmp = "S") And (Not tmp = "SS") Then

            CustodialLock.Visible = True

            ' Because And binds tighter than Or, "Yes" is hidden when the colour is none of the
            ' six listed, or whenever the hardware name contains the second tested text. Example:
            ' "White" alone keeps "Yes", but "White" with that hardware hides it.
            If Not (StrHardwareColor = "Beige") And Not (StrHardwareColor = "Clay (Rustic)") And Not (StrHardwareColor = "Matte Black") And Not (StrHardwareColor = "Rustic Umber") And Not (StrHardwareColor = "Satin Nickel-NOT AVAILABLE YET") And Not (StrHardwareColor = "White") Or StrWindowHardware.Contains("Marvel") Then

                CustodialLock.Answers.SetVisible(False, "Yes")

            End If

        End If

        ' This check runs after all branches, so it hides the question even when a branch above
        ' has just shown it.
        If WindowType = WindowTypes.Wood_Cardinal And (IsCasement Or IsAwning) Then

            CustodialLock.Visible = False

        End If

        ValidateCurrentQuestion(CustodialLock)

    End Sub

	''' <summary>
	''' The question is shown only for 4500 entrance-door complete units or mull kits. The two
	''' door-hardware rules that follow apply even when that test fails.
	''' </summary>
	Private Sub Filter_Closer(ByVal SourceWindow As AWindow, ByRef Closer As Question)
		If Closer Is Nothing Then Exit Sub

		Dim Is4500 As Boolean = CC_Is4500(SourceWindow)
		Dim IsTeutonicEntranceDoor As Boolean = CC_IsTeutonicEntranceDoor(SourceWindow)

		Dim strUnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
		Dim strDoorHardware As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Hardware")
		If Is4500 And (strUnitType = "Complete Unit" Or strUnitType = "Mull Kit") And IsTeutonicEntranceDoor Then
			Closer.Visible = True
		End If

		' The prep-only choice leaves "None - No Prep" as the only visible answer. The
		' full-hardware choice instead hides that one answer. The two values cannot both hold, so
		' at most one of these blocks runs.
		If strDoorHardware = "None - Prep for Von Duprin Hardware" Then
			Closer.HideAllAnswers()
			Closer.Answers.SetVisible(True, "None - No Prep")
		End If

		If strDoorHardware = "Von Duprin Hardware" Then
			Closer.Answers.SetVisible(False, "None - No Prep")
		End If

		ValidateCurrentQuestion(Closer)
	End Sub

	''' <summary>
	''' The question is shown only for 4500 tilt-turn complete units or mull kits with hinging TNL,
	''' TNR, SMTNL, SMTNR or VH. The doubled quotes in the answer names are VB's escape for the inch
	''' mark.
	''' </summary>
	Private Sub Filter_TiltDepth(ByVal SourceWindow As AWindow, ByRef TiltDepth As Question)
		If TiltDepth Is Nothing Then Exit Sub

		Dim Is4500 As Boolean = CC_Is4500(SourceWindow)
		Dim IsTiltTurn As Boolean = CC_IsTiltTurn(SourceWindow)

		Dim tmp, strUnitType As String
		tmp = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging")
		strUnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")

		If Is4500 And (strUnitType = "Complete Unit" Or strUnitType = "Mull Kit") And IsTiltTurn And (tmp = "TNL" Or tmp = "TNR" Or tmp = "SMTNL" Or tmp = "SMTNR" Or tmp = "VH") Then
			TiltDepth.Visible = True
			' SMTN hinging hides the 3-3/4" and 1-1/2" answers. Every other qualifying hinging,
			' for example "VH", hides only the 3" answer instead.
			If tmp = "SMTNL" Or tmp = "SMTNR" Then
				TiltDepth.Answers.SetVisible(False, "Standard - 3-3/4""")
				TiltDepth.Answers.SetVisible(False, "Reduced - 1-1/2""")
			Else
				TiltDepth.Answers.SetVisible(False, "Standard - 3""")
			End If
		End If

		ValidateCurrentQuestion(TiltDepth)
	End Sub

End Class
