' Runs a fixed sequence of independent hardware and accessory checks over the configured windows
' and adds at most one limitation message per check to `common`, with a chosen severity: hard,
' soft, manufacturer note, or overrideable sizing. Each check reads answers through
' GetQuestionCurrentBackEndValue and the CC_ helper predicates. It raises a shared Boolean flag,
' usually stopping at the first window that trips it, and after the loop it emits the message
' once. The same flag variables are reused and reset at the top of every block, so each block must
' clear its own flags before its loop. The accessory-count check walks the sub-mull group's WIDs
' instead of `common.Windows`, and only the sizing checks touch the ByRef override size.
Option Strict Off
Option Explicit On

Imports WeltaRia
Imports WeltaRia.VSAData.Functional
Imports WeltaRia.VSACommon
Imports System.Math

Partial Public Class CalcLimitations
	Inherits GeneratedScript_CalcLimitations
	
	''' <summary>
	''' Takes the window set in `common`, which also receives every limitation. `oSMG` may be
	''' Nothing, in which case the accessory-count block is skipped. `strOverrideSize` is never read
	''' here; it is only forwarded ByRef to the overrideable sizing limitation calls.
	''' </summary>
	Private Sub CalculateLimitations_HardwareAccessories(ByVal common As VSACommon, ByVal oSMG As MullHelpers.SubMullGroup, ByRef strOverrideSize As String)
		
		' General-purpose flags reused by many blocks below; each block resets the ones it uses,
		' so a value never carries from one check into the next.
		Dim bolTempBool As Boolean
		Dim bolTempBool2 As Boolean
		Dim bolTempBool3 As Boolean
		Dim bolTempBool4 As Boolean
		Dim bolTempBool5 As Boolean
		Dim strTempString As String
		Dim strSeriesTest As String
		Dim i As Integer
		Dim strAnswer As String
		Dim strAnswerB As String
		Dim iWin As Integer
		Dim strAnswerC As String
		Dim bolTempBool_Multi As Boolean
		Dim bolTempBool2_Multi As Boolean
		Dim strAnswerDC As String
		Dim strAnswerD As String
		Dim iPanels As Integer
		Dim iMaxPanels As Integer
		Dim iFixedPanels As Integer
		Dim strAnswerE As String
		Dim strAnswerF As String
		Dim iWin2 As Integer
		Dim bolTempBool_Foldable As Boolean
		Dim bolTempBool2_Foldable As Boolean
		Dim strAnswerG As String
		Dim strAnswerH As String
		Dim i2 As Integer
		Dim strAnswerI As String
		Dim strAnswerJ As String
		Dim iWin3 As Integer
		Dim strAnswerK As String
		Dim i3 As Integer
		Dim strAnswerL As String
		Dim i4 As Integer
		' Declared Single; it is reused for the folding-door panel height and later for the pivot
		' panel height, and is overwritten before each use.
		Dim dblTempDbl As Single
		Dim strAnswerM As String
		Dim strAnswerN As String
		Dim strAnswerO As String
		Dim strAnswerP As String
		Dim iWin4 As Integer
		Dim strAnswerQ As String
		Dim strAnswerR As String
		Dim iWin5 As Integer
		Dim strAnswerS As String
		Dim i5 As Integer
		Dim dblTempDbl2 As Single
		Dim strAnswerT As String
		Dim strAnswerU As String
		Dim strAnswerV As String
		Dim i6 As Integer
		Dim i7 As Integer
		Dim i9 As Integer
		Dim i10 As Integer
		Dim bolTempCount As Boolean
		Dim strAnswerW As String
		Dim strAnswerX As String
		Dim iWin6 As Integer
		Dim strAnswerY As String
		Dim strAnswerZ As String
		Dim strAnswerAA As String
		Dim strAnswerAD As String
		Dim iWin7 As Integer
		Dim strAnswerAI As String
		Dim strAnswerAJ As String
		Dim strAnswerAK As String
		Dim strAnswerAL As String
		Dim iWin8 As Integer
		Dim iWin9 As Integer
		Dim iUnitCount As Integer
		Dim iWallSwitchCount As Integer
		Dim iReceiverCount As Integer
		Dim iRemoteCount As Integer
		Dim iRainSensorCount As Integer
		Dim strAnswerBF As String
		Dim strAnswerBG As String
		Dim strAnswerBH As String
		Dim strAnswerBI As String
		Dim strAnswerBJ As String
		Dim strAnswerBK As String
		Dim iWin12 As Integer
		Dim strAnswerBL As String
		Dim strAnswerBM As String
		Dim sGlass1Height As Single
		Dim sGlass2Height As Single
		Dim sGlass1Width As Single
		Dim sGlass2Width As Single
		Dim bolGlassOversize As Boolean
		Dim bolCenterPictureBay As Boolean
		Dim strAnswerBV As String
		Dim strAnswerBW As String
		Dim iWin14 As Integer
		Dim dblTempPW As Single
		Dim iWin15 As Integer
		Dim strAnswerCI As String
		Dim strAnswerCJ As String
		Dim strAnswerCK As String
		Dim strAnswerCN As String
		Dim strAnswerCO As String
		Dim strAnswerCP As String
		Dim iWin16 As Integer
		Dim strAnswerCQ As String
		Dim bolTempBalance2 As Boolean
		Dim strAnswerCR As String
		Dim dblMPWt As Single
		Dim dblSPWt As Single
		Dim bolTopOver68 As Boolean
		Dim bolBottomOver68 As Boolean
		Dim bolTopOver140 As Boolean
		Dim bolBottomOver140 As Boolean
		Dim bolTopNoWeight As Boolean
		Dim bolBottomNoWeight As Boolean
		Dim bolTopNoWeightXL As Boolean
		Dim bolBottomNoWeightXL As Boolean
		Dim iWin17 As Integer
		Dim swPivot As Window
		Dim swVL As Window
		Dim strAnswerDA As String
		Dim strAnswerDJ As String
		Dim dblPivotLoc_h As Single
		Dim dblPivotHt_h As Single
		Dim strDoorHardware As String
		Dim bolVL_AL As Boolean
		Dim bolPivotDoor As Boolean
		Dim bolVLAL As Boolean
		
		'Reset limitations
		bolTempBool = False
		' These resets are repeated per block below; this initial pass only guarantees a defined
		' state before the first check.
		bolTempBool2 = False
		bolTempBool3 = False
		bolTempBool4 = False
		bolTempBool5 = False
		strTempString = ""
		
		'Series test
		strSeriesTest = common.Windows(0).SeriesName.ToString
		
		'******* Marvel Operator Test *******
		bolTempBool = False
		' Only the first window's series decides whether this check runs, so `common.Windows` must
		' hold at least one window when this method is called. Once the series matches, every
		' window is scanned.
		If strSeriesTest = "VistaLuxe Collection" Then
			For i = 0 To common.Windows.Count - 1
				' A hit on either the stop profile or the window hardware answer is enough.
				' Contains is case-sensitive, so the literal must match the stored back-end text
				' exactly in case.
				strAnswer = GetQuestionCurrentBackEndValue(common.Windows.Item(i), "Unit", "Stop Profile")
				strAnswerB = GetQuestionCurrentBackEndValue(common.Windows.Item(i), "Hardware-Accessories", "Window Hardware")
				If strAnswerB.Contains("Marvel") Or strAnswer.Contains("Marvel") Then
					bolTempBool = True
					' One matching window is enough for the single note, so scanning stops at the
					' first hit.
					Exit For
				End If
			Next
		End If
		If bolTempBool Then
			Call AddWindowLimitation_ManufacturerNote("Selecting a Marvel Electronic Operator reduces the DLO by 5/8"".  Any vertical, equal lite division, not aligned, is determined by DLO, not glass size.", common)
		End If
		
		'******* Evo Operator Test *******
		bolTempBool = False
		' Same any-window pattern as above, but with no series gate: any window whose hardware
		' answer contains the literal triggers the note.
		For i = 0 To common.Windows.Count - 1
			strAnswer = GetQuestionCurrentBackEndValue(common.Windows.Item(i), "Hardware-Accessories", "Window Hardware")
			If strAnswer.Contains("Evo") Then
				bolTempBool = True
				Exit For
			End If
		Next
		If bolTempBool Then
			Call AddWindowLimitation_ManufacturerNote("Evo Operators have limited venting and are not intended for egress situations.", common)
		End If
		
		'******* Sliding Door Hardware Test *******
		bolTempBool = False
		For iWin = 0 To common.Windows.Count - 1
			' A window can satisfy both predicates, but the ElseIf below means the multi-slide
			' rules win and the sliding-door branch is only reached for non-multi-slide windows.
			bolTempBool_Multi = CC_IsMultiSlide(common.Windows(iWin))
			bolTempBool2_Multi = CC_IsSlidingDoor(common.Windows(iWin))
			If bolTempBool_Multi = True Then
				strAnswerC = GetQuestionCurrentBackEndValue(common.Windows.Item(iWin), "Hardware-Accessories", "Door Hardware")
				strAnswerD = GetQuestionCurrentBackEndValue(common.Windows.Item(iWin), "Hardware-Accessories", "Door Handle Type")
				' Only two exact hardware/handle pairings qualify; any other combination skips the
				' window without further lookups.
				If (strAnswerC = "Dual Point Lock" And strAnswerD = "No Handle - Prep for Flush - Guts Only") Or (strAnswerC = "Dual Point Prep" And strAnswerD = "No Handle - Prep for Flush") Then
					' Despite its name, this flag holds the field-service result in this block.
					bolTempBool_Foldable = CC_IsFieldService(common.Windows(iWin))
					strAnswerDC = GetQuestionCurrentBackEndValue(common.Windows.Item(iWin), "Unit", "Unit Type")
					' Qualifying unit types: a plain sash-only unit, a field-service order whose
					' replacement item is sash-only, or a non-field-service complete unit. All of
					' these also require a center-open configuration.
					If (strAnswerDC = "Sash Only" Or (bolTempBool_Foldable = True And GetQuestionCurrentBackEndValue(common.Windows.Item(iWin), "Unit", "Replacement Item") = "Sash Only") Or (bolTempBool_Foldable = False And strAnswerDC = "Complete Unit")) AndAlso CC_IsCenterOpen(common.Windows(iWin)) Then
						' `strAnswerD` is reused; its handle-type value is no longer needed, so it
						' now holds the sub-unit being ordered. For field service this is replaced
						' by the "For Which Sub Unit" answer.
						strAnswerD = GetQuestionCurrentBackEndValue(common.Windows.Item(iWin), "Unit", "Sub Unit Type")
						strAnswerE = GetQuestionCurrentBackEndValue(common.Windows.Item(iWin), "Unit", "Primary Panel")
						If bolTempBool_Foldable = True Then
							strAnswerD = GetQuestionCurrentBackEndValue(common.Windows.Item(iWin), "Unit", "For Which Sub Unit")
						End If
						' "All" or an empty answer means the whole unit is involved, so the note
						' applies without counting panels.
						If strAnswerD = "All" Or strAnswerD = "" Then
							bolTempBool = True
							Exit For
						Else
							iPanels = 0
							' The leading panel number is read from the first two characters, then
							' from the first one. For example, "12..." gives 12, while "4L..."
							' fails the two-character test and gives 4. If neither prefix is
							' numeric, `iPanels` stays 0.
							If IsNumeric(Left(strAnswerD, 2)) Then
								iPanels = CInt(Left(strAnswerD, 2))
							ElseIf IsNumeric(Left(strAnswerD, 1)) Then
								iPanels = CInt(Left(strAnswerD, 1))
							End If
							iMaxPanels = 0
							' The target panel is the last left panel. With 2 left panels and a
							' primary panel of "Left Panel - OSV", the target becomes 3, so a
							' sub-unit answer starting with "3" triggers the note.
							iFixedPanels = CustomValue("ReturnMultiSlideDoor_NumberOfLeftPanels", common, common.Windows(iWin))
							iMaxPanels = iFixedPanels
							If strAnswerE = "Left Panel - OSV" Then
								iMaxPanels = iMaxPanels + 1
							End If
							If iPanels = iMaxPanels Then
								bolTempBool = True
								Exit For
							End If
						End If
					End If
				End If
			ElseIf bolTempBool2_Multi = True Then
				strAnswerF = GetQuestionCurrentBackEndValue(common.Windows.Item(iWin), "Hardware-Accessories", "Door Hardware")
				strAnswerG = GetQuestionCurrentBackEndValue(common.Windows.Item(iWin), "Unit", "Hinging")
				' In the single sliding-door case, only the two flush-pull hardware values
				' combined with the two listed hinging codes qualify.
				If (strAnswerF = "Dual Point Flush Pull Prep" Or strAnswerF = "Dual Point Flush Pull Lock w/ Guts Only") AndAlso (strAnswerG = "FAAFL" Or strAnswerG = "FAAFR") Then
					bolTempBool_Foldable = CC_IsFieldService(common.Windows(iWin))
					strAnswerH = GetQuestionCurrentBackEndValue(common.Windows.Item(iWin), "Unit", "Unit Type")
					' Unlike the multi-slide branch, a complete unit never qualifies here. Only
					' sash-only or field-service sash-only replacements do.
					If strAnswerH = "Sash Only" Or (bolTempBool_Foldable = True And GetQuestionCurrentBackEndValue(common.Windows.Item(iWin), "Unit", "Replacement Item") = "Sash Only") Then
						strAnswerH = GetQuestionCurrentBackEndValue(common.Windows.Item(iWin), "Unit", "Sub Unit Type")
						If bolTempBool_Foldable = True Then
							strAnswerH = GetQuestionCurrentBackEndValue(common.Windows.Item(iWin), "Unit", "For Which Sub Unit")
						End If
						' Besides "All" or blank, the sub-unit must be the center panel opposite
						' the hinging code's suffix: FAAFL pairs with "Right Center", and FAAFR
						' pairs with "Left Center".
						If strAnswerH = "All" Or strAnswerH = "" Or (strAnswerG = "FAAFL" And strAnswerH = "Right Center") Or (strAnswerG = "FAAFR" And strAnswerH = "Left Center") Then
							bolTempBool = True
							Exit For
						End If
					End If
				End If
			End If
		Next
		If bolTempBool Then
			Call AddWindowLimitation_ManufacturerNote("Secondary Panel will be prepped for long, symetrical version for the dummy flush pull.  If Secondary Panel is replacing a panel with the short, non-symetrical version of the dummy flush pull, please be sure to order separately a new, long, symetrical version of the dummy flush pull.", common)
		End If
		
		'*******  Performance Test for "High Performance" Required *******
		bolTempBool = False
		strTempString = ""
		' This loop has no Exit For: every sliding window is checked, but the flag is only ever
		' set, so one offending window is enough.
		For i2 = 0 To common.Windows.Count - 1
			' Only single, double, triple and quad sliding windows are tested; other operation
			' types are ignored.
			If CC_IsSingleSliding(common.Windows(i2)) Or CC_IsDoubleSliding(common.Windows(i2)) Or CC_IsTripleSliding(common.Windows(i2)) Or CC_IsQuadSliding(common.Windows(i2)) Then
				strAnswerI = GetQuestionCurrentBackEndValue(common.Windows.Item(i2), "Performance", "Performance")
				strAnswerJ = GetQuestionCurrentBackEndValue(common.Windows.Item(i2), "Hardware-Accessories", "Window Opening Control Device")
				' The device finish must be exactly "Satin Nickel". The performance answer only
				' needs to contain "High Performance" anywhere to pass.
				If strAnswerJ = "Satin Nickel" And Not strAnswerI.Contains("High Performance") Then
					bolTempBool = True
				End If
			End If
		Next
		If bolTempBool Then
			Call AddWindowLimitation_Hard("The Window Opening Control Device is only available with High Performance on selected unit.", common)
		End If
		
		'*******  Locking Stile test *******
		bolTempBool = False
		bolTempBool2 = False
		For iWin2 = 0 To common.Windows.Count - 1
			' Vinyl windows are excluded from both locking-stile flags.
			If CC_IsVinyl(common.Windows(iWin2)) = False Then
				strAnswerK = GetQuestionCurrentBackEndValue(common.Windows.Item(iWin2), "Hardware-Accessories", "Door Hardware")
				strAnswerL = GetQuestionCurrentBackEndValue(common.Windows.Item(iWin2), "Performance", "Performance")
				' The two "_Foldable" flags are reused here for the exterior-door and folding-door
				' results.
				bolTempBool_Foldable = CC_IsExteriorDoor(common.Windows(iWin2))
				bolTempBool2_Foldable = CC_IsFoldingDoor(common.Windows(iWin2))
				' `i3` is 1 only for an exterior door with multi-point hardware, and 0 otherwise.
				If bolTempBool_Foldable AndAlso strAnswerK.Contains("Multi-Point") Then
					i3 = 1
				Else
					i3 = 0
				End If
				' With Option Strict Off, the Boolean is widened to Integer (True = -1) and
				' combined with a bitwise And. So 1 And -1 = 1 passes the If, and any case where
				' `i3` is 0 yields 0 and fails. The net effect is: an exterior multi-point door
				' with one of the three listed performance levels.
				If i3 And (strAnswerL.Contains("High Performance") Or strAnswerL.Contains("Impact Missile") Or strAnswerL.Contains("Hurricane Zone")) Then
					' The flag is set only when the helper reports the stile as under the minimum
					' for this key; the measurement itself lives in the helper.
					If CC_CheckLockingStileInfo(common.Windows.Item(iWin2), "UnderMPTMinimum5Point") Then
						bolTempBool = True
					End If
				End If
				
				' This wider test also covers folding doors, for the softer note about adjusting
				' handle height.
				If (bolTempBool_Foldable = True Or bolTempBool2_Foldable = True) And strAnswerK.Contains("Multi-Point") Then
					If CC_CheckLockingStileInfo(common.Windows.Item(iWin2), "UnderMPTMinimumNoCut") Then
						bolTempBool2 = True
					End If
				End If
			End If
		Next
		
		' ElseIf gives the hard limit priority: when both flags are set, only the hard limitation
		' is added and the note is dropped.
		If bolTempBool = True Then
			Call AddWindowLimitation_Hard("Minimum Locking Stile Height for selected Performance with Multi-Point Lock is 76-25/32"".", common)
		ElseIf bolTempBool2 = True Then
			Call AddWindowLimitation_ManufacturerNote("Multi-Point hardware on Locking Stiles less than 70"" will have the handle height adjusted to accommodate the hardware.", common)
		End If
		
		'*******  Handle Height Test *******
		bolTempBool = False
		For i4 = 0 To common.Windows.Count - 1
			strAnswerM = GetQuestionCurrentBackEndValue(common.Windows.Item(i4), "Hardware-Accessories", "Window Handle Height")
			' Any non-empty handle-height answer on any window triggers the display note; the
			' value itself is not checked.
			If strAnswerM <> "" Then
				bolTempBool = True
				Exit For
			End If
		Next
		If bolTempBool = True Then
			Call AddWindowLimitation_Soft("Note: The location of the window handle height is visually represented by a black circle on the display image.", common)
		End If
		
		'*****  Folding Door Flush Bolts *****
		bolTempBool = False
		strTempString = ""
		For i5 = 0 To common.Windows.Count - 1
			' Only folding doors or windows are checked.
			If CC_IsFoldingDoorOrWindow(common.Windows(i5)) Then
				strAnswerN = GetQuestionCurrentBackEndValue(common.Windows.Item(i5), "Unit", "Unit Type")
				strAnswerO = GetQuestionCurrentBackEndValue(common.Windows.Item(i5), "Hardware-Accessories", "Stile Locks Color")
				strAnswerP = GetQuestionCurrentBackEndValue(common.Windows.Item(i5), "Hardware-Accessories", "Top Flush Bolts")
				strAnswerQ = GetQuestionCurrentBackEndValue(common.Windows.Item(i5), "Hardware-Accessories", "Include Folding Hardware Kit")
				dblTempDbl = 0
				' The panel height defaults to 0 when the dimension is missing. A 0 height fails
				' every height comparison below, so no message is produced for that window.
				If common.Windows(i5).Dimensions("Individual Panel Height") IsNot Nothing Then
					dblTempDbl = common.Windows.Item(i5).Dimensions("Individual Panel Height").Value
				End If
				
				' A blank top flush bolt answer means there is nothing to advise about, so the
				' window is skipped.
				If strAnswerP <> "" Then
					' Any bolt other than the 39 3/8" one at a panel height of 102 or more gets a
					' message. The finish decides which wording: unavailable colour versus a
					' recommendation.
					If strAnswerP <> "39 3/8""" And dblTempDbl >= 102 Then
						If strAnswerO = "Bright Brass" Or strAnswerO = "Chrome" Then
							bolTempBool = True
							strTempString = "The standard 39-3/8"" Top Flush Bolt for Panel Heights 102"" and greater is not available in this color. Please select a different color if reach of the flush bolt lever is a concern without an Extension Handle."
						Else
							bolTempBool = True
							strTempString = "39-3/8"" Top Flush Bolts are recommended for Panel Heights 102"" and greater if reach of the flush bolt lever is a concern without an Extension Handle."
						End If
					ElseIf strAnswerP <> "39 3/8""" And dblTempDbl > 96 Or strAnswerP = "39 3/8""" And dblTempDbl > 108 Then
						' The extension-handle note applies only to complete units, or when the
						' folding hardware kit answer starts with "Yes".
						If strAnswerN = "Complete Unit" Or strAnswerQ.StartsWith("Yes") Then
							bolTempBool = True
							strTempString = "Reach of the selected Top Flush Bolt lever may require the use of the provided Extension Handle."
						End If
					End If
				End If
			End If
		Next
		' Every matching window overwrites `strTempString`, so the single note carries the text
		' from the last window that matched.
		If bolTempBool Then
			Call AddWindowLimitation_ManufacturerNote(strTempString, common)
		End If
		
		'****** Standard Hardware with Euro Hinges Test *****
		bolTempBool = False
		For i6 = 0 To common.Windows.Count - 1
			strAnswerR = GetQuestionCurrentBackEndValue(common.Windows.Item(i6), "Hardware-Accessories", "Window Hardware")
			' This is an exact string match, so other hardware variants with euro hinges do not
			' trigger the note; the next block handles the Ashlar variant.
			If strAnswerR = "Standard w/ Euro Hinges" Then
				bolTempBool = True
				Exit For
			End If
		Next
		If bolTempBool Then
			Call AddWindowLimitation_ManufacturerNote("Sash operation will be less than 90 degrees when using Standard Hardware w/ Euro Hinges.", common)
		End If
		
		'****** Standard Ashlar Handle with Euro Hinges Test *****
		bolTempBool = False
		For i7 = 0 To common.Windows.Count - 1
			strAnswerS = GetQuestionCurrentBackEndValue(common.Windows.Item(i7), "Hardware-Accessories", "Window Hardware")
			If strAnswerS = "Standard Ashlar Handle w/ Euro Hinges" Then
				bolTempBool = True
				Exit For
			End If
		Next
		If bolTempBool Then
			Call AddWindowLimitation_ManufacturerNote("Sash operation will be less than 90 degrees when using Standard Ashlar Handle w/ Euro Hinges.", common)
		End If
		
		'********* Exterior Door Panels Warpage Statement ********
		bolTempBool = False
		For iWin3 = 0 To common.Windows.Count - 1
			' Only non-vinyl exterior doors are checked.
			If CC_IsExteriorDoor(common.Windows(iWin3)) And Not (CC_IsVinyl(common.Windows(iWin3))) Then
				strAnswerT = GetQuestionCurrentBackEndValue(common.Windows.Item(iWin3), "Unit", "Unit Type")
				strAnswerU = GetQuestionCurrentBackEndValue(common.Windows.Item(iWin3), "Hardware-Accessories", "Door Hardware")
				strAnswerV = GetQuestionCurrentBackEndValue(common.Windows.Item(iWin3), "Unit", "Hinging")
				dblTempDbl2 = common.Windows(iWin3).Height
				' All must hold: the window height exceeds 100, the unit is not a component kit,
				' the hinging contains L or R, and the hardware is chosen but not multi-point. An
				' empty hardware answer is deliberately excluded.
				If dblTempDbl2 > 100 And strAnswerT <> "Component Part Kit" And (strAnswerV.Contains("L") Or strAnswerV.Contains("R")) And Not (strAnswerU.Contains("Multi-Point") Or strAnswerU = "") Then
					bolTempBool = True
					Exit For
				End If
			End If
		Next
		If bolTempBool Then
			Call AddWindowLimitation_ManufacturerNote("There is no warranty for swinging exterior doors over 8-0, but Milenix still recommends Multi-PT locks to aid in preventing warpage.", common)
		End If
		
		'****** Construction Door Panel Test ****
		bolTempBool = False
		For iWin4 = 0 To common.Windows.Count - 1
			If CC_IsExteriorDoor(common.Windows(iWin4)) And Not (CC_IsVinyl(common.Windows(iWin4))) Then
				strAnswerW = GetQuestionCurrentBackEndValue(common.Windows.Item(iWin4), "Hardware-Accessories", "Include Construction Door Panel")
				' Only an exact "Yes" counts; any other answer, including blank, is ignored.
				If strAnswerW = "Yes" Then
					bolTempBool = True
					Exit For
				End If
			End If
		Next
		If bolTempBool Then
			Call AddWindowLimitation_ManufacturerNote("Construction Door Panels are temporary panels which are not warranted.", common)
		End If
		
		'**** Disclaimer if only prep of "guts" is selected ****
		bolTempBool = False
		For iWin5 = 0 To common.Windows.Count - 1
			strAnswerX = GetQuestionCurrentBackEndValue(common.Windows.Item(iWin5), "Hardware-Accessories", "Door Hardware")
			' Sliding doors and loose astragals are excluded even when they carry one of the
			' prep-only hardware values.
			If Not (CC_IsSlidingDoor(common.Windows(iWin5))) And Not (CC_IsLooseAstragal(common.Windows(iWin5))) Then
				If strAnswerX = "Multi-Point Prep" Or strAnswerX = "Single Point Prep" Then
					bolTempBool = True
					Exit For
				End If
			End If
		Next
		If bolTempBool Then
			Call AddWindowLimitation_ManufacturerNote("Selected hardware prep does not contain the hardware 'guts'. To select 'guts only', choose the appropriate door hardware and select 'guts only' under the handle type.", common)
		End If
		
		'****** Electronic Multi-Point Lock System - Exterior Doors ******
		bolTempBool = False
		For iWin6 = 0 To common.Windows.Count - 1
			strAnswerY = GetQuestionCurrentBackEndValue(common.Windows.Item(iWin6), "Hardware-Accessories", "Door Hardware")
			strAnswerZ = GetQuestionCurrentBackEndValue(common.Windows.Item(iWin6), "Hardware-Accessories", "Door Handle Type")
			If CC_IsExteriorDoor(common.Windows(iWin6)) Then
				' The note applies only when the electronic lock is ordered with a real handle.
				' The two guts-only handle types need no handle modification.
				If strAnswerY = "Electronic Multi-Point Lock" And Not (strAnswerZ = "No Handle - Guts Only" Or strAnswerZ = "No Handle - Guts Only - No Prep - Stat. Appearance") Then
					bolTempBool = True
					Exit For
				End If
			End If
		Next
		If bolTempBool Then
			Call AddWindowLimitation_ManufacturerNote("Use of the electronic multi-point lock system requires a modification to the handle set.  Instructions can be found in the kit as well as on the Milenix website.", common)
		End If
		
		'****** Door Handle - No Handle - Guts Only - No Prep - Stat. Appearance
		bolTempBool = False
		For iWin7 = 0 To common.Windows.Count - 1
			strAnswerAA = GetQuestionCurrentBackEndValue(common.Windows.Item(iWin7), "Hardware-Accessories", "Door Handle Type")
			If CC_IsExteriorDoor(common.Windows(iWin7)) Then
				' This handle type is flagged only on exterior doors.
				If strAnswerAA = "No Handle - Guts Only - No Prep - Stat. Appearance" Then
					bolTempBool = True
					Exit For
				End If
			End If
		Next
		If bolTempBool Then
			Call AddWindowLimitation_ManufacturerNote("Selection of 'No Handle - Guts Only - No Prep - Stat. Appearance' means that this hinged unit will not operate.", common)
		End If
		
		'****** Marvel Wall Switch & RF Remote Recommendation ******
		If Not (oSMG Is Nothing) Then
			If Not (oSMG.WIDs Is Nothing) Then
				bolTempBool = False
				iUnitCount = 0
				iWallSwitchCount = 0
				iReceiverCount = 0
				iRemoteCount = 0
				iRainSensorCount = 0
				' The counts are totalled across the whole sub-mull group, not across
				' `common.Windows`, so the recommendations compare group-wide totals.
				For iWin9 = 0 To (oSMG.WIDs.Count - 1)
					bolTempCount = False
					strAnswerAD = GetQuestionCurrentBackEndValue(oSMG.WIDs.Item(iWin9), "Unit", "Unit Type")
					' Only complete units contribute accessory quantities.
					If strAnswerAD = "Complete Unit" Then
						strAnswerAI = GetQuestionCurrentBackEndValue(oSMG.WIDs.Item(iWin9), "Hardware-Accessories", "Marvel Wall Switches")
						' Each answer is added only when IsNumeric accepts it; blank or
						' non-numeric answers add nothing.
						If IsNumeric(strAnswerAI) Then
							iWallSwitchCount = iWallSwitchCount + Frac2Num(strAnswerAI)
							bolTempCount = True
						End If
						strAnswerAJ = GetQuestionCurrentBackEndValue(oSMG.WIDs.Item(iWin9), "Hardware-Accessories", "Marvel RF Receivers")
						If IsNumeric(strAnswerAJ) Then
							iReceiverCount = iReceiverCount + Frac2Num(strAnswerAJ)
							bolTempCount = True
						End If
						strAnswerAK = GetQuestionCurrentBackEndValue(oSMG.WIDs.Item(iWin9), "Hardware-Accessories", "Marvel Handheld Remotes")
						If IsNumeric(strAnswerAK) Then
							iRemoteCount = iRemoteCount + Frac2Num(strAnswerAK)
							bolTempCount = True
						End If
						strAnswerAL = GetQuestionCurrentBackEndValue(oSMG.WIDs.Item(iWin9), "Hardware-Accessories", "Marvel Rain Sensors")
						If IsNumeric(strAnswerAL) Then
							iRainSensorCount = iRainSensorCount + Frac2Num(strAnswerAL)
							bolTempCount = True
						End If
					End If
					' A unit is counted once if any of its four answers is numeric, even "0". For
					' example, a unit answering "0" for wall switches counts as a unit but adds no
					' switches.
					If bolTempCount = True Then
						iUnitCount = iUnitCount + 1
					End If
				Next
				' Without a counted unit, none of the recommendations are made.
				If iUnitCount > 0 Then
					If iWallSwitchCount = 0 And iReceiverCount = 0 Then
						Call AddWindowLimitation_ManufacturerNote("Milenix recommends adding Wall Switches and/or RF Receivers for use with the Marvel Electronic Operator.", common)
					Else
						If iWallSwitchCount > 0 Then
							Call AddWindowLimitation_ManufacturerNote("Customer should verify quantity of Wall Switches required for the Marvel Electronic Operator. Each Wall switch can control up to 4 units simultaneously or 1 unit independently.", common)
						End If
						' The expected number of receivers is one per four units, rounded up. For
						' 5 units, Ceiling(5/4) = 2, so 1 or 3 receivers trigger the note, and 2
						' do not.
						If iReceiverCount > 0 And iReceiverCount <> Ceiling(iUnitCount / 4) Then
							Call AddWindowLimitation_ManufacturerNote("Milenix recommends adding 1 RF Receiver for every 4 units taken with the Marvel Electronic Operator. The RF Receiver can independently control up to 4 units.", common)
						End If
					End If
					' Remotes and sensors are judged against the receiver count. If neither is
					' ordered while receivers are, a recommendation is issued. Otherwise, each
					' non-zero count must equal the receiver count.
					If iRemoteCount = 0 And iRainSensorCount = 0 And iReceiverCount > 0 Then
						Call AddWindowLimitation_ManufacturerNote("Milenix recommends adding either Hand Held Remotes and/or Rain Sensors when RF Receivers are selected for use with the Marvel Electronic Operator.", common)
					Else
						' Because this sits in the Else branch, it also fires when no receivers
						' are ordered: for example, 2 remotes and 0 receivers gives a mismatch
						' note.
						If iRemoteCount > 0 And iRemoteCount <> iReceiverCount Then
							Call AddWindowLimitation_ManufacturerNote("Hand Held Remote and RF Receivers quantities do not match. Typically these values should be the same for the Marvel Electronic Operator.", common)
						End If
						If iRainSensorCount > 0 And iRainSensorCount <> iReceiverCount Then
							Call AddWindowLimitation_ManufacturerNote("Rain Sensors and RF Receivers quantities do not match. Typically these values should be the same for the Marvel Electronic Operator.", common)
						End If
					End If
				End If
			End If
		End If
		
		'******* Astragal information is needed for correct sizing of the frame/panel *******
		bolTempBool = False
		For iWin12 = 0 To common.Windows.Count - 1
			If CC_IsExteriorDoor(common.Windows(iWin12)) Then
				strAnswerBG = GetQuestionCurrentBackEndValue(common.Windows.Item(iWin12), "Unit", "Unit Type")
				strAnswerBH = GetQuestionCurrentBackEndValue(common.Windows.Item(iWin12), "Unit", "Sub Unit Type")
				strAnswerBI = GetQuestionCurrentBackEndValue(common.Windows.Item(iWin12), "Unit", "Operation")
				strAnswerBF = GetQuestionCurrentBackEndValue(common.Windows.Item(iWin12), "Unit", "Hinging")
				' The attribute lookup is keyed by the hinging, sub-unit type and operation
				' answers. Its result is compared against "Active" below.
				strAnswerBJ = PK_LookupAttribute(common.Windows(iWin12), "287", strAnswerBF, strAnswerBH, strAnswerBI)
				strAnswerBK = GetQuestionCurrentBackEndValue(common.Windows.Item(iWin12), "Hardware-Accessories", "Astragal")
				' The astragal answer must be non-empty, and the unit must be frame-only, or
				' sash-only with the lookup returning "Active".
				If strAnswerBK <> "" Then
					If strAnswerBG = "Frame Only" Or (strAnswerBG = "Sash Only" And strAnswerBJ = "Active") Then
						bolTempBool = True
					End If
				End If
			End If
		Next
		If bolTempBool = True Then
			Call AddWindowLimitation_ManufacturerNote("Astragal information is needed for correct sizing of the frame/panel.", common)
		End If
		
		'*****   Balance Coil Count Test *******
		bolTempBool = False
		For iWin14 = 0 To common.Windows.Count - 1
			' Applies only to double hung windows that satisfy the first series helper.
			If CC_IsForgent2_0(common.Windows(iWin14)) Then
				If CC_IsDoubleHung(common.Windows(iWin14)) Then
					strAnswerBV = GetQuestionCurrentBackEndValue(common.Windows.Item(iWin14), "Unit", "Unit Type")
					' The window size is compared for exact equality: only a complete unit of
					' exactly 37.5 by 59.5 is considered.
					If strAnswerBV = "Complete Unit" And common.Windows(iWin14).Width = 37.5 And common.Windows(iWin14).Height = 59.5 Then
						strAnswerBW = GetQuestionCurrentBackEndValue(common.Windows.Item(iWin14), "Hardware-Accessories", "Window Opening Control Device")
						If strAnswerBW.Contains("Yes") Then
							' The coil count is requested with Nothing in place of `common`. The
							' note applies at three or more bottom-sash coils.
							dblTempPW = CustomValue("ReturnBalanceCoilCount_BottomSash", Nothing, common.Windows(iWin14))
							If dblTempPW >= 3 Then
								bolTempBool = True
								Exit For
							End If
						End If
					End If
				End If
			End If
		Next
		If bolTempBool = True Then
			Call AddWindowLimitation_Soft("Note: The 3-2x5-0 Unit with selected options, along with the Window Opening Control Device requires a coil balance that reduces maximum opening size.  Removal of the Window Opening Control Device or a larger height is recommended if needing to meet egress.", common)
		End If
		
		'******* Jambliner Recommendation Test *******
		bolTempBool = False
		For iWin15 = 0 To common.Windows.Count - 1
			If CC_IsSashKit(common.Windows(iWin15)) Then
				' The jambliner dimension must exist before its current answer is read, because
				' CurrentAnswer is dereferenced directly.
				If common.Windows(iWin15).Dimensions("Extend Jambliner") IsNot Nothing Then
					strAnswerCI = ""
					strAnswerCI = common.Windows(iWin15).Dimensions("Extend Jambliner").CurrentAnswer.ToString
					strAnswerCJ = GetQuestionCurrentBackEndValue(common.Windows.Item(iWin15), "Unit", "Unit Type")
					strAnswerCK = GetQuestionCurrentBackEndValue(common.Windows.Item(iWin15), "Unit", "Sub Unit Type")
					' All three must hold: the unit type is "Jambliner Only", an extension is
					' selected (any answer other than "No" or blank), and the sub-unit type
					' includes balances.
					If strAnswerCJ = "Jambliner Only" And Not (strAnswerCI = "No" Or strAnswerCI = "") And strAnswerCK.Contains("w/ Balances") Then
						bolTempBool = True
						Exit For
					End If
				End If
			End If
		Next
		
		If bolTempBool = True Then
			Call AddWindowLimitation_ManufacturerNote("Only the jambliner itself will be extended, the balances will not be affected.", common)
		End If
		
		'****** Class 5 Balance Size Requirement Test (Double Hung) ******
		bolTempBool = False
		For iWin8 = 0 To common.Windows.Count - 1
			strAnswerBM = GetQuestionCurrentBackEndValue(common.Windows.Item(iWin8), "Hardware-Accessories", "Class 5 Balance")
			strAnswerBL = GetQuestionCurrentBackEndValue(common.Windows.Item(iWin8), "Unit", "Center Picture")
			bolGlassOversize = False
			bolCenterPictureBay = False
			' A center-picture bay window is excluded from the balance rules. This requires
			' configuration 1, a "Yes" center-picture answer, being the second window (index 1) of
			' its parent window set, and being a double or single hung bay.
			If common.Windows.Item(iWin8).ProductConfiguration = 1 Then
				If strAnswerBL = "Yes" Then
					If common.Windows.Item(iWin8).ParentWindowset.Windows(1) Is common.Windows.Item(iWin8) Then
						If CC_IsDoubleHungBay(common.Windows(iWin8)) Or CC_IsSingleHungBay(common.Windows(iWin8)) Then
							bolCenterPictureBay = True
						End If
					End If
				End If
			End If
			
			' Plain double or single hung windows qualify directly; bay variants qualify only when
			' they were not flagged as the center picture.
			If CC_IsDoubleHung(common.Windows(iWin8)) Or CC_IsSingleHung(common.Windows(iWin8)) Or ((CC_IsDoubleHungBay(common.Windows(iWin8)) Or CC_IsSingleHungBay(common.Windows(iWin8))) And bolCenterPictureBay = False) Then
				' Exactly two glass lites are required, read as `glass(0)` and `glass(1)`. Any
				' other count skips the size test.
				If common.Windows.Item(iWin8).glass.Count = 2 Then
					sGlass1Height = common.Windows.Item(iWin8).glass(0).Height
					sGlass2Height = common.Windows.Item(iWin8).glass(1).Height
					sGlass1Width = common.Windows.Item(iWin8).glass(0).Width
					sGlass2Width = common.Windows.Item(iWin8).glass(1).Width
					' A lite is oversize when it exceeds 40 in both width and height, or when its
					' area exceeds 12 once divided by 144. For example, 30 by 60 gives 1800/144 =
					' 12.5, which is oversize. 41 by 41 is also oversize through the first rule,
					' even though its area is only about 11.7.
					If (sGlass1Width > 40 And sGlass1Height > 40) Or (sGlass2Width > 40 And sGlass2Height > 40) Or (sGlass1Width * sGlass1Height) / 144 > 12 Or (sGlass2Width * sGlass2Height) / 144 > 12 Then
						bolGlassOversize = True
					End If
					' Only an explicit "No" to the balance question triggers the requirement; a
					' blank answer does not.
					If strAnswerBM = "No" And bolGlassOversize = True Then
						bolTempBool = True
						Exit For
					End If
				End If
			End If
		Next
		If bolTempBool = True Then
			strTempString = "Class 5 Balance is required based on the size of the unit."
			' This limitation can be overridden, so the caller's override size is passed through
			' ByRef.
			Call AddWindowLimitation_Sizing_Overrideable(strTempString, common, strOverrideSize)
		End If
		
		'****** Class 5 Balance Sash Weight Test ******
		bolTempBool = False
		bolTempBool2 = False
		bolTempBool4 = False
		bolTempBool5 = False
		For iWin16 = 0 To common.Windows.Count - 1
			strAnswerCR = ""
			strAnswerCQ = GetQuestionCurrentBackEndValue(common.Windows.Item(iWin16), "Hardware-Accessories", "Class 5 Balance")
			strAnswerCO = GetQuestionCurrentBackEndValue(common.Windows.Item(iWin16), "Unit", "Center Picture")
			strAnswerCP = GetQuestionCurrentBackEndValue(common.Windows.Item(iWin16), "Glass", "Glass Thickness")
			strAnswerCN = GetQuestionCurrentBackEndValue(common.Windows.Item(iWin16), "Unit", "Model")
			bolTempBalance2 = False
			' Repeats the center-picture bay exclusion from the previous block, into its own flag.
			If common.Windows.Item(iWin16).ProductConfiguration = 1 Then
				If strAnswerCO = "Yes" Then
					If common.Windows.Item(iWin16).ParentWindowset.Windows(1) Is common.Windows.Item(iWin16) Then
						If CC_IsDoubleHungBay(common.Windows(iWin16)) Or CC_IsSingleHungBay(common.Windows(iWin16)) Then
							bolTempBalance2 = True
						End If
					End If
				End If
			End If
			' The weight limits apply only when the balance is explicitly "Yes".
			If strAnswerCQ = "Yes" Then
				If CC_IsDoubleHung(common.Windows(iWin16)) Or CC_IsSingleHung(common.Windows(iWin16)) Or ((CC_IsDoubleHungBay(common.Windows(iWin16)) Or CC_IsSingleHungBay(common.Windows(iWin16))) And bolTempBalance2 = False) Then
					If common.Windows.Item(iWin16).glass.Count = 2 Then
						bolTopOver68 = False
						bolBottomOver68 = False
						bolTopOver140 = False
						bolBottomOver140 = False
						bolTopNoWeight = False
						bolBottomNoWeight = False
						bolTopNoWeightXL = False
						bolBottomNoWeightXL = False
						' A returned weight of 0 is treated below as "cannot be calculated", not
						' as a light sash.
						dblMPWt = CustomValue("CalculateTopSashWeight", common, common.Windows(iWin16))
						dblSPWt = CustomValue("CalculateBottomSashWeight", common, common.Windows(iWin16))
						' Only two exact model values are checked: the base model with a 68 lb
						' limit, and the XL model with a 140 lb limit. Any other model produces no
						' weight message.
						If strAnswerCN = "Sterling" Then
							'**** sash weight limitation - Sterling ****
							If dblMPWt = 0 Then
								bolTopNoWeight = True 'sash weight can't be calculated
							ElseIf dblMPWt > 68 Then
								bolTopOver68 = True
							End If
							If dblSPWt = 0 Then
								bolBottomNoWeight = True
							ElseIf dblSPWt > 68 Then
								bolBottomOver68 = True
							End If
							' One sash can raise both flags: with a top weight of 70 and a bottom
							' weight of 0, both the over-weight and the cannot-calculate messages
							' are added.
							If bolTopOver68 Or bolBottomOver68 Then
								bolTempBool = True
							End If
							If bolTopNoWeight Or bolBottomNoWeight Then
								bolTempBool2 = True
							End If
						ElseIf strAnswerCN = "XL Sterling" Then
							'**** sash weight limitation - XL Sterling ****
							If dblMPWt = 0 Then
								bolTopNoWeightXL = True
							ElseIf dblMPWt > 140 Then
								bolTopOver140 = True
							End If
							If dblSPWt = 0 Then
								bolBottomNoWeightXL = True
							ElseIf dblSPWt > 140 Then
								bolBottomOver140 = True
							End If
							If bolTopOver140 Or bolBottomOver140 Then
								bolTempBool4 = True
							End If
							If bolTopNoWeightXL Or bolBottomNoWeightXL Then
								bolTempBool5 = True
							End If
						End If
					End If
				End If
			End If
		Next
		' The four flags are independent, so up to four overrideable messages can be added, each
		' passing the same override size.
		If bolTempBool = True Then
			strTempString = "Sash is over 68lbs maximum for Class 5 balances.  Any approval over 68lbs may be contigent on use of a custodial lock at an extra charge."
			Call AddWindowLimitation_Sizing_Overrideable(strTempString, common, strOverrideSize)
		End If
		If bolTempBool2 = True Then
			strTempString = "Sash weight cannot be calculated based on glass option. 68lbs is the maximum for Class 5 Balances.  Any approval over 68lbs may be contigent on use of a custodial lock at an extra charge."
			Call AddWindowLimitation_Sizing_Overrideable(strTempString, common, strOverrideSize)
		End If
		If bolTempBool4 = True Then
			strTempString = "Sash is over 140lbs maximum for XL Sterling with Class 5 balances."
			Call AddWindowLimitation_Sizing_Overrideable(strTempString, common, strOverrideSize)
		End If
		If bolTempBool5 = True Then
			strTempString = "Sash weight cannot be calculated based on glass option. 140lbs is the maximum for XL Sterling with Class 5 Balances."
			Call AddWindowLimitation_Sizing_Overrideable(strTempString, common, strOverrideSize)
		End If
		
		'******* Pivot Point Location Alert ******
		bolTempBool = False
		bolTempBool2 = False
		For i9 = 0 To common.Windows.Count - 1
			' The window-level answers are re-read for each panel. Only the first panel of a
			' qualifying window with "Specify" is measured, because of the Exit For below.
			For Each swPivot In common.Windows.Item(i9).SubUnits.GetByType(SubUnitTypes.Panel)
				bolPivotDoor = CC_IsPivotDoor(common.Windows.Item(i9))
				bolVL_AL = CC_IsVistaLuxeAL(common.Windows.Item(i9))
				strAnswerDA = GetQuestionCurrentBackEndValue(common.Windows.Item(i9), "Hardware-Accessories", "Pivot Point Location (From Outside of Frame)")
				' Only pivot doors that the AL helper does not flag are checked.
				If bolPivotDoor = True And bolVL_AL = False Then
					If strAnswerDA = "Specify" Then
						dblPivotLoc_h = swPivot.Width
						' The specified location is read straight from the named question group
						' and question, with no check that either exists.
						dblPivotHt_h = common.Windows.Item(i9).QuestionGroups("Hardware-Accessories").Questions("Specify Pivot Point Location").CurrentFloatValue
						' The location must be under half the panel width. For a 40-wide panel, 22
						' fails this test. For a 16-wide panel, a value of 9 trips both this flag
						' and the under-10 flag.
						If dblPivotHt_h > (dblPivotLoc_h / 2) Then
							bolTempBool = True
						End If
						If dblPivotHt_h < 10 Then
							bolTempBool2 = True
						End If
						' Leaving after the first panel means later panels of the same window are
						' never compared.
						Exit For
					End If
				End If
			Next
		Next
		If bolTempBool = True Then
			Call AddWindowLimitation_Hard("Pivot Point Location needs to be less than 1/2 of the panel width.", common)
		End If
		If bolTempBool2 = True Then
			Call AddWindowLimitation_Hard("Pivot Point Location is not allowed under 10"".", common)
		End If
		
		'******* Full Length Lock Pull Panel Height ******
		bolTempBool = False
		For i10 = 0 To common.Windows.Count - 1
			' As with the pivot check, only the first panel of a qualifying window is measured.
			For Each swVL In common.Windows.Item(i10).SubUnits.GetByType(SubUnitTypes.Panel)
				bolPivotDoor = CC_IsPivotDoor(common.Windows.Item(i10))
				bolVLAL = CC_IsVistaLuxeAL(common.Windows.Item(i10))
				strDoorHardware = GetQuestionCurrentBackEndValue(common.Windows.Item(i10), "Hardware-Accessories", "Door Hardware")
				If bolPivotDoor = True And bolVLAL = False Then
					If strDoorHardware = "Full Length Lock Pull" Then
						dblTempDbl = swVL.Height
						' The limit is on that panel's own height, not on the window height: 120
						' passes and anything above it fails.
						If dblTempDbl > 120 Then
							bolTempBool = True
						End If
						Exit For
					End If
				End If
			Next
		Next
		If bolTempBool Then
			Call AddWindowLimitation_Hard("The Full Length Lock Pull is not available for Panels that have a Height greater than 120"".", common)
		End If
		
		'****** Pivot Dallas Handle ******
		bolTempBool = False
		' Every window is scanned with no early exit; any non-AL pivot door with the matching
		' handle type triggers the note.
		For iWin17 = 0 To common.Windows.Count - 1
			bolPivotDoor = CC_IsPivotDoor(common.Windows(iWin17))
			bolVL_AL = CC_IsVistaLuxeAL(common.Windows(iWin17))
			strAnswerDJ = GetQuestionCurrentBackEndValue(common.Windows.Item(iWin17), "Hardware-Accessories", "Door Handle Type")
			If bolPivotDoor = True And bolVL_AL = False Then
				If strAnswerDJ = "Dallas" Then
					bolTempBool = True
				End If
			End If
		Next
		If bolTempBool Then
			Call AddWindowLimitation_ManufacturerNote("With the selection of the Dallas Handle. The V-Shape cylinder turn will be used.", common)
		End If
		
	End Sub
	
End Class
