' Works out how many custom-specify entries a Renaissance grille glass gets and sets the
' visibility, lock state and system answers of the related questions. SetSpecifyVisibility drives
' this: it first hides and unlocks every numbered Vertical and Horizontal Specify question, then
' sets up the specify-type, lower-rectangle, direction and flanker-angle questions. It then calls
' GetCSNumVis for the counts, shows that many specify questions and may lock the upper half of the
' vertical ones. GetCSNumVis and GetRectNumHigh start from the Number Wide/High, spoke and
' radius-bar answers and adjust them by the joinery reference settings. DefaultNumSpokes and
' GetLine are separate helpers.
Option Strict Off

Imports WeltaRia
Imports System.Math
Imports TormeVex

Partial Public MustInherit Class RenaissanceBasePattern
	Inherits PatternLibrary

	''' <summary>
	''' Fills NumVisWide/NumVisHigh with the visible division counts. SetSpecifyVisibility shows one
	''' fewer Vertical/Horizontal Specify question than each count. With AccountSpecify left True, a
	''' specify type outside the listed cases zeroes the count. That also happens when the division
	''' type is not a Specify type, because the type strings then stay Nothing.
	''' </summary>
	Private Sub GetCSNumVis(ByVal oglass As Glass, ByRef NumVisWide As Integer, ByRef NumVisHigh As Integer, ByRef JoineryI As RenaissanceBasePattern.JoineryInfoRenaissance, Optional ByVal AccountSpecify As Boolean = True)
		'gets cs units
		Dim sSpecifyType As String = Nothing
		Dim SpecifySharedAnswer As Question
		Dim SideLite As Boolean
		Dim PatternConfig As String
		Dim NumRadiusBars As Integer
		Dim SpokeNumber As Integer
		Dim sLowerRectSpecif As String
		Dim WinType As WindowTypes
		Dim sCustSpecifyType As String = Nothing

		sLowerRectSpecif = Nothing

		' A glass shape of 0 falls back to the window's own type.
		If oglass.GlassShape = 0 Then
			WinType = Me.window.WindowType
		Else
			WinType = oglass.GlassShape
		End If

		Try
			' If the spoke lookup throws, SpokeNumber stays 0 and the radius bars default to 1. If
			' only the radius-bar lookup throws, the spokes read so far are kept.
			SpokeNumber = oglass.Questions("Number of Spokes").CurrentFloatValue
			NumRadiusBars = oglass.Questions("Number Of Radius Bars").CurrentFloatValue
		Catch
			NumRadiusBars = 1
		End Try
		NumVisWide = oglass.Questions("Number Wide").CurrentFloatValue
		NumVisHigh = oglass.Questions("Number High").CurrentFloatValue

		' A two-wide half-circle transom is handled as an arch top, which skips the pattern and
		' horizontal-reference adjustments below.
		If NumVisWide = 2 Then
			Select Case WinType
				Case WindowTypes.halfcircletransom
					WinType = WindowTypes.ARCHTOP
				Case WindowTypes.halfcirclefixedsash
			End Select
		End If
		' Binary compare, so only a case-exact "Specify" in the division type enables the custom
		' types.
		If InStr(oglass.Questions("Grille Division Type").CurrentStringValue, "Specify", CompareMethod.Binary) > 0 Then
			sCustSpecifyType = oglass.Questions("Custom Specify Type").CurrentStringValue
			sSpecifyType = sCustSpecifyType
			sLowerRectSpecif = sCustSpecifyType

			'lower rectangle specify
			SpecifySharedAnswer = oglass.Questions("Lower Rectangle Specify Type")
			If Not IsNothing(SpecifySharedAnswer) Then
				' A visible lower-rectangle answer overrides the custom type, but only for the
				' height count.
				If SpecifySharedAnswer.Visible = True Then sLowerRectSpecif = SpecifySharedAnswer.CurrentAnswer.StringValue
			End If
		End If
		PatternConfig = "Standard"
		Try
			PatternConfig = oglass.Questions("Pattern Configuration").CurrentStringValue
		Catch
		End Try
		' Parsed as (WinType = ARCHTOP) = False, so this block runs for every shape except arch
		' top.
		If WinType = WindowTypes.ARCHTOP = False Then
			Select Case PatternConfig
				Case "Ladder", "Ladder Prairie"
					' Checks the raw glass shape, not WinType. Example for a transom with 5 spokes
					' and 2 radius bars: 5 - 1 + 4 = 8.
					Select Case oglass.GlassShape
						Case WindowTypes.halfcircletransom
							NumVisWide = SpokeNumber - 1
							NumVisWide = NumVisWide + (NumRadiusBars * 2)
						Case Else
							NumVisWide = SpokeNumber
							NumVisWide = NumVisWide + (NumRadiusBars * 1)
					End Select
					' Marks the ladder case so the division-line +1 to the width below is skipped.
					SideLite = 1
				Case "Closed Hub", "Solid Hub", "Split Hub"
					Select Case oglass.GlassShape
						Case WindowTypes.halfcircletransom
							If NumVisHigh <= 0 Then
								NumVisWide = 3
							End If
					End Select
			End Select
			Select Case JoineryI.HorizontalDivisionReference
				Case HorizontalDivisionReference.NumberHigh_At_Side
					NumVisHigh = NumVisHigh + 1
				Case HorizontalDivisionReference.NumberHigh_At_Center
					'do nothing
				Case HorizontalDivisionReference.NumberHighByRectangle
					NumVisHigh = NumVisHigh + (NumRadiusBars + 1)
			End Select
		End If
		' With Option Strict Off, SideLite = 0 is true only while SideLite is False.
		If JoineryI.WideHighReference = WideHighReference.DivisionLine And SideLite = 0 Then NumVisWide = NumVisWide + 1
		If JoineryI.WideHighReference = WideHighReference.DivisionLine Then NumVisHigh = NumVisHigh + 1

		Select Case sLowerRectSpecif
			Case "CL Coordinates from OS Unit"
				'if it is daylight opening then the visible equals the high.
			Case "CL Coordinates from OS Glass (Baseline)"
				'everything high is visible
			Case "Daylight Opening", "Daylight Opening (Left to Right, Top to Bottom)", "CL Coordinates from OS Glass (Continuous)", "CL Coordinates from OS Unit (Continuous)"
				' Daylight-opening and continuous types gain one extra height division when there
				' is more than one.
				If NumVisHigh > 1 Then NumVisHigh = NumVisHigh + 1
			Case Else
				If AccountSpecify = True Then NumVisHigh = 0
		End Select
		Select Case sSpecifyType
			Case "CL Coordinates from OS Unit"
				'bars are visible determined by highest point near the center
			Case "CL Coordinates from OS Glass (Baseline)"
				'everything high is visible
			Case "Daylight Opening", "Daylight Opening (Left to Right, Top to Bottom)", "CL Coordinates from OS Glass (Continuous)", "CL Coordinates from OS Unit (Continuous)"
				If NumVisWide > 1 Then NumVisWide = NumVisWide + 1
			Case "Hub(s) Width", "Outside to Outside"
				Select Case oglass.GlassShape
					Case WindowTypes.halfcircletransom
						NumVisWide = NumVisWide - 1
						' Only half the transom's bars get their own entry. Example: 7 → 6 → 6/2 =
						' 3 → 4.
						NumVisWide = CInt(GeneralMath.Round(NumVisWide / 2, 0, GeneralMath.RoundDirection.Nearest)) + 1
					Case WindowTypes.halfcirclefixedsash 'do nothing
				End Select
			Case Else
				If AccountSpecify = True Then NumVisWide = 0
		End Select
	End Sub

	''' <summary>
	''' Returns a segment of length 5 that starts at the given point and points at Angle in radians.
	''' </summary>
	Private Function GetLine(ByVal Startx As Single, ByVal Starty As Single, ByVal Angle As Single) As LineSegment
		Dim endx As Single
		Dim endy As Single
		Dim TempLine As LineSegment

		If Angle <= PI / 2 Then
			endx = Startx + (Cos(Angle) * 5)
			endy = Starty + (Sin(Angle) * 5)
		Else
			' Above π/2 the end is built from the supplementary angle with x taken leftward.
			' Example for 3π/4: x moves about -3.54 and y about +3.54.
			endx = Startx - (Cos(PI - Angle) * 5)
			endy = Starty + (Sin(PI - Angle) * 5)
		End If

		TempLine = New LineSegment(Startx, Starty, endx, endy)

		Return TempLine

	End Function

	''' <summary>
	''' Proposes a spoke count from the width and radius bars and writes it as a system answer.
	''' </summary>
	Private Sub DefaultNumSpokes(ByVal oGlass As Glass, ByVal NumberWide As Integer)
		'Defaults the number of spokes answer
		Dim NumSpokes As Integer
		Dim sPatternConfig As String
		Dim RenaissJoinery As RenaissanceBasePattern.JoineryInfoRenaissance
		RenaissJoinery = GetJoineryTypeForPatternRenaissance(oGlass)

		If RenaissJoinery.WideHighReference = WideHighReference.DivisionLine Then NumberWide = NumberWide + 1

		' Example: Number Wide 5 under DivisionLine becomes 6. With 2 radius bars this gives 6 - 1
		' - 2 = 3 spokes.
		NumSpokes = NumberWide - 1 - ((oGlass.Questions("Number Of Radius Bars").CurrentFloatValue - 1) * 2)
		sPatternConfig = oGlass.Questions("Pattern Configuration").CurrentStringValue
		Select Case sPatternConfig
			Case "Ladder", "Border", "Ladder Prairie"
				If RenaissJoinery.SpokeDefaulting = SpokeDefaultOptions.Always3forLadder_Border Then
					NumSpokes = 3
				End If
		End Select

		' The answer is written only when the current answer's backend name is not "Unanswered".
		' It is looked up by the spoke count's text, so the count must exist as an answer key.
		If oGlass.Questions("Number of Spokes").CurrentAnswerBackendName <> "Unanswered" Then
			oGlass.Questions("Number of Spokes").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Number of Spokes").Answers(CStr(NumSpokes)), AnsweredBy.System)
		End If
	End Sub

	''' <summary>
	''' The division-line check uses the passed joinery, but the horizontal reference comes from a
	''' fresh GetJoineryTypeForPatternRenaissance call. Example: Number High 3, DivisionLine,
	''' NumberHigh_At_Center gives 4 - 2 = 2. The result can be zero or negative.
	''' </summary>
	Private Function GetRectNumHigh(ByVal oGlass As Glass, ByVal joinery As RenaissanceBasePattern.JoineryInfoRenaissance) As Integer
		'returns the total number of rectangle divisions in the high direction
		Dim RectNumHigh As Integer
		Dim RenaissJoinery As RenaissanceBasePattern.JoineryInfoRenaissance

		RectNumHigh = CInt(oGlass.Questions("Number High").CurrentFloatValue)
		RenaissJoinery = GetJoineryTypeForPatternRenaissance(oGlass)

		If joinery.WideHighReference = WideHighReference.DivisionLine Then RectNumHigh = RectNumHigh + 1

		Select Case RenaissJoinery.HorizontalDivisionReference
			Case HorizontalDivisionReference.NumberHigh_At_Center
				RectNumHigh = RectNumHigh - 2
			Case HorizontalDivisionReference.NumberHigh_At_Side
				RectNumHigh = RectNumHigh - 1
			Case HorizontalDivisionReference.NumberHighByRectangle
				'done in cskeyissues
		End Select
		Return RectNumHigh
	End Function
	''' <summary>
	''' Each call starts by hiding and unlocking all specify questions, so earlier visibility never
	''' carries over.
	''' </summary>
	Public Overrides Sub SetSpecifyVisibility(ByVal oGlass As Glass)
		'Sets Vertical Specify 1 - (Number Of Bars-1) and Square Specify1-Number of Rectangles-1 Visible to true if created
		Dim WinType As WindowTypes
		Dim NumRadBarsDO As Single
		Dim NumSpokesDO As Single
		Dim NumDOHigh As Integer
		Dim NumDOWide As Integer
		Dim NumVisWide As Integer
		Dim NumVisHigh As Integer
		Dim temp As GrilleBarList = New GrilleBarList
		Dim SpecifySharedAnswer As Question
		Dim sCustSpecifyType As String = Nothing
		Dim sLowerRectSpecif As String = Nothing
		Dim i As Integer
		Dim JoineryI As RenaissanceBasePattern.JoineryInfoRenaissance

		JoineryI = GetJoineryTypeForPatternRenaissance(oGlass)

		Dim thickness As Single = Me.Grilleapp.BarThickness
		Dim sSpecifyType As String = Nothing

		'get win type
		If oGlass.GlassShape = 0 Then
			WinType = Me.window.WindowType
		Else
			WinType = oGlass.GlassShape
		End If

		' GetCSNumDOs fills the daylight-opening counts. Only NumDOWide is used here, for the
		' arch-top substitution.
		GetCSNumDOs(oGlass, NumDOWide, NumDOHigh, JoineryI)

		If NumDOWide = 2 Then
			Select Case WinType
				Case WindowTypes.halfcircletransom
					WinType = WindowTypes.ARCHTOP
				Case WindowTypes.halfcirclefixedsash
			End Select
		End If


		'get bar numwide
		Dim bars_with_specify As Integer = 1
		' Walks Vertical Specify 1, 2, … and stops at the first missing number. Questions after a
		' gap are left untouched.
		While Not oGlass.Questions("Vertical Specify " & bars_with_specify) Is Nothing
			oGlass.Questions("Vertical Specify " & bars_with_specify).Visible = False
			oGlass.Questions("Vertical Specify " & bars_with_specify).Locked = False
			bars_with_specify += 1
		End While

		'get square numhigh
		Dim Hsquares_with_Specify As Integer = 1
		While Not oGlass.Questions("Horizontal Specify " & Hsquares_with_Specify) Is Nothing
			oGlass.Questions("Horizontal Specify " & Hsquares_with_Specify).Visible = False
			oGlass.Questions("Horizontal Specify " & Hsquares_with_Specify).Locked = False
			Hsquares_with_Specify += 1
		End While

		Try
			NumSpokesDO = oGlass.Questions("Number of Spokes").CurrentFloatValue
			NumRadBarsDO = oGlass.Questions("Number Of Radius Bars").CurrentFloatValue
		Catch
			NumRadBarsDO = 1
		End Try

		'deal if Nothing points both JIC.

		If Not oGlass.Questions("Custom Specify Type") Is Nothing Then
			If InStr(oGlass.Questions("Grille Division Type").CurrentStringValue, "Specify", CompareMethod.Binary) > 0 Then

				oGlass.Questions("Custom Specify Type").Visible = True
			Else
				oGlass.Questions("Custom Specify Type").Visible = False
			End If
			' Read even when the division type is not Specify, so the lower-rectangle and locking
			' choices below still see the stored answer.
			sCustSpecifyType = oGlass.Questions("Custom Specify Type").CurrentStringValue
			If InStr(oGlass.Questions("Grille Division Type").CurrentStringValue, "Specify", CompareMethod.Binary) > 0 Then
				sCustSpecifyType = oGlass.Questions("Custom Specify Type").CurrentStringValue
				sSpecifyType = sCustSpecifyType
				sLowerRectSpecif = sCustSpecifyType
			End If
			'lower rectangle specify
			SpecifySharedAnswer = oGlass.Questions("Lower Rectangle Specify Type")
			If Not IsNothing(SpecifySharedAnswer) Then
				SpecifySharedAnswer.Visible = False
				' The lower-rectangle question is shown only when rectangles exist in the height
				' and the type is hub or outside-to-outside.
				If GetRectNumHigh(oGlass, JoineryI) > 0 Then
					Select Case sCustSpecifyType
						Case "Hub(s) Width", "Outside to Outside"
							SpecifySharedAnswer.Visible = True
					End Select
				End If
			End If
			'lower rectangle specify
			SpecifySharedAnswer = oGlass.Questions("Lower Rectangle Specify Type")
			' Read again after the visibility was set above. The override applies only when the
			' question was just shown.
			If Not IsNothing(SpecifySharedAnswer) Then
				If SpecifySharedAnswer.Visible = True Then sLowerRectSpecif = SpecifySharedAnswer.CurrentAnswer.StringValue
			End If

			If Not oGlass.Questions("Custom Specify Direction") Is Nothing Then
				If oGlass.Questions("Custom Specify Type").Visible = True Then
					Select Case sLowerRectSpecif
						' For these types the user chooses the direction, unless the joinery fixes
						' it. In that case the question is answered by the system and hidden.
						Case "Daylight Opening", "CL Coordinates from OS Unit (Continuous)", "CL Coordinates from OS Unit", "CL Coordinates from OS Glass (Baseline)", "CL Coordinates from OS Glass (Continuous)"
							oGlass.Questions("Custom Specify Direction").Answers.ShowAllAnswers()
							Me.FilterUnanswered(oGlass, oGlass.Questions("Custom Specify Direction"))
							Select Case JoineryI.CustomSpecifyDirectionApplicable
								Case CustomSpecifyDirections.UpToDown
									oGlass.Questions("Custom Specify Direction").Visible = False
									oGlass.Questions("Custom Specify Direction").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Custom Specify Direction").Answers("Left to Right, Top to Bottom"), AnsweredBy.System)
								Case CustomSpecifyDirections.DowntoUp
									oGlass.Questions("Custom Specify Direction").Visible = False
									oGlass.Questions("Custom Specify Direction").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Custom Specify Direction").Answers("Left to Right, Bottom to Top"), AnsweredBy.System)
								Case Else
									oGlass.Questions("Custom Specify Direction").Visible = True
							End Select
						Case "Daylight Opening (Left to Right, Top to Bottom)"
							oGlass.Questions("Custom Specify Direction").Answers("Left to Right, Top to Bottom").Visible = True
							oGlass.Questions("Custom Specify Direction").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Custom Specify Direction").Answers("Left to Right, Top to Bottom"), AnsweredBy.System)
							oGlass.Questions("Custom Specify Direction").Visible = False
						Case Else
							' Any other type is forced to bottom-to-top and hidden.
							oGlass.Questions("Custom Specify Direction").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Custom Specify Direction").Answers("Left to Right, Bottom to Top"), AnsweredBy.System)
							oGlass.Questions("Custom Specify Direction").Visible = False
					End Select
				Else
					oGlass.Questions("Custom Specify Direction").Visible = False
				End If
				' The flanker angle is checked only when the direction question exists. It is
				' shown only for a visible specify type and joinery that allows a spoke angle.
				If Not IsNothing(oGlass.Questions("Flanker Spoke Angle")) Then
					oGlass.Questions("Flanker Spoke Angle").Visible = False
					If oGlass.Questions("Custom Specify Type").Visible = True Then
						If JoineryI.SpecifySpokeAngle = True Then
							oGlass.Questions("Flanker Spoke Angle").Visible = True
						End If
					End If
				End If
			End If

			'*****************************************************************
			'*****************begin Square and Bar specify
			'*****************************************************************

			'Set NumVisWide & VisHigh
			GetCSNumVis(oGlass, NumVisWide, NumVisHigh, JoineryI)

			'Make all the questions visible
			For i = 1 To NumVisWide - 1
				If Not oGlass.Questions("Vertical Specify " & i) Is Nothing Then
					oGlass.Questions("Vertical Specify " & i).Visible = True
				End If
			Next i

			For i = 1 To NumVisHigh - 1
				If Not oGlass.Questions("Horizontal Specify " & i) Is Nothing Then
					oGlass.Questions("Horizontal Specify " & i).Visible = True
				End If
			Next i

			Select Case sCustSpecifyType
				Case "Hub(s) Width", "Outside to Outside"

				Case Else
					Select Case WinType
						Case WindowTypes.halfcircletransom, WindowTypes.trapezoid, WindowTypes.segmentcircle, WindowTypes.arch_and_rectangle, WindowTypes.rectangle, WindowTypes.keystone, WindowTypes.halfhexagontransom, WindowTypes.quartercircle, WindowTypes.ellipse, WindowTypes.gothicarch
							' Locks the vertical entries past the middle. For the CL Unit/Baseline
							' types, NumVisWide 6 leaves 1–2 editable, and 5 also leaves 1–2. For
							' the other types, 6 leaves 1–3 editable. An arch-top WinType is not
							' in the list, so nothing is locked for it.
							For i = 1 To NumVisWide - 1
								Select Case sCustSpecifyType
									Case "CL Coordinates from OS Unit", "CL Coordinates from OS Glass (Baseline)"
										If NumVisWide / 2 = CInt(NumVisWide / 2) Then
											If i > (NumVisWide / 2) - 1 Then oGlass.Questions("Vertical Specify " & i).Locked = True
										Else
											If i > (NumVisWide / 2) Then oGlass.Questions("Vertical Specify " & i).Locked = True
										End If
									Case Else
										If i > (NumVisWide / 2) Then oGlass.Questions("Vertical Specify " & i).Locked = True
								End Select
							Next
					End Select
			End Select
		End If


	End Sub
End Class
