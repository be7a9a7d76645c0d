' Turns geo-bom formulas and window answers into bill-of-materials instructions for vinyl profile
' parts, picks profile numbers and per-foot weights for part types, and gathers the windows joined
' to one window by integral mulls. VinylPopulateGeoBomInstructionValues_Teutonic evaluates each
' geo-bom instruction of a part against a segment, then adds orientation, quantity, profile, color
' answers, a combined color string, part length, total weight and finally a part value, in that
' order. GetPartProfileInfo_Teutonic maps a part type and the window's answers to a profile
' number, a weight or the exterior color answer. BuildIntergralMullWindowList_Teutonic uses
' VerifyWindowMullType to collect every integral-mulled window in Common.Windows, then
' FindMulledWindowsInSameFrame walks the joins from the current window so only its connected group
' is appended to the caller's list.
Imports System.Math
Imports WeltaRia
Imports WeltaRia.VSAPKLibrary
Imports TormeVex

Partial Public Class BillOfMaterials_Frame_Sash
	Inherits VSAPKLibrary

#Region "Vinyl Functions"

#Region "Vinyl Geo-Bom"

#Region "Teutonic Vinyl Profiles"
	''' <summary>
	''' Instruction lookups by name yield Nothing when the name is absent, and the method relies on
	''' that both to skip names already set and to guard the weight and value steps at the end.
	''' </summary>
	Private Sub VinylPopulateGeoBomInstructionValues_Teutonic(ByVal oWindow As AWindow, ByVal oPart As CommonLibrary.MultilevelBomPart, ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal segment As CompSegment, ByVal strColorOrientation As String)

		Dim lstGeoBomInstruction As List(Of CSSharedFunctions.GeoBomInstruction) = CSSharedFunctions.BOM_GetGeoBomPartInstructions(oPart)
		For Each oGeoBomInstruction As CSSharedFunctions.GeoBomInstruction In lstGeoBomInstruction
			Dim strFormulaReturnValue As String = oGeoBomInstruction.Formula(segment)
			' A formula result is used only when it is non-empty and not "0", when the instruction
			' is not a cut angle on a circle window, and when the part has no instruction of that
			' name yet, so an earlier value is never overwritten; a formula returning "0" adds
			' nothing.
			If (strFormulaReturnValue IsNot Nothing AndAlso strFormulaReturnValue IsNot String.Empty AndAlso strFormulaReturnValue <> "0" AndAlso Not (oGeoBomInstruction.Name.Contains("Cut Angle") And oWindow.Shape = WindowTypes.Circle) AndAlso oPart.Instructions(oGeoBomInstruction.Name) Is Nothing) Then
				' The instruction is created with its default value first so the lookup on the
				' next line finds it, and then its value is replaced by the formula result.
				AddBomPartInstruction(oPart, oAssembly, oGeoBomInstruction.Name, oGeoBomInstruction.DefaultValue)
				oPart.Instructions(oGeoBomInstruction.Name).Value = strFormulaReturnValue
				If oPart.Description.Contains("Screen Channel") Or oPart.Description.Contains("Glazing Bead") Then
					If oGeoBomInstruction.Name = "Cut Length" And IsNumeric(oPart.Instructions(oGeoBomInstruction.Name).Value) Then

					End If
				End If
			End If
		Next

		' The assembly name is read once here and used below to keep Sash-named color questions
		' off the Frame and Frame-named questions off sash-type assemblies.
		Dim strAssemblyName As String = oAssembly.Name

		AddPartOrientaionInstruction(oPart, segment)
		' Quantity defaults to 1 only when no geo-bom formula already supplied it.
		If (oPart.Instructions("Quantity") Is Nothing) Then
			AddNewPartInstruction(oPart, "Quantity", 1)
		End If

		' An ID containing "251886" and any L or R loses its final character before it is stored
		' as Profile, so "251886L" becomes "251886".
		If (oPart.ID.Contains("251886") And (oPart.ID.Contains("L") Or oPart.ID.Contains("R"))) Then
			oPart.ID = oPart.ID.Remove(oPart.ID.Length - 1)
		End If
		AddNewPartInstruction(oPart, "Profile", oPart.ID)

		' Color questions are copied only when the window has a Species-Finish-Color group, and
		' only its visible questions are read.
		If oWindow.QuestionGroups("Species-Finish-Color") IsNot Nothing Then
			For Each oQuestion As SeldaVex.Question In oWindow.QuestionGroups("Species-Finish-Color").Questions.VisibleQuestions
				' The answer stays empty for an unanswered dropdown, a blank text question or any
				' other question type, and such empty answers are still written as instructions
				' when the orientation filter lets them through.
				Dim strAnswer As String = ""
				If (oQuestion.QuestionType = QuestionTypes.DropDown And oQuestion.CurrentAnswer IsNot Nothing) Then
					strAnswer = oQuestion.CurrentAnswer.DisplayName
				ElseIf (oQuestion.QuestionType = QuestionTypes.Text And oQuestion.CurrentStringValue.Length > 0) Then
					strAnswer = oQuestion.CurrentStringValue
				ElseIf (oQuestion.QuestionType = QuestionTypes.Length) Then
					strAnswer = CStr(oQuestion.CurrentFloatValue)
				End If

				' Any orientation value other than the three cases adds no question instructions.
				Select Case strColorOrientation
					Case "Interior/Exterior"
						' Every question is added except Sash-named ones on the Frame assembly and
						' Frame-named ones on assemblies whose names contain Sash, Panel or
						' Astragal; for example "Sash Interior Color" is skipped on "Frame".
						If Not (oQuestion.DisplayName.Contains("Sash") And strAssemblyName = "Frame") And Not (oQuestion.DisplayName.Contains("Frame") And (strAssemblyName.Contains("Sash") Or strAssemblyName.Contains("Panel") Or strAssemblyName.Contains("Astragal"))) Then
							AddNewPartInstruction(oPart, oQuestion.DisplayName, strAnswer)
						End If
					Case "Exterior"
						' Unlike the combined case, Frame-named questions are excluded only on
						' Sash assemblies, and the display name must also contain "Exterior".
						If Not (oQuestion.DisplayName.Contains("Sash") And strAssemblyName = "Frame") And Not (oQuestion.DisplayName.Contains("Frame") And strAssemblyName.Contains("Sash")) Then
							If (oQuestion.DisplayName.Contains("Exterior")) Then
								AddNewPartInstruction(oPart, oQuestion.DisplayName, strAnswer)
							End If
						End If
					Case "Interior"
						' Same exclusions as the exterior case, but the display name must contain
						' "Interior".
						If Not (oQuestion.DisplayName.Contains("Sash") And strAssemblyName = "Frame") And Not (oQuestion.DisplayName.Contains("Frame") And strAssemblyName.Contains("Sash")) Then
							If (oQuestion.DisplayName.Contains("Interior")) Then
								AddNewPartInstruction(oPart, oQuestion.DisplayName, strAnswer)
							End If
						End If
				End Select
			Next

		End If
		'get information from Interior/Exterior attributes

		Dim strColorInformation As String = ""
		Dim strBaseColor As String = ""
		Dim strFrameExteriorFinish As String = ""
		Dim strFrameExteriorColor As String = ""
		Dim strFrameInteriorSpeciesFormFinishColor As String = ""
		Dim strFrameInteriorFinish As String = ""
		Dim strFinalColorInfo As String = ""

		' The assembly name chooses which component's color data is read; Screen Receiver reads
		' only the exterior side of "Screen Receiver Kit" so its interior values stay empty,
		' Glazing Bead reads Sash data but takes its base color from the interior side, and any
		' other assembly leaves every value empty.
		If (oAssembly.Name = "Frame") Then
			Dim oFrameInteriorInfo As CSSharedFunctions.MilenixSpeciesFinishColorInfo = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior", True)
			Dim oFrameExteriorInfo As CSSharedFunctions.MilenixSpeciesFinishColorInfo = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True)

			strBaseColor = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True).BaseColor
			strFrameExteriorColor = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True).Color
			strFrameExteriorFinish = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True).Finish

			strFrameInteriorSpeciesFormFinishColor = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior", True).Color
			strFrameInteriorFinish = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior", True).Finish
		ElseIf (oAssembly.Name = "Screen Receiver") Then
			Dim oFrameExteriorInfo As CSSharedFunctions.MilenixSpeciesFinishColorInfo = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Screen Receiver Kit", "Exterior", True)

			strBaseColor = oFrameExteriorInfo.BaseColor
			strFrameExteriorColor = oFrameExteriorInfo.Color
			strFrameExteriorFinish = oFrameExteriorInfo.Finish
		ElseIf (oAssembly.Name = "Sash") Then
			Dim oFrameInteriorInfo As CSSharedFunctions.MilenixSpeciesFinishColorInfo = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Sash", "Interior", True)
			Dim oFrameExteriorInfo As CSSharedFunctions.MilenixSpeciesFinishColorInfo = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Sash", "Exterior", True)

			strBaseColor = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Sash", "Exterior", True).BaseColor
			strFrameExteriorColor = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Sash", "Exterior", True).Color
			strFrameExteriorFinish = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Sash", "Exterior", True).Finish

			strFrameInteriorSpeciesFormFinishColor = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Sash", "Interior", True).Color
			strFrameInteriorFinish = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Sash", "Interior", True).Finish
		ElseIf (oAssembly.Name = "Glazing Bead") Then
			Dim oFrameInteriorInfo As CSSharedFunctions.MilenixSpeciesFinishColorInfo = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Sash", "Interior", True)
			Dim oFrameExteriorInfo As CSSharedFunctions.MilenixSpeciesFinishColorInfo = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Sash", "Exterior", True)
			strBaseColor = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Sash", "Interior", True).BaseColor
			strFrameExteriorColor = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Sash", "Exterior", True).Color
			strFrameExteriorFinish = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Sash", "Exterior", True).Finish

			strFrameInteriorSpeciesFormFinishColor = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Sash", "Interior", True).Color
			strFrameInteriorFinish = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Sash", "Interior", True).Finish
		End If

		' With exterior "Bronze", base "White" and interior "Oak" the result is "Bronze | White |
		' Oak"; when the exterior color equals the base color only the base color is used and the
		' interior color is ignored.
		If (strFrameExteriorColor <> strBaseColor) Then
			strColorInformation = strFrameExteriorColor & " | " & strBaseColor

			' The interior color is appended only when it is non-blank and differs from the base
			' color.
			If strFrameInteriorSpeciesFormFinishColor <> "" AndAlso strFrameInteriorSpeciesFormFinishColor <> strBaseColor Then
				strColorInformation = strColorInformation & " | " & strFrameInteriorSpeciesFormFinishColor
			End If
		Else
			strColorInformation = strBaseColor
		End If
		' If exterior and base are both Nothing, the comparison above is not true,
		' strColorInformation becomes Nothing, and the final color stays the empty string.
		If (strColorInformation IsNot Nothing) Then
			strFinalColorInfo = strColorInformation
		End If

		' The same combined string is stored under both "Color" and "Color Information".
		AddNewPartInstruction(oPart, "Color", strFinalColorInfo)

		AddNewPartInstruction(oPart, "Color Information", strFinalColorInfo)


		' Part Length and the weight are derived only from a numeric Cut Length, so a non-numeric
		' or missing cut length leaves both out.
		If (oPart.Instructions("Cut Length") IsNot Nothing AndAlso IsNumeric(oPart.Instructions("Cut Length").Value)) Then
			AddNewPartInstruction(oPart, "Part Length", oPart.Instructions("Cut Length").Value)

			If (oPart.Instructions("Profile Weight") IsNot Nothing AndAlso IsNumeric(oPart.Instructions("Profile Weight").Value)) Then
				' The cut length is divided by 12 and multiplied by the profile weight; a cut
				' length of 48 with weight 1.33 gives 4 × 1.33 = 5.32.
				Dim dblLinealFt As Single = (CSng(oPart.Instructions("Cut Length").Value) / 12) * CSng(oPart.Instructions("Profile Weight").Value)
				AddNewPartInstruction(oPart, "Total Part Weight", CStr(dblLinealFt))
			End If
		End If

		' The part value is recomputed only when it is at most 1 and both lengths are numeric;
		' Part Length exists only when the step above ran, so this needs a numeric Cut Length.
		If (oPart.Value <= 1 AndAlso (oPart.Instructions("Part Length") IsNot Nothing And oPart.Instructions("Cut Length") IsNot Nothing) AndAlso (IsNumeric(oPart.Instructions("Part Length").Value) And IsNumeric(oPart.Instructions("Cut Length").Value))) Then
			oPart.Value = VinylGetPartInstructionInfo(oWindow, oPart, oAssembly, "Part Value")
		End If
	End Sub

	''' <summary>
	''' strReturnValue picks "Profile", "Weight" or "Color Information", and any other value returns
	''' the profile; an unmatched part type returns an empty profile and weight 0, and the weight is
	''' returned converted to a string.
	''' </summary>
	Private Function GetPartProfileInfo_Teutonic(ByVal oWindow As AWindow, ByVal strPartType As String, ByVal strReturnValue As String) As String
		Dim dblWeight As Single = 0.0
		' The sash style answer from the Unit group drives the Sash, Panel and Sash Reinforcement
		' cases.
		Dim strFrameStyle As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Style", True)
		Dim strPerformance As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True)
		Dim strProductName As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)
		Dim strSubProductName As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True)
		Dim strSubProductName2 As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)
		Dim strExteriorSpecies As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Color", True)

		Dim strProfile As String = ""
		dblWeight = 0.0
		'here is the weight of teutonic profile which have two different weights for differnet conditions

		Select Case strPartType

			Case "Head Jamb", "Sill Jamb", "LeftSide Jamb", "RightSide Jamb"
				' The door sill answer is read from the window's ParentWrapping, not from the
				' window itself.
				Dim strJambSillConditions As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill", True)

				' For door products with either listed sill, the model chooses the profile, and
				' any other model leaves the profile empty and the weight 0.
				If (strPartType = "Sill Jamb") And (strJambSillConditions = "Thermally Broken Aluminum Sill" Or strJambSillConditions = "ADA-compliant w/ Thermal Break") And (strProductName = "Swinging Door" Or strProductName = "Entrance Door") Then
					Select Case strSubProductName

						Case "North American with Fin (3 1/4"") (82.5mm)", "North American No Fin (3 1/4"") (82.5mm)"
							strProfile = "601215"
							dblWeight = 1.139

						Case "European No Fin (2 3/8"") (60mm)"
							strProfile = "554041"
							dblWeight = 0.979

					End Select
				Else
					' ADA sills on non-door products reach this branch; every other jamb,
					' including a thermally broken aluminum sill on a non-door product, gets the
					' default profile.
					If (strPartType = "Sill Jamb") And (strJambSillConditions = "ADA-compliant w/ Thermal Break") Then
						strProfile = "590120"
						dblWeight = 0.979
					Else
						strProfile = "260000"
						dblWeight = 1.122
					End If
				End If

			Case "Glazing Bead", "Glazing Spline"

				' Glass thickness values other than Double Glazed or Triple Glazed leave the
				' profile empty.
				Dim strGlazing As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass Thickness", True)
				Select Case strGlazing

					Case "Double Glazed"

						If (strPartType = "Glazing Bead") Then
							strProfile = "560600"
							dblWeight = 0.116
						ElseIf (strPartType = "Glazing Spline") Then
							strProfile = "865002"
							' Impact or Hurricane Zone performance replaces the default spline,
							' while the Blast branch for Fixed or Tilt/Turn products keeps the
							' default.
							If (strPerformance.Contains("Impact") Or strPerformance.Contains("Hurricane Zone")) Then
								strProfile = "865850"
							ElseIf strPerformance.Contains("Blast") And (strProductName = "Fixed" Or strProductName = "Tilt/Turn") Then
								strProfile = "865002"
							End If
							dblWeight = 0
						End If

					Case "Triple Glazed"

						If (strPartType = "Glazing Bead") Then
							strProfile = "MW040"
							dblWeight = 0.097
						ElseIf (strPartType = "Glazing Spline") Then
							strProfile = "864992"
							dblWeight = 0
							' Only an exact "Commercial Performance" answer replaces the
							' triple-glazed spline.
							If (strPerformance = "Commercial Performance") Then
								strProfile = "601575"
							End If
						End If

				End Select

			Case "Frame Reinforcement"

				strProfile = "244506"
				dblWeight = 1.33
				' Impact or Hurricane Zone with a North American model changes the reinforcement
				' unless the product is Fixed, Swinging Door or Entrance Door; with a European
				' model only Tilt-Slide Door changes it; the Blast rule applies only when neither
				' impact rule matched.
				If ((strPerformance.Contains("Impact") Or strPerformance.Contains("Hurricane Zone")) And strSubProductName.Contains("North American")) Then
					If Not (strProductName = "Fixed" Or strProductName = "Swinging Door" Or strSubProductName2 = "Entrance Door") Then
						strProfile = "237091"
						dblWeight = 1.33
					End If
				ElseIf ((strPerformance.Contains("Impact") Or strPerformance.Contains("Hurricane Zone")) And strSubProductName.Contains("European")) Then
					If (strProductName = "Tilt-Slide Door") Then
						strProfile = "256172"
						dblWeight = 1.33
					End If
				ElseIf (strPerformance.Contains("Blast")) Then
					strProfile = "237091"
					dblWeight = 1.33
				End If

			Case "Horizontal Screen Channel"

				strProfile = "600796"
				dblWeight = 0.082

			Case "Vertical Screen Channel"

				strProfile = "600806"
				dblWeight = 0.062

			Case "Sash", "Panel 1", "Panel 2", "Panel 3", "Panel 4"


				' A sash style not listed here leaves the profile empty and the weight 0.
				Select Case strFrameStyle
					Case "60mm Z Sash"
						strProfile = "554051"
						dblWeight = 0.937
					Case "74mm T Sash"
						strProfile = "554081"
						dblWeight = 0.937
					Case "74mm Z Sash"
						strProfile = "554081"
						dblWeight = 0.937
					Case "94mm T Sash"
						strProfile = "541170"
						dblWeight = 1.087
					Case "98mm Z Sash"
						strProfile = "541130"
						dblWeight = 0.937
					Case "118mm Z Sash"
						strProfile = "541150"
						dblWeight = 1.283
					Case "118mm T Sash"
						strProfile = "541150"
						dblWeight = 1.283
				End Select
			Case "Sash Reinforcement"
				' This default is kept for sash styles not listed below.
				strProfile = "244536"
				dblWeight = 1.33
				Select Case strFrameStyle

					Case "94mm T Sash", "98mm Z Sash", "118mm Z Sash", "118mm T Sash"
						strProfile = "251886"
						dblWeight = 1.813
					Case "74mm Z Sash"
						strProfile = "350193"
						dblWeight = 1.25
				End Select
			Case "Astragal"
				strProfile = "554091"
				dblWeight = 0.931
			Case "Sill Slopped Glazing Shim"
				Dim strExteriorShimColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Color", True)

				' Exterior colors other than Sand, Beige or White leave the shim profile empty,
				' but the weight is still set.
				If (strExteriorShimColor = "Sand" Or strExteriorShimColor = "Beige") Then
					strProfile = "5212206"
				ElseIf (strExteriorShimColor = "White") Then
					strProfile = "5412203"
				End If
				dblWeight = 0.0789

		End Select
		Select Case strReturnValue
			Case "Profile"
				Return strProfile
			Case "Weight"
				Return dblWeight
			Case "Color Information"
				Return strExteriorSpecies
			Case Else
				Return strProfile
		End Select
	End Function

#End Region
#End Region

#Region "Determine Mulls with Same Parent Frame for Integral Mulls Functions"

	''' <summary>
	''' A window with no integral mull on any side is appended alone; otherwise its connected
	''' integral-mull group is appended, and the list is returned unchanged when the window is not
	''' found among Common.Windows.
	''' </summary>
	Private Function BuildIntergralMullWindowList_Teutonic(ByVal oWindow As AWindow, ByVal Common As VSACommon, ByVal oWindowList As WindowList) As WindowList
		Dim blnCurrentWindowExists As Boolean = False

		Dim oWindowsInSameIntegralMull As New WindowList

		' The check is given a separate list, because VerifyWindowMullType adds every match to the
		' list passed in.
		If VerifyWindowMullType(oWindow, New WindowList, "Integral Mull") Then
			For Each oSiblingWindow As AWindow In Common.Windows
				' VerifyWindowMullType adds each matching sibling to oWindowsInSameIntegralMull,
				' so that list ends up holding every integral-mulled window in Common.
				If VerifyWindowMullType(oSiblingWindow, oWindowsInSameIntegralMull, "Integral Mull") Then
					If oSiblingWindow Is oWindow Then blnCurrentWindowExists = True
				End If

			Next
			If blnCurrentWindowExists Then
				oWindowsInSameIntegralMull = FindMulledWindowsInSameFrame(oWindow, New WindowList, oWindowsInSameIntegralMull, "Integral Mull")
				For Each oIntegralWin As AWindow In oWindowsInSameIntegralMull
					oWindowList.Add(oIntegralWin)
				Next
				Return oWindowList
			End If
		Else
			oWindowList.Add(oWindow)
			Return oWindowList
		End If
		If blnCurrentWindowExists Then
			For Each oIntegralWindow As AWindow In oWindowsInSameIntegralMull
				oWindowList.Add(oIntegralWindow)
			Next
			Return oWindowList
		Else
			Return oWindowList
		End If

	End Function
	''' <summary>
	''' The walk is depth first, skipping windows already in the list, and each window is added only
	''' after its joined neighbours, so the starting window is added to the list last.
	''' </summary>
	Private Function FindMulledWindowsInSameFrame(ByVal oCurrentWindow As AWindow, ByVal oWindowsInSameIntegralMull As WindowList, ByVal oWindowList_AllWindowsMulled As WindowList, ByVal strMullOption As String) As WindowList
		If CheckIfWindowAlreadyExistsInWindowlist(oCurrentWindow, oWindowsInSameIntegralMull) Then Return oWindowsInSameIntegralMull
		For Each oMulledWindow As AWindow In oWindowList_AllWindowsMulled
			If oMulledWindow Is oCurrentWindow Then Continue For
			If Not CheckIfWindowAlreadyExistsInWindowlist(oMulledWindow, oWindowsInSameIntegralMull) Then
				If CheckIfWindowsJionedByMullType(oMulledWindow, oCurrentWindow, oWindowsInSameIntegralMull, strMullOption) Then
					oWindowsInSameIntegralMull = FindMulledWindowsInSameFrame(oMulledWindow, oWindowsInSameIntegralMull, oWindowList_AllWindowsMulled, strMullOption)
				End If
			End If
		Next
		oWindowsInSameIntegralMull.Add(oCurrentWindow)
		Return oWindowsInSameIntegralMull
	End Function
	Private Function VerifyWindowMullType(ByVal oWindow As AWindow, ByVal oWindowList As WindowList, ByVal strMullOption As String) As Boolean
		Dim blnIsCorrectWindowType As Boolean = False
		' Only the first mull on each side is checked, and the option's backend name need only
		' contain strMullOption, so "Integral Mull" also matches longer names that include it.
		If oWindow.LeftMulls.Count > 0 AndAlso oWindow.LeftMulls(0).SelectedMullOption IsNot Nothing AndAlso oWindow.LeftMulls(0).SelectedMullOption.BackendName.Contains(strMullOption) Then blnIsCorrectWindowType = True
		If oWindow.RightMulls.Count > 0 AndAlso oWindow.RightMulls(0).SelectedMullOption IsNot Nothing AndAlso oWindow.RightMulls(0).SelectedMullOption.BackendName.Contains(strMullOption) Then blnIsCorrectWindowType = True
		If oWindow.TopMulls.Count > 0 AndAlso oWindow.TopMulls(0).SelectedMullOption IsNot Nothing AndAlso oWindow.TopMulls(0).SelectedMullOption.BackendName.Contains(strMullOption) Then blnIsCorrectWindowType = True
		If oWindow.BottomMulls.Count > 0 AndAlso oWindow.BottomMulls(0).SelectedMullOption IsNot Nothing AndAlso oWindow.BottomMulls(0).SelectedMullOption.BackendName.Contains(strMullOption) Then blnIsCorrectWindowType = True

		If blnIsCorrectWindowType Then oWindowList.Add(oWindow)
		Return blnIsCorrectWindowType
	End Function

#End Region

#End Region

End Class
