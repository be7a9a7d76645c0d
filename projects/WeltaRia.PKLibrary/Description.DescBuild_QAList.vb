Partial Public Class Description
	Inherits NonCS_Description

#Region "Description Build"
	''' <summary>
	''' Collects visible Q&amp;A for every unit and its glass subunits and pairs related
	''' attributes through three-way, two-way and then one-way lookup rows. It then adds one
	''' description group per group name for this print code.
	''' </summary>
	Private Sub DescBuild_QAList(ByVal SourceCommon As VSACommon, ByVal DescriptionClass As clsDescription, ByVal DescGroupList As List(Of clsDescriptionGroup), ByVal strPrintCode As String, ByVal strDefaultPrintCode As String)

		'list for temp storage of all Q&A info (group name, question text, answer text, attribute 1, attribute 2, attribute 3) (used for all the Q&A matches processing)
		Dim Desc_QAList_PerWindow As New List(Of clsDescrQAInfoMilenix)

		'2-D array for Output 3 info (Desc_QAList): columns (matching attributes/delimited); rows (group names); value (list of clsDescrQAInfoMilenix objects) - includes all windows and all print codes
		Dim DescQAList As New Dictionary(Of String, Dictionary(Of String, List(Of clsDescrQAInfoMilenix)))

		'get list of visible windows to process
		Dim DescrWindowsList As New WindowList
		If SourceCommon.Windows.Count > 0 Then
			For Each tmpWindow As AWindow In SourceCommon.Windows
				' A Component Part Kit is listed only if at least one of its subunits passes
				' the check. Exit For keeps the kit from being added once per qualifying
				' subunit.
				If DescBuild_ReturnUnitType(tmpWindow) = "Component Part Kit" Then
					For Each subUnit As Window In CommonConstants.FindSubUnits(tmpWindow, "")
						If CSSharedFunctions.CC_IsSubUnitIncludedComponentParts(subUnit) = True Then
							'only add Component Part Kits where the subunit is not deleted and is a room
							DescrWindowsList.Add(tmpWindow)
							Exit For
						End If
					Next
				Else
					'add any non-Component Part Kits, e.g. regular cabinets and additional line items
					DescrWindowsList.Add(tmpWindow)
				End If
			Next
		Else
			' When the quote has no units, the unit linked to the additional line item is used
			' instead. If there is none, the list stays empty and nothing is built.
			Dim linkedWindow As AWindow = DescBuild_ReturnAdditionalLineItem_LinkedWindow(SourceCommon)
			If linkedWindow IsNot Nothing Then
				DescrWindowsList.Add(linkedWindow)
			End If
		End If

		Dim UserOnDevServer As Boolean = False
		If DescrWindowsList.Count > 0 Then
			' The dev-server flag is read from the first unit only and then applies to every
			' unit.
			UserOnDevServer = CSSharedFunctions.CC_IsUserOnDevServer(DescrWindowsList.Item(0))
		End If

		'scan through all windows
		For intWindow As Integer = 0 To DescrWindowsList.Count - 1

			'window level question groups and questions
			For Each QuestionGroup As QuestionGroup In DescrWindowsList.Item(intWindow).QuestionGroups
				' Any group whose name contains "Dimensions" (case-sensitive) is left out at
				' every level.
				If QuestionGroup.HasVisibleQuestions = True And QuestionGroup.Name.Contains("Dimensions") = False Then
					'windows object question groups
					'note: questions from window-defined groups (window.questiongroups.item(#))
					'note: include all visible questions with backend data even if they have no answer value
					Dim tmpQuestionList As New QuestionList()
					For Each tmpQuestion As Question In QuestionGroup.Questions
						If tmpQuestion.Visible = True Then tmpQuestionList.Add(tmpQuestion)
					Next
					DescBuild_QAList_BuildQAInfo(SourceCommon, DescrWindowsList.Item(intWindow), tmpQuestionList, DescQAList, intWindow, strPrintCode)
				End If

			Next
			'note, window-level wrapping groups are not differentiable from app-level wrapping groups (per tracker 25248)
			For Each wrappingGroup As QuestionGroup In DescrWindowsList.Item(intWindow).ParentCommon.WrappingQuestionGroups
				'wrapping groups for a specific window object
				If wrappingGroup.HasVisibleQuestions = True And wrappingGroup.Name.Contains("Dimensions") = False Then
					Dim tmpQuestionList As New QuestionList()
					For Each tmpQuestion As Question In wrappingGroup.Questions
						If tmpQuestion.Visible = True Then
							tmpQuestionList.Add(tmpQuestion)
						End If
					Next
					DescBuild_QAList_BuildQAInfo(SourceCommon, DescrWindowsList.Item(intWindow), tmpQuestionList, DescQAList, intWindow, strPrintCode)
				End If
			Next

			'subunit-level groups and questions
			'get glass piece questions
			For Each subUnit As Window In CommonConstants.FindSubUnits(DescrWindowsList.Item(intWindow), "Glass")

				'check subunit question group
				For Each QuestionGroup As QuestionGroup In subUnit.QuestionGroups
					'subunit questiongroups
					If QuestionGroup.HasVisibleQuestions = True And QuestionGroup.Name.Contains("Dimensions") = False Then
						Dim tmpQuestionList As New QuestionList()
						For Each tmpQuestion As Question In QuestionGroup.Questions
							If tmpQuestion.Visible = True Then
								tmpQuestionList.Add(tmpQuestion)
							End If
						Next
						'note: questions from component-level glass questiongroup [.subunit.QuestionGroup.item(#)
						DescBuild_QAList_BuildQAInfo(SourceCommon, subUnit, tmpQuestionList, DescQAList, intWindow, strPrintCode)
					End If
				Next

			Next	'next subunit (if cabinet, this should only be one subunit)

			'get grilles
			For Each subUnit As Window In CommonConstants.FindSubUnits(DescrWindowsList.Item(intWindow), "Glass")
				' Grille Q&A is collected only for glass subunits with exactly one glass
				' piece. Multi-piece subunits add no grille information.
				If subUnit.glass.Count = 1 Then
					'single piece
					Dim tmpGlass As Glass = subUnit.glass.Item(0)

					If DescrWindowsList.Item(intWindow).Grilleapp IsNot Nothing AndAlso tmpGlass IsNot Nothing Then

						'grilles
						Dim GrilleDivisionType As String = ""
						' The Nothing check must come before Visible. A missing or hidden
						' question leaves the division type blank, which also suppresses the
						' grille app questions.
						If tmpGlass.Questions("Grille Division Type") IsNot Nothing AndAlso tmpGlass.Questions("Grille Division Type").Visible = True AndAlso tmpGlass.Questions("Grille Division Type").CurrentAnswer IsNot Nothing Then
							GrilleDivisionType = tmpGlass.Questions("Grille Division Type").CurrentAnswer.BackendName
						End If

						'build grille Q&A info
						DescBuild_QAList_BuildQAInfo_Grilles(SourceCommon, subUnit, Desc_QAList_PerWindow, intWindow, strPrintCode)

						' Grille app questions are recorded against the glass subunit, not the
						' unit. This makes them print under that component's line.
						If GrilleDivisionType <> "None" And GrilleDivisionType <> "" Then
							'grille app (dependent on whether grilles are present)
							Dim tmpQuestionList As New QuestionList()
							For Each tmpQuestion As Question In DescrWindowsList.Item(intWindow).Grilleapp.Questions
								If tmpQuestion.Visible = True Then
									tmpQuestionList.Add(tmpQuestion)
								End If
							Next
							DescBuild_QAList_BuildQAInfo(SourceCommon, subUnit, tmpQuestionList, DescQAList, intWindow, strPrintCode)
						End If
					End If
				End If
			Next	'next subunit (if cabinet there should only be one subunit)

			'additional Q&A options (catch-all for "additional" questions not otherwise retrieved through QA Layout)
			DescBuild_QAList_BuildQAInfo_Misc(SourceCommon, DescrWindowsList.Item(intWindow), Desc_QAList_PerWindow, intWindow, strPrintCode)
		Next

		'Scan through the list of Q&A info and update matching groups information
		Dim DescQAList_Keys As New List(Of String)
		For Each DictKey As String In DescQAList.Keys()
			' Answers stored under a blank attribute key are never sent to the lookup. They
			' stay unmatched and can appear only through the dev-server path below.
			If DictKey <> "" Then
				'add key term to list of keys for QA matches data retrieval
				DescQAList_Keys.Add(DictKey)
			End If
		Next

		'determine the SQL string for querying the attributes datatable
		Dim strQAList_QueryAttributes As DataTable = DescBuild_QAList_GetQADataTable(DescQAList_Keys, DescriptionMatchType.ThreeWay)

		'begin processing list of 3-way matches (this covers most Q&A info)
		If strQAList_QueryAttributes IsNot Nothing Then
			For Each attribute_QAMatches_row As DataRow In strQAList_QueryAttributes.Rows()

				'define the grouping attribute match query
				Dim strAttribute1 As String = attribute_QAMatches_row("Attr1").ToString
				Dim strAttribute2 As String = attribute_QAMatches_row("Attr2").ToString
				Dim strAttribute3 As String = attribute_QAMatches_row("Attr3").ToString

				' A three-way row applies only when all three attributes were collected on
				' this quote. The group must also exist with a non-empty list under all three.
				If DescQAList.ContainsKey(strAttribute1) = True AndAlso DescQAList.ContainsKey(strAttribute2) = True AndAlso DescQAList.ContainsKey(strAttribute3) = True Then

					'this wasn't supposed to be "row()" based but who knows what effect changing at this point would have
					'ok, found that for group, etc. do not use "row" - you have to use row() for an item/attribute
					For Each QAGroup As String In DescQAList.Item(strAttribute1).Keys()
						'make sure the sub-dictionary contains a value for the criteria, and the value is not an empty list
						If DescQAList.Item(strAttribute1).Item(QAGroup).Count > 0 AndAlso DescQAList.Item(strAttribute2).ContainsKey(QAGroup) = True AndAlso DescQAList.Item(strAttribute2).Item(QAGroup).Count > 0 AndAlso DescQAList.Item(strAttribute3).ContainsKey(QAGroup) = True AndAlso DescQAList.Item(strAttribute3).Item(QAGroup).Count > 0 Then

							' Only the first entry of each attribute's list in this group is
							' paired. Any later entries in the same list are not updated by
							' this row.
							Dim tmpQaInfo_1 As clsDescrQAInfoMilenix = DescQAList.Item(strAttribute1).Item(QAGroup).Item(0)
							Dim tmpQaInfo_2 As clsDescrQAInfoMilenix = DescQAList.Item(strAttribute2).Item(QAGroup).Item(0)
							Dim tmpQaInfo_3 As clsDescrQAInfoMilenix = DescQAList.Item(strAttribute3).Item(QAGroup).Item(0)

							'update the Q&A information
							Dim strThreeWayString As String = strAttribute1 & "," & strAttribute2 & "," & strAttribute3
							DescBuild_QAList_UpdateQAInfoFromTable(SourceCommon, DescrWindowsList, attribute_QAMatches_row, tmpQaInfo_1, tmpQaInfo_2, tmpQaInfo_3, strPrintCode, strThreeWayString, Desc_QAList_PerWindow)

						End If
					Next
				End If
			Next
		End If

		'get list of two-way groupings
		strQAList_QueryAttributes = DescBuild_QAList_GetQADataTable(DescQAList_Keys, DescriptionMatchType.TwoWay)

		'update data for any two-way matches
		'begin processing list of 2-way matches
		If strQAList_QueryAttributes IsNot Nothing Then
			For Each attribute_QAMatches_row As DataRow In strQAList_QueryAttributes.Rows()

				Dim strAttribute1 As String = attribute_QAMatches_row("Attr1").ToString
				Dim strAttribute2 As String = attribute_QAMatches_row("Attr2").ToString

				If DescQAList.ContainsKey(strAttribute1) AndAlso DescQAList.ContainsKey(strAttribute2) Then
					For Each QAGroup As String In DescQAList.Item(strAttribute1).Keys()
						'make sure the sub-dictionary contains a value for the criteria, and the value is not an empty list

						If DescQAList.Item(strAttribute1).Item(QAGroup).Count > 0 AndAlso DescQAList.Item(strAttribute2).ContainsKey(QAGroup) AndAlso DescQAList.Item(strAttribute2).Item(QAGroup).Count > 0 Then
							Dim tmpQaInfo_1 As clsDescrQAInfoMilenix = DescQAList.Item(strAttribute1).Item(QAGroup).Item(0)
							Dim tmpQaInfo_2 As clsDescrQAInfoMilenix = DescQAList.Item(strAttribute2).Item(QAGroup).Item(0)

							'update the Q&A information
							If tmpQaInfo_1.MatchingRecords.Contains(strAttribute2) = False AndAlso tmpQaInfo_2.MatchingRecords.Contains(strAttribute1) = False Then
								Dim strTwoWayString As String = strAttribute1 & "," & strAttribute2
								DescBuild_QAList_UpdateQAInfoFromTable(SourceCommon, DescrWindowsList, attribute_QAMatches_row, tmpQaInfo_1, tmpQaInfo_2, Nothing, strPrintCode, strTwoWayString, Desc_QAList_PerWindow)
							End If

						End If
					Next
				End If
			Next
		End If

		'Attributes matching other special conditions
		'one-way matches - these are needed for additional info showing in all applicable instances
		'this exclusively captures cases of Q&A info only being in one print code; these are the only one-way matches showing up in the table (the only field match/non-match property in the QA table is if they fall under the same group heading)

		'build list of remaining "one-sided" matches
		DescQAList_Keys.Clear()
		' The key list is rebuilt to hold only attributes that still have an entry with blank
		' MatchingRecords. Exit For leaves only the current group's list, so an attribute can
		' be added once for each such group.
		For Each strAttribute1 As String In DescQAList.Keys
			If strAttribute1 <> "" Then
				For Each QAGroup As String In DescQAList.Item(strAttribute1).Keys
					For Each tmpQaInfo As clsDescrQAInfoMilenix In DescQAList.Item(strAttribute1).Item(QAGroup)
						'if matching records is blank, then there are no matches - one-sided display
						If tmpQaInfo.MatchingRecords = "" Then
							'add key term to list of keys for QA matches data retrieval
							DescQAList_Keys.Add(strAttribute1)

							'process to next category
							Exit For
						End If
					Next
				Next
			End If
		Next

		'get data
		strQAList_QueryAttributes = DescBuild_QAList_GetQADataTable(DescQAList_Keys, DescriptionMatchType.OneWay)

		'begin processing list of one-way matches (this covers Q&A info on a strictly group and category basis)
		If strQAList_QueryAttributes IsNot Nothing Then
			For Each attribute_QAMatches_row As DataRow In strQAList_QueryAttributes.Rows()

				Dim strAttribute1 As String = attribute_QAMatches_row("Attr1").ToString

				'only items with no matching record appear in this category, so take all list items and set matching record to false
				If DescQAList.ContainsKey(strAttribute1) Then
					For Each QAGroup As String In DescQAList.Item(strAttribute1).Keys
						'update any keys with no match to show "no match"
						For Each tmpQaInfo As clsDescrQAInfoMilenix In DescQAList.Item(strAttribute1).Item(QAGroup)
							' Only entries left unmatched by the three-way and two-way passes
							' get the one-way update.
							If tmpQaInfo.MatchingRecords = "" Then
								'one-sided match
								'update the Q&A information
								Dim strOneWayString As String = strAttribute1
								DescBuild_QAList_UpdateQAInfoFromTable(SourceCommon, DescrWindowsList, attribute_QAMatches_row, tmpQaInfo, Nothing, Nothing, strPrintCode, strOneWayString, Desc_QAList_PerWindow)
							End If
						Next
					Next
				End If
			Next
		End If

		'add any QA info that has no group information to the "additional info" group
		'are there any un-matched groups present?
		Dim bUnmatchedGroups As Boolean = False

		' Entries that are still unmatched after the one-way pass are added to the output only
		' for dev-server users. Otherwise they never reach the description.
		If UserOnDevServer = True Then
			bUnmatchedGroups = True
		End If

		If bUnmatchedGroups = True Then
			'are groups unmatched
			For Each attribute_key As String In DescQAList.Keys()
				'process each attribute in the table
				For Each Attribute_group_key As String In DescQAList.Item(attribute_key).Keys()
					'process each group def for each attribute
					For Each Attribute_group_data As clsDescrQAInfoMilenix In DescQAList.Item(attribute_key).Item(Attribute_group_key)
						'process each QA set within the attribute>group key system
						If Attribute_group_data.MatchingRecords = "" Then
							Desc_QAList_PerWindow.Add(Attribute_group_data)
						End If
					Next
				Next
			Next
		End If

		'Add all Q&A information from list to the main description information list
		'note, Sort routine is very case dependent for group name & subunit name - this is likely a source of future issues
		'identify unique groups and whether they are sequentially ordered using clsDescrGroupInfoMilenix objects storing groups to further organize into description

		'list for storing all unique group name (and group sequence)
		Dim groupInfoList As New List(Of clsDescrGroupInfoMilenix)

		For Each groupInfo As clsDescrQAInfoMilenix In Desc_QAList_PerWindow
			' A blank group name is replaced on the entry itself, so the later grouping and
			' sorting see "Additional Q&A".
			If groupInfo.GroupName = "" Then
				groupInfo.GroupName = "Additional Q&A"
			End If
			'skip any entries where both the question and answer text are blank
			If groupInfo.QuestionText = "" And groupInfo.AnswerText = "" Then
				Continue For
			End If

			'add the group name(s)/sequence(s)
			Dim tmpGroupName_present As Boolean = False
			If groupInfoList.Count > 0 Then
				For Each tmpGroupInfo As clsDescrGroupInfoMilenix In groupInfoList
					If tmpGroupInfo.GroupName = groupInfo.GroupName Then
						tmpGroupName_present = True
					End If
				Next
			End If

			If tmpGroupName_present = False Then
				'the group name is not present so add it to the list
				Dim tmpNewGroupObj As New clsDescrGroupInfoMilenix
				tmpNewGroupObj.GroupName = groupInfo.GroupName
				'groups without a "sequence" will just appear last
				Dim tmpGroupSequence As String = "999999"
				If DescrWindowsList.Item(0) IsNot Nothing Then
					tmpGroupSequence = CommonConstants.PK_LookupAttribute(DescrWindowsList.Item(0), "314", tmpNewGroupObj.GroupName, "-", "-")
					If tmpGroupSequence = "" Then
						tmpGroupSequence = "999999"
					End If
				End If
				tmpNewGroupObj.GroupSequence = tmpGroupSequence
				groupInfoList.Add(tmpNewGroupObj)
			End If
		Next

		'sort the list of GroupInfoMilenix
		Dim tmpGroupList_Sort = New clsSortDescrGroupInfoMilenix()
		groupInfoList.Sort(tmpGroupList_Sort)

		Dim tmpQAList_Sort = New clsSortDescrQAInfoMilenix()
		' The entries are sorted before the line text is assembled. The comparer's order
		' therefore sets the order of the question/answer pairs within each line.
		Desc_QAList_PerWindow.Sort(tmpQAList_Sort)

		'process all group names
		Dim groupOrderIncrementer As Integer
		For groupOrderIncrementer = 0 To groupInfoList.Count - 1

			'process each group type
			'current group name
			Dim tmpGroupName As String = groupInfoList.Item(groupOrderIncrementer).GroupName

			'order offset for the current print code
			Dim groupOrderOffset As Integer

			'set up description q&a group object and add window-level information
			Dim QAGroup As Object = New clsDescriptionGroup(SourceCommon)
			With QAGroup
				.FormattedGroupDescription = tmpGroupName
				' The print code is appended so the same group name stays distinct across
				' print codes.
				.HeaderBackEndName = tmpGroupName & "_" & strPrintCode
				.HeaderDisplayName = tmpGroupName
				.LocationPrefix = "Unit"
				.RemoveDuplicates = True
				.ShowHeaderName = True
				.ShowLocationPrefix = True
				.ShowPrefixOnSingleEntry = True

				'special case for showing Lite divisions with "Unit" (or whatever group name is in the Location Prefix {line above} when only one entry exists
				If tmpGroupName = "Lite Divisions" Then
					.ShowPrefixOnSingleEntry = True
				End If

				'Q&A for the default print code is added to short description
				If strPrintCode = strDefaultPrintCode Then
					.AddToLineItemShortDescription = True
				Else
					.AddToLineItemShortDescription = False
				End If

				'set the order for the q&a information (put it before general information is processed)
				Select Case strPrintCode
					' The offsets are 100000 apart, so each print code has room for 100000
					' groups. Order is the offset plus the group's position in sorted order.
					' For example, for the third group (index 2) under ExpandedDescription,
					' Order is 11100002. When that print code is also the default, Order is
					' 10100002. A print code not listed here leaves the offset at 0.
					Case "ExpandedDescription" : groupOrderOffset = 11100000
					Case "ExpandedAbbreviated" : groupOrderOffset = 11200000
					Case "BasicDescription" : groupOrderOffset = 11300000
					Case "BasicAbbreviated" : groupOrderOffset = 11400000
					Case "ExpandedDescription_Internal" : groupOrderOffset = 11500000
					Case "ExpandedAbbreviated_Internal" : groupOrderOffset = 11600000
					Case "BasicDescription_Internal" : groupOrderOffset = 11700000
					Case "BasicAbbreviated_Internal" : groupOrderOffset = 11800000
				End Select

				If strPrintCode = strDefaultPrintCode Then
					' Subtracting 1000000 moves every default print code into the 10100000 to
					' 10800000 range. That places its groups ahead of all non-default print
					' codes, which start at 11100000.
					groupOrderOffset = groupOrderOffset - 1000000
				End If
				.Order = groupOrderOffset + groupOrderIncrementer
			End With

			'step through each window object and add to list
			For windowCount As Integer = 0 To DescrWindowsList.Count - 1
				Dim windowLineNumber As String = DescrWindowsList.Item(windowCount).VisualIndicator

				'build list of component name subunits
				Dim componentsList As New List(Of String)
				' The component list is built from every unit's entries in this group, not
				' just the current unit's. A component with no entries for this unit produces
				' an empty string and is dropped at the check below.
				For Each componentInfo As clsDescrQAInfoMilenix In Desc_QAList_PerWindow
					If componentInfo.GroupName = tmpGroupName Then
						If componentsList.Contains(componentInfo.SubUnitName) = False Then
							componentsList.Add(componentInfo.SubUnitName)
						End If
					End If
				Next

				'step through each subunit object within the current window
				For componentCount As Integer = 0 To componentsList.Count - 1
					Dim componentName As String = componentsList.Item(componentCount)

					Dim descriptionSubUnit As Object = New clsSubDescription
					Dim QaInfoString As String = ""
					Dim hasQuestion As Boolean = False
					Dim atLeastOneAnswer As Boolean = False

					'add the window and group specific information. Multiple questions in the same group are to be appended to a single line item
					For descriptionCount As Integer = 0 To Desc_QAList_PerWindow.Count - 1
						' Entries are tied to a unit by comparing WindowIdentifier with the
						' unit's VisualIndicator. They are tied to a component by exact,
						' case-sensitive SubUnitName.
						If Desc_QAList_PerWindow.Item(descriptionCount).WindowIdentifier = windowLineNumber And Desc_QAList_PerWindow.Item(descriptionCount).GroupName = tmpGroupName And Desc_QAList_PerWindow.Item(descriptionCount).SubUnitName = componentName Then

							If Desc_QAList_PerWindow.Item(descriptionCount).QuestionText = "" And Desc_QAList_PerWindow.Item(descriptionCount).AnswerText = "" Then
								'skip blank options
								Continue For
							End If
							If Desc_QAList_PerWindow.Item(descriptionCount).AnswerText = "" And atLeastOneAnswer = False Then
								Continue For
							End If
							If Desc_QAList_PerWindow.Item(descriptionCount).AnswerText <> "" Then
								atLeastOneAnswer = True
							End If

							' Answer-only entries are appended bare. All others are written as
							' "Question = Answer", joined by ", ". For example: "Color =
							' White, Tempered".
							If Desc_QAList_PerWindow.Item(descriptionCount).QuestionText = "" Then
								If QaInfoString <> "" Then
									QaInfoString = QaInfoString & ", "
								End If
								QaInfoString = QaInfoString & Desc_QAList_PerWindow.Item(descriptionCount).AnswerText
							Else
								If QaInfoString <> "" Then
									QaInfoString = QaInfoString & ", "
								End If
								QaInfoString = QaInfoString & Desc_QAList_PerWindow.Item(descriptionCount).QuestionText & " = " & Desc_QAList_PerWindow.Item(descriptionCount).AnswerText
							End If
						End If
					Next

					' A component whose entries were all skipped adds no line for this unit.
					If QaInfoString <> "" Then
						'if no answers exist, do not add the subunit, etc. to the item at all
						descriptionSubUnit.Desc = QaInfoString

						' A trailing "Glass" (5 characters) is removed. For example, "3" plus
						' "Top Glass" gives the ID "3 Top". A name that is only "Glass" leaves
						' just "3", with no space.
						If componentName.EndsWith("Glass") = True Then
							componentName = componentName.Remove(componentName.Length - 5)
							componentName = componentName.Trim
						End If
						Dim tmpGlassBack As String = ""
						If componentName <> "" Then
							tmpGlassBack = " "
						End If
						descriptionSubUnit.ID = windowLineNumber & tmpGlassBack & componentName
						descriptionSubUnit.Unique_IDs = windowLineNumber & tmpGlassBack & componentName
						QAGroup.SubDescList.add(descriptionSubUnit)
					End If
				Next
			Next

			' Duplicates are removed and the group is formatted only after every unit and
			' component line has been added.
			QAGroup = Desc_RemoveDuplicates(SourceCommon, DescriptionClass, QAGroup)
			QAGroup = Desc_FormatGroupDescription(SourceCommon, DescriptionClass, QAGroup)

			DescGroupList.Add(QAGroup)
		Next

	End Sub

#End Region
End Class
