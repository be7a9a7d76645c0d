' Recalculates a glass's grille specify answers. It works out which vertical and horizontal
' divisions the user has pinned through the "Vertical Changed N" and "Horizontal Changed N"
' questions. It shares the space left in the pattern equally among the unpinned divisions and
' writes the results back into the "Vertical Specify N" and "Horizontal Specify N" questions. The
' single-argument overload forwards with no changed question. The main method first works from the
' joinery, the pattern width and height, and the offsets. It then handles verticals before
' horizontals, writes the pin flags back, and may reset the "Flanker Spoke Angle" answer. When
' every division of one direction is pinned, it clears the pins and calls itself again, using the
' RecallValidateSpecifyOptions flag to limit how deep that goes.
Partial Public MustInherit Class RenaissanceBasePattern
	Inherits PatternLibrary

#Region "Obsolete Functions"
	''' <summary>
	''' The False argument makes calls to this overload a compile warning rather than an error.
	''' </summary>
	<Obsolete("WeltaRia.GrillePattern.LostLowerQtrRenaissanceTypes.ValidateSpecifyOptions is obsolete. Please use Public Overrides Sub ValidateSpecifyOptions(ByVal oGlass As WeltaRia.Glass, ByVal oChangedQ As WeltaRia.Question, ByVal oPrevChangedQ As WeltaRia.Question) instead", False)> _
	Public Overrides Sub ValidateSpecifyOptions(ByVal oGlass As Glass)
		' Passing Nothing for both questions skips every step that depends on which answer
		' changed: no flip of horizontal pins, no mirroring of an edited vertical, and no
		' change-driven pin reset. Only the reset that applies to non-Specify division types still
		' runs.
		ValidateSpecifyOptions(oGlass, Nothing, Nothing)
	End Sub
#End Region


	''' <summary>
	''' The glass must answer "Custom Specify Type", "Grille Division Type" and "Pattern
	''' Configuration", because those lookups are used without a Nothing check. When oChangedQ is
	''' one of the specify type or direction questions, oPrevChangedQ is read as well, so callers
	''' pass both together. The results are written into the glass's questions, marked as answered
	''' by code, rather than returned.
	''' </summary>
	Public Overrides Sub ValidateSpecifyOptions(ByVal oGlass As Glass, ByVal oChangedQ As Question, ByVal oPrevChangedQ As Question)
		Dim i As Integer					' Counter for For loops.
		Dim iNumVD As Integer											' Total number of Vertical Divisions
		' Number of vertical specify slots, supplied by GetCSNumDOs; for the Daylight Opening
		' family it is also the number of vertical cells.
		Dim iNumCS As Integer

		Dim sCustomSpecifyType As String	' User's Custom Specify Type (CL Coordinates from OS Glass)
		Dim sLowerRectSpecType As String	' Used when there are two sets of specify options (Two Flankers)
		Dim sPrimarySpecType As String		' Used to handle the sCustomSpecifyType word wrap
		Dim sPrimarySpecDirect As String	' Custom Specify Direction (Left to Right, Bottom to Top)

		Dim dPatternTotalHeight As Single	' Total height of the pattern (should be window height)
		Dim dPatternTotalWidth As Single	' Total width of the pattern (same)
		Dim dBarThickness As Single			' Bar thickness used for the invisible divisions.
           ' Slot 0 is never used; slots 1 to UBound mark a vertical that is pinned (True) or free
           ' to be resized (False).
           Dim vDivision() As Boolean		' Whether there is a vertical division
           Dim hDivision() As Boolean		' Whether there is a horizontal division

		Dim vOffset1 As Single				' D/O depth.
		Dim hOffset1 As Single				' Same.
		Dim dOrgHeadOffset As Single
		Dim dOrgLeftOffset As Single
		Dim dOrgSillOffset As Single
		Dim dOrgRightOffset As Single
		Dim vDivWidth As Single				' The width of each vertical division.
           ' Working array of widths in daylight-opening terms; the horizontal section reuses it
           ' for heights.
           Dim vSpecWidth() As Single		' If vertical divisions are specified using CL or D.O., then each division will have a specific width.
		Dim hDivHeight As Single			' Same.
           Dim hSpecWidth() As Single		' Same.
		' First holds the sum of the pinned widths, then is overwritten with the space left for
		' the unpinned divisions.
		Dim totalVSpecWidth As Single		' Same.
		' First counts the pinned divisions, then is turned into the count of unpinned divisions
		' that share the leftover space.
		Dim zVDivCtr As Integer
		' True only while no vertical is pinned; only then are evenly spaced centerline
		' coordinates generated.
		Dim bCalculateCLValCorrectly As Boolean

		Dim radialSpokes As Integer

		Dim joinery As JoineryInfoRenaissance	' Complete joinery information for window.

		' Number of horizontal specify slots, supplied by GetCSNumDOs together with iNumCS.
		Dim iNumHH As Integer					' Number of hubs high (for hub rectangles).

		' Scratch copy of the horizontal pin flags, used so they can be written back in reverse
		' order.
		Dim hDivRewrite() As Boolean
		' Reused for both directions: first decides whether vertical pins are cleared, then
		' whether horizontal pins are cleared.
		Dim vDivRewrite As Boolean
           ' Set for arch shapes whose verticals mirror about the center, so pinning one side also
           ' pins its partner.
           Dim bDivRewriteHorz As Boolean
           Dim bIsConfBorderOrPrairie As Boolean
           Dim iTempNumHDs As Integer
           ' Holds the joinery start point so it can be put back after a temporary switch to
           ' Continuous.
           Dim lOrgDOT As BasePatternLibrary.DivisionStartPointEnum

           ' The division type, the wide/high reference and the offsets read from this joinery
           ' drive every width calculation below.
           joinery = GetJoineryTypeForPatternRenaissance(oGlass)

		'IR-055797
		'Saves the joinery values: 
           lOrgDOT = joinery.DivisionStartPoint
		' The four offsets are saved alongside the start point so the block at the end can restore
		' all of them together.
		dOrgHeadOffset = joinery.LightSpeed_HeadOffset
		dOrgLeftOffset = joinery.LightSpeed_LeftOffset
		dOrgSillOffset = joinery.LightSpeed_SillOffset
		dOrgRightOffset = joinery.LightSpeed_RightOffset
		'The boolean below is used to store whether DLO is being used to temporarily
		'   revert back to True DLO.
		Dim bShouldCustomSpecifyUseTrueDLO As Boolean = False

           ' When true DLO applies, the joinery is run as Continuous with all four offsets at
           ' zero. The zeroed joinery is what GetDOWidth, GetDOHeight, GetCSNumDOs and
           ' SetBorderGrid receive.
           If ShouldCustomSpecifyDLOTypesUseTrueDLO(oGlass, joinery) Then
               joinery.DivisionStartPoint = BasePatternLibrary.DivisionStartPointEnum.Continuous
               joinery.LightSpeed_HeadOffset = 0
               joinery.LightSpeed_LeftOffset = 0
               joinery.LightSpeed_SillOffset = 0
               joinery.LightSpeed_RightOffset = 0
               ' Records that the joinery was altered so the final block knows to restore the
               ' saved values.
               bShouldCustomSpecifyUseTrueDLO = True
           End If

		' All three specify types start from the custom type. Only a Specify division type with a
		' visible lower rectangle question gives the horizontals a type of their own.
		sCustomSpecifyType = oGlass.Questions("Custom Specify Type").CurrentStringValue
           sPrimarySpecType = sCustomSpecifyType
           sLowerRectSpecType = sCustomSpecifyType
		' InStr returns 0 when "Specify" is absent, so any division type whose text contains
		' "Specify" enables the separate lower rectangle type.
		If InStr(oGlass.Questions("Grille Division Type").CurrentStringValue, "Specify") > 0 Then
               sCustomSpecifyType = oGlass.Questions("Custom Specify Type").CurrentStringValue
			sPrimarySpecType = sCustomSpecifyType
               sLowerRectSpecType = sCustomSpecifyType
			Dim q As Question = oGlass.Questions("Lower Rectangle Specify Type")
			' An absent or hidden lower rectangle question leaves the horizontals using the custom
			' specify type.
			If Not IsNothing(q) AndAlso q.Visible = True Then
				sLowerRectSpecType = q.CurrentAnswer.StringValue
			End If
		End If

           'If the Glass Shape is a blank then set it to the Window Shape
           Dim WinshapeTK As WeltaRia.WindowTypes

           ' A blank glass shape takes the window's type, so the arch checks below still see a
           ' real shape.
           If oGlass.GlassShape = WindowTypes.eBlank Then
               WinshapeTK = window.WindowType
           Else
               WinshapeTK = oGlass.GlassShape
           End If

		' The barThickness values are used in invisible horizontal and vertical divisions.
		If joinery.DivisionType = DivisionType.eContinuous Then
			dBarThickness = 0
		ElseIf joinery.DivisionType = DivisionType.eDaylightOpening Then
			' Under daylight-opening joinery each invisible division still consumes one bar
			' thickness of the pattern.
			dBarThickness = grilleApp.BarThickness
		End If

		' vOffset1 and dPatternTotalWidth are not assigned anywhere else in this method, so every
		' vertical calculation below depends on what this call supplies.
		GetDOWidth(oGlass, window, vOffset1, dPatternTotalWidth, joinery)

           ' Supplies hOffset1 and dPatternTotalHeight for the horizontal calculations in the same
           ' way.
           GetDOHeight(oGlass, window, hOffset1, dPatternTotalHeight, joinery)

           'Cints to determine the spokes
           Dim TkRadiousVal As Single

           ' If either lookup or read throws, TkRadiousVal falls back to 1. radialSpokes keeps
           ' whatever was assigned before the failure, which is 0 if the first line threw.
           Try
               ' The Single answer is converted to Integer on assignment, so a fractional answer
               ' is rounded.
               radialSpokes = oGlass.Questions("Number of Spokes").CurrentFloatValue
               TkRadiousVal = oGlass.Questions("Number Of Radius Bars").CurrentFloatValue
           Catch ex As Exception
               TkRadiousVal = 1
           End Try

		' Both arrays are still Nothing at this point, so each always gets a single unused slot
		' here; they are sized for real further down.
		If vDivision Is Nothing Or hDivision Is Nothing Then
			ReDim vDivision(0), hDivision(0)
		End If

		' Supplies iNumCS and iNumHH, which size the vertical and horizontal work arrays for the
		' rest of the method.
		GetCSNumDOs(oGlass, iNumCS, iNumHH, joinery)

           ' With exactly two vertical slots an eArchRound2 is handled as a rectangle, so it gets
           ' no center mirroring; an eCircleBOTTOM keeps its shape.
           If iNumCS = 2 Then
               Select Case WinshapeTK
                   Case WindowTypes.eArchRound2
                       WinshapeTK = WindowTypes.eRectangle
                   Case WindowTypes.eCircleBOTTOM
               End Select
           End If
           ' Only these arch shapes turn on mirroring of verticals about the center; every other
           ' shape, including a two-slot eArchRound2, leaves bDivRewriteHorz False.
           Select Case WinshapeTK
               Case WindowTypes.eArchRound2, WindowTypes.eArch2Center, _
                    WindowTypes.eArchCenterRound1CenterRound4, _
                    WindowTypes.eArchCenter2RadiusTall, _
                    WindowTypes.eArchCenter2RadiusWide, _
                    WindowTypes.eRoundHead1CenterRound6, _
                    WindowTypes.eArchCenterRound3, _
                    WindowTypes.eArchRound7Center, _
                    WindowTypes.eArchCenterRound8, _
                    WindowTypes.eArchCenter2RadiusRound

                   ' Read later when an edited vertical is mirrored and when centerline
                   ' coordinates are reflected across the opening width.
                   bDivRewriteHorz = True
           End Select


		' The following part of the code is used to calculate Number Wide or Number High
		' for symmetrical patterns when the user changes a specify value.  If he/she
		' changes the specify values, then the pattern will become asymmetrical.  The code
		' basically detects that fact, and it will recalculate number high and number wide
		' for the user.
		If Not (oChangedQ Is Nothing) Then
               ' Only a change of specify type or direction can reverse the order of the
               ' horizontal pins; other changes skip this block.
               Select Case oChangedQ.BackendName
                   Case "Custom Specify Type", "Custom Specify Direction", "Lower Rectangle Specify Type"
						' Set when the change reverses the vertical reading order, that is,
						' between top-to-bottom and bottom-to-top.
						Dim bDONumChange As Boolean = False
                           ' And binds tighter than Or, so the two parenthesised pairs are
                           ' alternatives. For example, switching from "Daylight Opening" to
                           ' "Daylight Opening (Left to Right, Top to Bottom)" sets the flag.
                           If oChangedQ.CurrentStringValue = "Daylight Opening (Left to Right, Top to Bottom)" And (oPrevChangedQ.CurrentStringValue = "Daylight Opening") _
                                   Or (oChangedQ.CurrentStringValue = "Daylight Opening" And oPrevChangedQ.CurrentStringValue = "Daylight Opening (Left to Right, Top to Bottom)") Then
                               bDONumChange = True
                           ElseIf oChangedQ.BackendName = "Custom Specify Direction" Then
                               ' Again And binds before Or, so a swap from bottom-to-top to
                               ' top-to-bottom, or the reverse, sets the flag. A change that keeps
                               ' the same vertical order does not.
                               If (InStr(oChangedQ.CurrentStringValue, "Top to Bottom") > 0 _
                                       And InStr(oPrevChangedQ.CurrentStringValue, "Bottom to Top") > 0) _
                                       Or InStr(oPrevChangedQ.CurrentStringValue, "Top to Bottom") > 0 _
                                       And InStr(oChangedQ.CurrentStringValue, "Bottom to Top") > 0 Then
                                   bDONumChange = True
                               End If
                           End If
						If bDONumChange = True Then
							' Until the CL coordinates are !100% correct!, let us not suppose
							'   that the user changes all the CL values when changing from
							'   either DO to CL or CL to DO.  This means, if the value of
							'   the last horizontal is equal to the rest of the coordinates,
							'   then do not change the direction of the coordinates.
							If sLowerRectSpecType = "CL Coordinates from OS Glass (Baseline)" Or sCustomSpecifyType = "CL Coordinates from OS Unit" Then
                                   ReDim hDivRewrite(iNumHH - 1), hSpecWidth(iNumHH - 1)
							Else
                                   ReDim hDivRewrite(iNumHH), hSpecWidth(iNumHH)
							End If
							' A slot whose "Horizontal Changed" question is missing keeps the
							' default False.
							For i = 1 To UBound(hDivRewrite)
                                   If Not oGlass.Questions("Horizontal Changed " & i) Is Nothing Then
                                       If oGlass.Questions("Horizontal Changed " & i).CurrentStringValue = "True" Then
                                           hDivRewrite(i) = True
                                       Else
                                           hDivRewrite(i) = False
                                       End If
                                   End If
							Next
							' Each question receives the flag from the opposite end. With UBound
							' 3, question 1 gets flag 3, question 2 keeps flag 2, and question 3
							' gets flag 1. All reads come from the scratch array, so writes cannot
							' disturb later reads.
							For i = 1 To UBound(hDivRewrite)
                                   If Not oGlass.Questions("Horizontal Changed " & i) Is Nothing Then
                                       oGlass.Questions("Horizontal Changed " & i).SetCurrentStringValueAndAnsweredBy(hDivRewrite(UBound(hDivRewrite) - (i - 1)).ToString, AnsweredBy.Code)
                                   End If
							Next
							' Recomputes the specify values so they match the reversed pins before
							' the rest of the method reads them.
							SetSpecifyValues(oGlass)
						End If
               End Select
           End If

           ' The following part of the code forces the horizontal and vertical changed options
           ' to false.  If I didn't force it to false, then the user may make full bars that
           ' he/she didn't originally intend to.
           vDivRewrite = False
           ' Border and Ladder Prairie patterns without a Specify division type are laid out by
           ' SetBorderGrid instead of by pins, and are flagged so their pins are not cleared
           ' below.
           Select Case oGlass.Questions("Pattern Configuration").CurrentStringValue
               Case "Border", "Ladder Prairie"
                   If InStr(oGlass.Questions("Grille Division Type").CurrentStringValue, "Specify") = 0 Then
                       SetBorderGrid(oGlass, joinery)
                       bIsConfBorderOrPrairie = True
                   End If
           End Select
           ' Outside Specify mode all vertical pins are cleared unless the pattern is a border or
           ' prairie layout. In Specify mode pins are cleared only for the specific changes tested
           ' below.
           If InStr(oGlass.Questions("Grille Division Type").CurrentStringValue, "Specify") <= 0 Then
               vDivRewrite = Not bIsConfBorderOrPrairie
           Else
               If Not (oChangedQ Is Nothing) Then
                   ' A new Number Wide count makes the old pins meaningless, so they are all
                   ' dropped.
                   If oChangedQ.BackendName = "Number Wide" Then
                       vDivRewrite = True
                   End If
                   ' Handles a switch of pattern configuration by comparing Number Wide with the
                   ' density the spokes and radius bars imply.
                   If IsNothing(oPrevChangedQ) = False AndAlso IsNothing(oChangedQ) = False AndAlso oPrevChangedQ.BackendName = "Pattern Configuration" Then
                       Dim density As Single
                       Dim iNumWide As Single = oGlass.Questions("Number Wide").CurrentFloatValue
                       ' For eArchRound2 the density is spokes minus 1 plus twice the radius bars;
                       ' for example, 5 spokes and 1 radius bar give 4 + 2 = 6. Other shapes use
                       ' spokes plus radius bars, so the same answers give 6 as well.
                       Select Case oGlass.GlassShape
                           Case WindowTypes.eArchRound2
                               density = radialSpokes - 1
                               density += CInt(TkRadiousVal * 2)
                           Case Else
                               density = radialSpokes
                               density += CInt(TkRadiousVal * 1)
                       End Select


                       ' Pins are cleared only when the configuration crosses between the ladder
                       ' family (Ladder, Border, Ladder Prairie) and any other configuration, and
                       ' only if Number Wide differs from the density. Staying on the same side
                       ' keeps them.
                       Select Case oPrevChangedQ.CurrentStringValue
                           Case "Ladder", "Border", "Ladder Prairie"
                               Select Case oChangedQ.CurrentStringValue
                                   Case "Ladder", "Border", "Ladder Prairie"
                                   Case Else
                                       If iNumWide <> density Then
                                           vDivRewrite = True
                                       End If
                               End Select
                           Case Else
                               Select Case oChangedQ.CurrentStringValue
                                   Case "Ladder", "Border", "Ladder Prairie"
                                       If iNumWide <> density Then
                                           vDivRewrite = True
                                       End If
                               End Select
                       End Select
                   End If

                   ' oChangedQ is known to be set here, since this block sits inside the Nothing
                   ' check above.
                   Select Case oGlass.Questions("Pattern Configuration").CurrentStringValue
                       Case "Border", "Ladder", "Ladder Prairie"
                           If (oChangedQ.BackendName = "Number of Spokes") Then
                               vDivRewrite = True
                           End If
                       ' For hub configurations, only an eArchRound2 glass clears its vertical
                       ' pins when Number High changes.
                       Case "Closed Hub", "Solid Hub", "Split Hub"
                           Select Case oGlass.GlassShape
                               Case WindowTypes.eArchRound2
                                   If oChangedQ.BackendName = "Number High" Then vDivRewrite = True
                           End Select
                   End Select
               End If
           End If

           ' Sized iNumCS + 1 with slot 0 unused; ReDim without Preserve resets every slot to
           ' False before the pins are reloaded.
           ReDim vDivision(iNumCS)

           ' Clears questions 1, 2, 3 and so on, stopping at the first number that has no
           ' "Vertical Changed" question.
           If vDivRewrite Then
               i = 1
               Do While Not oGlass.Questions("Vertical Changed " & i) Is Nothing
                   oGlass.Questions("Vertical Changed " & i).SetCurrentStringValueAndAnsweredBy("False", AnsweredBy.Code)
                   i += 1
               Loop
           End If

           ' Reloads the pins from the questions just reset or left alone; the comparison ignores
           ' case, so "True" and "TRUE" both count.
           For i = 1 To UBound(vDivision)
               If Not oGlass.Questions("Vertical Changed " & i) Is Nothing Then
                   If UCase(oGlass.Questions("Vertical Changed " & i).CurrentStringValue) = "TRUE" Then
                       vDivision(i) = True
                   Else
                       vDivision(i) = False
                   End If
               End If
           Next

           vDivRewrite = False


           ' Horizontal pins follow the same non-Specify rule; in Specify mode they are cleared
           ' only when Number High changes.
           If InStr(oGlass.Questions("Grille Division Type").CurrentStringValue, "Specify") <= 0 Then
               vDivRewrite = Not bIsConfBorderOrPrairie
           Else
               If Not (oChangedQ Is Nothing) Then
                   If oChangedQ.BackendName = "Number High" Then
                       vDivRewrite = True
                   End If
               End If
           End If

           ' Sized iNumHH + 1 with slot 0 unused, and starts all False before the reload.
           ReDim hDivision(iNumHH)

           If vDivRewrite Then
               i = 1
               ' Stops at the first missing "Horizontal Changed" number, as the vertical loop
               ' does.
               Do While Not oGlass.Questions("Horizontal Changed " & i) Is Nothing
                   oGlass.Questions("Horizontal Changed " & i).SetCurrentStringValueAndAnsweredBy("False", AnsweredBy.Code)
                   i += 1
               Loop
           End If

           For i = 1 To UBound(hDivision)
               If Not oGlass.Questions("Horizontal Changed " & i) Is Nothing Then
                   If UCase(oGlass.Questions("Horizontal Changed " & i).CurrentStringValue) = "TRUE" Then
                       hDivision(i) = True
                   Else
                       hDivision(i) = False
                   End If
               End If
           Next

           ' .CurrentStringValue for the vertical and horizontal changed.

           If Not (oChangedQ Is Nothing) Then
               ' The name match also accepts "Vertical Changed" names, but only an exact "Vertical
               ' Specify N" name inside the loop pins a slot.
               If InStr(oChangedQ.BackendName, "Vertical") > 0 Then
                   i = 1
                   Do While Not oGlass.Questions("Vertical Specify " & i) Is Nothing
                       If "Vertical Specify " & i = oChangedQ.BackendName Then
                           ' The slot the user just edited is pinned so the recalculation below
                           ' keeps its value.
                           vDivision(i) = True

                           ' Shapes without center mirroring pin only the edited slot.
                           If bDivRewriteHorz = False Then Exit Do

                           ' Daylight and continuous CL types mirror to the slot the same distance
                           ' from the other end and copy the value unchanged. With UBound 4,
                           ' editing slot 1 also sets slot 4.
                           Select Case sPrimarySpecType
                               Case "Daylight Opening", "Daylight Opening (Left to Right, Top to Bottom)", "CL Coordinates from OS Glass (Continuous)", "CL Coordinates from OS Unit (Continuous)"
                                   vDivision(UBound(vDivision) - (i - 1)) = True
                                   oGlass.Questions("Vertical Specify " & UBound(vDivision) - (i - 1)).SetCurrentFloatValueAndAnsweredBy(oGlass.Questions("Vertical Specify " & i).CurrentFloatValue, AnsweredBy.Code)
                               ' Baseline-style unit coordinates mirror to slot UBound - i and
                               ' store the window width minus the edited coordinate. With a width
                               ' of 60, a 15 in slot 1 and UBound 4, slot 3 becomes 45.
                               Case "CL Coordinates from OS Unit"
                                   vDivision(UBound(vDivision) - i) = True
                                   oGlass.Questions("Vertical Specify " & UBound(vDivision) - i).SetCurrentFloatValueAndAnsweredBy( _
                                       window.Width - oGlass.Questions("Vertical Specify " & i).CurrentFloatValue, _
                                       AnsweredBy.Code)
                               ' Same reflection, measured across the glass width instead of the
                               ' window width.
                               Case "CL Coordinates from OS Glass (Baseline)"
                                   vDivision(UBound(vDivision) - i) = True
                                   oGlass.Questions("Vertical Specify " & UBound(vDivision) - i).SetCurrentFloatValueAndAnsweredBy( _
                                       oGlass.Width - oGlass.Questions("Vertical Specify " & i).CurrentFloatValue, _
                                       AnsweredBy.Code)
                           End Select
                           Exit Do
                       End If
                       i += 1
                   Loop
               End If

               ' Copies each left-half pin to its mirror slot, so the pins stay symmetric. With
               ' UBound 4, slot 4 takes slot 1 and slot 3 takes slot 2; the later passes copy
               ' those same values back, so the left half decides. The continuous unit CL type is
               ' not in this list.
               If bDivRewriteHorz Then
                   Select Case sPrimarySpecType
                       Case "Daylight Opening", "Daylight Opening (Left to Right, Top to Bottom)", "CL Coordinates from OS Glass (Continuous)"
                           ' We do this code only if we hit the whole bar (i.e. both Daylight Opening
                           '   and CL Coordinates from OS Glass (Continuous).
                           For i = 1 To UBound(vDivision)
                               vDivision(UBound(vDivision) - (i - 1)) = vDivision(i)
                           Next
                   End Select
               End If

               ' An edited horizontal specify only pins its own slot; horizontals are never
               ' mirrored.
               If InStr(oChangedQ.BackendName, "Horizontal") > 0 Then
                   i = 1
                   Do While Not oGlass.Questions("Horizontal Specify " & i) Is Nothing
                       If "Horizontal Specify " & i = oChangedQ.BackendName Then
                           hDivision(i) = True
                           Exit Do
                       End If
                       i += 1
                   Loop
               End If
           End If

		' The types are read again because the edits above changed questions, and the calculations
		' below must use the current answers.
		sCustomSpecifyType = oGlass.Questions("Custom Specify Type").CurrentStringValue

           If InStr(oGlass.Questions("Grille Division Type").CurrentStringValue, "Specify") > 0 Then
               sCustomSpecifyType = oGlass.Questions("Custom Specify Type").CurrentStringValue
               sPrimarySpecType = sCustomSpecifyType
               sLowerRectSpecType = sCustomSpecifyType
               Dim q As Question = oGlass.Questions("Lower Rectangle Specify Type")
               If Not IsNothing(q) AndAlso q.Visible = True Then
                   sLowerRectSpecType = q.CurrentAnswer.StringValue
               End If
           End If

           ' Without a direction question, bottom-to-top is assumed, except for the top-to-bottom
           ' Daylight Opening type.
           If Not oGlass.Questions("Custom Specify Direction") Is Nothing Then
               sPrimarySpecDirect = oGlass.Questions("Custom Specify Direction").CurrentStringValue
           Else
               sPrimarySpecDirect = "Left to Right, Bottom to Top"

               If sCustomSpecifyType = "Daylight Opening (Left to Right, Top to Bottom)" Then
                   sPrimarySpecDirect = "Left to Right, Top to Bottom"
               End If
           End If

           Select Case sPrimarySpecType
               ' In this family each specify answer is the size of a cell between bars, so there
               ' are iNumCS widths to balance.
               Case "Daylight Opening", "Daylight Opening (Left to Right, Top to Bottom)", "CL Coordinates from OS Glass (Continuous)", "CL Coordinates from OS Unit (Continuous)"
                   iNumVD = iNumCS
                   ReDim vSpecWidth(iNumVD)

                   ' Each answer is turned into a daylight-opening width. The first and last cells
                   ' also absorb the gap between the glass or window edge and the pattern edge.
                   ' For example, with glass StartX 2 and vOffset1 3, an answer of 10 becomes 9.
                   For i = 1 To UBound(vSpecWidth)
                       If i = 1 Then
                           If InStr(sPrimarySpecType, "Daylight") > 0 Then
                               vSpecWidth(i) = oGlass.Questions("Vertical Specify " & i).CurrentFloatValue
                           ElseIf InStr(sPrimarySpecType, "Glass") > 0 Then
                               vSpecWidth(i) = oGlass.Questions("Vertical Specify " & i).CurrentFloatValue + oGlass.StartX - vOffset1
                           Else
                               vSpecWidth(i) = oGlass.Questions("Vertical Specify " & i).CurrentFloatValue + window.StartX - vOffset1
                           End If
                       ElseIf i = UBound(vSpecWidth) Then
                           If InStr(sPrimarySpecType, "Daylight") > 0 Then
                               vSpecWidth(i) = oGlass.Questions("Vertical Specify " & i).CurrentFloatValue
                           ElseIf InStr(sPrimarySpecType, "Glass") > 0 Then
                               ' The last cell adds the distance between the pattern's right edge
                               ' (vOffset1 + width) and the glass's right edge.
                               vSpecWidth(i) = oGlass.Questions("Vertical Specify " & i).CurrentFloatValue + (vOffset1 + dPatternTotalWidth) - oGlass.StartX - oGlass.Width
                           Else
                               vSpecWidth(i) = oGlass.Questions("Vertical Specify " & i).CurrentFloatValue + (vOffset1 + dPatternTotalWidth) - window.StartX - window.Width
                           End If
                       Else
                           vSpecWidth(i) = oGlass.Questions("Vertical Specify " & i).CurrentFloatValue
                       End If

                       ' Now adjust for the CL values.  We do this because the logic of the
                       ' grilles is such that the D.O.'s are calculated.  Therefore, to spec
                       ' the pattern using CL values, we have to convert it to D.O. values.
                       If InStr(sPrimarySpecType, "CL Coordinates") > 0 Then
                           ' Centerline values include half of each bounding bar. End cells lose
                           ' half a bar and inner cells a whole bar; with a bar of 1, the 9 above
                           ' becomes 8.5.
                           If i = 1 Or i = UBound(vSpecWidth) Then
                               vSpecWidth(i) -= dBarThickness / 2
                           Else
                               vSpecWidth(i) -= dBarThickness
                           End If
                       End If
                   Next

                   ' Code stores the calculated value into the question.

                   totalVSpecWidth = 0
                   ' Sums only the pinned widths. Under continuous joinery with a daylight type,
                   ' the bars bounding each pinned cell are added too, half a bar at each end.
                   zVDivCtr = 0
                   For i = 1 To UBound(vDivision)
                       If vDivision(i) = True Then
                           totalVSpecWidth += vSpecWidth(i)
                           ' If start point is circle, only offset by 1/2 for first/last division
                           If joinery.DivisionType = DivisionType.eContinuous And InStr(sCustomSpecifyType, "Daylight") > 0 Then
                               If i = 1 Or i = UBound(vDivision) Then
                                   ' Hence the 1/2 offset.
                                   totalVSpecWidth += grilleApp.BarThickness / 2
                               Else
                                   totalVSpecWidth += grilleApp.BarThickness
                               End If
                           End If

                           zVDivCtr += 1
                       End If
                   Next

                   ' When more than one division is pinned and every slot is pinned, nothing is
                   ' left to balance. All "Vertical Changed" questions are cleared and the method
                   ' runs again. This call returns without doing the horizontals, because the new
                   ' call handles them.
                   If zVDivCtr > 1 And zVDivCtr = iNumVD Then
                       ReDim vDivision(iNumVD)

                       ' Writes questions 1 to iNumVD; these are read without a Nothing check, so
                       ' each must exist.
                       For i = 0 To UBound(vDivision) - 1
                           oGlass.Questions("Vertical Changed " & CStr(i + 1)).SetCurrentStringValueAndAnsweredBy("False", AnsweredBy.Code)
                       Next

                       ' On the first pass the flag is raised and the same change is replayed. A
                       ' call that is already inside the replay repeats only with no changed
                       ' question, and only when both questions were given.
                       If RecallValidateSpecifyOptions Then
                           If (Not (oChangedQ Is Nothing)) AndAlso (Not (oPrevChangedQ Is Nothing)) Then
                               ValidateSpecifyOptions(oGlass, Nothing, Nothing)
                           End If
                       Else
                           RecallValidateSpecifyOptions = True
                           ValidateSpecifyOptions(oGlass, oChangedQ, oPrevChangedQ)
                       End If

                       ' Lowered after the nested call returns, so the next outside call starts a
                       ' fresh first pass.
                       RecallValidateSpecifyOptions = False

                       Exit Sub
                   End If


                   ' Space for the unpinned cells is the pattern width, minus one bar between each
                   ' pair of cells, minus the pinned sum. For example, 40 - 1 × 3 - 10 = 27 for
                   ' four cells with bar 1.
                   totalVSpecWidth = dPatternTotalWidth - dBarThickness * (iNumVD - 1) - totalVSpecWidth
                   zVDivCtr = iNumVD - zVDivCtr


                   If zVDivCtr > 0 Then
                       ' The leftover is split evenly; continuing the example, 27 / 3 leaves 9 for
                       ' each unpinned cell.
                       vDivWidth = totalVSpecWidth / zVDivCtr

                       For i = 1 To UBound(vDivision)
                           ' Only unpinned slots take the even share. The conversions that follow
                           ' run for every slot, and for pinned slots they exactly undo the
                           ' earlier forward conversion, so their answers come back as entered.
                           If vDivision(i) = False And UBound(vSpecWidth) >= i Then
                               vSpecWidth(i) = vDivWidth
                           End If

                           If InStr(sPrimarySpecType, "Daylight") > 0 Then
                               ' Under continuous joinery the share already includes the bars, so
                               ' the bars around an unpinned cell are removed from it, half a bar
                               ' at the ends.
                               If joinery.DivisionType = DivisionType.eContinuous And vDivision(i) = False Then
                                   If i = 1 Or i = UBound(vDivision) Then
                                       vSpecWidth(i) -= grilleApp.BarThickness / 2
                                   Else
                                       vSpecWidth(i) -= grilleApp.BarThickness
                                   End If
                               End If
                           ElseIf InStr(sPrimarySpecType, "Glass") > 0 Then
                               ' The following part of the code is to accommodate any offset for the glass pattern area
                               ' to the grille pattern area.
                               If i = 1 Then
                                   ' Reverses the earlier start-offset adjustment so the first
                                   ' answer is measured from the glass edge again.
                                   vSpecWidth(i) = vSpecWidth(i) - oGlass.StartX + vOffset1
                               ElseIf i = UBound(vDivision) Then
                                   vSpecWidth(i) = vSpecWidth(i) - (vOffset1 + dPatternTotalWidth) + oGlass.StartX + oGlass.Width
                               End If
                           Else
                               ' The following part of the code is to accommodate any offset for the opening size
                               ' to the grille pattern area.
                               If i = 1 Then
                                   vSpecWidth(i) = vSpecWidth(i) - window.StartX + vOffset1
                               ElseIf i = UBound(vDivision) Then
                                   vSpecWidth(i) = vSpecWidth(i) - (vOffset1 + dPatternTotalWidth) + window.StartX + window.Width
                               End If
                           End If

                           ' Now adjust for the CL values.  Since the logic of the
                           ' grilles is such that the D.O.'s are calculated, CL values will have to be derived
                           ' by using the D.O. values.

                           If InStr(sPrimarySpecType, "CL Coordinates") > 0 Then
                               ' Adds back the bar share that was removed before, turning the
                               ' daylight width into a centerline value.
                               If i = 1 Or i = UBound(vSpecWidth) Then
                                   vSpecWidth(i) += dBarThickness / 2
                               Else
                                   vSpecWidth(i) += dBarThickness
                               End If
                           End If
                       Next

                       ' Every slot is written back, pinned ones included, all marked as answered
                       ' by code.
                       For i = 1 To UBound(vSpecWidth)
                           oGlass.Questions("Vertical Specify " & i).SetCurrentFloatValueAndAnsweredBy(vSpecWidth(i), AnsweredBy.Code)
                       Next
                   End If
               Case "CL Coordinates from OS Unit", "CL Coordinates from OS Glass (Baseline)"
                   ' Baseline-style centerline coordinates are regenerated only when no vertical
                   ' is pinned; any pin keeps the user's coordinates.
                   bCalculateCLValCorrectly = True
                   For i = 1 To UBound(vDivision)
                       If vDivision(i) = True Then
                           bCalculateCLValCorrectly = False
                           Exit For
                       End If
                   Next

                   If bCalculateCLValCorrectly = True Then
                       ' An eDO reference divides the width into Number Wide cells separated by
                       ' bars. Otherwise there are Number Wide bars and one more cell. For width
                       ' 40 and bar 1 with 3 wide, that gives 38 / 3 ≈ 12.67 or 37 / 4 = 9.25.
                       If joinery.WideHighReference = WideHighReference.eDO Then
                           vDivWidth = (dPatternTotalWidth - dBarThickness * (oGlass.Questions("Number Wide").CurrentFloatValue - 1)) / oGlass.Questions("Number Wide").CurrentFloatValue
                       Else
                           vDivWidth = (dPatternTotalWidth - dBarThickness * oGlass.Questions("Number Wide").CurrentFloatValue) / (oGlass.Questions("Number Wide").CurrentFloatValue + 1)
                       End If

                       ' The first centerline sits at the offset plus one cell plus half a bar.
                       oGlass.Questions("Vertical Specify 1").SetCurrentFloatValueAndAnsweredBy( _
                           vOffset1 + vDivWidth + dBarThickness / 2, _
                           AnsweredBy.Code)

                       ' Each next centerline is one cell and one bar past the previous one, so
                       ' the spacing is even.
                       For i = 2 To UBound(vDivision)
                           oGlass.Questions("Vertical Specify " & i).SetCurrentFloatValueAndAnsweredBy( _
                               oGlass.Questions("Vertical Specify " & i - 1).CurrentFloatValue + vDivWidth + dBarThickness, _
                               AnsweredBy.Code)
                       Next

                       ' The baseline glass type is measured from the glass, so every coordinate
                       ' is moved by the gap between the glass start and the window start.
                       If sPrimarySpecType = "CL Coordinates from OS Glass (Baseline)" Then
                           For i = 1 To UBound(vDivision)
                               oGlass.Questions("Vertical Specify " & i).CurrentFloatValue -= (oGlass.StartX - window.StartX)
                               oGlass.Questions("Vertical Specify " & i).AnsweredBy = AnsweredBy.Code
                           Next i
                       End If
                   End If

                   '''''''''''''''''''''''''''''''''''''''''''''''''''''
                   'Fixed IR-057987: The cathedral did not re-arrange
                   '   the last specify value to be exactly the window
                   '   width to which it is bound.
                   '''''''''''''''''''''''''''''''''''''''''''''''''''''
                   If bDivRewriteHorz Then
                       Dim opWidth As Single 'Width of Opening
                       If sPrimarySpecType = "CL Coordinates from OS Unit" Then
                           opWidth = window.Width
                       ElseIf sPrimarySpecType = "CL Coordinates from OS Glass (Baseline)" Then
                           opWidth = oGlass.Width
                       End If

                       ' opWidth stays 0 only if the opening width itself is 0, in which case no
                       ' reflection is done.
                       If opWidth > 0 Then

                           For i = 1 To UBound(vDivision) - 1
                               If UBound(vDivision) - i > i Then
                                   oGlass.Questions("Vertical Specify " & UBound(vDivision) - i).SetCurrentFloatValueAndAnsweredBy( _
                                           opWidth - oGlass.Questions("Vertical Specify " & i).CurrentFloatValue, _
                                           AnsweredBy.Code)
                               ElseIf UBound(vDivision) - i = i Then
                                   oGlass.Questions("Vertical Specify " & i).SetCurrentFloatValueAndAnsweredBy(opWidth / 2, AnsweredBy.Code)
                               Else
                                   Exit For
                               End If
                           Next
                       End If
                   End If
                   '''''''''''''''''''''''''''''''''''''''''''''''''''''
                   'END OF IR-057987
                   '''''''''''''''''''''''''''''''''''''''''''''''''''''
               Case "Hub(s) Width", "Outside to Outside"
                   ' Hub positions are regenerated only when no vertical is pinned.
                   Dim bCalculateTotalWidth As Boolean = True

                   For i = 1 To UBound(vDivision)
                       If vDivision(i) = True Then
                           bCalculateTotalWidth = False
                           Exit For
                       End If
                   Next

                   If bCalculateTotalWidth Then
                       ' Even cell width across all iNumCS slots; for example, width 32, bar 1 and
                       ' three slots give (32 - 2) / 3 = 10.
                       vDivWidth = (dPatternTotalWidth - dBarThickness * (iNumCS - 1)) / iNumCS

                       '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                       'Count hub values is even craete the specific vertical spec 
                       ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                       Select Case oGlass.GlassShape
                           Case WindowTypes.eArchRound2, WindowTypes.eArch2Center
                               ' With an even hub count the first hub spans two cells plus a bar,
                               ' for example 21 when the cell is 10 and the bar 1. Each later hub
                               ' is two cells and a bar further on.
                               Select Case iNumCS Mod 2
                                   Case 0
                                       oGlass.Questions("Vertical Specify 1").SetCurrentFloatValueAndAnsweredBy( _
                                           vDivWidth * 2 + dBarThickness, _
                                       AnsweredBy.Code)
                                       For i = 2 To UBound(vDivision)
                                           oGlass.Questions("Vertical Specify " & i).SetCurrentFloatValueAndAnsweredBy( _
                                               oGlass.Questions("Vertical Specify " & i - 1).CurrentFloatValue + 2 * vDivWidth + dBarThickness, _
                                               AnsweredBy.Code)
                                       Next
                                   ' With an odd count the first hub spans one cell plus a bar, so
                                   ' 11 for the example above, and the next is at 11 + 20 + 1 =
                                   ' 32.
                                   Case 1
                                       oGlass.Questions("Vertical Specify 1").SetCurrentFloatValueAndAnsweredBy( _
                                           vDivWidth + dBarThickness, _
                                           AnsweredBy.Code)
                                       For i = 2 To UBound(vDivision)
                                           oGlass.Questions("Vertical Specify " & i).SetCurrentFloatValueAndAnsweredBy( _
                                               oGlass.Questions("Vertical Specify " & i - 1).CurrentFloatValue + 2 * vDivWidth + dBarThickness, _
                                               AnsweredBy.Code)
                                       Next
                               End Select

                           ' eCircleBOTTOM uses single-cell steps starting half a bar in; any
                           ' other shape leaves the hub answers unchanged.
                           Case WindowTypes.eCircleBOTTOM
                               ' Hubs are aligned in grille dimensions.
                               oGlass.Questions("Vertical Specify 1").SetCurrentFloatValueAndAnsweredBy( _
                                   vDivWidth + dBarThickness / 2, _
                                   AnsweredBy.Code)

                               For i = 2 To UBound(vDivision)
                                   oGlass.Questions("Vertical Specify " & i).SetCurrentFloatValueAndAnsweredBy( _
                                       oGlass.Questions("Vertical Specify " & i - 1).CurrentFloatValue + vDivWidth + dBarThickness, _
                                       AnsweredBy.Code)
                               Next
                       End Select
                   End If
           End Select


           '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
           ' Horizontal Elements
           '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
           Select Case sLowerRectSpecType
               ' The horizontal pass mirrors the vertical one, using the height, hOffset1 and
               ' StartY. vSpecWidth is reused to hold heights, sized by iNumHH.
               Case "Daylight Opening", "Daylight Opening (Left to Right, Top to Bottom)", "CL Coordinates from OS Glass (Continuous)", "CL Coordinates from OS Unit (Continuous)"
                   iNumVD = iNumHH
                   ReDim vSpecWidth(iNumVD)

                   For i = 1 To UBound(vSpecWidth)
                       ' Bottom-to-top reads slots in order. Otherwise loop position i maps to
                       ' slot UBound + 1 - i, so with UBound 3 the first position handles slot 3.
                       If InStr(sPrimarySpecDirect, "Bottom to Top") > 0 Then
                           iTempNumHDs = i
                       Else
                           iTempNumHDs = UBound(vSpecWidth) + 1 - i
                       End If
                       ' The end tests use the loop position, so with top-to-bottom the StartY
                       ' adjustment falls on the last slot, not on slot 1.
                       If i = 1 Then
                           If InStr(sLowerRectSpecType, "Daylight") > 0 Then
                               vSpecWidth(iTempNumHDs) = oGlass.Questions("Horizontal Specify " & iTempNumHDs).CurrentFloatValue
                           ElseIf InStr(sLowerRectSpecType, "Glass") > 0 Then
                               vSpecWidth(iTempNumHDs) = oGlass.Questions("Horizontal Specify " & iTempNumHDs).CurrentFloatValue + oGlass.StartY - hOffset1
                           Else
                               vSpecWidth(iTempNumHDs) = oGlass.Questions("Horizontal Specify " & iTempNumHDs).CurrentFloatValue + window.StartY - hOffset1
                           End If
                       ElseIf i = UBound(vSpecWidth) Then
                           If InStr(sLowerRectSpecType, "Daylight") > 0 Then
                               vSpecWidth(iTempNumHDs) = oGlass.Questions("Horizontal Specify " & iTempNumHDs).CurrentFloatValue
                           ElseIf InStr(sLowerRectSpecType, "Glass") > 0 Then
                               vSpecWidth(iTempNumHDs) = oGlass.Questions("Horizontal Specify " & iTempNumHDs).CurrentFloatValue + (hOffset1 + dPatternTotalHeight) - oGlass.StartY - oGlass.Height
                           Else
                               vSpecWidth(iTempNumHDs) = oGlass.Questions("Horizontal Specify " & iTempNumHDs).CurrentFloatValue + (hOffset1 + dPatternTotalHeight) - window.StartY - window.Height
                           End If
                       Else
                           vSpecWidth(iTempNumHDs) = oGlass.Questions("Horizontal Specify " & iTempNumHDs).CurrentFloatValue
                       End If

                       ' Now adjust for the CL values.  We do this because the logic of the
                       ' grilles is such that the D.O.'s are calculated.  Therefore, to spec
                       ' the pattern using CL values, we have to convert it to D.O. values.

                       If InStr(sLowerRectSpecType, "CL Coordinates") > 0 Then
                           ' Positions 1 and UBound always map to slots 1 and UBound, so the
                           ' half-bar applies to the end slots in either direction.
                           If i = 1 Or i = UBound(vSpecWidth) Then
                               vSpecWidth(iTempNumHDs) -= dBarThickness / 2
                           Else
                               vSpecWidth(iTempNumHDs) -= dBarThickness
                           End If
                       End If
                   Next

                   ' Code stores the calculated value into the question.

                   totalVSpecWidth = 0
                   zVDivCtr = 0
                   ' Pinned heights are summed by slot number, independent of direction.
                   For i = 1 To UBound(hDivision)
                       If hDivision(i) = True Then
                           totalVSpecWidth = totalVSpecWidth + vSpecWidth(i)
                           ' If start point is circle, only offset by 1/2 for first/last division
                           If joinery.DivisionType = DivisionType.eContinuous And InStr(sLowerRectSpecType, "Daylight") > 0 Then
                               If i = 1 Or i = UBound(hDivision) Then
                                   ' Hence the 1/2 offset.
                                   totalVSpecWidth = totalVSpecWidth + grilleApp.BarThickness / 2
                               Else
                                   totalVSpecWidth = totalVSpecWidth + grilleApp.BarThickness
                               End If
                           End If

                           zVDivCtr += 1
                       End If
                   Next

                   ' Same as for verticals: with more than one horizontal pinned and all of them
                   ' pinned, pins are cleared and the method runs again before returning.
                   If zVDivCtr > 1 And zVDivCtr = iNumVD Then
                       ReDim hDivision(iNumVD)

                       For i = 0 To UBound(hDivision) - 1
                           oGlass.Questions("Horizontal Changed " & CStr(i + 1)).SetCurrentStringValueAndAnsweredBy("False", AnsweredBy.Code)
                       Next

                       If RecallValidateSpecifyOptions Then
                           If (Not (oChangedQ Is Nothing)) AndAlso (Not (oPrevChangedQ Is Nothing)) Then
                               ValidateSpecifyOptions(oGlass, Nothing, Nothing)
                           End If
                       Else
                           RecallValidateSpecifyOptions = True
                           ValidateSpecifyOptions(oGlass, oChangedQ, oPrevChangedQ)
                       End If

                       RecallValidateSpecifyOptions = False

                       Exit Sub
                   End If

                   ' Leftover height for the unpinned rows: height minus the bars between rows
                   ' minus the pinned heights.
                   totalVSpecWidth = dPatternTotalHeight - dBarThickness * (iNumVD - 1) - totalVSpecWidth
                   zVDivCtr = iNumVD - zVDivCtr

                   If zVDivCtr > 0 Then
                       hDivHeight = totalVSpecWidth / zVDivCtr

                       For i = 1 To UBound(hDivision)
                           If InStr(sPrimarySpecDirect, "Bottom to Top") > 0 Then
                               iTempNumHDs = i
                           Else
                               iTempNumHDs = UBound(hDivision) + 1 - i
                           End If
                           ' Uses the same direction mapping as the forward loop, so each slot
                           ' gets the reverse of exactly the adjustment it received.
                           If hDivision(iTempNumHDs) = False And UBound(vSpecWidth) >= iTempNumHDs Then
                               vSpecWidth(iTempNumHDs) = hDivHeight
                           End If

                           If InStr(sLowerRectSpecType, "Daylight") > 0 Then
                               If joinery.DivisionType = DivisionType.eContinuous And hDivision(iTempNumHDs) = False Then
                                   ' Here the end test uses the slot number; since the direction
                                   ' mapping takes ends to ends, the same slots are affected.
                                   If iTempNumHDs = 1 Or iTempNumHDs = UBound(hDivision) Then
                                       vSpecWidth(iTempNumHDs) -= grilleApp.BarThickness / 2
                                   Else
                                       vSpecWidth(iTempNumHDs) -= grilleApp.BarThickness
                                   End If
                               End If
                           ElseIf InStr(sLowerRectSpecType, "Glass") > 0 Then
                               ' The following part of the code is to accommodate any offset for the glass pattern area
                               ' to the grille pattern area.
                               If i = 1 Then
                                   vSpecWidth(iTempNumHDs) = vSpecWidth(iTempNumHDs) - oGlass.StartY + hOffset1
                               ElseIf i = UBound(hDivision) Then
                                   vSpecWidth(iTempNumHDs) = vSpecWidth(iTempNumHDs) - (hOffset1 + dPatternTotalHeight) + oGlass.StartY + oGlass.Height
                               End If
                           Else
                               ' The following part of the code is to accommodate any offset for the opening size
                               ' to the grille pattern area.
                               If i = 1 Then
                                   vSpecWidth(iTempNumHDs) = vSpecWidth(iTempNumHDs) - window.StartY + hOffset1
                               ElseIf i = UBound(hDivision) Then
                                   vSpecWidth(iTempNumHDs) = vSpecWidth(iTempNumHDs) - (hOffset1 + dPatternTotalHeight) + window.StartY + window.Height
                               End If
                           End If

                           ' Now adjust for the CL values.  Since the logic of the
                           ' grilles is such that the D.O.'s are calculated, CL values will have to be derived
                           ' by using the D.O. values.

                           If InStr(sLowerRectSpecType, "CL Coordinates") > 0 Then
                               If iTempNumHDs = 1 Or iTempNumHDs = UBound(vSpecWidth) Then
                                   vSpecWidth(iTempNumHDs) += dBarThickness / 2
                               Else
                                   vSpecWidth(iTempNumHDs) += dBarThickness
                               End If
                           End If
                       Next

                       ' All horizontal answers are written back, marked as answered by code.
                       For i = 1 To UBound(vSpecWidth)
                           oGlass.Questions("Horizontal Specify " & i).SetCurrentFloatValueAndAnsweredBy(vSpecWidth(i), AnsweredBy.Code)
                       Next
                   End If
               Case "CL Coordinates from OS Unit", "CL Coordinates from OS Glass (Baseline)"
                   ' Horizontal centerlines are regenerated only when no horizontal is pinned.
                   Dim bCalculateHorzCLVal As Boolean = True

                   For i = 1 To UBound(hDivision)
                       If hDivision(i) = True Then
                           bCalculateHorzCLVal = False
                           Exit For
                       End If
                   Next

                   If bCalculateHorzCLVal = True Then
                       ' Same spacing rule as the verticals, using Number High and the pattern
                       ' height.
                       If joinery.WideHighReference = WideHighReference.eDO Then
                           hDivHeight = (dPatternTotalHeight - dBarThickness * (oGlass.Questions("Number High").CurrentFloatValue - 1)) / oGlass.Questions("Number High").CurrentFloatValue
                       Else
                           hDivHeight = (dPatternTotalHeight - dBarThickness * oGlass.Questions("Number High").CurrentFloatValue) / (oGlass.Questions("Number High").CurrentFloatValue + 1)
                       End If

                       ' The first horizontal centerline sits at the offset plus one row plus half
                       ' a bar; each later one adds one row and one bar.
                       oGlass.Questions("Horizontal Specify 1").SetCurrentFloatValueAndAnsweredBy( _
                           hOffset1 + hDivHeight + dBarThickness / 2, _
                           AnsweredBy.Code)

                       For i = 2 To UBound(hDivision)
                           oGlass.Questions("Horizontal Specify " & i).SetCurrentFloatValueAndAnsweredBy( _
                               oGlass.Questions("Horizontal Specify " & i - 1).CurrentFloatValue + hDivHeight + dBarThickness, _
                               AnsweredBy.Code)
                       Next

                       ' The baseline glass type moves every horizontal coordinate by the gap
                       ' between the glass StartY and the window StartY.
                       If sLowerRectSpecType = "CL Coordinates from OS Glass (Baseline)" Then
                           For i = 1 To UBound(hDivision)
                               oGlass.Questions("Horizontal Specify " & i).CurrentFloatValue -= (oGlass.StartY - window.StartY)
                               oGlass.Questions("Horizontal Specify " & i).AnsweredBy = AnsweredBy.Code
                           Next i
                       End If
                   End If
           End Select

		'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
		' END OF MAIN CODE
		' The following part of the code is used to let the grid know whether an
		'   element is a bar or not.

		For i = 1 To UBound(vDivision)
               ' The final pin flags are written back as "True" or "False", so the next call
               ' reloads the same pins. Slots without a question are skipped.
               If Not oGlass.Questions("Vertical Changed " & i) Is Nothing Then
                   oGlass.Questions("Vertical Changed " & i).SetCurrentStringValueAndAnsweredBy(vDivision(i).ToString, AnsweredBy.Code)
			End If
		Next

		' Horizontal flags are written back the same way.
		For i = 1 To UBound(hDivision)
               If Not oGlass.Questions("Horizontal Changed " & i) Is Nothing Then
                   oGlass.Questions("Horizontal Changed " & i).SetCurrentStringValueAndAnsweredBy(hDivision(i).ToString, AnsweredBy.Code)
			End If
		Next

           ' The spoke angle is set to -1 whenever the division type is not Specify, or when the
           ' change is to a count or to a specify answer.
           If Not oGlass.Questions("Flanker Spoke Angle") Is Nothing Then
               Dim bChangeFromEiderDownAVal As Boolean
               bChangeFromEiderDownAVal = False

               If InStr(oGlass.Questions("Grille Division Type").CurrentStringValue, "Specify") <= 0 Then
                   bChangeFromEiderDownAVal = True
               Else
                   If Not (oChangedQ Is Nothing) Then
                       ' IsNot compares references, so passing the same question object as both
                       ' current and previous change leaves the angle alone.
                       If oChangedQ IsNot oPrevChangedQ Then
                           Select Case oChangedQ.BackendName
                               Case "Number Wide", "Number High", "Number Of Radius Bars", "Number of Spokes"
                                   bChangeFromEiderDownAVal = True
                               Case Else
                                   If InStr(oChangedQ.BackendName, "Horizontal Specify") > 0 Or InStr(oChangedQ.BackendName, "Vertical Specify") > 0 Then
                                       bChangeFromEiderDownAVal = True
                                   End If
                           End Select
                       End If
                   End If
               End If

               ' -1 is written as answered by code; any other change keeps the existing angle.
               If bChangeFromEiderDownAVal Then oGlass.Questions("Flanker Spoke Angle").SetCurrentFloatValueAndAnsweredBy(-1, AnsweredBy.Code)
           End If

           'IR-055797
           'Resets the values to the original value and reset the continuous flag to false.
           If bShouldCustomSpecifyUseTrueDLO = True Then
               joinery.DivisionStartPoint = lOrgDOT
               joinery.LightSpeed_HeadOffset = dOrgHeadOffset
               joinery.LightSpeed_LeftOffset = dOrgLeftOffset
               joinery.LightSpeed_SillOffset = dOrgSillOffset
               joinery.LightSpeed_RightOffset = dOrgRightOffset
           End If
	End Sub

End Class
