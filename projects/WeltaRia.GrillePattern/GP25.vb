Imports System.Math
Imports TormeVex
Imports ZALDETIA.DataAccessInterface
Imports ZALDETIA.Interface
Imports ZALDETIA.WindowClassLibrary
Imports ZALDETIA.ClassLibrary
Imports TormeVex.ZALDETIAExceptions


Partial Public Class GP25
	Inherits clsGrillePattern

	' Recall this function w.r.t. all Specify Options
	Public RecallValidateSpecifyOptions As Boolean = False

	' Array of flags telling whether Vert and Horz bars changed
	Public VertChanged() As Boolean
	Public HorzChanged() As Boolean
	' For holding glasslist: so, when window.glass changed within GP functions, we don't affect the drawing
	Public OrigWindowGlassList As GlassList 	' Original window.glass list order when GP activated

	Private m_Validate_Questions_Called As Boolean	' Flag telling whether Validate_Questions routine already called once for class


#Region " Method Description "
	'This method resets the questions based on custom validation code
	'This method is called whenever a Certain Event happens
#End Region
	Public Overrides Sub Initialize()
		Dim i As Integer
		Dim ans As Answer
		Dim G As Glass
		Dim Q As Question

		' DrawMe creates the glass objects. If there are still none, nothing below can run.
		If glass.Count <= 0 Then window.DrawMe()		' Make sure glass objects exist for this window

		If glass.Count = 0 Then
			Exit Sub
		End If

		Validate_Questions()

		If window.glass.Count > 1 Then				' What 2 glass? Top and bottom fixed?
			Dim gI1 As Integer = 0
			Dim gI2 As Integer = 1
			' Only the first two panes are compared. The pane whose StartY is not past the
			' other's height becomes RoundTop. If neither pane lies past the other, no shape
			' is changed.
			If window.glass(gI1).StartY > window.glass(gI2).Height() Then
				gI1 = 1 : gI2 = 0
			ElseIf window.glass(gI2).StartY > window.glass(gI1).Height() Then
			Else
				gI1 = -1 : gI2 = -1
			End If
			If gI1 >= 0 And gI2 >= 0 Then
				window.glass(gI1).GlassShape = WindowTypes.RoundTop
			End If
		End If

		For Each G In glass
			Q = G.Questions("Grille Division Type")
			Q.CurrentAnswer = Q.Answers("Typical")	' Default Division Type to Typical
			' Check old problem where Typical/Custom Pattern types picture was shown,
			' but None was still the selected option for Divisions. This caused mixup between
			' Weight field.

			ValidateCurrentAnswers(G)

		Next

		ReDim VertChanged(0)							' Init VertChanged
		ReDim HorzChanged(0)							' Init HorzChanged

		' Get JoineryType for window for this pattern, to which other options are mapped
		If glass.Count > 0 Then JoineryI = Me.GetPatternJoineryType(Nothing)
		OrigWindowGlassList = glass				' set global variable copy for this window
		' Must stay paired with ReorderGlass(True) below. OrigWindowGlassList is set before
		' the reorder.
		If JoineryI.ReorderGlass = True Then Me.ReorderGlass(False)
		i = 0
		For Each G In glass
			ans = G.Questions("Grille Division Type").Answers("None")	' Get the Grille Divisions None option
			' None is offered only when there is more than one pane.
			If glass.Count = 1 Then
				ans.Visible = False					' if only one Glass then hide None Answer
			Else
				ans.Visible = True					' if more than one Glass then show None Answer
			End If
			SetCompanyDefaults(G)					' Set Custom options to company defaults
			' set the standardNum
			SetStandardNum(i)						' if standardnum changed then re-init. Custom options to company defaults
			SetVisibility(G)						' Set visibility
			i += 1									' Update window.glass() counter
		Next

		' Second pass, run after every pane has its defaults and standard number set.
		For Each G In glass							' Set visibility again for all glass
			SetVisibility(G)
		Next

		If JoineryI.ReorderGlass = True Then Me.ReorderGlass(True)

	End Sub

#Region " Method Description "
	'This function is used to handle when a property of a Grille is changed,  what happens to other questions as changes occur
#End Region
	Public Overloads Overrides Sub QuestionChangeLogic(ByVal changedquestion As Question, ByVal origquestion As Question)
		Dim GlassPosition As Integer
		Dim G As Glass
		If glass.Count = 0 Then
			Exit Sub
		End If
		For Each G In glass
			' A pane with no questions gets a clone of the window questions, and a shape taken
			' from the window if its own is undefined.
			If G.Questions.Count = 0 Then	' Only run this portion of code for first question change (if no window questions exist)
				Validate_Questions()			' called above to sync up all Q answers in glass with window.question
				G.Questions = Questions.Clone()
				If G.GlassShape = WindowTypes.Undefined Then G.GlassShape = window.WindowType
			Else
				Validate_Questions()
			End If
		Next G

		If glass.Count > 0 Then JoineryI = Me.GetPatternJoineryType(Nothing)	' Get JoineryType for window for this pattern, to which other options are mapped
		OrigWindowGlassList = glass				' set global variable copy for this window
		' Must stay paired with ReorderGlass(True) at the end, or the pane order is left
		' changed.
		If JoineryI.ReorderGlass = True Then Me.ReorderGlass(False)


		Dim FirstGrille As Boolean = True				' Flag, telling if first grille

		For Each G In glass
			' After this loop G is the pane that owns changedquestion, and GlassPosition
			' counts the panes before it. Later steps use G, so nothing may reassign it before
			' them.
			If G.Questions(changedquestion.BackendName) Is changedquestion Then Exit For
			FirstGrille = False
			GlassPosition += 1
		Next

		' BAR TYPE LOGIC
		Dim QuestionRef As Question
		Dim Q As Question

		' This match ignores case, but the later name checks are exact.
		Select Case UCase(changedquestion.BackendName)

			Case UCase("Grille Division Type")				 ' check if user is changing the grille division type to typical/custom/none
				Q = G.Questions("Grille Division Type")
				' Case-sensitive match. Only Typical answers reset the standard number.
				If InStr(Q.CurrentAnswer.BackendName, "Typical", CompareMethod.Binary) > 0 Then
					SetStandardNum(GlassPosition)
				End If

				Select Case UCase(Q.CurrentStringValue)
					Case UCase("Typical")
					Case UCase("Custom")
						' check if user is bringing the bars through coz user has changed the joinery type for the Grille to Double Offset
					Case Else
				End Select

			Case UCase("Bring Horizontal Bars Through")					' Can only occur when joinery = DO
			Case UCase("Bring Vertical Bars Through")						' Can only occur when joinery = DO
			Case UCase("Number Wide"), UCase("Number High")
				If (JoineryI.PatternType = PatternTypes.Rectangle Or JoineryI.PatternType = PatternTypes.Cross _
						Or JoineryI.PatternType = PatternTypes.PrairieSDH Or JoineryI.PatternType = PatternTypes.PerimeterSDH) Then
					Dim OneIfOpening As Integer		' Used to set Number Wide/Number High to 1 if appropriate
					If JoineryI.WideHighReference = WideHighReference.Daylight_Opening Then
						OneIfOpening = 1
					Else
						OneIfOpening = 0
					End If
					' IF NO BARS, CANT SPECIFY HORIZ/VERT SPACING:
					If G.Questions("Number Wide").CurrentFloatValue = OneIfOpening And G.Questions("Number High").CurrentFloatValue = OneIfOpening Then
						If changedquestion.BackendName = "Number Wide" Then
							G.Questions("Number High").CurrentAnswer = G.Questions("Number High").Answers(CStr(OneIfOpening + 1))
						Else
							G.Questions("Number Wide").CurrentAnswer = G.Questions("Number Wide").Answers(CStr(OneIfOpening + 1))
						End If
					End If
				End If
		End Select

		' If Grille Divisions or Custom Specify Type changed then refresh the specify options
		If changedquestion.BackendName = "Grille Division Type" Or changedquestion.BackendName = "Custom Specify Type" Then
			SetSpecifyVisibility(G)			' If Custom selected then make Special Options visible
			SetSpecifyValues(G)				' init specialoption list values
		End If

		' Validate spacing
		If InStr(changedquestion.BackendName, "Horizontal Specify ", _
			CompareMethod.Binary) > 0 Or InStr(changedquestion.BackendName, "Vertical Specify ", _
			CompareMethod.Binary) > 0 Then
			' A change under 0.00001 counts as no change.
			If Abs(changedquestion.CurrentFloatValue - origquestion.CurrentFloatValue) <= 0.00001 Then
				' Extrapolation problem in this case - so don't Validate numbers here.
				ValidateSpecifyOptions(G, Nothing, Nothing)
			Else
				ValidateSpecifyOptions(G, changedquestion, origquestion)
			End If
		Else
			ValidateSpecifyOptions(G, changedquestion, origquestion)
		End If


		If FirstGrille Then						' if first Grille for this window do something, else do nothing

			' PARADIGM DESKTOP 7977
			' Allow an ability to have different DOs (joinery changes) on each Grille
			' So, if JoineryI = DO then propogate and calculate other Grilles, else only calculate itself
			Dim AllDOSame As Boolean = JoineryI.AllDOsSame
			' With all DOs the same, every later pane gets the change and is recalculated.
			' Otherwise only bar counts, types and division type are copied, and a None value
			' is never copied.
			If AllDOSame Then

				For Each G In glass			' set all grilles to same value

					If FirstGrille = False Then
						QuestionRef = G.Questions(changedquestion.BackendName)
						Select Case QuestionRef.QuestionType
							Case QuestionTypes.YesNo, QuestionTypes.MultipleChoice
								QuestionRef.CurrentAnswer = QuestionRef.Answers(changedquestion.CurrentAnswer.BackendName)
							Case QuestionTypes.NumericTextEntry
								QuestionRef.CurrentFloatValue = changedquestion.CurrentFloatValue
							Case QuestionTypes.TextEntry
								QuestionRef.CurrentStringValue = changedquestion.CurrentStringValue
						End Select
						' The nested call does its own ReorderGlass(False) and
						' ReorderGlass(True), so the order is restored before it and reordered
						' again after it.
						If JoineryI.ReorderGlass = True Then Me.ReorderGlass(True)
						' The same question goes in as changed and original, so the nested
						' spacing check sees no difference and validates without
						' extrapolating. QuestionRef belongs to a later pane, so the nested
						' call finds FirstGrille False and does not propagate again.
						QuestionChangeLogic(QuestionRef, QuestionRef)
						If JoineryI.ReorderGlass = True Then Me.ReorderGlass(False)
					End If

					FirstGrille = False
				Next

			Else	' Joineries differ depending on Grille
				Select Case changedquestion.BackendName
					Case "Grille Division Type", "Number Wide", "Number High", "Horizontal Bar Type", "Vertical Bar Type"				' if bar type changed then other bars must become equal
						' Only change if old bar type not none, because default Grille bar is None bar type, so if user chooses a
						' ... bar type for new Grille then set other undefined (ie. None) grilles to the first bar type (not None)
						If changedquestion.CurrentStringValue = "None" Then
						Else
							' Locked panes keep their answer, except Grille Division Type,
							' which is always copied.
							For Each G In glass						' set each Grille answer to new bar
								If FirstGrille = False Then
									QuestionRef = G.Questions(changedquestion.BackendName)
									' Next condition: handles GSM 924 issue
									If QuestionRef.Locked = False Then
										QuestionRef.CurrentAnswer = QuestionRef.Answers(changedquestion.CurrentAnswer.BackendName)
									ElseIf changedquestion.BackendName = "Grille Division Type" Then
										QuestionRef.CurrentAnswer = QuestionRef.Answers(changedquestion.CurrentAnswer.BackendName)
									End If
								End If
								FirstGrille = False
							Next
						End If

					Case "Bring Vertical Bars Through"				' Can only occur when joinery = DO

					Case "Bring Horizontal Bars Through"				' Can only occur when joinery = DO
				End Select
			End If
		Else
			' if this is not the first glass then do nothing
		End If
		CustomerSpecificQuestionChangeLogic(changedquestion, origquestion)

		For Each G In glass
			SetVisibility(G)					' Set visibility based on joinery type change
		Next

		If JoineryI.ReorderGlass = True Then Me.ReorderGlass(True)

	End Sub


End Class
