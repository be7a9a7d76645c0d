Imports WeltaRia
Imports System.Text.RegularExpressions
Imports System.Math

Partial Public Class WindowQuestionFiltering_Hardware_Accessories
    Inherits VSAPKLibrary

#Region "GetMultiSlideSashOnlyInfo"
	'Refactored 11/4/2009 for Multiple Dimension Material
	Private Sub GetMultiSlideSashOnlyInfo_DoorHardware(ByVal SourceWindow As AWindow, ByRef bIsMultiSlidePrimarySashOnly As Boolean, ByRef bIsMultiSlideSecondarySashOnly As Boolean)
		Dim strUnitTypeCurrentValue As String
		Dim strPrimaryPanel As String
		Dim strSubUnitTypeCurrentValue As String
		Dim iSubUnitQuantity As Integer = 0
		Dim bSashOnly As Boolean
		Dim iNumberOfLeftPanels As Integer
		Dim strHinging As String
		bIsMultiSlidePrimarySashOnly = False
		bIsMultiSlideSecondarySashOnly = False
		' bSashOnly holds the multi-slide test here, not the sash-only answer. The Unit Type check
		' below covers that.
		bSashOnly = CSSharedFunctions.CC_IsMultiSlide(SourceWindow)
		strUnitTypeCurrentValue = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
		strSubUnitTypeCurrentValue = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sub Unit Type", True, "")
		strPrimaryPanel = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Primary Panel", True, "")
		' A Sub Unit Type of "All" covers the whole unit rather than one sash, so neither flag is
		' set.
		If bSashOnly And strUnitTypeCurrentValue = "Sash Only" And Not strSubUnitTypeCurrentValue = "All" Then

			'convert an iSubUnitQuantity value of 1 since it is blank means 1 gets excluded (bug 3438)
			If strSubUnitTypeCurrentValue = "" Then
				iSubUnitQuantity = 1
			Else
				'SashOnly SubUnitTypes - so need to determine whether current panel is primary or secondary sash.
				'NOTE: can't rely on solely on reference lines in case of sash details turned on - so need to compare subunitquantity to determine which panel is which!
				If IsNumeric(Mid(strSubUnitTypeCurrentValue, 1, 2)) Then
					' The two-character prefix is tried first so a value starting "10" reads as
					' 10, not 1. If neither prefix is numeric, the quantity stays 0 and nothing is
					' flagged.
					iSubUnitQuantity = CInt(Mid(strSubUnitTypeCurrentValue, 1, 2))
				ElseIf IsNumeric(Mid(strSubUnitTypeCurrentValue, 1, 1)) Then
					iSubUnitQuantity = CInt(Mid(strSubUnitTypeCurrentValue, 1, 1))
				End If
			End If

			' A quantity of 0 means the sub unit type could not be read, so both outputs stay
			' False.
			If iSubUnitQuantity > 0 Then
				'BREAKS DOWN FOR 3DOOR UNITS
				iNumberOfLeftPanels = CSSharedFunctions.CustomValue("ReturnMultiSlideDoor_NumberOfLeftPanels", SourceWindow.ParentCommon, SourceWindow)
				strHinging = CSSharedFunctions.CustomString("ReturnLSUnitHinging", SourceWindow.ParentCommon, SourceWindow)
				' LR is tested before the single-side tests, so mixed hinging is never treated as
				' left-only or right-only.
				If strHinging.Contains("LR") Then
					' If Primary Panel holds neither value, both flags stay False.
					If strPrimaryPanel = "Left Panel - OSV" Then
						' The sash numbered iNumberOfLeftPanels is the last left panel, and the
						' next number is the first right panel. For example, with 2 left panels
						' and a left primary, sash 2 is primary and sash 3 is secondary.
						If iSubUnitQuantity = iNumberOfLeftPanels Then
							bIsMultiSlidePrimarySashOnly = True
						ElseIf iSubUnitQuantity = iNumberOfLeftPanels + 1 Then
							bIsMultiSlideSecondarySashOnly = True
						End If
					ElseIf strPrimaryPanel = "Right Panel - OSV" Then
						If iSubUnitQuantity = iNumberOfLeftPanels + 1 Then
							bIsMultiSlidePrimarySashOnly = True
						ElseIf iSubUnitQuantity = iNumberOfLeftPanels Then
							bIsMultiSlideSecondarySashOnly = True
						End If
					End If
				ElseIf strHinging.EndsWith("L") Then
					' Left-only hinging has a primary sash but never a secondary one.
					If iSubUnitQuantity = iNumberOfLeftPanels Then
						bIsMultiSlidePrimarySashOnly = True
					End If
				ElseIf strHinging.StartsWith("R") Then
					' Right-only hinging always makes sash 1 the primary.
					If iSubUnitQuantity = 1 Then
						bIsMultiSlidePrimarySashOnly = True
					End If
				End If
				'END 3 DOOR FIX
			End If
		End If
	End Sub

#End Region

#Region "GetFoldingDoorWindowSashOnlyInfo"
	'Refactored 11/4/2009 for Multiple Dimension Material
	Private Sub GetFoldingDoorWindowSashOnlyInfo_DoorHardware(ByVal SourceWindow As AWindow, ByRef bIsFoldingPrimarySashOnly As Boolean, ByRef bIsFoldingSecondarySashOnly As Boolean)
		'WO 5737 - Changed sub and all underlying functions to say subunitquantity instead of paneltype - which effed up all the stile locks questions.    original code worked as designed
		Dim strUnitTypeCurrentValue As String
		Dim strPrimaryPanel As String
		Dim strSubUnitTypeCurrentValue As String
		Dim iSubUnitQuanity As Integer = 0
		Dim bSashOnly As Boolean
		Dim strFloatingPanelCurrentValue As String
		Dim strStationaryPanelCurrentValue As String
		Dim strNumberOfLeftFloatingPanels As String
		Dim strNumberOfRightFloatingPanels As String
		Dim iNumberOfLeftFloatingPanels As Integer
		Dim lNumberOfRightFloatingPanels As Integer
		bIsFoldingPrimarySashOnly = False
		bIsFoldingSecondarySashOnly = False
		' bSashOnly holds the folding door or window test here. The Unit Type check below decides
		' sash only.
		bSashOnly = CSSharedFunctions.CC_IsFoldingDoorOrWindow(SourceWindow)
		strUnitTypeCurrentValue = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
		strSubUnitTypeCurrentValue = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sub Unit Type", True, "")
		strPrimaryPanel = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Primary Panel", True, "")
		If bSashOnly And strUnitTypeCurrentValue = "Sash Only" And Not strSubUnitTypeCurrentValue = "All" Then
			'fixing problem where 4n9 does not work - if product type is folding need to exclude stationary panels
			strStationaryPanelCurrentValue = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Stationary Panels", True, "")
			strFloatingPanelCurrentValue = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Floating Panels", True, "")
			' Units with floating or stationary panels answered "Yes" leave both flags False.
			If Not strFloatingPanelCurrentValue = "Yes" Then
				If Not strStationaryPanelCurrentValue = "Yes" Then

					'convert an iSubUnitQuantity value of 1 since it is blank means 1 gets excluded (bug 3438)
					If strSubUnitTypeCurrentValue = "" Then
						iSubUnitQuanity = 1
					Else
						'SashOnly SubUnitTypes - so need to determine whether current panel is primary or secondary sash.
						'NOTE: can't rely on solely on reference lines in case of sash details turned on - so need to compare subunitquantity to determine which panel is which!
						If IsNumeric(Mid(strSubUnitTypeCurrentValue, 1, 2)) Then
							iSubUnitQuanity = CInt(Mid(strSubUnitTypeCurrentValue, 1, 2))
						ElseIf IsNumeric(Mid(strSubUnitTypeCurrentValue, 1, 1)) Then
							iSubUnitQuanity = CInt(Mid(strSubUnitTypeCurrentValue, 1, 1))
						End If
					End If

					If iSubUnitQuanity > 0 Then
						'Multi 3 DOOR FIX
						iNumberOfLeftFloatingPanels = 0
						lNumberOfRightFloatingPanels = 0
						strNumberOfLeftFloatingPanels = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Number of Left Panels", True, "")
						strNumberOfRightFloatingPanels = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Number of Right Panels", True, "")
						' A non-numeric panel count stays 0, which drops that side from the checks
						' below.
						If IsNumeric(strNumberOfLeftFloatingPanels) Then iNumberOfLeftFloatingPanels = CInt(strNumberOfLeftFloatingPanels)
						If IsNumeric(strNumberOfRightFloatingPanels) Then lNumberOfRightFloatingPanels = CInt(strNumberOfRightFloatingPanels)
						If iNumberOfLeftFloatingPanels > 0 And lNumberOfRightFloatingPanels > 0 Then
							' A blank Primary Panel lets the side with an odd panel count be
							' primary. If both counts are odd, the left side wins because it is
							' tested first.
							If strPrimaryPanel = "Left Panel - OSV" Or (strPrimaryPanel = "" And iNumberOfLeftFloatingPanels Mod 2 = 1) Then
								If iSubUnitQuanity = iNumberOfLeftFloatingPanels Then
									bIsFoldingPrimarySashOnly = True
								ElseIf iSubUnitQuanity = iNumberOfLeftFloatingPanels + 1 Then
									bIsFoldingSecondarySashOnly = True
								End If
							ElseIf strPrimaryPanel = "Right Panel - OSV" Or (strPrimaryPanel = "" And lNumberOfRightFloatingPanels Mod 2 = 1) Then
								If iSubUnitQuanity = iNumberOfLeftFloatingPanels + 1 Then
									bIsFoldingPrimarySashOnly = True
								ElseIf iSubUnitQuanity = iNumberOfLeftFloatingPanels Then
									bIsFoldingSecondarySashOnly = True
								End If
							End If
						ElseIf iNumberOfLeftFloatingPanels > 0 Then
							If iSubUnitQuanity = iNumberOfLeftFloatingPanels Then
								bIsFoldingPrimarySashOnly = True
							End If
						ElseIf lNumberOfRightFloatingPanels > 0 Then
							If iSubUnitQuanity = 1 Then
								bIsFoldingPrimarySashOnly = True
							End If
						End If
						'END MULTI 3DOOR FIX
					End If
				End If
			End If
		End If
	End Sub
#End Region

#Region "GetFoldingDoorWindowSashOnlyInfo"
	'Refactored 11/4/2009 for Multiple Dimension Material
	Private Function GetFoldingDoorWindowSashOnlyInfo_StileLocks(ByVal SourceWindow As AWindow)
		' Returns True when stile locks apply to the current sash of a folding sash-only unit, and
		' False in every other case, including when stationary panels are "Yes".
		Dim strSubUnitTypeCurrentValue As String
		Dim strUnitTypeCurrentValue As String
		Dim SubUnitQuantity As Integer = 0
		Dim bIsFoldingPrimarySashOnly As Boolean
		Dim bIsFoldingSecondarySashOnly As Boolean
		Dim bIsFoldingOrDoubleManual As Boolean
		Dim strPanelLockOnPrimaryPanel As String
		Dim bSatisfied As Boolean = False
		Dim strNumberOfLeftPanels As String
		Dim strNumberOfRightPanels As String
		Dim iSashOnlySubUnitQuantity As Integer
		Dim iNumberOfLeftPanels As Integer
		Dim iNumberOfRightPanels As Integer
		Dim bDoubleManual As Boolean
		Dim strStationaryPanelCurrentValue As String
		Dim strFloatingPanelCurrentValue As String
		Dim strStileLocksOnWhichPanel As String
		Dim strFoldingStacking As String
		bIsFoldingOrDoubleManual = CSSharedFunctions.CC_IsFoldingDoorOrWindow(SourceWindow)
		strUnitTypeCurrentValue = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
		strSubUnitTypeCurrentValue = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sub Unit Type", True, "")
		If bIsFoldingOrDoubleManual And strUnitTypeCurrentValue = "Sash Only" And Not strSubUnitTypeCurrentValue = "All" Then
			bDoubleManual = CSSharedFunctions.CC_IsDoubleManual(SourceWindow)
			strStationaryPanelCurrentValue = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Stationary Panels", True, "")
			strFloatingPanelCurrentValue = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Floating Panels", True, "")
			strStileLocksOnWhichPanel = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Stile Locks on Which Panel(s)", True, "")
			' The value comes from the Performance question, despite the variable name.
			strFoldingStacking = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Performance", True, "")
			If strStationaryPanelCurrentValue <> "Yes" Then
				'convert an iSubUnitQuantity value of 1 since it is blank means 1 gets excluded (bug 3438)
				If strSubUnitTypeCurrentValue = "" Then
					SubUnitQuantity = 1
				Else
					'SashOnly SubUnitTypes - so need to determine whether current panel is primary or secondary sash.
					'NOTE: can't rely on solely on reference lines in case of sash details turned on - so need to compare subunitquantity to determine which panel is which!
					If IsNumeric(Mid(strSubUnitTypeCurrentValue, 1, 2)) Then
						SubUnitQuantity = CInt(Mid(strSubUnitTypeCurrentValue, 1, 2))
					ElseIf IsNumeric(Mid(strSubUnitTypeCurrentValue, 1, 1)) Then
						SubUnitQuantity = CInt(Mid(strSubUnitTypeCurrentValue, 1, 1))
					End If
				End If
				If SubUnitQuantity > 0 Then
					' High Performance or Impact returns True for any sash before any panel
					' position is checked.
					If strFoldingStacking.StartsWith("High Performance") Or strFoldingStacking.Contains("Impact") Then 'DO NOT show for High Performance Stacking
						bSatisfied = True
					Else
						If strFloatingPanelCurrentValue = "Yes" Then
							' And binds tighter than Or, so this reads (Odd Numbered and odd sash)
							' Or (Even Numbered and even sash). For example, sash 3 under "Odd
							' Numbered" is satisfied, while sash 2 is not.
							If strStileLocksOnWhichPanel = "Odd Numbered" And SubUnitQuantity Mod 2 = 1 _
							 Or strStileLocksOnWhichPanel = "Even Numbered" And SubUnitQuantity Mod 2 = 0 Then
								bSatisfied = True
							End If
						Else
							bIsFoldingPrimarySashOnly = False
							bIsFoldingSecondarySashOnly = False
							' Only the primary flag is used below, and any non-primary sash falls
							' through to the odd/even count.
							GetFoldingDoorWindowSashOnlyInfo_DoorHardware(SourceWindow, bIsFoldingPrimarySashOnly, bIsFoldingSecondarySashOnly) 'sets bIsFoldingPrimarySashOnly and bIsFoldingSecondarySashOnly

							If bIsFoldingPrimarySashOnly Then
								strPanelLockOnPrimaryPanel = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Stile Locks on Primary Panel", True, "")
								If strPanelLockOnPrimaryPanel = "Yes" Then
									bSatisfied = True
								End If
							Else
								iNumberOfLeftPanels = 0
								iNumberOfRightPanels = 0
								strNumberOfLeftPanels = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Number of Left Panels", True, "")
								strNumberOfRightPanels = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Number of Right Panels", True, "")
								If IsNumeric(strNumberOfLeftPanels) Then iNumberOfLeftPanels = CInt(strNumberOfLeftPanels)
								If IsNumeric(strNumberOfRightPanels) Then iNumberOfRightPanels = CInt(strNumberOfRightPanels)
								iSashOnlySubUnitQuantity = SubUnitQuantity

								' Sashes on the right side are renumbered from the right end, so
								' the odd/even test counts from each outer jamb. For example, with
								' 3 left and 2 right panels, sash 4 becomes 3+2-4+1 = 2 (even, not
								' satisfied) and sash 5 becomes 1 (odd, satisfied). Left-side
								' sashes 1 and 3 keep their own numbers and are satisfied.
								If SubUnitQuantity > iNumberOfLeftPanels Then iSashOnlySubUnitQuantity = iNumberOfLeftPanels + iNumberOfRightPanels - SubUnitQuantity + 1
								If iSashOnlySubUnitQuantity Mod 2 = 1 Then bSatisfied = True

							End If
						End If
					End If
				End If
			End If
		End If
		Return bSatisfied
	End Function
#End Region

#Region "GetFoldingDoorWindowSashInfo_ManualPanelLockStilesUnder4n9"
	'Refactored 11/4/2009 for Multiple Dimension Material
	Private Sub GetFoldingDoorWindowSashInfo_ManualPanelLockStilesUnder4n9(ByVal SourceWindow As AWindow, ByRef bPrimaryUnder4n9 As Boolean, ByRef bSecondaryUnder4n9 As Boolean)
		'assume false until we die
		bPrimaryUnder4n9 = False
		bSecondaryUnder4n9 = False
		Dim bIsFoldingOrDoubleManual As Boolean
		Dim bIsSingleManual As Boolean
		Dim bIsDoubleManual As Boolean
		bIsFoldingOrDoubleManual = CSSharedFunctions.CC_IsFoldingDoorOrWindow(SourceWindow)
		bIsSingleManual = CSSharedFunctions.CC_IsSingleManual(SourceWindow)
		bIsDoubleManual = CSSharedFunctions.CC_IsDoubleManual(SourceWindow)
		' Stiles are examined only for folding units with single or double manual hardware.
		' Otherwise both outputs stay False.
		If bIsFoldingOrDoubleManual And (bIsSingleManual Or bIsDoubleManual) Then
			Dim strPrimaryPanel As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Primary Panel", True, "")
			Dim strNumberOfLeftPanels As String
			Dim strNumberOfRightPanels As String
			Dim iNumberOfLeftPanels = 0
			Dim iNumberOfRightPanels = 0
			strNumberOfLeftPanels = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Number of Left Panels", True, "")
			strNumberOfRightPanels = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Number of Right Panels", True, "")
			If IsNumeric(strNumberOfLeftPanels) Then iNumberOfLeftPanels = CInt(strNumberOfLeftPanels)
			If IsNumeric(strNumberOfRightPanels) Then iNumberOfRightPanels = CInt(strNumberOfRightPanels)

			' Primary subunits are indexed by position, so panel n is at index n - 1.
			Dim WindowListPrimarySubUnits As WindowList = SourceWindow.SubUnits.GetByType(SubUnitTypes.PrimaryMunt)
			Dim windowLeftStile As AWindow = Nothing
			Dim windowRightStile As AWindow = Nothing
			' The left side holds the primary sash when its panel count is odd and either the
			' right count is even or Primary Panel names the left. Index iNumberOfLeftPanels - 1
			' is the last left panel, and its right stile is the meeting stile. For example, with
			' 3 left panels, index 2 is used.
			If (iNumberOfLeftPanels Mod 2) = 1 And ((iNumberOfRightPanels Mod 2 = 0) Or (strPrimaryPanel = "Left Panel - OSV")) Then
				If WindowListPrimarySubUnits.Count >= iNumberOfLeftPanels Then
					' Only the first stile found is taken.
					For Each windowPanel As AWindow In CommonConstants.FindSubUnits(WindowListPrimarySubUnits(iNumberOfLeftPanels - 1), "Right Stile")
						windowLeftStile = windowPanel
						Exit For
					Next
				End If
				' When the right side is also odd, the first right panel (index
				' iNumberOfLeftPanels) supplies the secondary meeting stile.
				If iNumberOfRightPanels Mod 2 = 1 Then
					'need to also check if a left panel exists - easiest way is to get first right panel
					If WindowListPrimarySubUnits.Count >= iNumberOfLeftPanels + 1 Then
						For Each windowPanel As AWindow In CommonConstants.FindSubUnits(WindowListPrimarySubUnits(iNumberOfLeftPanels), "Left Stile")
							windowRightStile = windowPanel
							Exit For
						Next
					End If
				End If
			ElseIf (iNumberOfRightPanels Mod 2) = 1 And ((iNumberOfLeftPanels Mod 2 = 0) Or (strPrimaryPanel = "Right Panel - OSV")) Then
				If WindowListPrimarySubUnits.Count >= iNumberOfLeftPanels + 1 Then
					For Each windowPanel As AWindow In CommonConstants.FindSubUnits(WindowListPrimarySubUnits(iNumberOfLeftPanels), "Left Stile")
						windowLeftStile = windowPanel
						Exit For
					Next
				End If
				' iNumberOfLeftPanels is odd here, so it is at least 1 and the index is never
				' negative. AndAlso keeps the list from being indexed when it is too short.
				If iNumberOfLeftPanels Mod 2 = 1 AndAlso WindowListPrimarySubUnits.Count >= iNumberOfLeftPanels Then
					For Each windowPanel As AWindow In CommonConstants.FindSubUnits(WindowListPrimarySubUnits(iNumberOfLeftPanels - 1), "Right Stile")
						windowRightStile = windowPanel
						Exit For
					Next
				End If
			End If
			If Not windowLeftStile Is Nothing Then
				With windowLeftStile
					Dim dimOverallStileWidth As Dimension = .Dimensions("Overall Stile Width")
					If Not dimOverallStileWidth Is Nothing Then
						' Zero or negative widths are treated as unset. A width that
						' SinglesAreEqual matches to 4.53125 is not counted as under, so only
						' widths strictly below the threshold set the flag.
						If dimOverallStileWidth.Value > 0 AndAlso Not CommonConstants.SinglesAreEqual(dimOverallStileWidth.Value, 4.53125F) And dimOverallStileWidth.Value < 4.53125 Then bPrimaryUnder4n9 = True
					End If
				End With
			End If
			If Not windowRightStile Is Nothing Then
				With windowRightStile
					Dim dimOverallStileWidth As Dimension = .Dimensions("Overall Stile Width")
					If Not dimOverallStileWidth Is Nothing Then
						If dimOverallStileWidth.Value > 0 AndAlso Not CommonConstants.SinglesAreEqual(dimOverallStileWidth.Value, 4.53125F) And dimOverallStileWidth.Value < 4.53125 Then bSecondaryUnder4n9 = True
					End If
				End With
			End If
		End If	 'end only if folding or double manual 
	End Sub
#End Region

#Region "IsMultiSlideLockStileUnder4n9"
	''' <summary>
	''' Returns True when a lock stile is under 4.53125. For non-overlap products, it also returns
	''' True when the first glass has a standard 3" left stile, a visible custom left stile under
	''' 4.53125, or a blank answer on one series.
	''' </summary>
	Private Function IsMultiSlideLockStileUnder4n9(ByVal SourceWindow As AWindow)
		Dim strLeftStile As String
		Dim bAnswer As Boolean = False
		'this one should probably get fixed from now on, but we only have 2 flavors of stuff
		'this is the only thing we care about, so use them to 
		'determine whether to show both questions for stilelock, bit grip or check for m/s
		If CSSharedFunctions.CC_IsMultiSlide(SourceWindow) Then
			'first do funny check for a/r overlap products
			If CSSharedFunctions.IsStileAndRailOverlapProduct(SourceWindow) Then
				Dim strHinging As String = CSSharedFunctions.CustomString("ReturnLSUnitHinging", SourceWindow.ParentCommon, SourceWindow)

				Dim windowListPrimarySubUnits As WindowList = SourceWindow.SubUnits.GetByType(SubUnitTypes.PrimaryMunt)
				Dim windowListStilesToCheck As New WindowList

				' A hinging that starts with R takes this branch even if it also ends with L. Only
				' values matching neither test reach the LR branch.
				If strHinging.StartsWith("R") Then
					If windowListPrimarySubUnits.Count > 0 Then
						For Each windowPanel As AWindow In CommonConstants.FindSubUnits(windowListPrimarySubUnits(0), "Left Stile")
							windowListStilesToCheck.Add(windowPanel)
							Exit For
						Next
					End If
				ElseIf strHinging.EndsWith("L") Then
					If windowListPrimarySubUnits.Count > 0 Then
						For Each windowPanel As AWindow In CommonConstants.FindSubUnits(windowListPrimarySubUnits(windowListPrimarySubUnits.Count - 1), "Right Stile")
							windowListStilesToCheck.Add(windowPanel)
							Exit For
						Next
					End If
				ElseIf strHinging.Contains("LR") Then
					'get last index of L again as demonstrated by 7399 and 7403 - 
					'bug may no longer ever have a meaning, but we want to still get this right
					Dim iLeftIndex As Integer = strHinging.LastIndexOf("L")
					If windowListPrimarySubUnits.Count >= iLeftIndex + 1 Then
						For Each windowPanel As AWindow In CommonConstants.FindSubUnits(windowListPrimarySubUnits(iLeftIndex), "Right Stile")
							windowListStilesToCheck.Add(windowPanel)
							Exit For
						Next
					End If
					If windowListPrimarySubUnits.Count >= iLeftIndex + 2 Then
						For Each windowPanel As AWindow In CommonConstants.FindSubUnits(windowListPrimarySubUnits(iLeftIndex + 1), "Left Stile")
							windowListStilesToCheck.Add(windowPanel)
							Exit For
						Next
					End If
				End If

				' Any stile under the threshold sets the result, so checking both stiles in an LR
				' hinging cannot clear it.
				For Each windowStile As AWindow In windowListStilesToCheck
					'end a/r check
					With windowStile
						Dim dimOverallWidth As Dimension = .Dimensions("Overall Stile Width")
						If Not dimOverallWidth Is Nothing Then
							If dimOverallWidth.Value > 0 AndAlso Not CommonConstants.SinglesAreEqual(dimOverallWidth.Value, 4.53125F) And dimOverallWidth.Value < 4.53125 Then bAnswer = True
						End If
					End With
				Next

			Else
				' Only the first Glass subunit is examined, because the loop always exits after
				' one pass.
				For Each Glass As AWindow In CommonConstants.FindSubUnits(SourceWindow, "Glass")
					strLeftStile = CSSharedFunctions.GetQuestionCurrentBackEndValue(Glass, "Unit", "Specify Left Stile", True, "")
					'get left stile value, if 3" then need to do lock stile
					Select Case strLeftStile
						' Both standard 3" answers return True without reading any width.
						Case "3""", "Standard Left Stile (3"")"
							bAnswer = True
						Case "Custom Left Stile"
							'the group and the question really can not be nothing in this case, but we may as well check 'em,
							'can't hurt
							Dim grpUnit As QuestionGroup
							Dim qCustomLeftStile As Question
							grpUnit = Glass.QuestionGroups("Unit")
							If Not grpUnit Is Nothing Then
								qCustomLeftStile = grpUnit.Questions("Custom Left Stile")
								If Not qCustomLeftStile Is Nothing Then

									' A hidden custom question or a zero value is ignored. This is
									' a plain less-than test, so a value of exactly 4.53125 does
									' not count.
									If qCustomLeftStile.Visible AndAlso qCustomLeftStile.CurrentFloatValue > 0 AndAlso qCustomLeftStile.CurrentFloatValue < 4.53125 Then
										bAnswer = True
									End If

								End If
							End If
						Case "" 'handle the blanks
							' A blank left stile answer counts as a lock stile only for this
							' series.
							If SourceWindow.SeriesName = "VistaLuxe Collection" Then
								bAnswer = True
							End If
					End Select
					Exit For
				Next
			End If
		End If
		Return bAnswer
	End Function
#End Region

End Class
