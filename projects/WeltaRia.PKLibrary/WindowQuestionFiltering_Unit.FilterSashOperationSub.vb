' Filter routines for one window's unit questions. Each one hides or shows a question and its
' answers, and sometimes sets its current answer or lock state. The decisions come from CC_
' product checks, the current backend values of other questions, the panel count and attribute
' lookups. Most routines exit early when their question is Nothing and finish with
' ValidateCurrentQuestion once visibility is settled. Several read answers that other routines
' filter: Floating Panels reads Stationary Panels, Left Panels reads both, and Right Panels reads
' the current Left Panels value, so their call order decides which values they see.
' LockInswingOutswing walks every window in the parent window group to spread one Inswing/Outswing
' choice.
Option Strict Off
Option Explicit On

Imports WeltaRia
Imports TormeVex
Imports System.math
Imports System.Windows
Imports ZALDETIA.VSASecurity
Partial Public Class WindowQuestionFiltering_Unit
    Inherits WeltaRia.VSAPKLibrary
	''--------------------------------------------------------------
	''Procedure Name:		FilterSashOperationSub
	''Purpose:			Filters the SashOperation group
	''Inputs:					SourceWindow
	''--------------------------------------------------------------
	Private Sub FilterSashOperationSub(ByVal SourceWindow As WeltaRia.AWindow, ByVal strGroupID As String, ByRef SashOperation As Question, ByVal strHinging As String)
		Dim ansAnswer As Answer
		Dim strDefault As String

		If SashOperation Is Nothing Then Exit Sub

		' Every answer starts hidden, so only answers whose lookup returns exactly "True" end up
		' visible; any other result, including the "-" passed as the last argument, leaves the
		' answer hidden.
		SashOperation.HideAllAnswers()

		For Each ansAnswer In SashOperation.Answers
			' The lookup is keyed on table "122", the caller's group ID and the answer's backend
			' name, so each answer's availability is decided per group.
			strDefault = CommonConstants.PK_LookupAttribute(SourceWindow, "122", strGroupID, ansAnswer.BackendName, "-")
			If strDefault = "True" Then
				ansAnswer.Visible = True
				' Outside "Specify Other", each matching answer becomes current in turn, so the
				' last visible answer in collection order wins; with answers A, B, C and only A
				' and C marked "True", C ends up current.
				If strHinging <> "Specify Other" Then
					SashOperation.CurrentAnswer = ansAnswer
				End If
			End If
		Next ''ansAnswer

		' The question is hidden only after its answer has been set, so the chosen operation stays
		' applied but cannot be changed; under "Specify Other" it stays as it was, with the
		' filtered choices and the current answer left alone.
		If strHinging <> "Specify Other" Then SashOperation.Visible = False

		' Validation comes last so it sees both the final answer visibility and the final question
		' visibility.
		ValidateCurrentQuestion(SashOperation, Nothing)

	End Sub ''--- FilterSashOperationSub
	''--------------------------------------------------------------
	''Procedure Name:		FilterStackingDirection
	''Purpose:			Cleans up the StackingDirection Question's Answers
	''Inputs:					SourceWindow, StackingDirection
	''--------------------------------------------------------------
	Private Sub FilterStackingDirection(ByVal SourceWindow As WeltaRia.AWindow, ByVal sQNumberPanels As Integer, ByRef StackingDirection As Question)
		If StackingDirection Is Nothing Then Exit Sub
		Dim bolIsVistaSlider As Boolean = CC_IsLiftandSlide(SourceWindow)
		Dim bolIsMultiSlide As Boolean = CC_IsMultiSlide(SourceWindow)

		' Only lift-and-slide or multi-slide units keep this question; every other unit hides it.
		If Not (bolIsVistaSlider Or bolIsMultiSlide) Then
			StackingDirection.Visible = False
		Else
			Dim bolStatic As Boolean = CC_IsAllStat(SourceWindow)
			' A single panel, or a unit that fails CC_IsAllStat, hides the question. Otherwise
			' every answer is shown first, and the branches below remove only the unwanted ones.
			If sQNumberPanels > 1 And bolStatic Then
				StackingDirection.ShowAllAnswers()
				''hide unwanted answers
				If bolIsVistaSlider Then
					StackingDirection.Answers.SetVisible(False, "Stack Left to Right - OSV")
					StackingDirection.Answers.SetVisible(False, "Stack Right to Left - OSV")

					' Only the even counts 2 to 10 drop "Stack to Center". A 3-panel unit keeps it
					' while a 4-panel unit loses it, and counts such as 12 also keep it.
					If sQNumberPanels = 2 Or sQNumberPanels = 4 Or sQNumberPanels = 6 Or sQNumberPanels = 8 Or sQNumberPanels = 10 Then
						StackingDirection.Answers.SetVisible(False, "Stack to Center")
					End If

				ElseIf bolIsMultiSlide Then
					' Multi-slide units lose both ISV stacking answers and "Stack to Center",
					' leaving the OSV answers and any others.
					StackingDirection.Answers.SetVisible(False, "Stack Left to Right - ISV")
					StackingDirection.Answers.SetVisible(False, "Stack Right to Left - ISV")
					StackingDirection.Answers.SetVisible(False, "Stack to Center")
				End If
			Else
				StackingDirection.Visible = False
			End If
		End If
		ValidateCurrentQuestion(StackingDirection, Nothing)
	End Sub ''--- FilterStackingDirection
	''--------------------------------------------------------------
	''Procedure Name:		FilterStationaryPanels
	''Purpose:			Stationary Panels question needs to be filtered:  Only VistaLuxe Folding Doors have this question
	''Inputs:					SourceWindow, StationaryPanels
	''--------------------------------------------------------------
	Private Sub FilterStationaryPanels(ByVal SourceWindow As WeltaRia.AWindow, ByVal sQNumberPanels As Integer, ByVal StationaryPanels As Question)
		If StationaryPanels Is Nothing Then Exit Sub

		If CC_IsFoldingDoorOrWindow(SourceWindow) Then
			' Only a single-panel folding unit keeps the question. This routine never sets it
			' visible, so with one panel it keeps whatever visibility it already had.
			Select Case sQNumberPanels
				Case 1
				'' DO NOTHING -- YES or NO IS OKAY!
				Case Else
					StationaryPanels.Visible = False
			End Select
		Else
			''not a folding door/window != = no stationary panels!
			StationaryPanels.Visible = False
		End If
		ValidateCurrentQuestion(StationaryPanels, Nothing)
	End Sub ''---- FilterStationaryPanels
	''--------------------------------------------------------------
	''Procedure Name:		FilterFloatingPanels
	''Purpose:			Floating Panels question needs to be filtered:  Only VistaLuxe Folding Doors and Transoms have this question
	''Inputs:					SourceWindow, FloatingPanels
	''--------------------------------------------------------------
	Private Sub FilterFloatingPanels(ByVal SourceWindow As WeltaRia.AWindow, ByVal sQNumberPanels As Integer, ByVal FloatingPanels As Question)
		If FloatingPanels Is Nothing Then Exit Sub

		Dim bolMatchJamb As Boolean
		' Unit Type and Stationary Panels are read from their current backend values, so
		' FilterStationaryPanels and the user's choice for that question must already be settled
		' when this runs.
		Dim strUnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
		Dim strStationaryPanels As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Stationary Panels", True, "")
		bolMatchJamb = CC_IsVistaLuxeAL(SourceWindow)

		' All five conditions must hold: a folding door or window, not VistaLuxe AL, stationary
		' panels not "Yes", and a unit type that is neither "Astragal Only" nor "Sill Only".
		' Failing any one of them hides the question.
		If CC_IsFoldingDoorOrWindow(SourceWindow) And Not bolMatchJamb And Not strStationaryPanels = "Yes" And Not strUnitType = "Astragal Only" And Not strUnitType = "Sill Only" Then
			Select Case sQNumberPanels
				' Only the even counts 2, 4, 6 and 8 keep floating panels; a 10-panel unit hides
				' the question.
				Case 2, 4, 6, 8
				Case Else
					FloatingPanels.Visible = False
			End Select
		Else
			''not a folding door/window != = no floating panels!
			FloatingPanels.Visible = False
		End If
		ValidateCurrentQuestion(FloatingPanels, Nothing)
	End Sub ''--- FilterFloatingPanels
	''--------------------------------------------------------------
	''Procedure Name:		FilterNumberOfLeftPanels
	''Purpose:			Filters the number of left panels for 2 panel folding
	''Inputs:					SourceWindow
	''--------------------------------------------------------------
	Private Sub FilterNumberOfLeftPanels(ByVal SourceWindow As WeltaRia.AWindow, ByVal sQNumberPanels As Integer, ByRef NumberOfLeftPanels As Question)
		If NumberOfLeftPanels Is Nothing Then Exit Sub
		Dim ansAnswer As Answer
		Dim iAnsValue As Integer

		Dim strUnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
		Dim strStationaryPanels As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Stationary Panels", True, "")
		Dim strFloatingPanels As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Floating Panels", True, "")

		' Left and right panel counts only apply when neither stationary nor floating panels were
		' answered "Yes".
		If CC_IsFoldingDoorOrWindow(SourceWindow) And Not strStationaryPanels = "Yes" And Not strFloatingPanels = "Yes" Then
			NumberOfLeftPanels.HideAllAnswers()

			For Each ansAnswer In NumberOfLeftPanels.Answers
				' FloatValue is converted implicitly to Integer under Option Strict Off before the
				' checks below are made.
				iAnsValue = ansAnswer.FloatValue
				''for illegal values, DO NOT SHOW!
				If iAnsValue > sQNumberPanels Then Continue For
				''2 panel sash option
				If iAnsValue = 1 And sQNumberPanels = 2 Then Continue For
				'' 4,6,8,10 panel sash options
				If iAnsValue < sQNumberPanels - 8 Then Continue For
				'' astragal only, therefore, NO Equal Sash available
				If (strUnitType = "Astragal Only") And (sQNumberPanels <= 8) Then
					'' DO NOT SHOW SYMMETRIC ANSWER CHOICES
					If iAnsValue = 0 Or iAnsValue = sQNumberPanels Then Continue For
				End If
				ansAnswer.Visible = True
			Next ''ansAnswer
		Else
			NumberOfLeftPanels.Visible = False
		End If

		ValidateCurrentQuestion(NumberOfLeftPanels, Nothing)

	End Sub ''--- FilterNumberOfLeftPanels
	''--------------------------------------------------------------
	''Procedure Name:		FilterNumberOfRightPanels
	''Purpose:			Filters the number of right panels for 4 and 6 panel folding
	''Inputs:					SourceWindow
	''--------------------------------------------------------------
	Private Sub FilterNumberOfRightPanels(ByVal SourceWindow As WeltaRia.AWindow, ByVal sQNumberPanels As Integer, ByRef NumberOfRightPanels As Question)
		If NumberOfRightPanels Is Nothing Then Exit Sub

		Dim ansAnswer As Answer
		Dim strStationaryPanels As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Stationary Panels", True, "")
		Dim strFloatingPanels As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Floating Panels", True, "")

		If CC_IsFoldingDoorOrWindow(SourceWindow) And Not strStationaryPanels = "Yes" And Not strFloatingPanels = "Yes" Then
			NumberOfRightPanels.HideAllAnswers()
			Dim intLeftPanels As Integer = 0
			' Reads the current Left Panels answer, so this routine must run after that question
			' has been filtered and answered; a missing question or answer leaves intLeftPanels at
			' 0.
			Dim ansLeftPanels As Question = SourceWindow.QuestionGroups("Unit").Questions("Number of Left Panels")
			If ansLeftPanels Is Nothing = False Then
				If ansLeftPanels.CurrentAnswer Is Nothing = False Then
					intLeftPanels = CInt(ansLeftPanels.CurrentFloatValue)
				End If
			End If
			For Each ansAnswer In NumberOfRightPanels.Answers
				' Only the answer that completes the total stays visible. With 6 panels and 2 on
				' the left, only 4 is shown; with no left answer, only the full count is shown.
				If ansAnswer.FloatValue = sQNumberPanels - intLeftPanels Then
					ansAnswer.Visible = True
				End If
			Next ''ansAnswer
		Else
			NumberOfRightPanels.Visible = False
		End If
		ValidateCurrentQuestion(NumberOfRightPanels, Nothing)

	End Sub ''--- FilterNumberOfRightPanels
	''--------------------------------------------------------------
	''Procedure Name:		FilterPrimaryPanel
	''Purpose:			Filters the PrimaryPanel Question Answers
	''Inputs:					SourceWindow, PrimaryPanel
	''--------------------------------------------------------------
	Private Sub FilterPrimaryPanel(ByVal SourceWindow As WeltaRia.AWindow, ByRef PrimaryPanel As Question)
		If PrimaryPanel Is Nothing Then Exit Sub

		Dim ansAnswer As Answer
		Dim strtype As String = ""

		' strtype stays empty unless one of the branches below picks ISV or OSV, and an empty
		' strtype hides the whole question.
		If CC_IsLiftandSlide(SourceWindow) Or CC_IsMultiSlide(SourceWindow) Then
			Dim strHinging As String
			strHinging = CustomString("ReturnLSUnitHinging", SourceWindow.ParentCommon, SourceWindow)
			' For multi-slide units, a hinging string that contains "LR" anywhere restricts the
			' answers to OSV.
			If CC_IsMultiSlide(SourceWindow) Then
				'' RESTRICT TO THE "LAST" PANEL THAT EXISTS... IE DOES NOT MOVE
				If strHinging.Contains("LR") Then
					strtype = "OSV"
				End If
			Else
				'' RESTRICT TO INTERNAL ONLY IF HINGING/MOVEMENT IS "IN THE MIDDLE"
				If strHinging.Contains("AA") Or strHinging.Contains("LR") Or strHinging = "RL" Then
					strtype = "ISV"
				End If
			End If
		Else
			If CC_IsFoldingDoorOrWindow(SourceWindow) Then
				' A center-opening folding unit that is not single manual restricts the answers to
				' OSV; other folding units hide the question.
				If CC_IsCenterOpen(SourceWindow) And Not CC_IsSingleManual(SourceWindow) Then
					'' CENTER OPENING FOLDING DOOR - RESTRICT PRIMARY PANEL TO "EXTERNAL ONLY"
					strtype = "OSV"
				End If
			End If
		End If
		If Not strtype = "" Then
			PrimaryPanel.Visible = True
			PrimaryPanel.ShowAllAnswers()
			' ISV hides answers whose backend name contains "OSV", and OSV does the reverse;
			' answers whose names contain neither stay visible.
			For Each ansAnswer In PrimaryPanel.Answers
				If strtype = "ISV" Then
					If ansAnswer.BackendName.Contains("OSV") Then
						ansAnswer.Visible = False
					End If
				ElseIf strtype = "OSV" Then
					If ansAnswer.BackendName.Contains("ISV") Then
						ansAnswer.Visible = False
					End If
				End If
			Next ''ansAnswer
		Else
			PrimaryPanel.Visible = False
		End If
		' Unlike the other filters, this one passes SourceWindow to ValidateCurrentQuestion rather
		' than Nothing.
		ValidateCurrentQuestion(PrimaryPanel, SourceWindow)

	End Sub ''--- FilterPrimaryPanel
	''--------------------------------------------------------------
	''Procedure Name:		FilterHingingApproval
	''Purpose:			show approved by and approved by notes questions immediately
	''Inputs:					SourceWindow,HingingApproval, HingingApprovedBy, HingingApprovedByNotes
	''--------------------------------------------------------------
	Private Sub FilterHingingApproval(ByVal SourceWindow As Window, ByRef HingingApproval As Question, ByRef HingingApprovedBy As Question, ByRef HingingApprovedByNotes As Question)
		' All three questions must exist; if any is missing, nothing is changed and nothing is
		' validated.
		If HingingApproval Is Nothing Then Exit Sub
		If HingingApprovedBy Is Nothing Then Exit Sub
		If HingingApprovedByNotes Is Nothing Then Exit Sub

		Dim bolIsVistaSlide As Boolean = CC_IsMultiSlide(SourceWindow)
		Dim bolIsInternal As Boolean = CC_IsInternal(SourceWindow)
		Dim strHingingapproval As String
		Dim strHingingapprovedBY As String
		Dim strHinging As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True, "")
		' Visibility and locks are changed only for multi-slide units with hinging set to "Specify
		' Other". Every other unit reaches only the three validations.
		If bolIsVistaSlide And (strHinging = "Specify Other") Then
			If bolIsInternal Then
				HingingApproval.Visible = True

				strHingingapproval = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging Approval", True, "")

				If HingingApprovedBy Is Nothing = False Then
					strHingingapprovedBY = HingingApprovedBy.CurrentStringValue
					' On "Yes", the approved-by field is stamped only while it is empty, so reruns
					' keep the first stamp. The notes stay editable through Locked = False and
					' VariableUnlocked.
					If strHingingapproval = "Yes" Then
						HingingApprovedBy.Visible = True
						HingingApprovedBy.Locked = True
						HingingApprovedBy.CommonLocked = CommonLock.Unlocked
						If strHingingapprovedBY = "" Then
							HingingApprovedBy.CurrentStringValue = CustomString("ReturnUserTimeStamp", SourceWindow.ParentCommon, SourceWindow)
						End If

						HingingApprovedByNotes.Visible = True
						HingingApprovedByNotes.Locked = False
						HingingApprovedByNotes.CommonLocked = CommonLock.VariableUnlocked
					ElseIf strHingingapproval = "No" Then
						HingingApprovedBy.CurrentStringValue = ""
					End If
				End If
			Else
				' For non-internal units, an approval of "Yes" shows both fields locked; this
				' branch does not make HingingApproval itself visible.
				If GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging Approval", False, "") = "Yes" Then
					HingingApprovedBy.Visible = True
					HingingApprovedBy.Locked = True
					HingingApprovedBy.CommonLocked = CommonLock.Unlocked
					HingingApprovedByNotes.Visible = True
					HingingApprovedByNotes.Locked = True
					HingingApprovedByNotes.CommonLocked = CommonLock.Unlocked
				End If
			End If
		End If

		ValidateCurrentQuestion(HingingApproval, Nothing)
		ValidateCurrentQuestion(HingingApprovedBy, Nothing)
		ValidateCurrentQuestion(HingingApprovedByNotes, Nothing)


	End Sub ''--- FilterHingingApproval
	''--------------------------------------------------------------
	''Procedure Name:		FilterCenterPicture
	''Purpose:			filters center picture graph
	''Inputs:				    Sourcewindow, centerpricture
	''--------------------------------------------------------------
	Private Sub FilterCenterPicture(ByVal SourceWindow As AWindow, ByRef CenterPicture As Question)
		' Only the "Bay" configuration with exactly 3 wide shows the picture; other configurations
		' and widths leave its visibility unchanged before validation.
		Dim strProductConfig As String = SourceWindow.ProductConfiguration.ToString

		Select Case strProductConfig
			Case "Bay"
				Dim iNumberWide = SourceWindow.ParentWindowset.LayoutQuestions("Number Wide").CurrentFloatValue
				If iNumberWide = 3 Then
					CenterPicture.Visible = True
				End If
		End Select
		ValidateCurrentQuestion(CenterPicture, Nothing)
	End Sub

	''--------------------------------------------------------------
	''Procedure Name:		FilterViewType
	''Purpose:			Filters views based on xml tables (i.e Lyric only fiberglass doors can be  full view)
	''Inputs:					sourcewindow
	''--------------------------------------------------------------
	Private Sub FilterViewType(ByVal sourcewindow As AWindow)
		' The full-view question is only ever made visible here, and only for fiberglass exterior
		' doors that have a matching attribute row.
		Dim strSashMatl As String = GetQuestionCurrentBackEndValue(sourcewindow, "Unit", "Sash Material", True, "")
		Dim ansViewType As Question = sourcewindow.QuestionGroups("Unit").Questions("Full View Type")
		If CC_IsExteriorDoor(sourcewindow) Then
			If strSashMatl = "Fiberglass" Then
				'grab panel style
				Dim strPanelstyle As String = GetQuestionCurrentBackEndValue(sourcewindow, "Unit", "Panel Style", True, "")
				Dim strAddress1, strAddress2 As String
				strAddress1 = ""
				strAddress2 = ""

				' strAddress1 receives the Call Width display name and strAddress2 the Call Height
				' display name, whatever the variable names say; both stay empty when the
				' dimension or its answer is missing.
				Dim NominalHeight As Dimension = sourcewindow.Dimensions("Call Width")
				If NominalHeight Is Nothing = False Then
					If NominalHeight.CurrentAnswer Is Nothing = False Then
						strAddress1 = NominalHeight.CurrentAnswer.DisplayName
					End If
				End If

				Dim NominalWidth As Dimension = sourcewindow.Dimensions("Call Height")
				If NominalWidth Is Nothing = False Then
					If NominalWidth.CurrentAnswer Is Nothing = False Then
						strAddress2 = NominalWidth.CurrentAnswer.DisplayName
					End If
				End If

				' Three widths are mapped before the lookup, so a width of 6-0 queries Attr1 =
				' '3-0'; any other width is passed through unchanged.
				Select Case strAddress1
					Case "5-0"
						strAddress1 = "2-6"
					Case "5-4"
						strAddress1 = "2-8"
					Case "6-0"
						strAddress1 = "3-0"
				End Select
				'set up the query
				Dim strSQL As String = "SELECT fldDesc FROM Attributes WHERE "
				strSQL &= "Attr1 = '" & Replace(strAddress1, "'", "''") & "'"
				strSQL &= " AND Attr2 = '" & Replace(strAddress2, "'", "''") & "'"
				strSQL &= " AND Attr3 = '" & Replace(strSashMatl, "'", "''") & "'"
				strSQL &= " AND AttrValue = '" & Replace(strPanelstyle, "'", "''") & "'"
				strSQL &= " AND GroupID = 143"
				Dim attributes As DataTable = Nothing
				Dim attrib As DataRow = Nothing
				Dim strvalue As String
				Dim strsplit() As String
				Dim Showoption As Boolean
				FillAttributeDataset(strSQL, attributes)
				Showoption = False
				' One row is enough to show the question. Each fldDesc must contain "::", and the
				' text after it must trim to "Y"; e.g. "Full::Y" shows it.
				For Each attrib In attributes.Rows
					strvalue = attrib.Item("fldDesc").ToString
					strsplit = Split(strvalue, "::", -1)
					If Trim(strsplit(1)) = "Y" Then
						Showoption = True
					End If
				Next
				' A matching row only ever makes the question visible; the answer visibility and
				' any earlier hidden state are not touched here.
				If Showoption Then
					''make the question visible
					''and by NOT hiding unwanted answers we can show it! :)
					ansViewType.Visible = True
				End If
			End If
		End If
		ValidateCurrentQuestion(ansViewType, Nothing)

	End Sub ''--- FilterViewType
	''--------------------------------------------------------------
	''Procedure Name:		FilterNumberOfSashInFrame
	''Purpose:			Filter Number of Sash in Frame
	''Inputs:					SourceWindow, NumberOfSashInFrame
	''--------------------------------------------------------------
	Private Sub FilterNumberOfSashInFrame(ByVal SourceWindow As WeltaRia.AWindow, ByRef NumberOfSashInFrame As Question)
		If NumberOfSashInFrame Is Nothing Then Exit Sub

		Dim strFramTyp As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Frame Type", True, "")
		Dim strModel As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True, "")
		Dim strTransomDoorHng As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Transom for Which Door Hinging", True, "")
		' The question is offered only for non-vinyl, rectangular, "Sash Set" swinging or sliding
		' door transoms whose model is none of the five Match profiles. VistaLuxe Collection units
		' qualify only when they are complementary products and not swinging door transoms.
		If (CC_IsSwingingDoorTransom(SourceWindow) Or CC_IsSlidingDoorTransom(SourceWindow)) And Not CC_IsVinyl(SourceWindow) _
		And Not (SourceWindow.SeriesName = "VistaLuxe Collection" And (Not CC_IsComplementaryProducts(SourceWindow) Or CC_IsSwingingDoorTransom(SourceWindow))) _
		And (strFramTyp = "Sash Set") _
		And (SourceWindow.Shape = WindowTypes.Rectangular) _
		And Not (strModel = "Match Crank Out Profile") And Not (strModel = "Match Push Out Profile") _
		And Not (strModel = "Match EP Push Out Profile") And Not (strModel = "Match EP Crank Out Profile") And Not (strModel = "Match XL Crank Out Profile") Then

			Dim strPerformance As String = GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Performance", True, "")
			NumberOfSashInFrame.Visible = True
			' Impact or hurricane performance leaves only single-sash choices by hiding the 2, 3
			' and 4 sash answers; each lookup is checked, since a missing answer name returns
			' Nothing.
			If strPerformance.Contains("Impact Missile") Or strPerformance.Contains("Hurricane Zone") Then

				If Not NumberOfSashInFrame.Answers("2 Sash in 1 Frame") Is Nothing Then
					NumberOfSashInFrame.Answers("2 Sash in 1 Frame").Visible = False
				End If

				If Not NumberOfSashInFrame.Answers("3 Sash in 1 Frame") Is Nothing Then
					NumberOfSashInFrame.Answers("3 Sash in 1 Frame").Visible = False
				End If

				If Not NumberOfSashInFrame.Answers("4 Sash in 1 Frame") Is Nothing Then
					NumberOfSashInFrame.Answers("4 Sash in 1 Frame").Visible = False
				End If
			End If
			' Transoms for a one-wide active or stationary door are limited the same way, whatever
			' the performance rating.
			If (strTransomDoorHng = "For 1 Wide Active") Or (strTransomDoorHng = "For 1 Wide Stationary") Then
				If Not NumberOfSashInFrame.Answers("2 Sash in 1 Frame") Is Nothing Then
					NumberOfSashInFrame.Answers("2 Sash in 1 Frame").Visible = False
				End If

				If Not NumberOfSashInFrame.Answers("3 Sash in 1 Frame") Is Nothing Then
					NumberOfSashInFrame.Answers("3 Sash in 1 Frame").Visible = False
				End If

				If Not NumberOfSashInFrame.Answers("4 Sash in 1 Frame") Is Nothing Then
					NumberOfSashInFrame.Answers("4 Sash in 1 Frame").Visible = False
				End If
			End If

			' Validation runs only inside the qualifying branch. When the conditions fail, the
			' question is neither hidden nor validated here.
			ValidateCurrentQuestion(NumberOfSashInFrame, Nothing)

		End If
    End Sub '--- FilterNumberOfSashInFrame

    ''' <summary>
    ''' Hides Inswing or Outswing answers for certain door types, then forces the first
    ''' Inswing/Outswing choice found across the window group onto later windows and locks it there.
    ''' </summary>
    Private Sub LockInswingOutswing(ByRef SourceWindow As AWindow)
        Dim bolComm As Boolean
        Dim bolViv As Boolean
        Dim bolFD As Boolean
        Dim ansOperation As Question
        Dim sQNumberPanels As Single
        Dim strOp As String
        Dim ansPanel As AWindow
        Dim wscindex As Windowset
        Dim wgrpindex As WindowGroup

        ' Nothing is changed while ManualFiltering is set.
        If ManualFiltering Then Exit Sub

        If SourceWindow.QuestionGroups("Unit") Is Nothing Then Exit Sub

        bolComm = CC_IsCommercialDoor(SourceWindow)
        bolViv = CC_IsVivante(SourceWindow)
        bolFD = CC_IsExteriorDoor(SourceWindow)

        ansOperation = SourceWindow.QuestionGroups("Unit").Questions("Operation")

        Dim strUnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")

        ' sQNumberPanels stays 0 when the windowset or its layout question is missing, so the
        ' Screen Only rule below cannot apply in that case.
        If Not SourceWindow.ParentWindowset Is Nothing Then
            If Not SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
                sQNumberPanels = SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
            End If
        End If

        If ansOperation Is Nothing Then Exit Sub
        strOp = ""
        ' Vivante and commercial doors both lose the Inswing answer.
        If bolViv Then
            If Not ansOperation.Answers("Inswing") Is Nothing Then
                ansOperation.Answers("Inswing").Visible = False
            End If
        End If

        If bolComm Then
            If Not ansOperation.Answers("Inswing") Is Nothing Then
                ansOperation.Answers("Inswing").Visible = False
            End If
        End If

        ' Exterior Screen Only doors with more than one panel lose the Outswing answer.
        If bolFD And strUnitType = "Screen Only" And sQNumberPanels > 1 Then

            If Not ansOperation.Answers("Outswing") Is Nothing Then
                ansOperation.Answers("Outswing").Visible = False
            End If
        End If

        If Not SourceWindow.ParentWindowset Is Nothing Then
            wgrpindex = SourceWindow.ParentWindowset.ParentWindowGroup
            If Not (wgrpindex Is Nothing) Then
                ' The first window, in group order, whose Operation is Inswing or Outswing sets
                ' strOp. Later windows with a visible Operation question are then set to strOp and
                ' locked, even if their own value differs.
                For Each wscindex In SourceWindow.ParentWindowset.ParentWindowGroup.WindowSets
                    For Each ansPanel In wscindex.Windows
                        Dim strThisOperation As String = GetQuestionCurrentBackEndValue(ansPanel, "Unit", "Operation", True, "")

                        If (strThisOperation = "Inswing" Or strThisOperation = "Outswing") And strOp = "" Then
                            strOp = strThisOperation
                        ElseIf strOp <> "" Then
                            If ansPanel.QuestionGroups("Unit").Questions("Operation") Is Nothing = False Then
                                If ansPanel.QuestionGroups("Unit").Questions("Operation").Visible Then
                                    ansPanel.QuestionGroups("Unit").Questions("Operation").SetCurrentAnswer(strOp)
                                    ansPanel.QuestionGroups("Unit").Questions("Operation").Locked = True
                                    ' Exit For leaves only the inner loop, so at most one window
                                    ' per later windowset is forced. With windows W1 Inswing, W2
                                    ' Outswing and W3 Outswing in one set, W2 becomes a locked
                                    ' Inswing and W3 is not visited.
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                Next
            End If
        End If

        ' Only the source window's Operation question is validated here; the windows changed in
        ' the loop are not re-validated by this routine.
        ValidateCurrentQuestion(ansOperation, Nothing)

    End Sub ''--- LockInswingOutswing

End Class ''--- WindowQuestionFiltering_Unit
