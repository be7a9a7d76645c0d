' Filters the Jamb Type answers and decides which unit color and custom color approval questions
' show, using answers read from other question groups. Each routine returns at once if any
' question it was handed is Nothing. It then reads current back-end values through
' CSSharedFunctions and changes only the Visible and Locked state of its own questions. It ends by
' passing each of them to ValidateCurrentQuestion. Validate_JambType packs its decisions into a
' two-character Y/N string, which PK_LookupAttribute uses as a key to pick the answers that stay
' visible.
#Region "Directives"
Imports System.Math
Imports TormeVex
Imports ZALDETIA.ConstantsLibrary
Imports ZALDETIA.DataLoadingLibrary
Imports ZALDETIA.LanguageLibrary
Imports ZALDETIA.Language
Imports WeltaRia
#End Region

	
Partial Public Class WindowQuestionFiltering_Species_Finish_Color
	Inherits VSAPKLibrary
	
#Region "Validation Methods"
	''' <summary>
	''' Filter the Jamb Type answers based on the jamb depth, call height and species.
	''' </summary>
	''' <param name="JambType">Jamb Type question</param>
	''' <param name="SourceWindow">SourceWindow</param>
	Private Sub Validate_JambType(ByVal SourceWindow As Window, ByRef JambType As Question)
		'*********************************************************************************************************
		'   PROC:	  Validate_JambType()
		'*********************************************************************************************************
		
		If JambType Is Nothing Then Exit Sub		' bug 81277 - 2/20/26
		
		'declare variables
		Dim Allowable As Boolean = False
		' Stays 0 when the Jamb Depth answer is blank, so every "depth at most" test below passes;
		' an Oak interior door with no depth still gets its first flag set.
		Dim JambDepth As Double = 0					'stack depth default
		Dim JambDepthAnswer As String
		Dim JambSpecies As String
		' Two flags, each N until a rule below turns it to Y. The first is set only by "depth at
		' most 7.25" tests and the second by each species' other tests. The whole string is the
		' lookup key for the answers.
		Dim JambOptions As String = "NN"

		'get jamb species
		JambSpecies = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Frame Species", True, "")

		'get the jamb depth value
		JambDepthAnswer = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow.ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True, "")

		' Depth comes from the parent wrapping's Casing-Jambs-Trim group, not from this window,
		' and is turned into a decimal by Frac2Num.
		If Not JambDepthAnswer = "" Then JambDepth = Frac2Num(JambDepthAnswer)		'convert the answer to a decimal

		'if it is an interior door
		If CSSharedFunctions.CC_IsInteriorDoor(SourceWindow) Then
			' Only interior doors get any filtering; for any other door the question's visibility
			' is left as it was and only ValidateCurrentQuestion runs.
			Allowable = True						'set allowable var to true
		End If

		' Stays empty when there is no Call Height dimension or it has no answer; an empty height
		' matches none of the height tests, so only rules that test depth alone can then set a
		' flag.
		Dim DoorCallHeight As String = ""
		If SourceWindow.Dimensions("Call Height") IsNot Nothing AndAlso SourceWindow.Dimensions("Call Height").CurrentAnswer IsNot Nothing Then
			DoorCallHeight = SourceWindow.Dimensions("Call Height").CurrentAnswer.DisplayName
		End If
		'if it meets all the criteria above, it's allowable 
		If Allowable Then
			' A species the chain does not name leaves the key at "NN".
			If JambSpecies = "Oak" Then
				If JambDepth <= 7.25 Then
					JambOptions = "Y" & JambOptions.Substring(1)
				End If
				' VB And binds tighter than Or, so the middle clause reads as (7-0 and depth at
				' most 4.5625) or depth at least 5.3125, which sets the second flag for any height
				' once depth reaches 5.3125. Example: 7-0 at depth 5.0 fails both parts and gives
				' "YN", while 8-0 at 5.5 gives "YY".
				If DoorCallHeight = "6-8" Or
				   (DoorCallHeight = "7-0" And JambDepth <= 4.5625 Or JambDepth >= 5.3125) Or
				   (DoorCallHeight = "8-0" And JambDepth <= 4.5625) Then
					' Replaces only the second character; Substring(2) on a two-character string
					' returns an empty string, so the length stays two.
					JambOptions = JambOptions.Substring(0, 1) & "Y" & JambOptions.Substring(2)
				End If
			ElseIf JambSpecies = "Birch" Then
				If JambDepth <= 7.25 Then
					JambOptions = "Y" & JambOptions.Substring(1)
				End If
				' Same rules as Oak, including the And-over-Or precedence.
				If DoorCallHeight = "6-8" Or
				   (DoorCallHeight = "7-0" And JambDepth <= 4.5625 Or JambDepth >= 5.3125) Or
				   (DoorCallHeight = "8-0" And JambDepth <= 4.5625) Then
					JambOptions = JambOptions.Substring(0, 1) & "Y" & JambOptions.Substring(2)
				End If
			ElseIf JambSpecies = "Maple" Then
				If JambDepth <= 7.25 Then
					JambOptions = "Y" & JambOptions.Substring(1)
				End If
				' The second flag is set at 7-0 for any depth, at 6-8 up to 4.8125, at 8-0 up to
				' 4.5625, and at any height from 5.3125 up. A 6-8 door at 5.0, for example, keeps
				' it N.
				If (DoorCallHeight = "6-8" And JambDepth <= 4.8125) Or
				   JambDepth >= 5.3125 Or
				   DoorCallHeight = "7-0" Or
				   (DoorCallHeight = "8-0" And JambDepth <= 4.5625) Then
					JambOptions = JambOptions.Substring(0, 1) & "Y" & JambOptions.Substring(2)
				End If
			ElseIf JambSpecies = "Pine" Then
				If JambDepth <= 7.25 Then
					JambOptions = "Y" & JambOptions.Substring(1)
				End If
				' Pine sets the second flag for a 6-8 door at any depth.
				If DoorCallHeight = "6-8" Then
					JambOptions = JambOptions.Substring(0, 1) & "Y" & JambOptions.Substring(2)
				End If
			ElseIf JambSpecies = "Cherry" Then
				If JambDepth <= 7.25 Then
					JambOptions = "Y" & JambOptions.Substring(1)
				End If
				' Same rules as Maple.
				If (DoorCallHeight = "6-8" And JambDepth <= 4.8125) Or
				   JambDepth >= 5.3125 Or
				   DoorCallHeight = "7-0" Or
				   (DoorCallHeight = "8-0" And JambDepth <= 4.5625) Then
					JambOptions = JambOptions.Substring(0, 1) & "Y" & JambOptions.Substring(2)
				End If
			ElseIf JambSpecies = "Primed" Then
				' Primed never sets the first flag, so its key is "NY" up to 7.5 and "NN" above.
				If JambDepth <= 7.5 Then
					JambOptions = JambOptions.Substring(0, 1) & "Y" & JambOptions.Substring(2)
				End If
			ElseIf JambSpecies = "Alder" Then
				' Alder sets only the second flag, and only for a 6-8 door no deeper than 4.5625,
				' giving "NY"; otherwise the key stays "NN".
				If DoorCallHeight = "6-8" And JambDepth <= 4.5625 Then
					JambOptions = JambOptions.Substring(0, 1) & "Y" & JambOptions.Substring(2)
				End If
			ElseIf JambSpecies = "Poplar" Then
				If JambDepth <= 7.25 Then
					JambOptions = "Y" & JambOptions.Substring(1)
				End If
				' Example: a 6-8 Poplar door at 4.75 gives "YY", and at 5.0 gives "YN".
				If DoorCallHeight = "6-8" And JambDepth <= 4.8125 Then
					JambOptions = JambOptions.Substring(0, 1) & "Y" & JambOptions.Substring(2)
				End If
			ElseIf JambSpecies = "Hickory" Then
				If JambDepth <= 7.25 Then
					JambOptions = "Y" & JambOptions.Substring(1)
				End If
			ElseIf JambSpecies = "Knotty Alder" Then
				If JambDepth <= 7.25 Then
					JambOptions = "Y" & JambOptions.Substring(1)
				End If
			End If

			If Not JambOptions = "" Or JambOptions = "NN" Then 'if not empty then we have options
				JambType.Visible = True 'make question visible
				' Every answer starts hidden, so any answer whose lookup does not return exactly
				' "True" stays hidden.
				JambType.HideAllAnswers() 'make answers invisible at start

				'Unhide answers in accordance with criteria
				Dim QA As Answer
				For Each QA In JambType.Answers
					Dim AttributeValue As String = PK_LookupAttribute(SourceWindow, "134", JambOptions, QA.BackendName, "-")
					If AttributeValue = "True" Then
						QA.Visible = True 'make answer visible
					End If
				Next
			End If

		End If

		' Runs whether or not the door was interior, so the question is validated with whatever
		' visibility it ends up with.
		ValidateCurrentQuestion(JambType, Nothing)

	End Sub

	''' <summary>
	''' Set the visibility of the unit color questions based on the unit finish and unit color.
	''' </summary>
	Private Sub Validate_UnitColor(ByVal SourceWindow As WeltaRia.AWindow, _
								  ByRef UnitColor As Question, _
								  ByRef UnitFinishSealer As Question, _
								  ByRef CustomUnitColor As Question, _
								  ByRef CustomUnitColorApproval As Question, _
								  ByRef CustomUnitColorApprovedBy As Question, _
								  ByRef CustomUnitColorApprovedByNotes As Question, _
								  ByRef CustomUnitColorVendor As Question, _
								  ByRef CustomUnitColorVendorQuote As Question, _
								  ByRef CustomUnitColorListAddon As Question, _
								  ByRef CustomUnitColorShipListAddon As Question, _
								  ByRef CustomUnitColorLeadTime As Question
								  )
		'*********************************************************************************************************
		'   PROC:	  Validate_UnitColor()
		'*********************************************************************************************************
		
		If UnitColor is nothing then exit sub		' bug 81277 - 2/20/26
		' All eleven questions must be non-Nothing; if any one is missing, none of them is shown,
		' locked or validated.
		If UnitFinishSealer is nothing then exit sub		' bug 81277 - 2/20/26
		If CustomUnitColor is nothing then exit sub		' bug 81277 - 2/20/26
		If CustomUnitColorApproval is nothing then exit sub		' bug 81277 - 2/20/26
		If CustomUnitColorApprovedBy is nothing then exit sub		' bug 81277 - 2/20/26
		If CustomUnitColorApprovedByNotes is nothing then exit sub		' bug 81277 - 2/20/26
		If CustomUnitColorVendor is nothing then exit sub		' bug 81277 - 2/20/26
		If CustomUnitColorVendorQuote is nothing then exit sub		' bug 81277 - 2/20/26
		If CustomUnitColorListAddon is nothing then exit sub		' bug 81277 - 2/20/26
		If CustomUnitColorShipListAddon is nothing then exit sub		' bug 81277 - 2/20/26
		If CustomUnitColorLeadTime is nothing then exit sub		' bug 81277 - 2/20/26
		
		' This routine only ever sets Visible to True, never to False, so a question no branch
		' reaches keeps the visibility it already had.
		Dim CurrentUnitFinishAnswer As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Unit Finish", True, "")
		If CurrentUnitFinishAnswer = "Stained" Then
			UnitColor.Visible = True
			UnitFinishSealer.Visible = True
		End If

		Dim CurrentUnitColorAnswer As String = ""
		CurrentUnitColorAnswer = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Unit Color", True, "")
		' The test is Contains, so any back-end color value with "Custom" anywhere in it opens the
		' custom color questions, whatever the finish.
		If CurrentUnitColorAnswer.Contains("Custom") Then
			CustomUnitColor.Visible = True

			' For internal users, the approval question itself is shown, and the vendor, quote,
			' add-on and lead time questions appear after a Yes. Other users see only the approver
			' and notes, both locked, and only after a Yes.
			If CSSharedFunctions.CC_IsInternal(SourceWindow) Then

				CustomUnitColorApproval.Visible = True
				Dim CustomUnitColorApprovedByCurrentAnswer As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Custom Unit Color Approval", True, "")
				If Not CustomUnitColorApprovedBy Is Nothing Then
					Dim CustomUnitColorApprovedByTextValue As String = CustomUnitColorApprovedBy.CurrentStringValue
					If CustomUnitColorApprovedByCurrentAnswer = "Yes" Then
						CustomUnitColorApprovedBy.Visible = True
						CustomUnitColorApprovedBy.Locked = True
						CustomUnitColorApprovedBy.CommonLocked = CommonLock.CLockedByCur
						' The stamp from CustomString is written only when the field is blank, so
						' running validation again keeps the first value instead of replacing it.
						If CustomUnitColorApprovedByTextValue = "" Then
							CustomUnitColorApprovedBy.CurrentStringValue = CSSharedFunctions.CustomString("ReturnUserTimeStamp", SourceWindow.ParentCommon, SourceWindow)
						End If

						CustomUnitColorApprovedByNotes.Visible = True
						CustomUnitColorApprovedByNotes.Locked = False
						CustomUnitColorApprovedByNotes.CommonLocked = CommonLock.CLockedByNone

						'8/15/2018 Bug 73243 
						CustomUnitColorVendor.Visible = True
						CustomUnitColorVendorQuote.Visible = True
						CustomUnitColorListAddon.Visible = True
						CustomUnitColorShipListAddon.Visible = True
						CustomUnitColorLeadTime.Visible = True
						'end Bug 73243
					ElseIf CustomUnitColorApprovedByCurrentAnswer = "No" Then
						' A No clears the stamp, so a later Yes writes a fresh one through the
						' blank check above.
						CustomUnitColorApprovedBy.CurrentStringValue = ""
					End If
				End If
			Else
				'Bug 80370; Support and Sales Order flow needs see - 8/6/2025 - start
				If CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Custom Unit Color Approval", False, "") = "Yes" Then
					' This branch reads the approval with False as the fourth argument. It also
					' locks the notes, unlike the internal branch, which unlocks them.
					CustomUnitColorApprovedBy.Visible = True
					CustomUnitColorApprovedBy.Locked = True
					CustomUnitColorApprovedBy.CommonLocked = CommonLock.CLockedByCur

					CustomUnitColorApprovedByNotes.Visible = True
					CustomUnitColorApprovedByNotes.Locked = True
					CustomUnitColorApprovedByNotes.CommonLocked = CommonLock.CLockedByCur
				End If
				'Bug 80370; Support and Sales Order flow needs see - 8/6/2025 - end

			End If

		End If

		' Runs on every path past the Nothing checks, including for questions that stayed hidden.
		ValidateCurrentQuestion(UnitColor, Nothing)
		ValidateCurrentQuestion(UnitFinishSealer, Nothing)
		ValidateCurrentQuestion(CustomUnitColor, Nothing)
		ValidateCurrentQuestion(CustomUnitColorApproval, Nothing)
		ValidateCurrentQuestion(CustomUnitColorApprovedBy, Nothing)
		ValidateCurrentQuestion(CustomUnitColorApprovedByNotes, Nothing)
		ValidateCurrentQuestion(CustomUnitColorVendor, Nothing)
		ValidateCurrentQuestion(CustomUnitColorVendorQuote, Nothing)
		ValidateCurrentQuestion(CustomUnitColorListAddon, Nothing)
		ValidateCurrentQuestion(CustomUnitColorShipListAddon, Nothing)
		ValidateCurrentQuestion(CustomUnitColorLeadTime, Nothing)

	End Sub
#End Region

End Class
