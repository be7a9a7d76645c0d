' Sets which per-pane glass questions are visible on a window's Glass group and fills a calculated
' total glass thickness. Validate_MOCKUP climbs to the top-level window to read the glass
' thickness and engineered-glass answers. When engineered glass is "Yes", it shows the exterior
' pane questions, then adds center and interior pane questions for triple glazing, or interior
' ones when the unit is not single glazed. It then sums pane and spacer thicknesses through
' GetCurrentFloatValue, which counts only visible questions, and passes each pane question to
' ValidateCurrentQuestion.
Imports TormeVex
Imports WeltaRia
Imports ZALDETIA.CodeLibrary.CommonCode
Imports ZALDETIA.WindowLibrary.StandardSub
Imports System.Math

Partial Public Class WindowQuestionFiltering_Glass
    Inherits VSAPKLibrary

#Region "Validation"

    Private Overloads Sub Validate_MOCKUP(ByVal SourceWindow As AWindow, ByRef ExteriorPaneGlass As Question, ByRef CenterPaneGlass As Question, ByRef InteriorPaneGlass As Question, ByRef ExteriorPaneType As Question, ByRef CenterPaneType As Question, ByRef InteriorPaneType As Question, ByRef ExteriorPaneObscure As Question, ByRef CenterPaneObscure As Question, ByRef InteriorPaneObscure As Question, ByRef ExteriorPattern As Question, ByRef CenterPattern As Question, ByRef InteriorPattern As Question, ByRef ExteriorSpandrel As Question, ByRef CenterSpandrel As Question, ByRef InteriorSpandrel As Question, ByRef ExteriorPaneTemp As Question, ByRef CenterPaneTemp As Question, ByRef InteriorPaneTemp As Question, ByRef InteriorPaneThermaPlus As Question, ByRef GlassSpacerThickness As Question, ByRef SecondGlassSpacerThickness As Question, ByRef CalculatedGlassThickness As Question, ByRef GlassType As Question, ByRef GlassObscure As Question, ByRef Tempered As Question, ByRef EngineeredGlass As Question)
        ' If any of the first twenty-two question arguments is Nothing, the method returns before
        ' changing any visibility or value.
        If ExteriorPaneGlass Is Nothing Then Return
        If CenterPaneGlass Is Nothing Then Return
        If InteriorPaneGlass Is Nothing Then Return
        If ExteriorPaneType Is Nothing Then Return
        If CenterPaneType Is Nothing Then Return
        If InteriorPaneType Is Nothing Then Return
        If ExteriorPaneObscure Is Nothing Then Return
        If CenterPaneObscure Is Nothing Then Return
        If InteriorPaneObscure Is Nothing Then Return
        If ExteriorPattern Is Nothing Then Return
        If CenterPattern Is Nothing Then Return
        If InteriorPattern Is Nothing Then Return
        If ExteriorSpandrel Is Nothing Then Return
        If CenterSpandrel Is Nothing Then Return
        If InteriorSpandrel Is Nothing Then Return
        If ExteriorPaneTemp Is Nothing Then Return
        If CenterPaneTemp Is Nothing Then Return
        If InteriorPaneTemp Is Nothing Then Return
        If InteriorPaneThermaPlus Is Nothing Then Return
        If GlassSpacerThickness Is Nothing Then Return
        If SecondGlassSpacerThickness Is Nothing Then Return
        If CalculatedGlassThickness Is Nothing Then Return

		' Climbs ParentWindow links until none is left, so the two lookups below read answers from
		' the top-level window; every parent is cast to Window.
		Dim oMainWindow As Window
		oMainWindow = CType(SourceWindow, Window)
		Do Until oMainWindow.ParentWindow Is Nothing
			oMainWindow = CType(oMainWindow.ParentWindow, Window)
		Loop

		' This back-end value of "Glass Thickness" is only compared with "Single Glazed" further
		' down.
		Dim strInsulationType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "Glass", "Glass Thickness", True, "")

		Dim strEngineeredGlass As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "Glass", "Engineered Glass - MOCK-UP", True, "")
		' EngineeredGlass is hidden on every call, whatever its answer.
		EngineeredGlass.Visible = False

		' Only the "Yes" case changes pane visibility, and it only shows questions; for any other
		' answer the pane questions keep whatever visibility they already had.
		If strEngineeredGlass = "Yes" Then
			oMainWindow.QuestionGroups("Glass").Questions("Glass").Visible = False
			GlassType.Visible = False
			GlassObscure.Visible = False
			Tempered.Visible = False
			ExteriorPaneGlass.Visible = True
			ExteriorPaneType.Visible = True
			ExteriorPaneObscure.Visible = True
			ExteriorPaneTemp.Visible = True
			' The obscure answers are read from SourceWindow, not the top-level window. "Pattern
			' (Obscure)" shows the pattern question, "Spandrel (Opaque)" shows the spandrel
			' question, and any other value leaves both as they were.
			Dim exteriorGlassObscure As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Exterior Pane Obscure/Opaque Glass", True, "")
			If exteriorGlassObscure = "Pattern (Obscure)" Then
				ExteriorPattern.Visible = True
			ElseIf exteriorGlassObscure = "Spandrel (Opaque)" Then
				ExteriorSpandrel.Visible = True
			End If

			' With triple glazing, the center and interior panes and both spacers are shown.
			' Otherwise, unless the unit is single glazed, only the interior pane and the first
			' spacer are shown. A single-glazed unit keeps only the exterior pane.
			If CSSharedFunctions.CC_IsTripleGlazed(oMainWindow) Then
				CenterPaneGlass.Visible = True
				CenterPaneType.Visible = True
				CenterPaneObscure.Visible = True
				CenterPaneTemp.Visible = True
				InteriorPaneGlass.Visible = True
				InteriorPaneType.Visible = True
				InteriorPaneObscure.Visible = True
				InteriorPaneTemp.Visible = True
				InteriorPaneThermaPlus.Visible = True
				GlassSpacerThickness.Visible = True
				SecondGlassSpacerThickness.Visible = True
				Dim centerGlassObscure As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Center Pane Obscure/Opaque Glass", True, "")
				If centerGlassObscure = "Pattern (Obscure)" Then
					CenterPattern.Visible = True
				ElseIf centerGlassObscure = "Spandrel (Opaque)" Then
					CenterSpandrel.Visible = True
				End If
				Dim interiorGlassObscure As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Interior Pane Obscure/Opaque Glass", True, "")
				If interiorGlassObscure = "Pattern (Obscure)" Then
					InteriorPattern.Visible = True
				ElseIf interiorGlassObscure = "Spandrel (Opaque)" Then
					InteriorSpandrel.Visible = True
				End If
			ElseIf strInsulationType <> "Single Glazed" Then
				InteriorPaneGlass.Visible = True
				InteriorPaneType.Visible = True
				InteriorPaneObscure.Visible = True
				InteriorPaneTemp.Visible = True
				InteriorPaneThermaPlus.Visible = True
				GlassSpacerThickness.Visible = True
				Dim interiorGlassObscure As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Interior Pane Obscure/Opaque Glass", True, "")
				If interiorGlassObscure = "Pattern (Obscure)" Then
					InteriorPattern.Visible = True
				ElseIf interiorGlassObscure = "Spandrel (Opaque)" Then
					InteriorSpandrel.Visible = True
				End If
			End If
		End If


		' Sums five thickness answers in millimetres. A hidden question contributes 0, so panes
		' left hidden above do not count. When the total is 0, CalculatedGlassThickness is left
		' untouched.
		Dim mckInc As Single = 0
		mckInc += GetCurrentFloatValue(SourceWindow.QuestionGroups("Glass").Questions("Exterior Pane Thickness"))
		mckInc += GetCurrentFloatValue(SourceWindow.QuestionGroups("Glass").Questions("Center Pane Thickness"))
		mckInc += GetCurrentFloatValue(SourceWindow.QuestionGroups("Glass").Questions("Interior Pane Thickness"))
		mckInc += GetCurrentFloatValue(SourceWindow.QuestionGroups("Glass").Questions("Glass Spacer Thickness"))
		mckInc += GetCurrentFloatValue(SourceWindow.QuestionGroups("Glass").Questions("Second Glass Spacer Thickness"))
		If mckInc <> 0 Then
			' The calculated question is shown and locked, and its value is written by code rather
			' than by the user.
			CalculatedGlassThickness.Visible = True
			CalculatedGlassThickness.Locked = True
			CalculatedGlassThickness.CommonLocked = CommonLock.No
			Dim fractTemp As Single
			Dim singleTemp As Single
			Dim fracTemp2 As Object
			' Converts millimetres to inches with 0.03937 and rounds to the nearest 1/64 inch
			' (0.015625). For example, 4 + 12 + 4 = 20 mm gives 0.7874 in, which is 50.39/64 and
			' rounds to 50/64 = 0.78125 before Num2Frac formats it as a fraction.
			fractTemp = CSng(mckInc * 0.03937)
			singleTemp = CSng(SharedLibrary.MathHelpers.Round(CDbl(fractTemp), 0.015625, GeneralMath.RoundDirection.Nearest))
			fracTemp2 = CommonConstants.Num2Frac(CDbl(singleTemp))
			' The stored text keeps the unrounded millimetre sum, followed by the rounded inch
			' fraction in parentheses with an inch mark.
			CalculatedGlassThickness.CurrentStringValue = CStr(mckInc) & " mm (" & fracTemp2 & """)"
		End If

		' Each pane, pattern, spandrel, temper and spacer question is validated after the
		' visibility changes above. CalculatedGlassThickness, GlassType, GlassObscure, Tempered
		' and EngineeredGlass are not passed.
		ValidateCurrentQuestion(ExteriorPaneGlass, Nothing)
		ValidateCurrentQuestion(CenterPaneGlass, Nothing)
		ValidateCurrentQuestion(InteriorPaneGlass, Nothing)
		ValidateCurrentQuestion(ExteriorPaneType, Nothing)
		ValidateCurrentQuestion(CenterPaneType, Nothing)
		ValidateCurrentQuestion(InteriorPaneType, Nothing)
		ValidateCurrentQuestion(ExteriorPaneObscure, Nothing)
		ValidateCurrentQuestion(CenterPaneObscure, Nothing)
		ValidateCurrentQuestion(InteriorPaneObscure, Nothing)
		ValidateCurrentQuestion(ExteriorPattern, Nothing)
		ValidateCurrentQuestion(CenterPattern, Nothing)
		ValidateCurrentQuestion(InteriorPattern, Nothing)
		ValidateCurrentQuestion(ExteriorSpandrel, Nothing)
		ValidateCurrentQuestion(CenterSpandrel, Nothing)
		ValidateCurrentQuestion(InteriorSpandrel, Nothing)
		ValidateCurrentQuestion(ExteriorPaneTemp, Nothing)
		ValidateCurrentQuestion(CenterPaneTemp, Nothing)
		ValidateCurrentQuestion(InteriorPaneTemp, Nothing)
		ValidateCurrentQuestion(InteriorPaneThermaPlus, Nothing)
		ValidateCurrentQuestion(GlassSpacerThickness, Nothing)
		ValidateCurrentQuestion(SecondGlassSpacerThickness, Nothing)

	End Sub

	''' <summary>
	''' Returns the FloatValue of the question's current answer, found by reference identity while
	''' scanning Answers. It returns 0 when the question is Nothing, hidden, or its current answer
	''' is not in the list.
	''' </summary>
	Private Function GetCurrentFloatValue(ByVal oQuestion As Question) As Single
		Dim retVal As Single = 0.0

		If Not oQuestion Is Nothing AndAlso oQuestion.Visible = True Then
			Dim oAnswer As Answer
			For Each oAnswer In oQuestion.Answers
				If oAnswer Is oQuestion.CurrentAnswer Then
					retVal = oAnswer.FloatValue
				End If
			Next
		End If
		Return retVal
	End Function

#End Region

End Class
