Imports WeltaRia
Imports TormeVex
Imports TormeVex.Quotation
Imports WeltaRia.PKLibrary.PK200
Partial Public Class WindowQuestionFiltering_Service
	Inherits VSAPKLibrary
#Region "Private Subroutines"

#Region "Filter Service Sub Unit"
	''' <summary>
	''' Rearrange the Sub Unit Type answer list as the first answer is likely not to be in the designation.
	''' </summary>
	''' <param name="SourceWindow">This work is for Deployment scene.</param>
	''' <param name="ForWhichSubunit">This question in the Unit group asks What sub unit in the unit ABC is this for. The answer list will rerranged in this task base on hardware selectd in unit.</param>
	''' <remarks></remarks>
	''' 1. Load the unit, subunit and subunit sub type from hardware tree. Store them in string variable
	''' 2. Loop through from answer list and check the following attribute in table 203 using lookupAttribute funtion.
	''' 3. If the attribute is true then add the answer to the answer list. 
	''' Issue 4851: For 7.0
	''' Checks for additional window with the same unit designation that has a subunit type defined and returns that as the valid sub unit group.
	Private Sub FilterServiceSubUnit(ByVal SourceWindow As AWindow, ByRef ForWhichSubunit As Question)
		If ForWhichSubunit Is Nothing Then
			Return
		End If

		Dim sUnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Replacement Item", True, "")
		Dim sCurrentSelectedUnit As String
		Dim sTotalUnitType As String
		Dim bCC As Boolean = CSSharedFunctions.CC_IsPhase2(SourceWindow)

		sCurrentSelectedUnit = ""
		'Get the current selected sub"s designation
		If SourceWindow.QuestionGroups("Unit").Questions("For Which Unit") IsNot Nothing Then  'FW 506
			If SourceWindow.QuestionGroups("Unit").Questions("For Which Unit").CurrentAnswer IsNot Nothing Then
				sCurrentSelectedUnit = SourceWindow.QuestionGroups("Unit").Questions("For Which Unit").CurrentAnswer.DisplayName
			End If
		End If
		sTotalUnitType = ""
		Dim sCurrentDesignation As String = CSSharedFunctions.CustomString("ReturnUnitDesignation_Short", Nothing, SourceWindow)
		' The selected unit must contain "." and this window must have a designation. Otherwise
		' the answer list is left unchanged.
		If sCurrentSelectedUnit.Contains(".") = False Or sCurrentSelectedUnit = "" Or sCurrentDesignation = "" Then Return
		Dim sThisSubUnitType As String

		sThisSubUnitType = ""
		For Each oMullWindowGroup As MullWindowGroups In SourceWindow.ParentWindowset.ParentWindowGroup.mullWindowGroups
			For Each oWindow As Window In oMullWindowGroup.Windows
				' sCurrentDesignation is reused here; its value for this window was needed only
				' for the check above.
				sCurrentDesignation = CSSharedFunctions.CustomString("ReturnUnitDesignation_Short", Nothing, oWindow)
				If sCurrentSelectedUnit = sCurrentDesignation Then
					sThisSubUnitType = CSSharedFunctions.CustomString("ReturnSubUnitTypeGroupID", Nothing, oWindow)
					sTotalUnitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sub Unit Type", True, "")
					Exit For
				End If
			Next

			' Exit For above leaves only the window loop, so this check ends the outer loop too. A
			' matched window with an empty group ID does not stop the search, and a later match
			' can overwrite sTotalUnitType.
			If sThisSubUnitType <> "" Then Exit For
		Next

		' If no window matched, the question and its answers keep their current state.
		If sThisSubUnitType <> "" Then
			ForWhichSubunit.Visible = True
			' All answers are hidden first, so visibility left over from an earlier pass cannot
			' survive.
			ForWhichSubunit.HideAllAnswers()
			For Each at As Answer In ForWhichSubunit.Answers
				Dim sThisResult As String = "False"
				' Table 203 is keyed by this window's replacement item and the matched window's
				' sub unit type, joined by a comma. For example, "A" and "B" give the key "A,B".
				' An answer is shown only when the lookup returns exactly "True".
				sThisResult = CommonConstants.PK_LookupAttribute(SourceWindow, "203", sThisSubUnitType, sUnitType & ","c & sTotalUnitType, at.BackendName)
				If sThisResult = "True" Then
					at.Visible = True
				End If
			Next
			' The question stays visible only when at least one answer passed the lookup.
			If ForWhichSubunit.VisibleAnswerCount > 0 Then
				LockServiceQuestions(SourceWindow, "Unit", ForWhichSubunit.BackendName)
			Else
				ForWhichSubunit.Visible = False
			End If
		End If
	End Sub


#End Region

#Region "Filter Replacement Parts"
	''' <summary>
	''' If the replacemnt item is "Part(s) only" then show number of replacemnt parts that the user would like to replace.
	''' </summary>
	''' <param name="SourceWindow"></param>
	''' <param name="ReplacementPartsGroup"></param>
	''' <remarks>This condition is not turned off or ignored by CC.</remarks>
	Private Sub FilterReplacementParts(ByVal SourceWindow As AWindow, ByRef ReplacementPartsGroup As QuestionGroup)
		Dim oQuestion As Question = ReplacementPartsGroup.Questions("Number of Replacement Parts")

		If oQuestion Is Nothing Then Return

		Dim bCC As Boolean
		Dim bIsByPartNum As Boolean
		Dim bIsUserOnDevServer As Boolean

		bCC = CSSharedFunctions.CC_IsStandAloneComponentParts(SourceWindow)
		bIsByPartNum = CSSharedFunctions.CC_IsByPartNumber(SourceWindow)
		bIsUserOnDevServer = CSSharedFunctions.CC_IsUserOnDevServer(SourceWindow)

		Dim sReplacementItem As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Replacement Item", True, "")
		' The count question is shown only for "Parts Only" when neither stand-alone component
		' parts nor by-part-number mode applies.
		If sReplacementItem = "Parts Only" And Not (bCC Or bIsByPartNum) Then
			oQuestion.Visible = True
			If oQuestion.CurrentAnswer IsNot Nothing Then
				' CInt rounds half to even, so 2.5 gives 2 and 3.5 gives 4. A value outside the
				' Integer range throws OverflowException.
				Dim iNunOfParts As Integer = CInt(oQuestion.CurrentFloatValue)
				Dim iNumOfAnswers As Integer = oQuestion.Answers.Count
				If iNunOfParts > 0 Then
					' x runs from 1 to the answer count plus one. Each Quantity/Description pair
					' is shown only if it exists and x is within the chosen number. For example, 3
					' parts with 5 answers shows Parts 1 to 3. Pairs above that number are not
					' hidden here.
					For x As Integer = &H1 To iNumOfAnswers + &H1 Step &H1
						Dim oQuestionToShow As Question = ReplacementPartsGroup.Questions("Quantity of Part " & x)
						If oQuestionToShow IsNot Nothing Then
							If x <= iNunOfParts Then
								oQuestionToShow.Visible = True
							End If
						End If

						Dim oQuestionToShow_2 As Question = ReplacementPartsGroup.Questions("Description of Part " & x)
						If oQuestionToShow_2 IsNot Nothing Then
							If x <= iNunOfParts Then
								oQuestionToShow_2.Visible = True
							End If
						End If
					Next
				End If
			End If
		End If
	End Sub
#End Region

#Region "Filter Panel Automation Delivery"
	''' <summary>
	''' 1. In case the default set to the user's address.
	''' 2. In case the user changes the answer from Yes to No 
	''' 3. In case the user choses the Yes again: The fields are blank. 
	''' </summary>
	''' <param name="SourceWindow"></param>
	''' <param name="oPanelAutomationDelivery"></param>
	''' <remarks></remarks>
	Private Sub FilterPanelAutomationDelivery(ByVal SourceWindow As AWindow, ByRef oPanelAutomationDelivery As QuestionGroup)
		If oPanelAutomationDelivery Is Nothing Then Return


		' Every question in the group is hidden first on each pass. On "Yes" they are shown
		' again below.
		oPanelAutomationDelivery.HideAllQuestions()
		Dim sAsk_Delivery As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Panel Automation", True, "")
		If sAsk_Delivery = "Yes" Then 'Default case
			oPanelAutomationDelivery.Questions.ShowAllQuestions()
			Dim OkToUseQuoteAddress As Boolean = True
			' 1. When the user select "YES" that indicates the user wants to change the default address to whatever address he provides.
			' 2. The default address is the one from the quote
			For Each xQPanel As Question In oPanelAutomationDelivery.Questions
				' Any non-empty text question counts as an address the user typed, so the quote
				' address is copied only when every text field is blank. This keeps user edits
				' from being overwritten.
				If xQPanel.QuestionType = QuestionTypes.T Then
					If xQPanel.CurrentStringValue <> "" Then
						OkToUseQuoteAddress = False
						Exit For
					End If
				End If
			Next

			If OkToUseQuoteAddress = True Then
				If Not SourceWindow.LibraryObject Is Nothing Then
					If Not SourceWindow.LibraryObject.Quote Is Nothing Then
						If Not SourceWindow.LibraryObject.Quote.quoteShippingInfo Is Nothing Then
							Dim oQuestion As Question
							oQuestion = oPanelAutomationDelivery.Questions("Ship To Name")
							' CType throws InvalidCastException if the shipping info is not an
							' AddressInfo.
							If Not oQuestion Is Nothing Then oQuestion.CurrentStringValue = CType(SourceWindow.LibraryObject.Quote.quoteShippingInfo, AddressInfo).Name
							oQuestion = oPanelAutomationDelivery.Questions("Ship To Address Line 1")
							If Not oQuestion Is Nothing Then oQuestion.CurrentStringValue = CType(SourceWindow.LibraryObject.Quote.quoteShippingInfo, AddressInfo).Address1
							oQuestion = oPanelAutomationDelivery.Questions("Ship To Address Line 2")
							If Not oQuestion Is Nothing Then oQuestion.CurrentStringValue = CType(SourceWindow.LibraryObject.Quote.quoteShippingInfo, AddressInfo).Address2
							oQuestion = oPanelAutomationDelivery.Questions("Ship To Address Line 3")
							If Not oQuestion Is Nothing Then oQuestion.CurrentStringValue = CType(SourceWindow.LibraryObject.Quote.quoteShippingInfo, AddressInfo).Address3
							oQuestion = oPanelAutomationDelivery.Questions("Ship To City")
							If Not oQuestion Is Nothing Then oQuestion.CurrentStringValue = CType(SourceWindow.LibraryObject.Quote.quoteShippingInfo, AddressInfo).City
							oQuestion = oPanelAutomationDelivery.Questions("Ship To State / Province / Region")
							If Not oQuestion Is Nothing Then oQuestion.CurrentStringValue = CType(SourceWindow.LibraryObject.Quote.quoteShippingInfo, AddressInfo).State
							oQuestion = oPanelAutomationDelivery.Questions("Ship To ZIP / Postal Code")
							If Not oQuestion Is Nothing Then oQuestion.CurrentStringValue = CType(SourceWindow.LibraryObject.Quote.quoteShippingInfo, AddressInfo).PostalCode
							oQuestion = oPanelAutomationDelivery.Questions("Ship To Country")
							If Not oQuestion Is Nothing Then oQuestion.CurrentStringValue = CType(SourceWindow.LibraryObject.Quote.quoteShippingInfo, AddressInfo).Country
							oQuestion = oPanelAutomationDelivery.Questions("Ship To Phone")
							If Not oQuestion Is Nothing Then oQuestion.CurrentStringValue = CType(SourceWindow.LibraryObject.Quote.quoteShippingInfo, AddressInfo).Phone
							oQuestion = oPanelAutomationDelivery.Questions("Ship To Mobile")
							If Not oQuestion Is Nothing Then oQuestion.CurrentStringValue = CType(SourceWindow.LibraryObject.Quote.quoteShippingInfo, AddressInfo).MobilePhone
						End If
					End If
				End If
			End If
		ElseIf sAsk_Delivery = "No" Then
			' Clearing on "No" leaves every text field empty. A later "Yes" therefore passes the
			' check above and copies the quote address again.
			For Each xQPanel As Question In oPanelAutomationDelivery.Questions
				If xQPanel.QuestionType = QuestionTypes.T Then
					xQPanel.CurrentStringValue = ""
				End If
			Next
		End If
	End Sub
#End Region
#End Region

End Class
