' Works out, for one wood mull, how the steel parts meeting it are pinned and on which face its
' tack and countersink go. GetConnectedWindowInfo collects the windows on each side of the mull
' (surface A and surface B) and sorts them along the mull. GetConnectedSteelInfo takes those
' sorted lists, finds the steel mull bridging each pair of neighbouring windows, and pairs A-side
' with B-side steel mulls. An overlapping pair is counted as a 4-way pin; an unpaired steel mull
' is counted as a 3-way pin. GetTackCountersinkInfo takes both results, starts from a surface
' chosen by orientation, and raises override flags from sub-mull-group neighbours, knee-wall data
' and door counts. The default surface changes only when exactly one override flag is set.
Imports WeltaRia

Partial Public Class BillOfMaterials_Wrapping
	Inherits VSAPKLibrary

#Region " Wood Mull Milenix CreateSteelMullParts methods "

	''' <summary>
	''' Builds the two window lists for this mull, one per surface. For each surface, the knee-wall
	''' entry's windows are used when the mull has an entry that yields at least one window;
	''' otherwise the mull's own windows are used. Each list is then sorted along the mull's run, by
	''' insertion.
	''' </summary>
	Private Function WoodMullComponentGeoBom_CreateSteelMullParts_GetConnectedWindowInfo(ByVal oMull As WeltaRia.Mull, ByVal dSteelKneeWallMulls As Dictionary(Of Mull, CSSharedFunctions.MilenixSteelKneeWallMullInfo)) As Milenix_SteelMullDetails_ConnectedWindowInfo

		Dim oConnectedWindowInfo As New Milenix_SteelMullDetails_ConnectedWindowInfo

		'get sorted lists of connected windows
		Dim oWList_SurfaceA As WindowList
		Dim oWList_SurfaceB As WindowList
		' Only Horizontal and Vertical are handled. Any other orientation adds no windows, so
		' every list in the result, including oWList_All, stays as constructed.
		Select Case oMull.MullOrientation
			Case MullOrientations.Horizontal

				' For a horizontal mull, surface A is the windows below it and surface B the
				' windows above it.
				oWList_SurfaceA = New WindowList
				If dSteelKneeWallMulls.ContainsKey(oMull) Then
					oWList_SurfaceA.AddRange(dSteelKneeWallMulls(oMull).BottomWindows)
				End If
				' The fallback also runs when a knee-wall entry exists but its BottomWindows list
				' is empty, not only when the key is missing.
				If oWList_SurfaceA.Count = 0 Then
					oWList_SurfaceA.AddRange(oMull.BottomWindows)
				End If

				' Insertion sort on StartX: each window goes before the first already-placed
				' window with a strictly greater StartX, so windows with equal StartX keep their
				' input order. Example: StartX 30, 10, 20 gives [30], then [10,30], then
				' [10,20,30].
				For Each oW As AWindow In oWList_SurfaceA
					Dim iInsertAt As Integer = oConnectedWindowInfo.oWList_SurfaceA.Count
					For i As Integer = 0 To oConnectedWindowInfo.oWList_SurfaceA.Count - 1
						If oW.StartX < oConnectedWindowInfo.oWList_SurfaceA.Item(i).StartX Then
							iInsertAt = i
							Exit For
						End If
					Next
					oConnectedWindowInfo.oWList_SurfaceA.Insert(iInsertAt, oW)
				Next

				oWList_SurfaceB = New WindowList
				If dSteelKneeWallMulls.ContainsKey(oMull) Then
					oWList_SurfaceB.AddRange(dSteelKneeWallMulls(oMull).TopWindows)
				End If
				If oWList_SurfaceB.Count = 0 Then
					oWList_SurfaceB.AddRange(oMull.TopWindows)
				End If

				For Each oW As AWindow In oWList_SurfaceB
					' Same ascending StartX insertion as for surface A, applied to the windows
					' above the mull.
					Dim iInsertAt As Integer = oConnectedWindowInfo.oWList_SurfaceB.Count
					For i As Integer = 0 To oConnectedWindowInfo.oWList_SurfaceB.Count - 1
						If oW.StartX < oConnectedWindowInfo.oWList_SurfaceB.Item(i).StartX Then
							iInsertAt = i
							Exit For
						End If
					Next
					oConnectedWindowInfo.oWList_SurfaceB.Insert(iInsertAt, oW)
				Next

			Case MullOrientations.Vertical

				' For a vertical mull, surface A is the windows to its right and surface B the
				' windows to its left. Both lists are sorted by StartY instead of StartX.
				oWList_SurfaceA = New WindowList
				If dSteelKneeWallMulls.ContainsKey(oMull) Then
					oWList_SurfaceA.AddRange(dSteelKneeWallMulls(oMull).RightWindows)
				End If
				If oWList_SurfaceA.Count = 0 Then
					oWList_SurfaceA.AddRange(oMull.RightWindows)
				End If

				For Each oW As AWindow In oWList_SurfaceA
					Dim iInsertAt As Integer = oConnectedWindowInfo.oWList_SurfaceA.Count
					For i As Integer = 0 To oConnectedWindowInfo.oWList_SurfaceA.Count - 1
						If oW.StartY < oConnectedWindowInfo.oWList_SurfaceA.Item(i).StartY Then
							iInsertAt = i
							Exit For
						End If
					Next
					oConnectedWindowInfo.oWList_SurfaceA.Insert(iInsertAt, oW)
				Next

				oWList_SurfaceB = New WindowList
				If dSteelKneeWallMulls.ContainsKey(oMull) Then
					oWList_SurfaceB.AddRange(dSteelKneeWallMulls(oMull).LeftWindows)
				End If
				If oWList_SurfaceB.Count = 0 Then
					oWList_SurfaceB.AddRange(oMull.LeftWindows)
				End If

				For Each oW As AWindow In oWList_SurfaceB
					Dim iInsertAt As Integer = oConnectedWindowInfo.oWList_SurfaceB.Count
					For i As Integer = 0 To oConnectedWindowInfo.oWList_SurfaceB.Count - 1
						If oW.StartY < oConnectedWindowInfo.oWList_SurfaceB.Item(i).StartY Then
							iInsertAt = i
							Exit For
						End If
					Next
					oConnectedWindowInfo.oWList_SurfaceB.Insert(iInsertAt, oW)
				Next

		End Select

		' oWList_All is surface A in sorted order followed by surface B. It is not de-duplicated,
		' so a window present in both lists appears twice.
		oConnectedWindowInfo.oWList_All.AddRange(oConnectedWindowInfo.oWList_SurfaceA)
		oConnectedWindowInfo.oWList_All.AddRange(oConnectedWindowInfo.oWList_SurfaceB)

		Return oConnectedWindowInfo

	End Function

	''' <summary>
	''' Expects the lists sorted along the mull, as GetConnectedWindowInfo returns them, because
	''' each window is paired only with the window next to it. The results are the pin counts, the
	''' pin locations and the unpaired (3-way) steel mulls, which GetTackCountersinkInfo reads
	''' later.
	''' </summary>
	Private Function WoodMullComponentGeoBom_CreateSteelMullParts_GetConnectedSteelInfo(ByVal oMull As WeltaRia.Mull, ByVal oWList_SurfaceA As WindowList, ByVal oWList_SurfaceB As WindowList) As Milenix_SteelMullDetails_ConnectedSteelInfo

		Dim oConnectedSteelInfo As New Milenix_SteelMullDetails_ConnectedSteelInfo

		'get the connected steel for both surface A and B sides of the wood mull.
		'look at each of the sets of two adjacent windows for each surface and find the steel mulls connected 
		'to those two windows and left to right for surface A and right to left for surface B.
		'find only the first steel mull connected to each of those sets of windows and add it to the list.
		Dim oCSSurfaceA_Mulls As New MullList
		Dim oCSSurfaceB_Mulls As New MullList
		' With fewer than two windows on a side this loop does not run, so that side contributes
		' no steel mulls. For a horizontal wood mull the neighbours sit side by side, so window
		' i's RightMulls are matched against window i+1's LeftMulls; a vertical wood mull uses
		' TopMulls and BottomMulls.
		For i As Integer = 0 To oWList_SurfaceA.Count - 2
			Dim oMulls As MullList = (New MullList)
			Select Case oMull.MullOrientation
				Case MullOrientations.Horizontal
					oMulls = WoodMullComponentGeoBom_CreateSteelMullParts_ReturnConnectedSteelMulls(oWList_SurfaceA.Item(i).RightMulls, oWList_SurfaceA.Item(i + 1).LeftMulls)
				Case MullOrientations.Vertical
					oMulls = WoodMullComponentGeoBom_CreateSteelMullParts_ReturnConnectedSteelMulls(oWList_SurfaceA.Item(i).TopMulls, oWList_SurfaceA.Item(i + 1).BottomMulls)
			End Select
			' Only the first mull returned for each window pair is kept, so a side yields at most
			' one steel mull per neighbouring pair.
			If oMulls.Count > 0 Then
				oCSSurfaceA_Mulls.Add(oMulls.Item(0))
			End If
		Next
		For i As Integer = 0 To oWList_SurfaceB.Count - 2
			Dim oMulls As MullList = (New MullList)
			Select Case oMull.MullOrientation
				Case MullOrientations.Horizontal
					oMulls = WoodMullComponentGeoBom_CreateSteelMullParts_ReturnConnectedSteelMulls(oWList_SurfaceB.Item(i).RightMulls, oWList_SurfaceB.Item(i + 1).LeftMulls)
				Case MullOrientations.Vertical
					oMulls = WoodMullComponentGeoBom_CreateSteelMullParts_ReturnConnectedSteelMulls(oWList_SurfaceB.Item(i).TopMulls, oWList_SurfaceB.Item(i + 1).BottomMulls)
			End Select
			If oMulls.Count > 0 Then
				oCSSurfaceB_Mulls.Add(oMulls.Item(0))
			End If
		Next

		'loop through surface A set of connected steel mulls and look for those mulls
		'that meet with a steel mull on the surface B side of the wood.  If they meet 
		'attach add a 4-way pin, else add a 3-way pin
		Dim oAddedCSSurfaceB_Mulls As New MullList
		' Each A-side steel mull is matched to at most one B-side steel mull that overlaps it. A
		' match counts as a 4-way pin; no match counts as a 3-way pin.
		For Each oMull_BeingExamined As WeltaRia.Mull In oCSSurfaceA_Mulls

			' The "height" is the steel mull's thickness across its run: Height when horizontal,
			' Width when vertical. It stays 0 for any other orientation, which later falls into
			' the quarter-inch 3-way bucket.
			Dim dMullHeight_BeingExamined As Single = 0
			Select Case oMull_BeingExamined.MullOrientation
				Case MullOrientations.Horizontal
					dMullHeight_BeingExamined = oMull_BeingExamined.Height
				Case MullOrientations.Vertical
					dMullHeight_BeingExamined = oMull_BeingExamined.Width
			End Select

			' Despite its name, this flag is set True when a 4-way match is found, and that skips
			' the 3-way counting below.
			Dim bAdded3Way As Boolean = False

			For Each oMull_CorrespondingImport As WeltaRia.Mull In oCSSurfaceB_Mulls
				' oAddedCSSurfaceB_Mulls holds the B-side mulls already matched, so each B-side
				' mull can pair with only one A-side mull. The first overlapping candidate in list
				' order wins.
				If Not oAddedCSSurfaceB_Mulls.Contains(oMull_CorrespondingImport) Then
					'check if the mulls overlap
					Dim dMullHeight_CorrespondingImport As Single = 0
					Select Case oMull_CorrespondingImport.MullOrientation
						Case MullOrientations.Horizontal
							dMullHeight_CorrespondingImport = oMull_CorrespondingImport.Height
						Case MullOrientations.Vertical
							dMullHeight_CorrespondingImport = oMull_CorrespondingImport.Width
					End Select
					Dim dStart1 As Single
					Dim dEnd1 As Single
					Dim dStart2 As Single
					Dim dEnd2 As Single
					' The overlap axis is taken from the examined mull's orientation and applied
					' to both mulls: Y for horizontal, X for vertical.
					Select Case oMull_BeingExamined.MullOrientation
						Case MullOrientations.Horizontal
							dStart1 = oMull_BeingExamined.StartY
							dEnd1 = oMull_BeingExamined.EndY
							dStart2 = oMull_CorrespondingImport.StartY
							dEnd2 = oMull_CorrespondingImport.EndY
						Case MullOrientations.Vertical
							dStart1 = oMull_BeingExamined.StartX
							dEnd1 = oMull_BeingExamined.EndX
							dStart2 = oMull_CorrespondingImport.StartX
							dEnd2 = oMull_CorrespondingImport.EndX
					End Select

					Dim dOverlap As Single
					' Overlap is the smaller of the two far ends minus the larger of the two near
					' ends, so the start/end order of each mull does not matter. Example: spans
					' 10..10.5 and 10.25..11 give 10.5 - 10.25 = 0.25. Spans that merely touch
					' give 0 and disjoint spans give a negative value, and both are rejected.
					dOverlap = Math.Min(Math.Max(dStart1, dEnd1), Math.Max(dStart2, dEnd2)) - Math.Max(Math.Min(dStart1, dEnd1), Math.Min(dStart2, dEnd2))

					If Not CommonConstants.SinglesAreEqual(dOverlap, 0) Then
						If dOverlap > 0 Then

							bAdded3Way = True

							' Size buckets need both thicknesses and the overlap to equal the same
							' size within SinglesAreEqual tolerance. Example: two 0.5 mulls
							' overlapping fully count as half-inch, while two 0.5 mulls
							' overlapping by only 0.25 fall to Unknown.
							If CommonConstants.SinglesAreEqual(dMullHeight_BeingExamined, 0.5F) And CommonConstants.SinglesAreEqual(dMullHeight_CorrespondingImport, 0.5F) And CommonConstants.SinglesAreEqual(dOverlap, 0.5F) Then
								oConnectedSteelInfo.i4WayPin_HalfInch += 1
							ElseIf CommonConstants.SinglesAreEqual(dMullHeight_BeingExamined, 0.25F) And CommonConstants.SinglesAreEqual(dMullHeight_CorrespondingImport, 0.25F) And CommonConstants.SinglesAreEqual(dOverlap, 0.25F) Then
								oConnectedSteelInfo.i4WayPin_QuarterInch += 1
							Else
								oConnectedSteelInfo.i4WayPin_Unknown += 1
							End If

							oAddedCSSurfaceB_Mulls.Add(oMull_CorrespondingImport)

							' The pin sits at the midpoint of the overlap. When the examined mull
							' starts first, the overlap begins at the other mull's start;
							' otherwise it begins at the examined mull's start. Example: 10..10.5
							' against 10.25..11 gives 10.25 + 0.125 = 10.375.
							Select Case oMull_BeingExamined.MullOrientation
								Case MullOrientations.Horizontal
									If oMull_BeingExamined.StartY < oMull_CorrespondingImport.StartY And oMull_BeingExamined.EndY > oMull_CorrespondingImport.EndY Then
										oConnectedSteelInfo.s4WayPinLocations.Add(oMull_CorrespondingImport.StartY + (dOverlap / 2))
									ElseIf oMull_BeingExamined.StartY < oMull_CorrespondingImport.StartY Then
										oConnectedSteelInfo.s4WayPinLocations.Add(oMull_CorrespondingImport.StartY + (dOverlap / 2))
									Else
										oConnectedSteelInfo.s4WayPinLocations.Add(oMull_BeingExamined.StartY + (dOverlap / 2))
									End If
								Case MullOrientations.Vertical
									If oMull_BeingExamined.StartX < oMull_CorrespondingImport.StartX And oMull_BeingExamined.EndX > oMull_CorrespondingImport.EndX Then
										oConnectedSteelInfo.s4WayPinLocations.Add(oMull_CorrespondingImport.StartX + (dOverlap / 2))
									ElseIf oMull_BeingExamined.StartX < oMull_CorrespondingImport.StartX Then
										oConnectedSteelInfo.s4WayPinLocations.Add(oMull_CorrespondingImport.StartX + (dOverlap / 2))
									Else
										oConnectedSteelInfo.s4WayPinLocations.Add(oMull_BeingExamined.StartX + (dOverlap / 2))
									End If
							End Select
							' Stops at the first match, so each A-side mull adds at most one 4-way
							' pin.
							Exit For
						End If
					End If
				End If
			Next

			' Every A-side mull is added to the used list whether or not it matched. If the same
			' mull also appears in the B-side list, it is therefore skipped as a B-side 3-way pin
			' below.
			oAddedCSSurfaceB_Mulls.Add(oMull_BeingExamined)

			' Unpaired A-side mull: thickness 0.5 counts as half-inch, and any other thickness,
			' including the 0 default, counts as quarter-inch; there is no Unknown bucket for
			' 3-way pins. The pin is placed at the mull's own centre. Its location goes into
			' s3WayPinLocations_CSSurfaceB, while the mull itself goes into
			' l3Way_CSSurfaceA_Mulls.
			If Not bAdded3Way Then
				If CommonConstants.SinglesAreEqual(dMullHeight_BeingExamined, 0.5F) Then
					oConnectedSteelInfo.i3WayPin_HalfInch += 1
				Else
					oConnectedSteelInfo.i3WayPin_QuarterInch += 1
				End If

				Select Case oMull_BeingExamined.MullOrientation
					Case MullOrientations.Horizontal
						oConnectedSteelInfo.s3WayPinLocations_CSSurfaceB.Add(oMull_BeingExamined.StartY + (oMull_BeingExamined.Height / 2))
					Case MullOrientations.Vertical
						oConnectedSteelInfo.s3WayPinLocations_CSSurfaceB.Add(oMull_BeingExamined.StartX + (oMull_BeingExamined.Width / 2))
				End Select

				oConnectedSteelInfo.l3Way_CSSurfaceA_Mulls.Add(oMull_BeingExamined)
			End If
		Next

		'loop remaining set of connected steel mulls from surface b and add info for the 3-way mulls
		For Each oMull_BeingExamined As WeltaRia.Mull In oCSSurfaceB_Mulls
			' B-side mulls still absent from the used list were never paired and become 3-way
			' pins. Their locations go into s3WayPinLocations_CSSurfaceA and the mulls into
			' l3Way_CSSurfaceB_Mulls.
			If Not oAddedCSSurfaceB_Mulls.Contains(oMull_BeingExamined) Then

				Dim dMullHeight_BeingExamined As Single = 0
				Select Case oMull_BeingExamined.MullOrientation
					Case MullOrientations.Horizontal
						dMullHeight_BeingExamined = oMull_BeingExamined.Height
					Case MullOrientations.Vertical
						dMullHeight_BeingExamined = oMull_BeingExamined.Width
				End Select

				If CommonConstants.SinglesAreEqual(dMullHeight_BeingExamined, 0.5F) Then
					oConnectedSteelInfo.i3WayPin_HalfInch += 1
				Else
					oConnectedSteelInfo.i3WayPin_QuarterInch += 1
				End If

				Select Case oMull_BeingExamined.MullOrientation
					Case MullOrientations.Horizontal
						oConnectedSteelInfo.s3WayPinLocations_CSSurfaceA.Add(oMull_BeingExamined.StartY + (oMull_BeingExamined.Height / 2))
					Case MullOrientations.Vertical
						oConnectedSteelInfo.s3WayPinLocations_CSSurfaceA.Add(oMull_BeingExamined.StartX + (oMull_BeingExamined.Width / 2))
				End Select

				oConnectedSteelInfo.l3Way_CSSurfaceB_Mulls.Add(oMull_BeingExamined)
			End If
		Next

		' Sorting puts the locations in ascending order along the mull, independent of the order
		' in which matches were found.
		oConnectedSteelInfo.s3WayPinLocations_CSSurfaceA.Sort()
		oConnectedSteelInfo.s3WayPinLocations_CSSurfaceB.Sort()
		oConnectedSteelInfo.s4WayPinLocations.Sort()

		Return oConnectedSteelInfo

	End Function

	''' <summary>
	''' Needs the results of GetConnectedWindowInfo and GetConnectedSteelInfo for the same mull; it
	''' reads the sorted window lists and the unpaired (3-way) steel-mull lists. Each rule below
	''' only raises an A or B override flag, and the flags are resolved once at the end.
	''' </summary>
	Private Function WoodMullComponentGeoBom_CreateSteelMullParts_GetTackCountersinkInfo(ByVal oMull As WeltaRia.Mull, ByVal oSMG As MullHelpers.SubMullGroup, ByVal dSteelKneeWallMulls As Dictionary(Of Mull, CSSharedFunctions.MilenixSteelKneeWallMullInfo), ByVal oConnectedWindowInfo As Milenix_SteelMullDetails_ConnectedWindowInfo, ByVal oConnectedSteelInfo As Milenix_SteelMullDetails_ConnectedSteelInfo) As Milenix_SteelMullDetails_TackCountersinkInfo

		'sort out if tack and countersink needed.
		'   by default the tack for 4x2 mulls is always on surface A
		'   and the countersink for 4x2 mulls is always on surface B.
		'   there are, however, instances where there is a condition below
		'   caused by what is on the surface opposing the surface
		'   the tack/countersink is being placed on.
		'   these aren't perfect so may need manual override if
		'   there are instances that aren't accounted for in this
		'   below override section.
		Dim oCSMullDetails_TCSInfo As New Milenix_SteelMullDetails_TackCountersinkInfo
		oCSMullDetails_TCSInfo.bIsTackCountersinkOnSurfaceA = True
		' Default: surface A for every orientation except Horizontal, which defaults to surface B.
		If oMull.MullOrientation = MullOrientations.Horizontal Then
			oCSMullDetails_TCSInfo.bIsTackCountersinkOnSurfaceA = False
		End If

		'override 1:
		If oMull.MullOrientation = MullOrientations.Vertical AndAlso oMull.MullType = MullTypes.Internal_4x2 Then

			'is there a reinf post above this mull that also has another mull stacked on either left or right side and in the same sub mull group?
			Dim bThereAreStackingReinforcingMulls_3Way As Boolean = False
			' Raises a flag when at least one unpaired A-side steel mull is Internal_4x2.
			For Each oCSMull_CSSurfaceA As Mull In oConnectedSteelInfo.l3Way_CSSurfaceA_Mulls
				If oCSMull_CSSurfaceA.MullType = MullTypes.Internal_4x2 Then
					bThereAreStackingReinforcingMulls_3Way = True
					Exit For
				End If
			Next
			Dim bThereIsStackingReinforcingMull_SurfaceBToTheRight As Boolean = False
			' Scans the whole sub mull group for a vertical Internal_4x2 lying right of this mull.
			' The strict StartX comparison excludes this mull itself.
			For Each oMull_BeingExamined As WeltaRia.Mull In oSMG.Mulls
				If oMull_BeingExamined.MullOrientation = MullOrientations.Vertical AndAlso oMull_BeingExamined.MullType = MullTypes.Internal_4x2 AndAlso oMull_BeingExamined.StartX > oMull.StartX Then
					bThereIsStackingReinforcingMull_SurfaceBToTheRight = True
					Exit For
				End If
			Next

			' The B flag needs both conditions: an unpaired 4x2 steel mull on surface A, and a 4x2
			' to the right in the group.
			If bThereAreStackingReinforcingMulls_3Way And bThereIsStackingReinforcingMull_SurfaceBToTheRight Then
				oCSMullDetails_TCSInfo.bOverrideTackCountersinkOnSurfaceB = True
			End If

			'is there a reinf post below this mull that also has another mull stacked on either left or right side and in the same sub mull group?
			Dim bThereAreBelowStackingReinforcingMulls_3Way As Boolean = False
			' Mirror of the check above: an unpaired 4x2 steel mull on surface B together with a
			' vertical 4x2 to the left in the group raises the A flag.
			For Each oCSMull_CSSurfaceB As Mull In oConnectedSteelInfo.l3Way_CSSurfaceB_Mulls
				If oCSMull_CSSurfaceB.MullType = MullTypes.Internal_4x2 Then
					bThereAreBelowStackingReinforcingMulls_3Way = True
					Exit For
				End If
			Next
			Dim bThereIsBelowStackingReinforcingMull_SurfaceAToTheLeft As Boolean = False
			For Each oMull_BeingExamined As WeltaRia.Mull In oSMG.Mulls
				If oMull_BeingExamined.MullOrientation = MullOrientations.Vertical AndAlso oMull_BeingExamined.MullType = MullTypes.Internal_4x2 AndAlso oMull_BeingExamined.StartX < oMull.StartX Then
					bThereIsBelowStackingReinforcingMull_SurfaceAToTheLeft = True
					Exit For
				End If
			Next

			If bThereAreBelowStackingReinforcingMulls_3Way And bThereIsBelowStackingReinforcingMull_SurfaceAToTheLeft Then
				oCSMullDetails_TCSInfo.bOverrideTackCountersinkOnSurfaceA = True
			End If

		End If

		'override 2:
		If dSteelKneeWallMulls.ContainsKey(oMull) AndAlso oMull.MullType = MullTypes.Internal_4x2 Then
			' Applies to 4x2 mulls listed as knee-wall mulls, of either orientation. A knee wall
			' at either end of surface A raises the B flag, and one on surface B raises the A
			' flag. Knee walls on both surfaces raise both flags, which leaves the default in
			' place.
			Dim oKneeWallInfo As CSSharedFunctions.MilenixSteelKneeWallMullInfo = dSteelKneeWallMulls(oMull)
			If oKneeWallInfo.bKneeWallOnSurfaceA_End1 Or oKneeWallInfo.bKneeWallOnSurfaceA_End2 Then
				oCSMullDetails_TCSInfo.bOverrideTackCountersinkOnSurfaceB = True
			End If
			If oKneeWallInfo.bKneeWallOnSurfaceB_End1 Or oKneeWallInfo.bKneeWallOnSurfaceB_End2 Then
				oCSMullDetails_TCSInfo.bOverrideTackCountersinkOnSurfaceA = True
			End If
		End If

		'override 3:
		'get number of doors and/or heritage bays above and/or below this mull
		Dim iNumberOfDoorsWithMullOnSurfaceA_Heritage_ExternalDoor_8FtStyle As Integer = 0
		' Per-surface counters, all filled in the single pass below. The names do not always match
		' what is counted, so check the increments before reusing a counter.
		Dim iNumberOfDoorsNotWithMullOnSurfaceA_Heritage_ExternalDoor_Non8FtStyle As Integer = 0
		Dim iNumberOfDoorsWithMullOnSurfaceA_SlidingDoor As Integer = 0
		Dim iNumberOfDoorsNotWithMullOnSurfaceA_SlidingDoor As Integer = 0
		Dim iNumberOfDoorsWithMullOnSurfaceB_Heritage_ExternalDoor_8FtStyle As Integer = 0
		Dim iNumberOfDoorsNotWithMullOnSurfaceB_Heritage_ExternalDoor_Non8FtStyle As Integer = 0
		Dim iNumberOfDoorsWithMullOnSurfaceB_SlidingDoor As Integer = 0
		Dim iNumberOfDoorsNotWithMullOnSurfaceB_SlidingDoor As Integer = 0
		Dim iNumberOfDoorsWithMullOnSurfaceA_StandAloneDoor As Integer = 0
		Dim iNumberOfDoorsNotWithMullOnSurfaceA_StandAloneDoor As Integer = 0
		Dim iNumberOfDoorsWithMullOnSurfaceB_StandAloneDoor As Integer = 0
		Dim iNumberOfDoorsNotWithMullOnSurfaceB_StandAloneDoor As Integer = 0
		' Because oWList_All repeats a window that appears on both surfaces, such a window is
		' visited twice. Each visit increments both its A and its B counters, so it is counted
		' twice per side.
		For Each oW As AWindow In oConnectedWindowInfo.oWList_All
			' For a window where CC_IsVistaLuxe is true, CC_IsComplementaryProducts puts it in
			' exactly one of these two flags. CC_IsUltra windows go only to the second flag.
			Dim bIsVistaOrLuxeNon9FtStyle As Boolean = CSSharedFunctions.CC_IsVistaLuxe(oW) AndAlso Not CSSharedFunctions.CC_IsComplementaryProducts(oW)
			Dim bIsVistaOrLuxeOr8FtStyle As Boolean = CSSharedFunctions.CC_IsUltra(oW) OrElse (CSSharedFunctions.CC_IsVistaLuxe(oW) AndAlso CSSharedFunctions.CC_IsComplementaryProducts(oW))
			Dim bIsHeritage As Boolean = CSSharedFunctions.CC_IsHeritage(oW)
			Dim bIsDoor As Boolean = CSSharedFunctions.CC_IsExteriorDoor(oW)
			Dim bIsSwingingDoorTransom As Boolean = CSSharedFunctions.CC_IsSwingingDoorTransom(oW)
			Dim bIsSlidingdoor As Boolean = CSSharedFunctions.CC_IsSlidingDoor(oW)
			Dim bIsAnySashSet As Boolean = CSSharedFunctions.CC_IsAnySashSet(oW)
			Dim bIsAllStat As Boolean = CSSharedFunctions.CC_IsAllStat(oW)
			Dim bIsSDLOrTransomOrExclablindGPOrHopper As Boolean = CSSharedFunctions.CC_IsDoor(oW)
			If bIsDoor Then
				' Every door in the first class increments the StandAloneDoor counters. It then
				' also increments one of two NotWith counters, chosen by CC_IsAllStat. The
				' StandAloneDoor count is therefore at least the sum of those two.
				If bIsVistaOrLuxeNon9FtStyle Then
					'Splits the Vista/Luxe doors into Slab and SDL
					If oConnectedWindowInfo.oWList_SurfaceA.Contains(oW) Then
						iNumberOfDoorsWithMullOnSurfaceA_StandAloneDoor += 1
					End If
					If oConnectedWindowInfo.oWList_SurfaceB.Contains(oW) Then
						iNumberOfDoorsWithMullOnSurfaceB_StandAloneDoor += 1
					End If
					If bIsAllStat Then
						If oConnectedWindowInfo.oWList_SurfaceA.Contains(oW) Then
							iNumberOfDoorsNotWithMullOnSurfaceA_StandAloneDoor += 1
						End If
						If oConnectedWindowInfo.oWList_SurfaceB.Contains(oW) Then
							iNumberOfDoorsNotWithMullOnSurfaceB_StandAloneDoor += 1
						End If
					Else
						If oConnectedWindowInfo.oWList_SurfaceA.Contains(oW) Then
							iNumberOfDoorsNotWithMullOnSurfaceA_Heritage_ExternalDoor_Non8FtStyle += 1
						End If
						If oConnectedWindowInfo.oWList_SurfaceB.Contains(oW) Then
							iNumberOfDoorsNotWithMullOnSurfaceB_Heritage_ExternalDoor_Non8FtStyle += 1
						End If
					End If
				ElseIf bIsVistaOrLuxeOr8FtStyle Or bIsHeritage Then
					'Doors that are not Vista/Luxe 9-Foot Doors, and SDL doors
					If oConnectedWindowInfo.oWList_SurfaceA.Contains(oW) Then
						iNumberOfDoorsWithMullOnSurfaceA_Heritage_ExternalDoor_8FtStyle += 1
					End If
					If oConnectedWindowInfo.oWList_SurfaceB.Contains(oW) Then
						iNumberOfDoorsWithMullOnSurfaceB_Heritage_ExternalDoor_8FtStyle += 1
					End If
				End If
			End If

			' Counted whenever CC_IsSlidingDoor is true for a second-class or CC_IsHeritage
			' window, independent of CC_IsExteriorDoor.
			If bIsSlidingdoor AndAlso (bIsVistaOrLuxeOr8FtStyle Or bIsHeritage) Then
				If oConnectedWindowInfo.oWList_SurfaceA.Contains(oW) Then
					iNumberOfDoorsNotWithMullOnSurfaceA_SlidingDoor += 1
				End If
				If oConnectedWindowInfo.oWList_SurfaceB.Contains(oW) Then
					iNumberOfDoorsNotWithMullOnSurfaceB_SlidingDoor += 1
				End If
			End If

			' The WithMull..SlidingDoor counters are driven by CC_IsDoor, not CC_IsSlidingDoor.
			' They feed the no-door test for horizontal mulls below.
			If bIsSDLOrTransomOrExclablindGPOrHopper Then
				If oConnectedWindowInfo.oWList_SurfaceA.Contains(oW) Then
					iNumberOfDoorsWithMullOnSurfaceA_SlidingDoor += 1
				End If
				If oConnectedWindowInfo.oWList_SurfaceB.Contains(oW) Then
					iNumberOfDoorsWithMullOnSurfaceB_SlidingDoor += 1
				End If
			End If
		Next

		'if mull is an internal 2x2 then check the knockout and cases where there are no doors and then
		' a tack/cs setup assign me the countersink
		If oMull.MullOrientation = MullOrientations.Horizontal Then
			' Horizontal 2x2: a first-class door or an 8Ft-style door on surface A raises the B
			' flag. Doors on surface B are not tested here.
			If oMull.MullType = MullTypes.Internal_2x2 Then

				If iNumberOfDoorsWithMullOnSurfaceA_StandAloneDoor > 0 Then
					oCSMullDetails_TCSInfo.bOverrideTackCountersinkOnSurfaceB = True
				End If
				If iNumberOfDoorsWithMullOnSurfaceA_Heritage_ExternalDoor_8FtStyle > 0 Then
					oCSMullDetails_TCSInfo.bOverrideTackCountersinkOnSurfaceB = True
				End If

			End If

			' Horizontal 4x2: the same surface-A door counts raise the A flag instead.
			If oMull.MullType = MullTypes.Internal_4x2 Then

				If iNumberOfDoorsWithMullOnSurfaceA_StandAloneDoor > 0 Then
					oCSMullDetails_TCSInfo.bOverrideTackCountersinkOnSurfaceA = True
				End If

				If iNumberOfDoorsWithMullOnSurfaceA_Heritage_ExternalDoor_8FtStyle > 0 Then
					oCSMullDetails_TCSInfo.bOverrideTackCountersinkOnSurfaceA = True
				End If

			End If

			' When neither side has a CC_IsDoor window, the side with exactly one window wins if
			' the other side has more. Example: 1 below and 3 above raises the B flag. Equal
			' counts, or several on both sides, raise nothing.
			If iNumberOfDoorsWithMullOnSurfaceA_SlidingDoor + iNumberOfDoorsWithMullOnSurfaceB_SlidingDoor = 0 Then
				'there are not any stand alone doors directly on either the top or bottom of the mull
				'so the 1 and 2 cases aren't covered.

				If oConnectedWindowInfo.oWList_SurfaceA.Count = 1 AndAlso oConnectedWindowInfo.oWList_SurfaceB.Count > 1 Then
					oCSMullDetails_TCSInfo.bOverrideTackCountersinkOnSurfaceB = True
				ElseIf oConnectedWindowInfo.oWList_SurfaceA.Count > 1 AndAlso oConnectedWindowInfo.oWList_SurfaceB.Count = 1 Then
					oCSMullDetails_TCSInfo.bOverrideTackCountersinkOnSurfaceA = True
				End If

			End If


		ElseIf oMull.MullOrientation = MullOrientations.Vertical Then
			If oMull.MullType = MullTypes.Internal_2x2 Then

				'the tack/cs goes on the side that has the door.
				'           if both have a door then tack defaults to the A side
				'           and the countersink goes on the B side
				If iNumberOfDoorsWithMullOnSurfaceA_StandAloneDoor > 0 AndAlso iNumberOfDoorsWithMullOnSurfaceB_StandAloneDoor = 0 Then
					oCSMullDetails_TCSInfo.bOverrideTackCountersinkOnSurfaceB = True
				End If
				If iNumberOfDoorsWithMullOnSurfaceB_StandAloneDoor > 0 AndAlso iNumberOfDoorsWithMullOnSurfaceA_StandAloneDoor = 0 Then
					oCSMullDetails_TCSInfo.bOverrideTackCountersinkOnSurfaceA = True
				End If
				If iNumberOfDoorsWithMullOnSurfaceA_Heritage_ExternalDoor_8FtStyle > 0 AndAlso iNumberOfDoorsWithMullOnSurfaceB_Heritage_ExternalDoor_8FtStyle = 0 Then
					oCSMullDetails_TCSInfo.bOverrideTackCountersinkOnSurfaceB = True
				End If
				If iNumberOfDoorsWithMullOnSurfaceB_Heritage_ExternalDoor_8FtStyle > 0 AndAlso iNumberOfDoorsWithMullOnSurfaceA_Heritage_ExternalDoor_8FtStyle = 0 Then
					oCSMullDetails_TCSInfo.bOverrideTackCountersinkOnSurfaceA = True
				End If
			End If
			If oMull.MullType = MullTypes.Internal_4x2 Then

				' Vertical 4x2 pairs one surface's non-AllStat first-class doors with the opposite
				' surface's AllStat doors. Example: non-AllStat on A and AllStat on B raises the B
				' flag.
				If iNumberOfDoorsNotWithMullOnSurfaceA_Heritage_ExternalDoor_Non8FtStyle > 0 AndAlso iNumberOfDoorsNotWithMullOnSurfaceB_StandAloneDoor > 0 Then
					oCSMullDetails_TCSInfo.bOverrideTackCountersinkOnSurfaceB = True
				End If

				If iNumberOfDoorsNotWithMullOnSurfaceB_Heritage_ExternalDoor_Non8FtStyle > 0 AndAlso iNumberOfDoorsNotWithMullOnSurfaceA_StandAloneDoor > 0 Then
					oCSMullDetails_TCSInfo.bOverrideTackCountersinkOnSurfaceA = True
				End If

				' For 4x2, an 8Ft-style door on one surface only raises that same surface's flag,
				' the reverse of the 2x2 rule above.
				If iNumberOfDoorsWithMullOnSurfaceA_Heritage_ExternalDoor_8FtStyle > 0 AndAlso iNumberOfDoorsWithMullOnSurfaceB_Heritage_ExternalDoor_8FtStyle = 0 Then
					oCSMullDetails_TCSInfo.bOverrideTackCountersinkOnSurfaceA = True
				End If
				If iNumberOfDoorsWithMullOnSurfaceB_Heritage_ExternalDoor_8FtStyle > 0 AndAlso iNumberOfDoorsWithMullOnSurfaceA_Heritage_ExternalDoor_8FtStyle = 0 Then
					oCSMullDetails_TCSInfo.bOverrideTackCountersinkOnSurfaceB = True
				End If

			End If

			' Any vertical mull: sliding doors on only one surface raise that surface's flag.
			If iNumberOfDoorsNotWithMullOnSurfaceA_SlidingDoor > 0 AndAlso iNumberOfDoorsNotWithMullOnSurfaceB_SlidingDoor = 0 Then
				oCSMullDetails_TCSInfo.bOverrideTackCountersinkOnSurfaceA = True
			End If
			If iNumberOfDoorsNotWithMullOnSurfaceB_SlidingDoor > 0 AndAlso iNumberOfDoorsNotWithMullOnSurfaceA_SlidingDoor = 0 Then
				oCSMullDetails_TCSInfo.bOverrideTackCountersinkOnSurfaceB = True
			End If

		End If

		' Only a lone flag changes the result. Example: a knee wall on surface A (B flag) together
		' with sliding doors only on A (A flag) sets both flags, so the orientation default from
		' the start is kept.
		If oCSMullDetails_TCSInfo.bOverrideTackCountersinkOnSurfaceA And Not oCSMullDetails_TCSInfo.bOverrideTackCountersinkOnSurfaceB Then
			oCSMullDetails_TCSInfo.bIsTackCountersinkOnSurfaceA = True
		ElseIf Not oCSMullDetails_TCSInfo.bOverrideTackCountersinkOnSurfaceA And oCSMullDetails_TCSInfo.bOverrideTackCountersinkOnSurfaceB Then
			oCSMullDetails_TCSInfo.bIsTackCountersinkOnSurfaceA = False
		End If

		Return oCSMullDetails_TCSInfo

	End Function

#End Region

End Class
