' Question filters for the Hardware-Accessories questions of a window configuration. Each Filter_
' routine gets a window and one Question, returns at once if the question is Nothing, and reads
' unit answers and shape checks through CSSharedFunctions. At question level they only ever set
' Visible to True, never False. The five switch and sensor kit filters read the current "Panel
' Automation" back-end value and show only the answers that a "450" attribute lookup marks "True",
' so they reflect whatever that answer is when they run. GetPanelHinging maps a panel's sub-unit
' name to its ordinal sash operation answer.
Option Strict Off
Option Explicit On
Imports TormeVex
Imports WeltaRia

Partial Public Class WindowQuestionFiltering_Hardware_Accessories
	Inherits WeltaRia.VSAPKLibrary
	
	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	'''''''''''''''''''''Question Filters Below This Line''''''''''''
	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	Private Sub Filter_BottomRailWeatherstripProfile(ByVal SourceWindow As Window, _
			ByRef BottomRailWeatherstripProfile As Question)
		
		' With no question there is nothing to filter, so the window is never examined.
		If BottomRailWeatherstripProfile Is Nothing Then Exit Sub
		
		Dim bIsSashKit As Boolean = CSSharedFunctions.CC_IsSashKit(SourceWindow)
		Dim bIsDoubleHung As Boolean = CSSharedFunctions.CC_IsDoubleHung(SourceWindow)
		Dim bIsSingleHung As Boolean = CSSharedFunctions.CC_IsSingleHung(SourceWindow)
		
		Dim sUnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
		Dim sSubUnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sub Unit Type", True, "")
		
		' VB's And binds tighter than Or, so this reads as (sash kit with Complete Unit or Mull
		' Kit) Or (double hung, single hung or sash kit, with Sash Only and sub unit All or
		' Bottom). For example, a double hung Sash Only unit with sub unit "Top" matches neither
		' branch and the question is left as it was.
		If bIsSashKit And (sUnitType = "Complete Unit" Or sUnitType = "Mull Kit") Or _
			(bIsDoubleHung Or bIsSingleHung Or bIsSashKit) And (sUnitType = "Sash Only" And _
			(sSubUnitType = "All" Or sSubUnitType = "Bottom")) Then
			BottomRailWeatherstripProfile.Visible = True
		End If
	End Sub
	
	Private Sub Filter_IncludeConstructionDoorPanel(ByVal SourceWindow As Window, _
			ByRef IncludeConstructionDoorPanel As Question)
		
		' Returns before ValidateCurrentQuestion, so an absent question is never validated.
		If IncludeConstructionDoorPanel Is Nothing Then Exit Sub
		
		Dim sUnittype As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
		Dim sHinging As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True, "")
		Dim bIsExteriorDoor As Boolean = CSSharedFunctions.CC_IsExteriorDoor(SourceWindow)
		Dim bIsRectangle As Boolean = CSSharedFunctions.CC_IsRectangle(SourceWindow)
		Dim bIsAllStat As Boolean = CSSharedFunctions.CC_IsAllStat(SourceWindow)
		Dim bIsDevServer As Boolean = CSSharedFunctions.CC_IsUserOnDevServer(SourceWindow)
		Dim bIsModifyPanelWidth As Boolean = False
		' The panel-width override counts only when the dimension exists, is visible, has a
		' visible current answer and that answer's back-end name is "Yes"; any missing link leaves
		' the flag False.
		Dim oModifyPanelwidths As Dimension = CType(SourceWindow.Dimensions("Modify Panel Widths"), Dimension)
		If Not oModifyPanelwidths Is Nothing Then
			If oModifyPanelwidths.Visible Then
				If Not oModifyPanelwidths.CurrentAnswer Is Nothing Then
					If oModifyPanelwidths.CurrentAnswer.Visible Then
						If oModifyPanelwidths.CurrentAnswerBackendName = "Yes" Then bIsModifyPanelWidth = True
					End If
				End If
			End If
			
		End If
		
		Dim nWidth As Single = SourceWindow.Width
		Dim nHeight As Single = SourceWindow.Height
		Dim nPanelWidth As Single = 0
		Dim nPanelHeight As Single = 0
		Dim oPanel As AWindow
		' Each pass overwrites the sizes, so only the last panel returned is measured. Panels of
		' 30x80 then 40x80 leave a width of 40, which fails the 36 limit. With no panels both
		' sizes stay 0 and pass the size test.
		For Each oPanel In SourceWindow.SubUnits.GetByType(SubUnitTypes.Panel)
			nPanelWidth = oPanel.Width
			nPanelHeight = oPanel.Height
		Next 
		
		' Every clause must hold: a door unit type, exterior door, rectangle, not all stationary,
		' hinging not "SDLT", last panel at most 36 by 96, not a corner section, and no
		' panel-width override.
		If (sUnittype = "Complete Unit" Or sUnittype = "Frame Only" Or sUnittype = "Mull Kit") And (bIsExteriorDoor) And (bIsRectangle) And (Not bIsAllStat) And (Not sHinging = "SDLT") And (nPanelWidth <= 36 And nPanelHeight <= 96) And (Not CSSharedFunctions.CC_IsCornerSection(SourceWindow)) And (Not bIsModifyPanelWidth) Then
			IncludeConstructionDoorPanel.Visible = True
		End If
		' Validation runs whether or not the question was shown.
		ValidateCurrentQuestion(IncludeConstructionDoorPanel, Nothing)
	End Sub
	
	''' <summary>
	''' "Panel 1" through "Panel 10" read the matching ordinal "Sash Operation" answer from the
	''' parent window; any other sub-unit name returns an empty string.
	''' </summary>
	Private Function GetPanelHinging(ByVal SourcePanel As AWindow) As String
		Dim sPanelName As String = SourcePanel.SubUnitName
		GetPanelHinging = ""
		Select Case sPanelName
			Case "Panel 1"
				' Unlike the filters, these lookups pass False as the fourth argument.
				GetPanelHinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourcePanel.ParentWindow, "Unit", "1st Sash Operation", False, "")
			Case "Panel 2"
				GetPanelHinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourcePanel.ParentWindow, "Unit", "2nd Sash Operation", False, "")
			Case "Panel 3"
				GetPanelHinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourcePanel.ParentWindow, "Unit", "3rd Sash Operation", False, "")
			Case "Panel 4"
				GetPanelHinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourcePanel.ParentWindow, "Unit", "4th Sash Operation", False, "")
			Case "Panel 5"
				GetPanelHinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourcePanel.ParentWindow, "Unit", "5th Sash Operation", False, "")
			Case "Panel 6"
				GetPanelHinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourcePanel.ParentWindow, "Unit", "6th Sash Operation", False, "")
			Case "Panel 7"
				GetPanelHinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourcePanel.ParentWindow, "Unit", "7th Sash Operation", False, "")
			Case "Panel 8"
				GetPanelHinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourcePanel.ParentWindow, "Unit", "8th Sash Operation", False, "")
			Case "Panel 9"
				GetPanelHinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourcePanel.ParentWindow, "Unit", "9th Sash Operation", False, "")
			Case "Panel 10"
				GetPanelHinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourcePanel.ParentWindow, "Unit", "10th Sash Operation", False, "")
		End Select
	End Function
	Private Sub Filter_PanelAutomation(ByVal SourceWindow As AWindow, ByRef PanelAutomation As Question)
		
		If PanelAutomation Is Nothing Then Exit Sub
		
		Dim bIsVistaLuxeAL As Boolean = CSSharedFunctions.CC_IsVistaLuxeAL(SourceWindow)
		Dim bIsDevServer As Boolean = CSSharedFunctions.CC_IsUserOnDevServer(SourceWindow)
		Dim bIsTestServer As Boolean = CSSharedFunctions.CC_IsUserOnTestServer(SourceWindow)
		Dim bIsLiftAndSlide As Boolean = CSSharedFunctions.CC_IsLiftandSlide(SourceWindow)
		Dim bIsMultiSlide As Boolean = CSSharedFunctions.CC_IsMultiSlide(SourceWindow)
		Dim bIsCornerSection As Boolean = CSSharedFunctions.CC_IsCornerSection(SourceWindow)
		Dim bIsAllStat As Boolean = CSSharedFunctions.CC_IsAllStat(SourceWindow)
		Dim bIsTwoWide As Boolean = CSSharedFunctions.CC_IsTwoWide(SourceWindow)
		Dim bIsFourWide As Boolean = CSSharedFunctions.CC_IsFourWide(SourceWindow)
		Dim bIsSlidingDoor As Boolean = CSSharedFunctions.CC_IsSlidingDoor(SourceWindow)
		Dim sUnittype As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
		Dim sPanelThickness As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Thickness", True, "")
		Dim sSeries As String = SourceWindow.SeriesName.ToString
		Dim bIsShow As Boolean = False
		Dim bIsMoreThanOneChoice As Boolean = False
		Dim bIsPanelThickness As Boolean = False
		Dim bIsSliding As Boolean = False
		
		'#Case 1, Vista Luxe AL options for Lift and Slide and MultiSlide doors
		If (bIsVistaLuxeAL) And (bIsLiftAndSlide Or bIsMultiSlide) And (sUnittype = "Complete Unit" Or sUnittype = "Mull Kit") And (Not bIsAllStat) And (Not bIsCornerSection) Then
			PanelAutomation.Visible = True 
			bIsShow = True
			'#Case 2, Only if Lift-N-Slide or Multi-Slide Doors
		ElseIf (bIsLiftAndSlide Or bIsMultiSlide) And (sUnittype = "Complete Unit" Or sUnittype = "Mull Kit") And (Not bIsAllStat) And (Not bIsCornerSection) Then
			bIsShow = True 
			bIsMoreThanOneChoice = True
			PanelAutomation.Visible = True
			bIsPanelThickness = True
			bIsSliding = True
			PanelAutomation.InfoLinkURL = CSSharedFunctions.GetInfoLinkURL("PanelAutomationInfoLink.pdf")
			PanelAutomation.InfoLinkToolTipMessage = "Panel Automation Components Information"
			PanelAutomation.InfoLinkIconURL = "QA\Milenix\Images\General\InfoLinkIcon.ico"
			'#Case 3, Certain Series can use Specify option for Sliding Doors
		ElseIf ((bIsSlidingDoor) And (bIsTwoWide Or bIsFourWide) And (sSeries.Contains("Ultra") Or sSeries.Contains("Heritage") Or sSeries.Contains("VistaLuxe")) And (sPanelThickness = "2 1/4""" Or sPanelThickness = "2 1/8""")) Then
			bIsShow = True
			bIsMoreThanOneChoice = True
			bIsPanelThickness = True
			bIsSliding = True
			PanelAutomation.Visible = True
			PanelAutomation.InfoLinkURL = CSSharedFunctions.GetInfoLinkURL("PanelAutomationInfoLink.pdf")
			PanelAutomation.InfoLinkToolTipMessage = "Panel Automation Components Information"
			PanelAutomation.InfoLinkIconURL = "QA\Milenix\Images\General\InfoLinkIcon.ico"
		End If
		
		'If one of the cases above is met then the answers it does not allow are hidden
		If bIsShow Then
			If Not bIsMoreThanOneChoice Then PanelAutomation.Answers.SetVisible(False, "Specify")
			
			If Not bIsPanelThickness Then
				PanelAutomation.Answers.SetVisible(False, "Standard")
			End If
			
			If Not bIsSliding Then
				PanelAutomation.Answers.SetVisible(False, "Premium")
			End If
		End If
		
		ValidateCurrentQuestion(PanelAutomation, Nothing)
		
	End Sub
	Private Sub Filter_InteriorWallSwitchKits(ByVal SourceWindow As AWindow, ByRef InteriorWallSwitchKits As Question)
		
		If InteriorWallSwitchKits Is Nothing Then Exit Sub
		
		Dim sPanelAutomation As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Panel Automation", True, "")
		' Any other Panel Automation value, including "No" or empty, leaves without validating the
		' question.
		If Not (sPanelAutomation = "Specify" Or sPanelAutomation = "Standard" Or sPanelAutomation = "Premium") Then Exit Sub
		
		Dim bIsLiftAndSlide As Boolean = CSSharedFunctions.CC_IsLiftandSlide(SourceWindow)
		Dim bIsMultiSlide As Boolean = CSSharedFunctions.CC_IsMultiSlide(SourceWindow)
		Dim bIsSlidingDoor As Boolean = CSSharedFunctions.CC_IsSlidingDoor(SourceWindow)
		Dim strTableName As String = ""
		Dim sValue As String
		Dim bReturn As Boolean = False
		
		If sPanelAutomation <> "No" And sPanelAutomation <> "" Then InteriorWallSwitchKits.Visible = True
		
		If Not (InteriorWallSwitchKits Is Nothing) Then
			' Answers start hidden and are revealed one by one from the lookup table, so stale
			' visibility from an earlier pass cannot remain.
			InteriorWallSwitchKits.HideAllAnswers()
		End If
		
		Dim oAns As Answer
		Dim sAnswerBackendName As String
		For Each oAns In InteriorWallSwitchKits.Answers
			sAnswerBackendName = oAns.BackendName
			If sAnswerBackendName <> "" Then
				strTableName = "Interior Wall Switch Kits"
				' The lookup is keyed by "450", the current Panel Automation value, the table name
				' and the answer's back-end name. Only the exact string "True" reveals the answer;
				' answers with an empty back-end name stay hidden.
				sValue = CommonConstants.PK_LookupAttribute(SourceWindow, "450", sPanelAutomation, strTableName, sAnswerBackendName)
				If sValue = "True" Then
					bReturn = True
					oAns.Visible = True
				End If
			End If
		Next
		
		If bReturn Then
			InteriorWallSwitchKits.Visible = True
		End If
		
		' One-time step for multi-slide doors set to "Specify": the current answer moves to the
		' answer whose key is its FloatValue plus one. A FloatValue of 2 looks up "3", and it is
		' chosen only if that answer exists and is visible.
		If CSSharedFunctions.QATranslate_IsTranslateAllowed(SourceWindow, QA_QuestionLogicID.IncludeClosetSlidingDoor) Then
			If bIsMultiSlide And sPanelAutomation = "Specify" Then
				If InteriorWallSwitchKits.Visible Then
					If Not SourceWindow.PropertyBag Is Nothing Then
						' The key has the form "TranslateProcessedOnce::<window ID>::<question
						' ID>", so the step runs at most once per window and question.
						If Not SourceWindow.PropertyBag.ContainsKey("TranslateProcessedOnce::" & SourceWindow.ID.ToString & "::" & InteriorWallSwitchKits.QuestionID.ToString) Then
							If Not InteriorWallSwitchKits.CurrentAnswer Is Nothing Then
								Dim sAnswerValue As String = CStr(InteriorWallSwitchKits.CurrentAnswer.FloatValue + 1)
								If InteriorWallSwitchKits.Answers.Item(sAnswerValue) Is Nothing = False Then
									If InteriorWallSwitchKits.Answers.Item(sAnswerValue).Visible Then
										InteriorWallSwitchKits.CurrentAnswer = InteriorWallSwitchKits.Answers.Item(sAnswerValue)
										InteriorWallSwitchKits.AnsweredBy = AnsweredBy.Automated
									End If
								End If
								' The key is recorded even when no next answer was selected. When
								' there is no current answer, nothing is recorded and the step is
								' retried on the next pass.
								CSSharedFunctions.AddToPropertyBag(SourceWindow.PropertyBag, "TranslateProcessedOnce::" & SourceWindow.ID.ToString & "::" & InteriorWallSwitchKits.QuestionID.ToString, True)
							End If
						End If
					End If
				End If
			End If
		End If
		
		ValidateCurrentQuestion(InteriorWallSwitchKits, Nothing)
	End Sub
	Private Sub Filter_ExteriorWallSwitchKits(ByVal SourceWindow As AWindow, ByRef ExteriorWallSwitchKits As Question)
		
		If ExteriorWallSwitchKits Is Nothing Then Exit Sub
		
		' Unlike the interior filter, there is no early exit on the Panel Automation value. With
		' "No" or empty, all answers are still hidden and then looked up, and any "True" row can
		' still show the question.
		Dim sPanelAutomation As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Panel Automation", True, "")
		Dim bIsLiftAndSlide As Boolean = CSSharedFunctions.CC_IsLiftandSlide(SourceWindow)
		Dim bIsMultiSlide As Boolean = CSSharedFunctions.CC_IsMultiSlide(SourceWindow)
		Dim bIsSlidingDoor As Boolean = CSSharedFunctions.CC_IsSlidingDoor(SourceWindow)
		Dim strTableName As String = ""
		Dim sValue As String
		Dim bReturn As Boolean = False
		
		' For any value other than "No" or empty, the question is shown even if the lookups below
		' reveal no answer.
		If sPanelAutomation <> "No" And sPanelAutomation <> "" Then ExteriorWallSwitchKits.Visible = True
		
		If Not (ExteriorWallSwitchKits Is Nothing) Then
			ExteriorWallSwitchKits.HideAllAnswers()
		End If
		
		Dim oAns As Answer
		Dim sAnswerBackendName As String
		For Each oAns In ExteriorWallSwitchKits.Answers
			sAnswerBackendName = oAns.BackendName
			If sAnswerBackendName <> "" Then
				strTableName = "Exterior Wall Switch Kits"
				sValue = CommonConstants.PK_LookupAttribute(SourceWindow, "450", sPanelAutomation, strTableName, sAnswerBackendName)
				If sValue = "True" Then
					bReturn = True
					oAns.Visible = True
				End If
			End If
		Next
		
		If bReturn Then
			ExteriorWallSwitchKits.Visible = True
		End If
		
		' Same one-time answer step and property-bag key scheme as the interior kits. The key
		' includes the question ID, so the two questions are tracked separately.
		If CSSharedFunctions.QATranslate_IsTranslateAllowed(SourceWindow, QA_QuestionLogicID.IncludeClosetSlidingDoor) Then
			If bIsMultiSlide And sPanelAutomation = "Specify" Then
				If ExteriorWallSwitchKits.Visible Then
					If Not SourceWindow.PropertyBag Is Nothing Then
						If Not SourceWindow.PropertyBag.ContainsKey("TranslateProcessedOnce::" & SourceWindow.ID.ToString & "::" & ExteriorWallSwitchKits.QuestionID.ToString) Then
							If Not ExteriorWallSwitchKits.CurrentAnswer Is Nothing Then
								Dim sAnswerValue As String = CStr(ExteriorWallSwitchKits.CurrentAnswer.FloatValue + 1)
								If ExteriorWallSwitchKits.Answers.Item(sAnswerValue) Is Nothing = False Then
									If ExteriorWallSwitchKits.Answers.Item(sAnswerValue).Visible Then
										ExteriorWallSwitchKits.CurrentAnswer = ExteriorWallSwitchKits.Answers.Item(sAnswerValue)
										ExteriorWallSwitchKits.AnsweredBy = AnsweredBy.Automated
									End If
								End If
								CSSharedFunctions.AddToPropertyBag(SourceWindow.PropertyBag, "TranslateProcessedOnce::" & SourceWindow.ID.ToString & "::" & ExteriorWallSwitchKits.QuestionID.ToString, True)
							End If
						End If
					End If
				End If
			End If
		End If
		ValidateCurrentQuestion(ExteriorWallSwitchKits, Nothing)
	End Sub
	''' <summary>
	''' Same reveal-by-lookup pattern as the wired kits, against the wireless interior table,
	''' without the one-time answer step.
	''' </summary>
	Private Sub Filter_WirelessInteriorWallSwitchKits(ByVal SourceWindow As AWindow, ByRef WirelessInteriorWallSwitchKits As Question)
		
		If WirelessInteriorWallSwitchKits Is Nothing Then Exit Sub
		
		Dim sPanelAutomation As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Panel Automation", True, "")
		Dim strTableName As String = ""
		Dim sValue As String
		Dim bReturn As Boolean = False
		
		' Visibility here depends only on Panel Automation being non-empty and not "No". The
		' lookup loop can add visibility but never removes it.
		If sPanelAutomation <> "No" And sPanelAutomation <> "" Then WirelessInteriorWallSwitchKits.Visible = True
		
		If Not (WirelessInteriorWallSwitchKits Is Nothing) Then
			WirelessInteriorWallSwitchKits.HideAllAnswers()
		End If
		
		Dim oAns As Answer
		Dim sAnswerBackendName As String
		For Each oAns In WirelessInteriorWallSwitchKits.Answers
			sAnswerBackendName = oAns.BackendName
			If sAnswerBackendName <> "" Then
				strTableName = "Wireless Interior Wall Switch Kits"
				sValue = CommonConstants.PK_LookupAttribute(SourceWindow, "450", sPanelAutomation, strTableName, sAnswerBackendName)
				If sValue = "True" Then
					bReturn = True
					oAns.Visible = True
				End If
			End If
		Next
		
		If bReturn Then
			WirelessInteriorWallSwitchKits.Visible = True
		End If
		
		ValidateCurrentQuestion(WirelessInteriorWallSwitchKits, Nothing)
	End Sub
	''' <summary>
	''' Wireless exterior kits follow the same pattern with their own table name. They also run with
	''' no early exit when Panel Automation is "No".
	''' </summary>
	Private Sub Filter_WirelessExteriorWallSwitchKits(ByVal SourceWindow As AWindow, ByRef WirelessExteriorWallSwitchKits As Question)
		
		If WirelessExteriorWallSwitchKits Is Nothing Then Exit Sub
		
		Dim sPanelAutomation As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Panel Automation", True, "")
		Dim strTableName As String = ""
		Dim sValue As String
		Dim bReturn As Boolean = False
		
		If sPanelAutomation <> "No" And sPanelAutomation <> "" Then WirelessExteriorWallSwitchKits.Visible = True
		
		If Not (WirelessExteriorWallSwitchKits Is Nothing) Then
			WirelessExteriorWallSwitchKits.HideAllAnswers()
		End If
		
		Dim oAns As Answer
		Dim sAnswerBackendName As String
		For Each oAns In WirelessExteriorWallSwitchKits.Answers
			sAnswerBackendName = oAns.BackendName
			If sAnswerBackendName <> "" Then
				strTableName = "Wireless Exterior Wall Switch Kits"
				' All kit filters share the "450" key and the Panel Automation value, so the
				' tables decide which answers each automation level allows.
				sValue = CommonConstants.PK_LookupAttribute(SourceWindow, "450", sPanelAutomation, strTableName, sAnswerBackendName)
				If sValue = "True" Then
					bReturn = True
					oAns.Visible = True
				End If
			End If
		Next
		
		If bReturn Then
			WirelessExteriorWallSwitchKits.Visible = True
		End If
		
		ValidateCurrentQuestion(WirelessExteriorWallSwitchKits, Nothing)
	End Sub
	''' <summary>
	''' Eye ball sensor kits use the same hide-then-reveal lookup flow against their own table.
	''' </summary>
	Private Sub Filter_EyeBallSensorKits(ByVal SourceWindow As AWindow, ByRef EyeBallSensorKits As Question)
		
		If EyeBallSensorKits Is Nothing Then Exit Sub
		
		Dim sPanelAutomation As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Panel Automation", True, "")
		Dim strTableName As String = ""
		Dim sValue As String
		Dim bReturn As Boolean = False
		
		If sPanelAutomation <> "No" And sPanelAutomation <> "" Then EyeBallSensorKits.Visible = True
		
		If Not (EyeBallSensorKits Is Nothing) Then
			EyeBallSensorKits.HideAllAnswers()
		End If
		
		Dim oAns As Answer
		Dim sAnswerBackendName As String
		For Each oAns In EyeBallSensorKits.Answers
			sAnswerBackendName = oAns.BackendName
			If sAnswerBackendName <> "" Then
				strTableName = "Eye Ball Sensor Kits"
				sValue = CommonConstants.PK_LookupAttribute(SourceWindow, "450", sPanelAutomation, strTableName, sAnswerBackendName)
				If sValue = "True" Then
					bReturn = True
					oAns.Visible = True
				End If
			End If
		Next
		
		' The question is shown when at least one answer matched, even if Panel Automation is
		' "No".
		If bReturn Then
			EyeBallSensorKits.Visible = True
		End If
		
		ValidateCurrentQuestion(EyeBallSensorKits, Nothing)
	End Sub
	''' <summary>
	''' Overhead motion sensor kits follow the same flow; validation runs last, after answer
	''' visibility is final.
	''' </summary>
	Private Sub Filter_OverheadMotionSensorKits(ByVal SourceWindow As AWindow, ByRef OverheadMotionSensorKits As Question)
		
		If OverheadMotionSensorKits Is Nothing Then Exit Sub
		
		Dim sPanelAutomation As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Panel Automation", True, "")
		Dim strTableName As String = ""
		Dim sValue As String
		Dim bReturn As Boolean = False
		
		If sPanelAutomation <> "No" And sPanelAutomation <> "" Then OverheadMotionSensorKits.Visible = True
		
		If Not (OverheadMotionSensorKits Is Nothing) Then
			OverheadMotionSensorKits.HideAllAnswers()
		End If
		
		Dim oAns As Answer
		Dim sAnswerBackendName As String
		For Each oAns In OverheadMotionSensorKits.Answers
			sAnswerBackendName = oAns.BackendName
			If sAnswerBackendName <> "" Then
				strTableName = "Overhead Motion Sensor Kits"
				sValue = CommonConstants.PK_LookupAttribute(SourceWindow, "450", sPanelAutomation, strTableName, sAnswerBackendName)
				If sValue = "True" Then
					bReturn = True
					oAns.Visible = True
				End If
			End If
		Next
		
		If bReturn Then
			OverheadMotionSensorKits.Visible = True
		End If
		
		' Validating after visibility is set lets it judge the current answer against the answers
		' left visible.
		ValidateCurrentQuestion(OverheadMotionSensorKits, Nothing)
	End Sub
	
End Class
