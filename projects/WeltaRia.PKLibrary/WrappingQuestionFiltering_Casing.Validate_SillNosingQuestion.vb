' Decides which casing-related questions are shown and which of their answers are offered for one
' sub-mull group of windows: sill nosing, custom sill nosing, sill nosing locator, display unit,
' standoff and RD test unit. Each validator returns at once when its question is Nothing, then
' reads the current back-end answers of sibling "Casing-Jambs-Trim" questions from the wrapping.
' It scans the group's windows for product traits and sets question and answer visibility from
' those facts. Most validators then pass an answer list to ValidateInternalAnswers for the first
' window and finish with ValidateCurrentQuestion. Custom sill nosing, the locator and standoff
' read the saved answers of Sill Nosing or Display Unit, so their result follows whatever those
' questions currently hold.
Imports TormeVex

Partial Public Class WrappingQuestionFiltering_Casing
	Inherits VSAPKLibrary

#Region " Sill Nosing Questions "

	''' <summary>
	''' Builds the Sill Nosing question from the series, the chosen exterior casing, back band,
	''' casing placement and flat casing thicknesses, plus traits gathered from every window in the
	''' group.
	''' </summary>
	Private Sub Validate_SillNosingQuestion(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup, ByVal strSeries As String, ByRef SillNosing As Question)
		If SillNosing Is Nothing Then Exit Sub
		Dim bIsPocketDoor As Boolean = False
		Dim bIsTransom As Boolean = False
		Dim bIsTiltTurn As Boolean = False
		Dim bIsFCOval As Boolean = False
		Dim bIsSwingingDoorTransom As Boolean = False
		Dim bIsSlidingTransom As Boolean = False
		Dim bIsDoubleSliding As Boolean = False
		Dim bIsClad As Boolean = False
		Dim bIsTripleSliding As Boolean = False
		Dim bIsSingleSliding As Boolean = False
		Dim bIsQuadSliding As Boolean = False
		Dim strCladConfiguration As String = ""

		Dim strWhichPiece As String = ""
		Dim bIsVinyl As Boolean = False
		Dim bIsUltra As Boolean = False
		Dim bIsComponentPartExtCasing As Boolean = False
		Dim bIsInternal As Boolean = False
		Dim bIsLinealBulkParts As Boolean = False
		Dim bIs4500 As Boolean = False
		Dim bIsVistaLuxe As Boolean = False
		Dim bIsHeritage As Boolean = False
		Dim bIsDevServer As Boolean = False

		' The Exterior Casing/Accessories answer is the casing key for the table lookup and for
		' the series-specific casing lists below.
		Dim strSill As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True, "")
		Dim strBackBand As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Back Band", True, "")
		Dim strAllFour As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Casing All 4 Sides", True, "")
		Dim strPlacement As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Casing Placement", True, "")

		Dim strLeftFlatSizeFrac As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Flat Casing Thickness for Left Side", True, "")
		Dim strRightFlatSizeFrac As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Flat Casing Thickness for Right Side", True, "")
		Dim strFlatSizeFrac As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Flat Casing Thickness", True, "")
		Dim dLeftFlatSizeNum As Double = 0, dRightFlatSizeNum As Double = 0, dTotalFlatSizeNum As Double = 0

		' A blank thickness stays 0, so the thickness thresholds further down never hide answers
		' for a side that has no value.
		If Not strLeftFlatSizeFrac = "" Then dLeftFlatSizeNum = CommonConstants.Frac2Num(strLeftFlatSizeFrac)
		If Not strRightFlatSizeFrac = "" Then dRightFlatSizeNum = CommonConstants.Frac2Num(strRightFlatSizeFrac)
		If Not strFlatSizeFrac = "" Then dTotalFlatSizeNum = CommonConstants.Frac2Num(strFlatSizeFrac)

		strWhichPiece = ""

		' Pocket, tilt-turn, transom, sliding, oval, clad, component-part and lineal flags are set
		' once any window matches and then stay set. The other flags and strWhichPiece are
		' overwritten on each pass, so they describe the last window in the list.
		For Each oWin As Window In oSMG.WIDs
			If CSSharedFunctions.CC_IsPocketWindow(oWin) Then bIsPocketDoor = True
			If CSSharedFunctions.CC_IsTiltTurn(oWin) Then bIsTiltTurn = True
			If CSSharedFunctions.CC_IsFSCSwingingDoorTransom(oWin) Then bIsSwingingDoorTransom = True
			If CSSharedFunctions.CC_IsFSCSlidingDoorTransom(oWin) Then bIsSlidingTransom = True
			If CSSharedFunctions.CC_IsSingleSliding(oWin) Then bIsSingleSliding = True
			If CSSharedFunctions.CC_IsDoubleSliding(oWin) Then bIsDoubleSliding = True
			If CSSharedFunctions.CC_IsTripleSliding(oWin) Then bIsTripleSliding = True
			If CSSharedFunctions.CC_IsQuadSliding(oWin) Then bIsQuadSliding = True
			' The flag is set for door or sidelite products whose configuration does not mention
			' Transom. Any such window skips the whole table-driven block below.
			If (oWin.ProductType.ToString.Contains("Door") Or oWin.ProductType.ToString.Contains("Sidelite")) And Not oWin.ProductConfiguration.ToString.Contains("Transom") Then bIsTransom = True
			If CSSharedFunctions.CC_IsFullCircleOval(oWin) Or CSSharedFunctions.CC_IsOctagon(oWin) Then bIsFCOval = True
			strCladConfiguration = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWin, "Unit", "Clad Profile", True, "")
			If strCladConfiguration = "Yes" Then bIsClad = True
			strWhichPiece = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWin, "Unit", "Which Piece", True, "")
			If CSSharedFunctions.CC_IsComponentPartsExtCasing(oWin) Then bIsComponentPartExtCasing = True
			If CSSharedFunctions.CC_IsLinealBulkParts(oWin) Then bIsLinealBulkParts = True
			bIsInternal = CSSharedFunctions.CC_IsInternal(oWin)
			bIsVinyl = CSSharedFunctions.CC_IsVinyl(oWin)
			bIsUltra = CSSharedFunctions.CC_IsUltra(oWin)
			bIsVistaLuxe = CSSharedFunctions.CC_IsVistaLuxe(oWin)
			bIs4500 = CSSharedFunctions.CC_Is4500(oWin)
			bIsDevServer = CSSharedFunctions.CC_IsUserOnDevServer(oWin)
			bIsHeritage = CSSharedFunctions.CC_IsHeritage(oWin)
		Next

		Dim arrNoSillThicknessAnswers As New List(Of String)
		' Series logic and thickness checks run only for units that are not door/sidelite or
		' round/octagon shapes. Tilt-turn units qualify only when the last window is Ultra or
		' 4500.
		If Not bIsTransom And Not bIsFCOval And ((Not bIsTiltTurn Or (bIsTiltTurn And (bIsUltra Or bIs4500)))) Then

			' Back band is reduced to the Yes/No keys used by the attribute table and by the
			' back-band thickness rule below.
			If strBackBand = "" Then strBackBand = "No"
			If strBackBand = "Custom Back Band" Then strBackBand = "Yes"

			' Casing on all four sides, or a placement that already includes the sill, skips every
			' series branch. The thickness checks after this block still run.
			If Not strAllFour = "Yes" And Not strPlacement = "Head, Sides, and Sill" And Not strPlacement = "No Head Casing - Sides and Sill" Then
				' Non-clad Heritage units look up answers using the real casing and back band.
				If strSeries = "Heritage Series" And Not bIsClad Then		'Heritage Logic
					SillNosing.Visible = True
					ValidateSillNosingAnswersFromTable(SourceWrap, oSMG, strSill, strBackBand, SillNosing, bIsUltra)

				ElseIf strSeries = "Ultra Series" Then					'Ultra Series
					If Not strSill = "" Then
						SillNosing.Visible = True
						ValidateSillNosingAnswersFromTable(SourceWrap, oSMG, strSill, strBackBand, SillNosing, bIsUltra)
						' For sliding or swinging door transoms, the table result is replaced by
						' exactly two answers.
						If bIsSlidingTransom Or bIsSwingingDoorTransom Then
							SillNosing.HideAllAnswers()
							SillNosing.Answers.SetVisible(True, "No Sill Nosing")
							SillNosing.Answers.SetVisible(True, "Standard Sill Nosing (BU824)")
						End If
						' This runs after the transom override, so a pocket door's single answer
						' wins when both flags are set.
						If bIsPocketDoor Then
							SillNosing.HideAllAnswers()
							If strSill = "No Casing" Then
								SillNosing.Answers.SetVisible(True, "No Sill Nosing")
							Else
								SillNosing.Answers.SetVisible(True, "2"" Offset Frame Adapter (BU375)")
							End If
						End If
					End If
				ElseIf strSeries = "Latitude Series" Or strSeries = "Windquest Series" Or strSeries = "Forgent Series" Then		 'Latitude, Windquest, and Forgent Series
					' These series look up the table with the fixed keys "Vinyl" and "No" rather
					' than the chosen casing. The casing only decides whether the question
					' appears.
					If strSill = "2"" Brickmould" Or strSill = "3 1/2"" Brickmould" Or strSill = "3 1/2"" Flat Casing" Or strSill = "Exterior Frame Extrusion" Or strSill = "Baltimore Brickmould" Or strSill = "Custom Casing" Or (strWhichPiece = "Sill" And bIsComponentPartExtCasing) Then
						SillNosing.Visible = True
						ValidateSillNosingAnswersFromTable(SourceWrap, oSMG, "Vinyl", "No", SillNosing, bIsUltra)

						' The help image is set only when the table left a "Standard Sill Nosing"
						' answer in the collection, which avoids dereferencing a missing answer.
						If Not SillNosing.Answers("Standard Sill Nosing") Is Nothing Then SillNosing.Answers("Standard Sill Nosing").HelpImage = "QA\Milenix\Images\Sill Nosing\sill_nosing.gif"

						If strSeries = "Forgent Series" Then
							' A Forgent extrusion casing narrows the question to the one extrusion
							' nosing answer. Any other qualifying Forgent casing adds "Custom Sill
							' Nosing" to the list passed to ValidateInternalAnswers.
							If strSill = "Exterior Frame Extrusion" Then
								SillNosing.HideAllAnswers()
								SillNosing.Answers.SetVisible(True, "Exterior Frame Extrusion Sill Nosing")
							Else
								arrNoSillThicknessAnswers.Add("Custom Sill Nosing")
							End If
						End If
					End If
				ElseIf strSeries = "Teutonic Series" Then		  'Teutonic Series
					If strSill = "2 1/8"" Brickmould" Or strSill = "J"" Channel" Or strSill = "Custom Casing" Then
						SillNosing.Visible = True
						ValidateSillNosingAnswersFromTable(SourceWrap, oSMG, "Vinyl", "No", SillNosing, bIsUltra)
						If Not SillNosing.Answers("Standard Sill Nosing") Is Nothing Then SillNosing.Answers("Standard Sill Nosing").HelpImage = "QA\Milenix\Images\Sill Nosing\DefaultImage.gif"
					End If
				ElseIf strSeries = "VistaLuxe Collection" Then		 'VistaLuxe Logic
					' VistaLuxe shows the question only for sliding units, and then only with "No
					' Sill Nosing". Other VistaLuxe units leave the question as it was.
					If (bIsSingleSliding Or bIsDoubleSliding Or bIsTripleSliding Or bIsQuadSliding) Then
						SillNosing.Visible = True
						SillNosing.HideAllAnswers()
						SillNosing.Answers.SetVisible(True, "No Sill Nosing")
					End If
				End If

			End If

			If strSill = "Prospect Casing" And SillNosing.Visible Then SillNosing.Answers.SetVisible(False, "Standard Sill Nosing")

			' VB's And binds tighter than Or, so this reads (left in 1.0625..2) Or (right in
			' 1.0625..2) Or total > 1.0625. For example, a left thickness of 1.5 hides Standard
			' here. A left of 2.5 does not, but the next rule catches it because 2.5 > 1.875.
			If dLeftFlatSizeNum > 1.0625 And dLeftFlatSizeNum < 2 Or _
			dRightFlatSizeNum > 1.0625 And dRightFlatSizeNum < 2 Or dTotalFlatSizeNum > 1.0625 Then
				SillNosing.Answers.SetVisible(False, "Standard Sill Nosing")
			End If

			' Thick casings lose all three standard-size nosings. For example, a total of 2
			' triggers this rule, and with back band "Yes" a total of 1.25 is already enough.
			If dLeftFlatSizeNum > 1.875 Or dRightFlatSizeNum > 1.875 Or dTotalFlatSizeNum > 1.875 Or (strBackBand = "Yes" And (dLeftFlatSizeNum > 1.0625 Or dRightFlatSizeNum > 1.0625 Or dTotalFlatSizeNum > 1.0625)) Then
				SillNosing.Answers.SetVisible(False, "Standard Sill Nosing")
				SillNosing.Answers.SetVisible(False, "2"" Projected Sill Nosing")
				SillNosing.Answers.SetVisible(False, "2"" x 2"" Sill Nosing")
			End If
		End If

		' Uses the last window's vinyl and internal flags. Custom Sill Nosing is hidden only if
		' the question ended up visible.
		If Not bIsInternal And bIsVinyl Then
			If SillNosing.Visible Then
				SillNosing.Answers.SetVisible(False, "Custom Sill Nosing")
			End If
		End If

		' For component parts, the chosen piece overrides all visibility set above: a head, side
		' or radius piece hides the question, and a complete set cannot pick "No Sill Nosing".
		If bIsComponentPartExtCasing Then
			If strWhichPiece = "Head" Or strWhichPiece = "Left" Or strWhichPiece = "Right" Or strWhichPiece = "Radius Piece Only" Then SillNosing.Visible = False
			If strWhichPiece = "Complete Set" Then SillNosing.Answers.SetVisible(False, "No Sill Nosing")

			If strWhichPiece = "Head" Then SillNosing.Visible = False

			' A sill piece forces the question visible unless the last window is VistaLuxe. The
			' all-four-sides rule on the next line runs later and can still hide it.
			If strWhichPiece = "Sill" And Not bIsVistaLuxe Then SillNosing.Visible = True

			If Not SillNosing Is Nothing And strAllFour = "Yes" Then SillNosing.Visible = False
		End If
		' Lineal bulk parts never show the question, whatever the earlier rules decided.
		If bIsLinealBulkParts Then SillNosing.Visible = False

		' The first window of the group is passed together with the collected answer list, which
		' is empty unless the Forgent branch added to it.
		CSSharedFunctions.ValidateInternalAnswers(oSMG.WIDs(0), SillNosing, arrNoSillThicknessAnswers)

		ValidateCurrentQuestion(SillNosing, SourceWrap, oSMG)

	End Sub

	''' <summary>
	''' Shows Custom Sill Nosing when the saved Sill Nosing answer is "Custom Sill Nosing".
	''' Otherwise visibility is left unchanged here, and validation runs without the wrapping or
	''' group.
	''' </summary>
	Private Sub Validate_CustomSillNosing(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup, ByRef CustomSillNosing As Question)
		If CustomSillNosing Is Nothing Then Exit Sub

		Dim sSelAns As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Sill Nosing", True, "")
		If sSelAns = "Custom Sill Nosing" Then CustomSillNosing.Visible = True

		ValidateCurrentQuestion(CustomSillNosing, Nothing, Nothing)
	End Sub

       ''' <summary>
       ''' Hides every answer, then re-shows each answer for which attribute table "15" of the first
       ''' window, keyed by casing, back band and the answer's back-end name, returns the string
       ''' "True". Any other lookup result leaves the answer hidden.
       ''' </summary>
       Private Sub ValidateSillNosingAnswersFromTable(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup, ByVal strCasing As String, ByVal strBackBand As String, ByRef SillNosing As Question, ByVal bIsUltra As Boolean)
           SillNosing.HideAllAnswers()
           Dim strCasingTemp As String = strCasing
           ' Ultra units use separate table rows for some casings. For example, "No Casing" on an
           ' Ultra unit is looked up as "No Casing-Ultra".
           If bIsUltra And (strCasing = "Custom Casing" Or strCasing = "No Casing") Then strCasingTemp = strCasing & "-Ultra"
           If bIsUltra And strCasing = "Accessory Groove Filler (BU940/BU941)" Then strCasingTemp = strCasing & "-Ultra"

           For Each oAns As Answer In SillNosing.Answers
               Dim selAns As String = CommonConstants.PK_LookupAttribute(oSMG.WIDs(0), "15", strCasingTemp, strBackBand, oAns.BackendName)

               If selAns = "True" Then
                   oAns.Visible = True
               End If
           Next
       End Sub

#End Region

#Region "Sill Nosing Locator Question"

	''' <summary>
	''' Shows the locator only for non-vinyl Heritage windows that were given "No Sill Nosing".
	''' </summary>
	Private Sub Validate_SillNosingLocatorQuestion(ByVal SourceWrap As AVSAWrapping,
										  ByVal oSMG As MullHelpers.SubMullGroup,
									ByVal strSeries As String,
									ByRef SillNosingLocator As Question)
		If SillNosingLocator Is Nothing Then Exit Sub
		Dim bIsVinyl As Boolean = False
		Dim bIsWindow As Boolean = False
		Dim bIsHeritage As Boolean = False
		Dim bIsPhase2 As Boolean = False
		Dim strSillNosing As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Sill Nosing", True, "")

		' Each flag is overwritten per window, so only the last window in the group decides.
		For Each oWin As Window In oSMG.WIDs
			bIsVinyl = CSSharedFunctions.CC_IsVinyl(oWin)
			bIsWindow = CSSharedFunctions.CC_IsWindow(oWin)
			bIsHeritage = CSSharedFunctions.CC_IsHeritage(oWin)
			bIsPhase2 = CSSharedFunctions.CC_IsPhase2(oWin)
		Next

		' For any other sill nosing answer, including blank, the method returns before
		' ValidateCurrentQuestion runs.
		If strSillNosing <> "No Sill Nosing" Then Exit Sub

		If Not bIsVinyl And bIsWindow And bIsHeritage Then
			SillNosingLocator.Visible = True
		End If

		ValidateCurrentQuestion(SillNosingLocator, SourceWrap, oSMG)
	End Sub

#End Region

#Region "Display Unit Question"

	''' <summary>
	''' Shows Display Unit for every group except sill-only component parts, and narrows its answers
	''' for corner, tabletop and quick-code display units.
	''' </summary>
	Private Sub Validate_DisplayUnitQuestion(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup, ByRef DisplayUnit As Question)
		If DisplayUnit Is Nothing Then Exit Sub
		Dim bIsInternal As Boolean = False
		Dim bIsCornerSection As Boolean = False
		Dim bIsQuickCodeDisplayUnit As Boolean = False
		Dim bIsTabletop As Boolean = False
		Dim bIsComponentPartsSillOnly As Boolean = False
		Dim bIsForgent As Boolean = False
		' The helper answer is read from the first window only. It later chooses between wall and
		' tabletop answers for quick-code units.
		Dim strDisplayUnitHelper As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSMG.WIDs(0), "Unit", "Display Units Helper", False, "")
		Dim arrAnswers As New List(Of String)

		bIsInternal = False
		bIsCornerSection = False
		bIsTabletop = False
		bIsQuickCodeDisplayUnit = False
		bIsComponentPartsSillOnly = False
		bIsForgent = False
		' Each flag becomes True if any window in the group matches.
		For i As Integer = 0 To oSMG.WIDs.Count - 1
			If CSSharedFunctions.CC_IsInternal(oSMG.WIDs(i)) Then bIsInternal = True
			If CSSharedFunctions.CC_IsCornerSection(oSMG.WIDs(i)) Then bIsCornerSection = True
			If CSSharedFunctions.CC_IsTabletopDisplayFromProductTree(oSMG.WIDs(i)) Then bIsTabletop = True
			If CSSharedFunctions.CC_IsQuickCodeDisplayUnit(oSMG.WIDs(i)) Then bIsQuickCodeDisplayUnit = True
			If CSSharedFunctions.CC_IsComponentPartsSillOnly(oSMG.WIDs(i)) Then bIsComponentPartsSillOnly = True
			If CSSharedFunctions.CC_IsForgent(oSMG.WIDs(i)) Then bIsForgent = True

		Next

		' Sill-only component parts leave the question untouched and skip ValidateCurrentQuestion.
		If bIsComponentPartsSillOnly Then Exit Sub

		DisplayUnit.Visible = True
		' Corner Section Display is hidden by default. The following blocks each hide all answers,
		' so the last matching one wins: a group that is both corner and tabletop ends with only
		' Tabletop Display.
		DisplayUnit.Answers("Corner Section Display").Visible = False
		If bIsCornerSection Then
			DisplayUnit.HideAllAnswers()
			DisplayUnit.Answers("Corner Section Display").Visible = True
		End If
		If bIsTabletop Then
			DisplayUnit.HideAllAnswers()
			DisplayUnit.Answers("Tabletop Display").Visible = True
		End If
		If bIsQuickCodeDisplayUnit Then
			DisplayUnit.HideAllAnswers()
			If strDisplayUnitHelper.Contains("Wall") Then
				DisplayUnit.Answers("Wall Display").Visible = True
			Else
				DisplayUnit.Answers("Tabletop Display").Visible = True
			End If
		End If
		' A current answer of "Yes" is replaced by the Wall Display answer when that answer exists
		' in the collection.
		If Not (DisplayUnit.CurrentAnswer Is Nothing) Then
			If DisplayUnit.CurrentAnswerBackendName = "Yes" Then
				If Not DisplayUnit.Answers("Wall Display") Is Nothing Then
					DisplayUnit.CurrentAnswer = DisplayUnit.Answers("Wall Display")
				End If
			End If
		End If

		' Non-Forgent groups pass No, Tabletop, Wall and Display Unit Only, and Forgent groups
		' pass Wall Display. Corner Section Display is added to either list only when no window is
		' a corner section.
		If Not bIsForgent Then
			arrAnswers.Add("No")
			If Not bIsCornerSection Then
				arrAnswers.Add("Corner Section Display")
			End If
			arrAnswers.Add("Tabletop Display")
			arrAnswers.Add("Wall Display")
			arrAnswers.Add("Display Unit Only")
		Else
			If Not bIsCornerSection Then
				arrAnswers.Add("Corner Section Display")
			End If
			arrAnswers.Add("Wall Display")
		End If

		CSSharedFunctions.ValidateInternalAnswers(oSMG.WIDs(0), DisplayUnit, arrAnswers)

		ValidateCurrentQuestion(DisplayUnit, Nothing, Nothing)
	End Sub

#End Region

#Region "Standoff Question"

	''' <summary>
	''' Shows Standoff for wall and display-only units, based on the saved Display Unit answer and
	''' the group's Forgent and internal flags.
	''' </summary>
	Private Sub Validate_StandoffQuestion(ByVal SourceWrap As AVSAWrapping, _
											ByVal oSMG As MullHelpers.SubMullGroup, _
											ByRef Standoff As Question)
		If Standoff Is Nothing Then Exit Sub
		Dim bIsForgent As Boolean = False
		Dim bIsInternal As Boolean = False
		Dim arrAnswers As List(Of String)
		' bIsDevServer is fixed at True, so the first rule depends only on the internal and
		' Forgent flags.
		Dim bIsDevServer As Boolean = True
		Dim strDisplayUnit As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Display Unit", True, "")

		bIsInternal = False
		bIsForgent = False
		arrAnswers = New List(Of String)

		'Loop through each window
		For i As Integer = 0 To oSMG.WIDs.Count - 1
			'Test for Forgent
			If CSSharedFunctions.CC_IsForgent(oSMG.WIDs(i)) Then bIsForgent = True
			If CSSharedFunctions.CC_IsInternal(oSMG.WIDs(i)) Then bIsInternal = True
		Next

		' Internal non-Forgent groups with a wall or display-only unit get four standoff answers.
		If bIsDevServer And bIsInternal And Not bIsForgent Then
			If strDisplayUnit = "Wall Display" Or strDisplayUnit = "Display Unit Only" Then
				Standoff.Visible = True
				arrAnswers.Add("Interior")
				arrAnswers.Add("Exterior")
				arrAnswers.Add("Both Interior and Exterior")
				arrAnswers.Add("None")
			End If
		End If

		' This block runs regardless of the one above. For an internal non-Forgent wall display,
		' each of the four answers is therefore added to the list twice.
		If bIsForgent And strDisplayUnit = "Display Unit Only" Then
			Standoff.Visible = True
			arrAnswers.Add("None")
		ElseIf strDisplayUnit = "Wall Display" Then
			Standoff.Visible = True
			arrAnswers.Add("Interior")
			arrAnswers.Add("Exterior")
			arrAnswers.Add("Both Interior and Exterior")
			arrAnswers.Add("None")
		End If

		CSSharedFunctions.ValidateInternalAnswers(oSMG.WIDs(0), Standoff, arrAnswers)

		ValidateCurrentQuestion(Standoff, Nothing, Nothing)
	End Sub

#End Region

#Region "RD Test Unit Question"

	''' <summary>
	''' Shows RD Test Unit with Yes and No when any window is internal. bIsDevServer is fixed at
	''' True, so it never blocks this. Otherwise an empty list is passed to ValidateInternalAnswers.
	''' </summary>
	Private Sub Validate_RDTestUnitQuestion(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup, ByRef RDTestUnit As Question)
		If RDTestUnit Is Nothing Then Exit Sub
		Dim arrAnswers As New List(Of String)
		Dim bIsInternal As Boolean = False
		Dim bIsDevServer As Boolean = True

		bIsInternal = False

		'Loop through each window
		For i As Integer = 0 To oSMG.WIDs.Count - 1
			If CSSharedFunctions.CC_IsInternal(oSMG.WIDs(i)) Then
				bIsInternal = True
			End If
		Next

		If bIsDevServer And bIsInternal Then
			RDTestUnit.Visible = True
			arrAnswers.Add("Yes")
			arrAnswers.Add("No")
		End If

		CSSharedFunctions.ValidateInternalAnswers(oSMG.WIDs(0), RDTestUnit, arrAnswers)

		ValidateCurrentQuestion(RDTestUnit, Nothing, Nothing)
	End Sub

#End Region
End Class
