' Filters the answer lists of two questions, the glass Preserve/Neat+ coating question and the
' glazing bead question, from the window's current selections. Each routine first reads backend
' values and CC_ flags from the window, then either hides the whole question or picks a code key.
' It then shows only the answers whose lookup for that key returns "True", and applies fixed
' overrides in order, so a later rule overrides an earlier one. Each routine ends by passing the
' question and a priority list of answer names to ValidateCurrentQuestion and
' ValidateInternalAnswers, in a different order in each routine.
Imports WeltaRia
Imports WeltaRia.AWindow
Imports WeltaRia.Window
Imports WeltaRia.Answer
Imports WeltaRia.Question
Imports WeltaRia.QuestionGroup
Imports WeltaRia.PKLibrary.CSSharedFunctions
Imports WeltaRia.PKLibrary.CommonConstants

Partial Public Class WindowQuestionFiltering_Glass
	Inherits WeltaRia.VSAPKLibrary

	'******************************************************************************************************
	Private Sub FilterGlassPreserve(ByVal SourceWindow As WeltaRia.AWindow, _
ByRef GlassPreserveNeat As WeltaRia.Question)

		' The question is passed ByRef, but the routine only changes its state. A Nothing question
		' ends the routine before any lookup, so the later null checks on it never see Nothing.
		If GlassPreserveNeat Is Nothing Then Exit Sub
		Dim ISNot4500Fixed As Boolean
		Dim IsComponentParts As Boolean
		Dim IsCustomUnit As Boolean
		Dim IsDoubleHung As Boolean
		Dim IsSingleHung As Boolean
		Dim IsDoubleHungBay As Boolean
		Dim IsFullScreens As Boolean
		Dim IsScreensComponentParts As Boolean
		Dim IsVinyl As Boolean
		Dim IsKDoorCraftsmanPanels As Boolean
		Dim CurrentPerformance As String
		Dim CurrentUnitType As String
		Dim CurrentSashMaterial As String
		Dim DaCodeKeyToShow As String
		Dim line2 As String
		Dim GlassSize As String
		Dim NumberOfPiecesGlass As String
		Dim Obj_answer As Answer
		Dim AllowVinylWidthSpecialCombinations As Boolean
		Dim GlassDescription As String
		Dim PTACSelected As String
		Dim Panel As String
		Dim IsOtherShape As Boolean
		Dim GlassSaverNeeded As Boolean
		Dim IsQATranslateAllowed As Boolean
		Dim IsAddtionalRO149Needed As Boolean
		Dim GlassPriority As List(Of String) = New List(Of String)

		CurrentPerformance = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Performance", True, "")
		CurrentUnitType = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
		CurrentSashMaterial = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True, "")
		GlassDescription = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Glass", True, "")
		GlassSize = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Glass Size", True, "")
		NumberOfPiecesGlass = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Item Information", "Number of Pieces of Glass Required", True, "")
		PTACSelected = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "PTAC", "PTAC Louver", True, "")
		Panel = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Style", True, "")

		DaCodeKeyToShow = ""
		' The flags keep the variable names they are assigned to, even where these differ from the
		' CC_ function names. For example, IsVinyl comes from CC_IsPreserveAvailable and
		' IsQATranslateAllowed comes from CC_IsVinyl.
		ISNot4500Fixed = CC_Is4500Fixed(SourceWindow)
		IsComponentParts = CC_IsWindquest(SourceWindow)
		IsVinyl = CC_IsPreserveAvailable(SourceWindow)
		IsCustomUnit = CC_IsCustomUnit(SourceWindow)
		IsOtherShape = CC_IsOtherShape(SourceWindow)
		IsScreensComponentParts = CC_IsStandAloneComponentPartsGlass(SourceWindow)
		IsDoubleHung = CC_IsDoubleHung(SourceWindow)
		IsSingleHung = CC_IsSingleHung(SourceWindow)
		IsDoubleHungBay = CC_IsDoubleHungBay(SourceWindow)
		IsFullScreens = CC_IsSingleSlider(SourceWindow)
		IsAddtionalRO149Needed = CC_IsUserOnDevServer(SourceWindow)
		IsQATranslateAllowed = CC_IsVinyl(SourceWindow)
		IsKDoorCraftsmanPanels = CC_IsNewKDoorPanels(SourceWindow)

		GlassSaverNeeded = False
		AllowVinylWidthSpecialCombinations = False
		' This flag is used only in the final reset of a visible "No Preserve or Neat+ Coating"
		' answer. It is True only when a Grilleapp exists and its GAI equals "20".
		If Not SourceWindow.Grilleapp Is Nothing Then
			If SourceWindow.Grilleapp.GAI = "20" Then
				AllowVinylWidthSpecialCombinations = True
			End If
		End If
		If Not IsCustomUnit And Not IsOtherShape And Not IsScreensComponentParts _
		Then
			' And binds tighter than Or here. The coating is unneeded when the unit type is none
			' of the four listed types, or when ISNot4500Fixed is set and the PTAC louver contains
			' "Blank-Off". For example, a "Frame Only" unit takes this branch even without a PTAC.
			If _
			CurrentUnitType <> "Complete Unit" And CurrentUnitType <> "Mull Kit" And CurrentUnitType <> "Sash Only" And _
			CurrentUnitType <> "Glass Only" Or ISNot4500Fixed And PTACSelected.Contains("Blank-Off") Then
				GlassSaverNeeded = True

			ElseIf GlassDescription.Contains("No Glass") Then
				GlassSaverNeeded = True
			End If

			' This runs after the branch above, so it clears a True set there. A "Frame Only"
			' double-hung, single-hung, single-slider or double-hung-bay unit keeps the question
			' when both the dev-server flag and IsQATranslateAllowed are set.
			If IsAddtionalRO149Needed And IsQATranslateAllowed And CurrentUnitType = "Frame Only" And (IsDoubleHung Or _
			IsSingleHung Or IsFullScreens Or IsDoubleHungBay) And Not (GlassPreserveNeat Is Nothing) Then
				GlassSaverNeeded = False
			End If
		ElseIf (NumberOfPiecesGlass = "" OrElse NumberOfPiecesGlass = 0) And Not IsScreensComponentParts Then
			GlassSaverNeeded = True
		End If

		If GlassSaverNeeded Then
			GlassPreserveNeat.Visible = False
		Else
			' The key selects a column in lookup table "297". "GP4" takes priority over "GP3".
			' "GP2" covers "Insulated" glass and single glazing with impact or hurricane
			' performance. Any unit without IsVinyl gets "GP1".
			If IsVinyl Then
				If GlassDescription.Contains("Solar Increased Control Low-E") Then
					DaCodeKeyToShow = "GP4"

				ElseIf Not (GlassDescription = "Insulated") And Not (GlassDescription = "Single Glazed" And _
				(CurrentPerformance.Contains("Impact Missile") Or CurrentPerformance.Contains("Hurricane Zone"))) Then
					DaCodeKeyToShow = "GP3"

				Else
					DaCodeKeyToShow = "GP2"
				End If

			Else
				DaCodeKeyToShow = "GP1"
			End If

			If DaCodeKeyToShow <> "" Then
				line2 = ""
				' Every answer is hidden first, then only answers whose lookup for this key and
				' the answer's backend name returns the text "True" are shown again. Any other
				' result, including "-", leaves the answer hidden.
				GlassPreserveNeat.HideAllAnswers()
				For Each Obj_answer In GlassPreserveNeat.Answers
					line2 = CommonConstants.PK_LookupAttribute(SourceWindow, "297", DaCodeKeyToShow, Obj_answer.BackendName, "-")
					If line2 = "True" Then Obj_answer.Visible = True
				Next
			End If
		End If

		' An answer on this question is kept only while every glass subunit's "Obscure / Opaque
		' Glass" question has an answer. The first unanswered one resets AnsweredBy to None and
		' stops the scan. Subunits without a "Glass" group or without that question are skipped.
		If Not GlassPreserveNeat.AnsweredBy = AnsweredBy.None Then
			For Each GlassWindowChild As WeltaRia.Window In CommonConstants.FindSubUnits(SourceWindow, "Glass")
				Dim QuestionGroup As QuestionGroup = GlassWindowChild.QuestionGroups.Item("Glass")
				If Not QuestionGroup Is Nothing Then
					Dim Question As Question = QuestionGroup.Questions.Item("Obscure / Opaque Glass")
					If Not Question Is Nothing Then
						If Question.AnsweredBy = AnsweredBy.None Then
							GlassPreserveNeat.AnsweredBy = AnsweredBy.None
							Exit For
						End If
					End If
				End If
			Next
		End If

		' This runs after the lookup, so it hides the question for fiberglass K-door panel units
		' even when answers were made visible. It does not hide it when the glass size contains
		' "Milenix Glass" or the panel style is the custom glass style.
		If IsKDoorCraftsmanPanels And CurrentSashMaterial = "Fiberglass" AndAlso Not (GlassSize.Contains( _
		"Milenix Glass") Or Panel = "Custom Panel Style w/ Glass") AndAlso Not (GlassPreserveNeat Is Nothing) Then
			GlassPreserveNeat.Visible = False
		End If

		' This overrides the earlier filtering and leaves only the no-coating answer visible,
		' whatever key was chosen.
		If CC_Is118ThickDBL(SourceWindow) Then
			GlassPreserveNeat.HideAllAnswers()
			GlassPreserveNeat.Answers.SetVisible(True, "No Preserve or Neat+ Coating")
		End If

		' The priority list stays empty unless the glass is not Solar Increased Control Low-E, the
		' grille is Performance Divided Lites, the pattern GPI is 20 and internal spacers are
		' "None". Only then does it hold the two Preserve answers, without Neat+ first.
		If Not GlassDescription.Contains("Solar Increased Control Low-E") Then
			If CommonConstants.GetGrilleAppBackEndValue(SourceWindow.Grilleapp) = "Performance Divided Lites" Then
				Dim SpacersQuestion As WeltaRia.Question = SourceWindow.Grilleapp.Questions("Internal Spacers")
				Dim InternalSpacers As String = CommonConstants.GetQuestionCurrentBackEndValue(SpacersQuestion, True, "")
				If SourceWindow.Grillepattern.GPI = 20 And InternalSpacers = "None" Then
					GlassPriority.Add("Glass Preserve without Neat+ Coating")
					GlassPriority.Add("Glass Preserve with Neat+ Coating")
				End If
			End If
		End If

		'Hide Preserve/NEAT+ answer if non-applicable e.g., CGI's could not have "No Coating" selection
		If QATranslate_IsTranslateAllowed(SourceWindow, 61) Then
			' This clears only the answered state, not the selection. It applies when the current
			' no-coating answer is still visible after the filtering above.
			If IsVinyl And AllowVinylWidthSpecialCombinations _
			AndAlso Not GlassPreserveNeat.CurrentAnswer Is Nothing AndAlso GlassPreserveNeat.CurrentAnswer.Visible _
			AndAlso GlassPreserveNeat.CurrentAnswerBackendName = "No Preserve or Neat+ Coating" Then _
				GlassPreserveNeat.AnsweredBy = AnsweredBy.None
		End If

		If Not GlassPreserveNeat Is Nothing Then
			' The no-coating answer is selected but marked as not answered, so it acts as a
			' default rather than a user choice.
			If CC_IsCGImyQ(SourceWindow) Then
				GlassPreserveNeat.SetCurrentAnswer("No Preserve or Neat+ Coating")
				GlassPreserveNeat.AnsweredBy = AnsweredBy.None
			End If
		End If

		' Validation runs after all visibility changes, so it sees the final set of visible
		' answers.
		Call ValidateCurrentQuestion(GlassPreserveNeat, SourceWindow)
		Call ValidateInternalAnswers(SourceWindow, GlassPreserveNeat, GlassPriority)

	End Sub
	'******************************************************************************************************
	Private Sub FilterGlazingBead(ByVal Sourcewindow As WeltaRia.Window, _
	ByRef GlazingBead As WeltaRia.Question)

		' A Nothing question exits at once. Later direct uses of GlazingBead.Answers rely on this
		' guard.
		If GlazingBead Is Nothing Then Exit Sub
		Dim IsCasement As Boolean
		Dim IsCasementAwningPicture As Boolean
		Dim IsDoubleHung As Boolean
		Dim IsForgent As Boolean
		Dim IsVinylDirectSet As Boolean
		Dim IsVistaLuxeCasementAwning As Boolean
		Dim IsVistaLuxeDirectSet As Boolean
		Dim IsAwning As Boolean
		Dim IsDoubleHungBay As Boolean
		Dim IsSingleHungBay As Boolean
		Dim IsTiltTurn As Boolean
		Dim IsDoubleSingleHungTransom As Boolean
		Dim IsDoubleSingleHungStudio As Boolean
		Dim IsFSCExteriorDoor As Boolean
		Dim IsFSCSlidingDoor As Boolean
		Dim IsSingleHung As Boolean
		Dim IsSashKit As Boolean
		Dim IsUltra As Boolean
		Dim IsSingleSliding As Boolean
		Dim IsDoubleSliding As Boolean
		Dim IsTripleSliding As Boolean
		Dim IsQuadSliding As Boolean
		Dim IsVivante As Boolean
		Dim IsAddtionalRO149Needed As Boolean
		Dim GlassPriority As List(Of String) = New List(Of String)
		Dim AutoAnswerID As String = ""
		Dim IsVinyl As Boolean = False
		Dim IsImpact As Boolean = False
		Dim CurrentUnitType As String
		Dim CurrentPerformance As String
		Dim CurrentModel As String
		Dim CurrentFrameCode As String
		Dim CurrentSashMaterial As String
		Dim CurrentHinging As String
		Dim CurrentSpacer As String
		Dim Line2 As String = ""
		Dim subunit As WeltaRia.Window
		Dim TempGlassType As String
		Dim Obj_answer As Answer

		CurrentUnitType = CommonConstants.GetQuestionCurrentBackEndValue(Sourcewindow, "Unit", "Unit Type", True, "")
		CurrentPerformance = CommonConstants.GetQuestionCurrentBackEndValue(Sourcewindow, "Performance", "Performance", True, "")
		CurrentModel = CommonConstants.GetQuestionCurrentBackEndValue(Sourcewindow, "Unit", "Model", True, "")
		CurrentSashMaterial = CommonConstants.GetQuestionCurrentBackEndValue(Sourcewindow, "Unit", "Sash Material", True, "")
		CurrentFrameCode = CommonConstants.GetQuestionCurrentBackEndValue(Sourcewindow, "Unit", "Frame Type", True, "")
		CurrentHinging = CommonConstants.GetQuestionCurrentBackEndValue(Sourcewindow, "Unit", "Hinging", True, "")
		CurrentSpacer = CommonConstants.GetQuestionCurrentBackEndValue(Sourcewindow, "Glass", "Glass Spacer", True, "")

		IsVinylDirectSet = CC_IsVinylDirectSet(Sourcewindow)
		IsVistaLuxeDirectSet = CC_IsVistaLuxeDirectSet(Sourcewindow)
		IsVistaLuxeCasementAwning = CC_IsVistaLuxeCasementAwningDirectSet(Sourcewindow)
		IsTiltTurn = CC_IsTiltTurn(Sourcewindow)
		IsVivante = CC_IsVivante(Sourcewindow)
		IsForgent = CC_IsForgent(Sourcewindow)
		IsUltra = CC_IsUltra(Sourcewindow)
		IsCasement = CC_IsCasement(Sourcewindow)
		IsAwning = CC_IsAwning(Sourcewindow)
		IsCasementAwningPicture = CC_IsCasementAwningPicture(Sourcewindow)
		IsDoubleHung = CC_IsDoubleHung(Sourcewindow)
		IsSingleHung = CC_IsSingleHung(Sourcewindow)
		IsSashKit = CC_IsSashKit(Sourcewindow)
		IsDoubleHungBay = CC_IsDoubleHungBay(Sourcewindow)
		IsSingleHungBay = CC_IsSingleHungBay(Sourcewindow)
		IsDoubleSingleHungTransom = CC_IsDoubleSingleHungTransom(Sourcewindow)
		IsDoubleSingleHungStudio = CC_IsDoubleSingleHungStudio(Sourcewindow)
		IsFSCExteriorDoor = CC_IsFSCExteriorDoor(Sourcewindow)
		IsFSCSlidingDoor = CC_IsFSCSlidingDoor(Sourcewindow)
		IsSingleSliding = CC_IsSingleSliding(Sourcewindow)
		IsDoubleSliding = CC_IsDoubleSliding(Sourcewindow)
		IsTripleSliding = CC_IsTripleSliding(Sourcewindow)
		IsQuadSliding = CC_IsQuadSliding(Sourcewindow)

		' And binds tighter than Or, so "Direct Set" only triggers this when the unit is not
		' tilt-turn. Any one of the other conditions alone hides the whole question. The exit
		' skips both validation calls.
		If (CurrentSashMaterial = "Fiberglass" Or CurrentSashMaterial.Contains("Steel")) Or _
		CC_IsLiftandSlide(Sourcewindow) Or _
		CurrentFrameCode.Contains("Direct Set") And Not IsTiltTurn Or IsVistaLuxeDirectSet Or IsVistaLuxeCasementAwning Or _
		IsVivante Or (CurrentUnitType = "Stationary Astragal Only") Then
			If Not GlazingBead Is Nothing Then GlazingBead.Visible = False
			Exit Sub
		End If

		If CC_IsVinyl(Sourcewindow) Then IsVinyl = True
		IsAddtionalRO149Needed = CC_IsUserOnDevServer(Sourcewindow)

		' IsImpact starts False and becomes True only when CC_IsImpact holds and some subunit with
		' glass has a glass type outside the listed Lami codes. The listed cases have empty bodies
		' and leave it unchanged. For example, "Lami61" keeps it False, while "Lami90" sets it
		' True.
		If CC_IsImpact(Sourcewindow) Then
			For Each subunit In Sourcewindow.SubUnits
				If Not subunit.glass Is Nothing AndAlso subunit.glass.Count > 0 Then
					TempGlassType = CommonConstants.GetQuestionCurrentBackEndValue(subunit, "Glass", "Glass Type", True, "")
					Select Case TempGlassType
						Case "Lami60"
						Case "Lami61"
						Case "Lami62"
						Case "Lami63"
						Case "Lami64"
						Case "Lami65"
						Case "Lami66"
						Case "Lami67"
						Case "Lami68-TE"
						Case "Lami69"
						Case "Lami70"
						Case "Lami71"
						Case "Lami72"
						Case "Lami73"
						Case "Lami74"
						Case "Lami80"
						Case "Lami80-TE"
						Case "Lami81"
						Case "Lami81-TE"
						Case "Lami84"
						Case "Lami85"
						Case "Lami85-TE"
						Case Else
							IsImpact = True
					End Select
				End If
			Next
		End If

		' The first matching branch picks the key. On the "GB2" line, And binds before Or, so a
		' "Viewport" model gets "GB2" even on impact glass. "GB1" catches every non-impact unit
		' that is not Craftsman, Forgent or FSC door, so "GB3" is reached only for non-impact
		' Craftsman units. Every path sets a key, with "I" as the fallback.
		If IsVinyl And (CurrentUnitType = "Glass Only" Or (IsVinylDirectSet Or CurrentHinging = "S") And CurrentUnitType = _
		"Frame Only") Then
			AutoAnswerID = "GB4"
		ElseIf CurrentUnitType = "Glass Only" And Not IsVinyl Then
			AutoAnswerID = "GB5"
		ElseIf Not IsImpact And CurrentUnitType = "Grille Only" Or CurrentModel = "Viewport" Then
			AutoAnswerID = "GB2"
		ElseIf Not IsImpact And (CurrentModel <> "Craftsman" And Not IsForgent And Not IsFSCExteriorDoor And _
		Not IsFSCSlidingDoor) Then
			AutoAnswerID = "GB1"
		ElseIf Not IsImpact And CurrentModel = "Craftsman" Then
			AutoAnswerID = "GB3"
		ElseIf IsForgent And (IsAwning Or IsCasement Or IsCasementAwningPicture) And (CurrentUnitType = _
		"Complete Unit" Or CurrentUnitType = "Mull Kit" Or CurrentUnitType = "Sash Only") And CurrentModel = _
		"Glastra/Wood" Then
			AutoAnswerID = "GB6"
		ElseIf IsImpact Then
			AutoAnswerID = "GB7"
		ElseIf Not IsImpact And (IsUltra And (IsFSCExteriorDoor Or IsFSCSlidingDoor)) Then
			AutoAnswerID = "BEVELED"
		Else
			AutoAnswerID = "I"
		End If

		Line2 = ""
		If Not (AutoAnswerID = "") And Not GlazingBead Is Nothing Then
			GlazingBead.HideAllAnswers()
			For Each Obj_answer In GlazingBead.Answers
				' Each answer is shown only when lookup table "115" returns "True" for the chosen
				' key and the answer's backend name. All other answers stay hidden after
				' HideAllAnswers.
				Line2 = CommonConstants.PK_LookupAttribute(Sourcewindow, "115", AutoAnswerID, Obj_answer.BackendName, "-")
				If Line2 = "True" Then Obj_answer.Visible = True
			Next
		End If

		' The three Secure Glazed answers are added on top of the lookup result for non-impact,
		' non-vinyl, non-door, non-sliding standard-performance units whose model is not
		' Traditional. Each answer is null-checked, so a missing answer is skipped.
		If Not IsImpact And (Not IsVinyl And Not IsFSCExteriorDoor And Not IsFSCSlidingDoor And Not IsSingleSliding And _
		Not IsDoubleSliding And Not IsTripleSliding And Not IsQuadSliding) And _
		CurrentPerformance = "Standard Performance" AndAlso _
		Not CurrentModel.Contains("Traditional") Then
			If Not GlazingBead.Answers("Secure Glazed - Beveled") Is Nothing Then GlazingBead.Answers("Secure Glazed - Beveled"). _
				Visible = True
			If Not GlazingBead.Answers("Secure Glazed - Ovolo") Is Nothing Then GlazingBead.Answers("Secure Glazed - Ovolo"). _
				Visible = True
			If Not GlazingBead.Answers("Secure Glazed - Square (S4S)") Is Nothing Then _
				GlazingBead.Answers("Secure Glazed - Square (S4S)").Visible = True
		End If

		' A Champagne spacer also shows the Secure Glazed answers, whatever the lookup returned.
		If CurrentSpacer = "Champagne" Then
			If Not GlazingBead.Answers("Secure Glazed - Beveled") Is Nothing Then GlazingBead.Answers("Secure Glazed - Beveled"). _
				Visible = True
			If Not GlazingBead.Answers("Secure Glazed - Ovolo") Is Nothing Then GlazingBead.Answers("Secure Glazed - Ovolo"). _
				Visible = True
			If Not GlazingBead.Answers("Secure Glazed - Square (S4S)") Is Nothing Then _
				GlazingBead.Answers("Secure Glazed - Square (S4S)").Visible = True
		End If

		' This runs last among the Secure Glazed rules, so a pivot door that is not VistaLuxe AL
		' hides them even if the two rules above showed them.
		If CC_IsPivotDoor(Sourcewindow) And Not CC_IsVistaLuxeAL(Sourcewindow) Then
			If Not GlazingBead.Answers("Secure Glazed - Beveled") Is Nothing Then GlazingBead.Answers("Secure Glazed - Beveled"). _
				Visible = False
			If Not GlazingBead.Answers("Secure Glazed - Ovolo") Is Nothing Then GlazingBead.Answers("Secure Glazed - Ovolo"). _
				Visible = False
			If Not GlazingBead.Answers("Secure Glazed - Square (S4S)") Is Nothing Then _
				GlazingBead.Answers("Secure Glazed - Square (S4S)").Visible = False
		End If

		' This list of two Glastra answers is always passed to ValidateInternalAnswers for this
		' question.
		GlassPriority.Add("Silver Glastra")
		GlassPriority.Add("Moondance Glastra")

		' A non-vinyl "Glass Only" unit had its answers filtered with "GB5", but the whole
		' question is hidden here. Validation still runs on it afterwards.
		If CurrentUnitType = "Glass Only" And Not IsVinyl Then GlazingBead.Visible = False
		Call ValidateInternalAnswers(Sourcewindow, GlazingBead, GlassPriority)
		Call ValidateCurrentQuestion(GlazingBead, Sourcewindow)

	End Sub

End Class
