' Builds the frame-level bill of materials for a casement-style window: it reads the configuration
' answers, picks member thicknesses from series, model and shape, and then makes parts in two
' passes over rotated frame segments. The first pass runs for the lead window of a common-frame
' group, or for each window whose outside frames touch. It adds wood jamb parts and, for two of
' the series, exterior nosing or cladding, with mitre angles wherever a post mull meets a head or
' sill, and it counts corner keys. The second pass walks this window's own segments and adds
' interior stops, lock-side stop splits, impact fillers and weatherstrip. It ends by combining the
' generated geometry parts and sorting oAssembly.Parts.
Option Strict Off
Option Explicit On

Imports TormeVex
Imports WeltaRia
Imports WeltaRia.PKLibrary.SharedLibrary

Partial Public Class BillOfMaterials_Frame_Sash
	Inherits VSAPKLibrary


#Region "Create BOM Parts"


	''' <summary>
	''' oAssembly receives most of the new parts, and oSegs holds this window's frame segments. When
	''' oSegs is Nothing the stop and weatherstrip pass is skipped, but the jamb pass can still run
	''' on the group's combined segments, and the final combine and sort still happen.
	''' </summary>
	Private Sub CreateBOMParts_CasementFrame_NEW(ByVal oWindow As WeltaRia.AWindow, ByVal oAssembly As TormeVex.MultilevelBom, ByVal oSegs() As CompSegment)

		' isFO is set only when the scope is exactly "Complete Unit" or "Frame Only". It gates
		' both the mull post allocation and the search for mull post sub-BOMs during the stop
		' pass.
		Dim isFO As Boolean = False

		Dim bUnitType As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type")
		Dim bUnitScope As String = bUnitType
		' For field-service windows the scope comes from the "Replacement Item" answer instead of
		' the unit type. bUnitType keeps the original answer for the "Component Part Kit" test on
		' stop code 4205.
		If CC_IsFieldService(oWindow) Then bUnitScope = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Replacement Item")

		If bUnitScope = "Complete Unit" Or bUnitScope = "Frame Only" Then isFO = True

		Dim bParentCMMN As VSACommon = oWindow.ParentCommon

		Dim oUnit As MultilevelBom = oWindow.MultiLevelBOM.Item("Unit")

		' The exterior casing answer is read from the wrapping of the first window in the parent
		' common, not from this window's own wrapping.
		Dim bCommonExtCasing As String = GetQuestionCurrentBackEndValue(bParentCMMN.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories")

		Dim bVintage As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Vintage")

		' The three series flags come from exact string matches, so at most one of them is true. A
		' series that matches none of the literals leaves all three false, and every
		' series-specific branch below is then skipped.
		Dim bIsHeritage As Boolean = oWindow.SeriesName.ToString() = "Heritage Series"
		Dim bIsClassic As Boolean = oWindow.SeriesName.ToString() = "Classic Series"
		Dim bIsUltra As Boolean = oWindow.SeriesName.ToString() = "Ultra Series"
		Dim bRadHead As Boolean = CC_IsRadiusHead(oWindow)
		Dim bIsGeo As Boolean = CC_IsGeometric(oWindow)
		Dim bIsCommonFrame As Boolean = CC_IsCommonFrameProduct(oWindow)
		Dim bIsCasement As Boolean = CC_IsCasement(oWindow)
		Dim bIsAwning As Boolean = CC_IsAwning(oWindow)

		Dim bGlass As String
		' sProgID is the series of the parent common's first window, not of this window. The
		' corner-key decision after the jamb loop therefore follows the first window's series.
		Dim sProgID As String = bParentCMMN.Windows(0).SeriesName

		Dim bDWP As String = CustomString("ReturnWindowProductName", Nothing, oWindow)

		Dim bCladdProfile As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Clad Profile")

		Dim bModel As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model")

		Dim bUnitPkg As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Package")
		Dim bProductPerformance As String = GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance")

		Dim bHingingPattern As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging")

		Dim bStopProfile As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Stop Profile")

		Dim bGT As String = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass Thickness")

		Dim bFGT As String = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Fractional Glass Thickness")
		Dim nGT As Single = Frac2Num(bFGT)

		bGlass = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass")

		Dim bJambDepth As String = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth")

		Dim bIntStoolSill As String = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Stool Prep")
		Dim bCasing As String = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Casing All 4 Sides")

		Dim bSillNosing = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Sill Nosing Locator")
		Dim bSillNosingCode = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Sill Nosing")

		Dim bExtCasing As String = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories")

		Dim bWDO As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Window Hardware")
		Dim bRTZScreen As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Retractable Screen with Recessed Head Location")


		Dim nH As Single = oWindow.Height
		Dim nW As Single = oWindow.Width

		' An empty "Component Part Type" falls back to "Replacement Component Part Type". The
		' value "Stops/Operator Cover" turns off both the mull post allocation and the mull post
		' lookup.
		Dim bCompPartType As String = GetQuestionCurrentBackEndValue(bParentCMMN.Windows(0), "Unit", "Component Part Type")
		If bCompPartType = "" Then
			bCompPartType = GetQuestionCurrentBackEndValue(bParentCMMN.Windows(0), "Unit", "Replacement Component Part Type")
		End If

		Dim bIsTransom As Boolean = False
		' Contains is a case-sensitive substring test, so any product name holding "Transom"
		' counts. The flag is then treated like stationary hinging in most stop selections.
		If bDWP.Contains("Transom") Then bIsTransom = True

		Dim bIsConst As Boolean = (oWindow.ProductConfiguration = ProductConfigurations.KDCas Or oWindow.ProductConfiguration = ProductConfigurations.CAS)

		' Runs before the lookups below, which read the "Frame Species", "Exterior Color" and
		' similar entries back from oAssembly.Instructions by name.
		AddSpeciesFinishAssemblyInstructions_Frames_All(oWindow, oAssembly)


		Dim bFSpc = GetInstructionValues(oAssembly.Instructions.Item("Frame Species"))
		Dim bISpc = GetInstructionValues(oAssembly.Instructions.Item("Interior Species"))

		Dim oIntStop As CSSharedFunctions.MilenixSpeciesFinishColorInfo = GetSpeciesFinishColorDescription(oWindow, "Stops", "Interior", True)
		' Interior stop parts get their species from this Stops/Interior description, not from the
		' frame's "Interior Species" instruction.
		Dim bIntStopsSpecies = oIntStop.DW_Material

		Dim bESpc = GetInstructionValues(oAssembly.Instructions.Item("Exterior Species"))
		Dim bECol = GetInstructionValues(oAssembly.Instructions.Item("Exterior Color"))
		Dim bFinish = GetInstructionValues(oAssembly.Instructions.Item("Finish Type"))

		Dim bExtFinishType = bFinish

		Dim bExt As CSSharedFunctions.MilenixSpeciesFinishColorInfo = GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True)
		Dim bInt As CSSharedFunctions.MilenixSpeciesFinishColorInfo = GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior", True)

		Dim bECC = bExt.ColorCode
		Dim bECA = bExt.ColorAbbreviation
		Dim bECPC = bExt.Color_QA

		Dim bChangeSpecies = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Change Species")


		' Jamb parts carry bStopsColor as their "Color" instruction. It stays "Unfinished" unless
		' the window is Heritage, in which case the exterior color is used.
		Dim bStopsColor As String = "Unfinished"
		If bIsHeritage Then bStopsColor = bECol

		Dim bStopsSpecies As String = bISpc

		' Jamb wood parts are described and tagged with the exterior species.
		Dim bWPSpecies As String = bESpc

		Dim bPartFinishType As String = GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True).Finish
		Dim bPartColor As String = GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True).Color

		Dim bIntPartColor = GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior", True).Color
		Dim bIntPartFinish = GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior", True).Finish

		' Interior stop, sill stop and impact filler parts all use this interior ColorFinish value
		' as their "Color" instruction.
		Dim bStopsFinishType = bInt.ColorFinish

		Dim bOrient As String = ""
		' InsCol is one instruction list shared by every part this method builds; the code here
		' only ever adds to it.
		Dim InsCol As New MultilevelBomInstructionList

		Dim bFSH As Boolean = False
		' Product names containing "Picture" set bFSH. The stop selection treats that the same as
		' hinging "S" or a transom.
		If bDWP.Contains("Picture") Then bFSH = True

		Dim bRigidClad As Boolean = False

		Dim bBSP As String = ""
		Dim bCut1 As String = ""
		Dim bPCode As String = ""
		Dim bCut2 As String = ""
		Dim bWPDesc As String = ""

		' tCS is reused for every part. Each CreatePartGeoBOM_CreatePart call is preceded by a
		' CreatePartGeoBOM_GetCompSettings call that fills tCS with that part's offsets.
		Dim tCS As New CompSettings()
		Dim nWSLength As Single = 0
		Dim nWSWidth As Single = 0

		Dim bWid As New WindowList
		Dim dRO As New MullList
		Dim oCurrentBOM As MultilevelBom = Nothing

		' Finds the common-frame group that contains this window. The group's first window
		' (WIDs(0)) owns the shared frame parts, so it writes into its own oAssembly. Any other
		' member points oCurrentBOM at the lead's Unit/Frame BOM, and oCurrentBOM stays Nothing if
		' that BOM does not exist yet. Exit For stops at the first group that holds the window.
		Dim tCFGs As FrameGroupCollection = GetCommonFrameGroups(oWindow)

		If Not tCFGs Is Nothing AndAlso tCFGs.Count > 0 Then
			For Each tCFG As FrameGroup In tCFGs
				If tCFG.WIDs.Contains(oWindow) Then
					bWid = tCFG.WIDs
					dRO = tCFG.Mulls
					If oWindow Is tCFG.WIDs(0) Then
						oCurrentBOM = oAssembly
					Else
						If Not tCFG.WIDs(0).MultiLevelBOM.Item("Unit") Is Nothing AndAlso Not tCFG.WIDs(0).MultiLevelBOM.Item("Unit").Item("Frame") Is Nothing Then
							oCurrentBOM = tCFG.WIDs(0).MultiLevelBOM.Item("Unit").Item("Frame")
						End If
					End If
					Exit For
				End If
			Next tCFG
		End If

		' A window in no group becomes a one-window list that owns its own assembly. A found group
		' always has a non-zero count because it contains oWindow, so this branch never replaces a
		' found group.
		If bWid.Count = 0 Then
			bWid.Add(oWindow)
			oCurrentBOM = oAssembly
		End If

		Dim bScreen As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen")
		Dim bScreenFrame As Boolean = False
		Dim bScreenShutterTypeI As Boolean = False
		Dim bNoScreen As Boolean = False

		' The first match wins, in the order Swinging, Retractable, No Screen. A screen answer
		' containing none of these words leaves all three flags false, and the Push Out stop
		' branches that test only these flags then assign no stop codes.
		If bScreen.Contains("Swinging") Then
			bScreenFrame = True
		ElseIf bScreen.Contains("Retractable") Then
			bScreenShutterTypeI = True
		ElseIf bScreen.Contains("No Screen") Then
			bNoScreen = True
		End If

		Dim nJD As Single = Frac2Num(bJambDepth)

		Dim nSHT As Single = 0
		Dim nSST As Single = 0

		Dim nJST As Single = 0
		' The three thicknesses feed the jamb part codes: Sill uses nSHT, the sides use nSST and
		' Head uses nJST. For example, Ultra "EP Push Out" gets 1.4375 for all three, because nSST
		' is raised from 1.125. An Ultra model not in this list leaves all three at 0.
		If bIsUltra Then
			Select Case bModel
				Case "Crank Out", "Match Crank Out Profile", "Push Out", "Match Push Out Profile", "EP Push Out", "Match EP Push Out Profile"
					nSHT = 1.4375
					nSST = 1.125
					nJST = 1.4375

					If bModel = "EP Push Out" Or bModel = "Match EP Push Out Profile" Then nSST = 1.4375
				Case "EP Crank Out", "Match EP Crank Out Profile"
					nSHT = 1.4375
					nSST = 1.4375
					nJST = 1.4375
				Case "XL Crank Out", "Match XL Crank Out Profile"
					nSHT = 1.625
					nSST = 1.625
					nJST = 1.625
			End Select
		Else
			' Outside Ultra, a Classic radius-head unit uses 1.0625 everywhere. Every other case
			' uses 1.4375 for nSHT and 1.0625 for the rest.
			If bRadHead And bIsClassic Then
				nSHT = 1.0625
				nSST = 1.0625
				nJST = 1.0625
			Else
				nSHT = 1.4375
				nSST = 1.0625
				nJST = 1.0625
			End If
		End If

		' Trapezoid, Pentagon and Half_Round set all three to nSST. Every other shape except
		' Arch_Frame sets only nJST to nSST. Example: a rectangular Ultra "Crank Out" starts at
		' 1.4375/1.125/1.4375 and ends with nJST = 1.125, so its head is cut at 1.125 and its sill
		' at 1.4375.
		If oWindow.Shape = WindowTypes.Trapezoid Or oWindow.Shape = WindowTypes.Pentagon Or oWindow.Shape = WindowTypes.Half_Round Then
			nJST = nSST
			nSHT = nSST
		ElseIf oWindow.Shape <> WindowTypes.Arch_Frame Then
			nJST = nSST
		End If

		' These eight offsets are shared by every part call below, so each part section assigns
		' them before calling CreatePartGeoBOM_GetCompSettings.
		Dim nL As Single = 0
		Dim nR As Single = 0
		Dim nB As Single = 0
		Dim nT As Single = 0
		Dim nBH As Single = 0
		Dim nLWL As Single = 0
		Dim nLWM As Single = 0
		Dim nLWT As Single = 0

		' The product sequence code is passed to every part added through CreatePartByLookup: the
		' corner keys and the frame weatherstrip.
		Dim bPGSC = CustomString("ReturnProductSequenceCodeFrame", oWindow.ParentCommon, oWindow)

		' Mull posts for a group are allocated once, by the group's lead window. The allocation
		' needs mulls, a full-frame scope, and a component part type other than "Stops/Operator
		' Cover".
		If dRO.Count > 0 And Not bCompPartType = "Stops/Operator Cover" And isFO Then
			If oWindow Is bWid(0) Then
				Me.WoodAllocateMullPostParts(oAssembly, dRO, bWid)
			End If
		End If

		Dim bOWidthMeetFrms As Boolean = BB_DoOutsideFramesTouch(oWindow.ParentWindowset)

		' When outside frames touch, each window builds its own jamb parts from oSegs. Otherwise
		' only the lead window builds them, from the group's combined segments, which covers every
		' member at once.
		If oWindow Is bWid(0) Or bOWidthMeetFrms Then

			Dim bWinSegs() As CompSegment
			If bOWidthMeetFrms Then
				bWinSegs = oSegs
			Else
				bWinSegs = GetConfigurationsCompSegs_ADPTempWorkaround(bWid, False, False)
			End If

			If Not bWinSegs Is Nothing Then
				' The rotation is done before the join info is gathered, because the two lists
				' filled next are indexed by the same positions as the rotated array.
				bWinSegs = RotateCompSegments(bWinSegs)

				Dim bSegJoinFirstCW_CWIndex_ComboHd As New List(Of String)
				Dim bSegJoinFirstCW_Orientation_ComboHd As New List(Of String)

				' Fills one entry per segment in each list. The loop reads entry i, and only the
				' Ultra nosing uses the clockwise-index value.
				CreatePartGeoBom_CombineGeoBomParts_GetInfo(bWinSegs, bSegJoinFirstCW_CWIndex_ComboHd, bSegJoinFirstCW_Orientation_ComboHd)

				Dim bHasLM As Boolean = False
				Dim bHasRM As Boolean = False

				' Left and right mulls only count when outside frames touch. In every other case
				' all of the post-mull and mitre handling below stays off.
				If bOWidthMeetFrms Then
					If Not oWindow.LeftMulls Is Nothing AndAlso oWindow.LeftMulls.Count > 0 Then bHasLM = True
					If Not oWindow.RightMulls Is Nothing AndAlso oWindow.RightMulls.Count > 0 Then bHasRM = True
				End If

				' Used to track how many Corner Keys or Adjustable Corner Keys are required for each frame
				Dim nJoinAngCKs As Integer = 0
				' Incremented by one for each counted segment whose joinery end angle is not 90
				' degrees.
				Dim nFullYCK As Integer = 0

				For i As Integer = 0 To bWinSegs.Length - 1

					With bWinSegs(i)

						' Convert orientation to a string and assign to bOrient
						bOrient = .Orientation.ToString

						' Neighbours wrap around the array. With four segments, index 0 has index
						' 3 as its counter-clockwise neighbour, and index 3 has index 0 as its
						' clockwise neighbour.
						Dim iOrientIndexCCW As Integer = i - 1
						If iOrientIndexCCW < 0 Then iOrientIndexCCW = bWinSegs.Length - 1
						Dim bOrientCCW = bWinSegs(iOrientIndexCCW).Orientation.ToString()

						Dim iOrientIndexCW As Integer = i + 1
						If iOrientIndexCW > bWinSegs.Length - 1 Then iOrientIndexCW = 0
						Dim bOrientCW As String = bWinSegs(iOrientIndexCW).Orientation.ToString()

						Dim nJEA As Single = 0
						' These values are reset for every segment because the previous segment
						' and the previous part sections leave their own values in them.
						nL = 0
						nR = 0
						nB = 0
						nT = 0
						nBH = 0
						nLWL = 0
						nLWM = 0
						nLWT = 0
						Dim nLEA As Single = 0
						Dim nModelEA As Single = 0

						Dim bPartJoinFirstCW_CWIndex = bSegJoinFirstCW_CWIndex_ComboHd(i)
						Dim bPartJoinFirstCW_Orientation = bSegJoinFirstCW_Orientation_ComboHd(i)

						Dim bHasLPM As Boolean = False
						Dim bHasRPM As Boolean = False

						' Checks to see if Left or Right Post Mull is required for Frame Side Segs and
						' Left Post Mulls is required for Bottom Frame Segs and Right Post Mulls is required for Top Frame Segs
						If (bHasLM And bOrient = "Head" And bOrientCCW = "LeftSide") Or (bHasRM And bOrient = "Sill" And bOrientCCW = "RightSide") Then
							bHasLPM = True
						ElseIf (bHasLM And bOrient = "Sill" And bOrientCW = "LeftSide") Or (bHasRM And bOrient = "Head" And bOrientCW = "RightSide") Then
							bHasRPM = True
						End If

						' Checks to see if Left or Right Post Mull is required for Frame Side Segs
						Dim bFSegHasLM As Boolean = False
						Dim bFSegHasRM As Boolean = False

						If bHasLM And bOrient = "LeftSide" Then
							bFSegHasLM = True
						End If

						If bHasRM And bOrient = "RightSide" Then
							bFSegHasRM = True
						End If


						' If the Frame Seg has a Left or Right Post Mull then exit code and continue on to next seg through looping
						If ((bFSegHasLM = True) Or (bFSegHasRM = True)) Then Continue For

						' Determines if Bottom or Top Frame Seg has a mitred corner with a Left or Right Post Mull 
						Dim bHasLPMA As Boolean = False
						Dim bLHMA As Boolean = False

						Dim nLPMA_OA As Single = 0
						Dim nLWBevA As Single = 0
						Dim nLEAA As Single = 0

						Dim bHasRPMA As Boolean = False
						Dim bRHMA As Boolean = False

						Dim nRPMA_OA As Single = 0
						Dim nRWBevA As Single = 0
						Dim nREAA As Single = 0

						' If current seg is a bottom or top frame seg
						If bOrient = "Head" Or bOrient = "Sill" Then

							' If current seg has a Left Post Mull
							If bHasLM Then
								bHasLPMA = True

								' If angled wall condition is created then get new rotation angle and new offset value to be used for cutlengths, positions, bevel angles and edge art assignments
								If bOWidthMeetFrms Then

									Dim nAoDA As Single = CommonConstants.BB_GetAngleofDeflection(oWindow.ParentWindowset, False)
									nLPMA_OA = 0
									bLHMA = False
									' The bevel angle is half the supplement of the deflection,
									' and the edge angle is its complement. Example: a deflection
									' of 30 gives (180 − 30) / 2 = 75 for the bevel and 90 − 75 =
									' 15 for the edge. A deflection of 0 gives 90 and 0.
									nLWBevA = (180 - nAoDA) / 2
									nLEAA = 90 - nLWBevA
									nLEA = 0
								End If
							End If

							' If current seg has a Right Post Mull
							If bHasRM Then
								bHasRPMA = True

								' If angled wall condition is created then get new rotation angle and new offset value to be used for cutlengths, positions, bevel angles and edge art assignments
								If bOWidthMeetFrms Then

									Dim nAoDA As Single = CommonConstants.BB_GetAngleofDeflection(oWindow.ParentWindowset, False)
									nRPMA_OA = 0
									bRHMA = False
									nRWBevA = (180 - nAoDA) / 2
									nREAA = 90 - nRWBevA
									nLEA = 0
								End If
							End If
						End If

						Dim nTLEA As Single = 0
						Dim nTREA As Single = 0
						Dim nBLEA As Single = 0
						Dim nBREA As Single = 0

						' A Head applies the left-mull angles to the left-end fields and the
						' right-mull angles to the right-end fields. A Sill swaps the two sides.
						If bOrient = "Head" Then
							' If current seg is a bottom or top frame seg and has a Left or Right post mull then set values to be used for cutlengths, positions, bevel angles and edge art assignments
							If bHasLPMA Then
								nTLEA = nLWBevA
								nBLEA = nLEAA
							End If

							If bHasRPMA Then
								nTREA = nRWBevA
								nBREA = nREAA
							End If
						ElseIf bOrient = "Sill" Then
							If bHasLPMA Then
								nTREA = nLWBevA
								nBREA = nLEAA
							End If

							If bHasRPMA Then
								nTLEA = nRWBevA
								nBLEA = nREAA
							End If
						End If

						Dim nLEABev As Single = 0
						Dim nTEABev As Single = 0

						' Only the edge-angle ends travel on. The left edge comes from nBLEA and
						' the right edge from nBREA, and nTLEA and nTREA are not read after this.
						' Example: a Head with a left mull at a deflection of 30 gets nLEABev =
						' 15.
						If nBLEA <> 0 Then nLEABev = nBLEA
						If nBREA <> 0 Then nTEABev = nBREA

						' Count the corner keys required for the frame
						If Not (bFSegHasLM Or bFSegHasRM Or bHasRPM) Then
							If CommonConstants.SinglesAreEqual(MathHelpers.ConvertRadiansToDegrees(.JoineryEndAngle), 90) Then
								nJoinAngCKs += 1
							Else
								nFullYCK += 1
							End If
						End If

						Dim bOrientation As String = ""
						Select Case bOrient
							Case "Head", "Sill"
								bOrientation = "Horizontal"
							Case "LeftSide", "RightSide"
								bOrientation = "Vertical"
						End Select

						bBSP = "Jamb"
						' "9999" stays as the part code when no thickness case below matches, for
						' example when an Ultra model outside the list left the thickness at 0.
						bPCode = "9999"
						Dim nFW_Cut As Single = 0

						Select Case bOrient
							Case "Sill"
								nFW_Cut = nSHT
							Case "LeftSide", "RightSide"
								nFW_Cut = nSST
							Case "Head"
								nFW_Cut = nJST
						End Select

						' Select Case compares Singles exactly. That works here because 1.0625
						' (17/16), 1.125 (9/8), 1.4375 (23/16) and 1.625 (13/8) are exact binary
						' fractions assigned from these same literals.
						Select Case nFW_Cut
							Case 1.0625
								' For 1.0625, Classic or a clad profile gets 2911 on a Classic
								' radius head and 2030 otherwise. Heritage gets 2002, and any
								' other series keeps 9999.
								If bIsClassic Or bCladdProfile = "Yes" Then
									If bRadHead And bIsClassic Then
										bPCode = "2911"
									Else
										bPCode = "2030"
									End If
								ElseIf bIsHeritage Then
									bPCode = "2002"
								End If
							Case 1.125
								If bModel = "EP Push Out" Or bModel = "Match EP Push Out Profile" Then
									bPCode = "2111"
								ElseIf bRigidClad Then
									bPCode = "2119"
								Else
									bPCode = "2099"
								End If
							Case 1.4375
								If bIsClassic Or bCladdProfile = "Yes" Then
									bPCode = "2028"
								ElseIf bIsHeritage Then
									' And/AndAlso binds tighter than Or, so this reads as casing
									' "Yes", or else both the no-sill-nosing code and locator
									' "No".
									If bCasing = "Yes" Or bSillNosingCode = "No Sill Nosing" AndAlso bSillNosing = "No" Then
										bPCode = "2037"
									Else
										bPCode = "2011"
									End If
								' A segment with a positive ISRadius on an EP or XL model takes
								' this branch before the exact model tests below.
								ElseIf .ISRadius > 0 And (bModel.Contains("EP") Or (bModel.Contains("XL"))) Then
									If bRigidClad Then
										bPCode = "2122"
									Else
										bPCode = "2000"
									End If
								ElseIf bModel = "EP Push Out" Or bModel = "Match EP Push Out Profile" Then
									If bRigidClad Then
										bPCode = "2121"
									Else
										bPCode = "2112"
									End If
								ElseIf bModel = "EP Crank Out" Or bModel = "Match EP Crank Out Profile" Then
									If bRigidClad Then
										bPCode = "2121"
									Else
										bPCode = "2105"
									End If
								Else
									If bRigidClad Then
										bPCode = "2120"
									Else
										bPCode = "2098"
									End If
								End If
							Case 1.625
								If bRigidClad Then
									bPCode = "2123"
								Else
									bPCode = "2106"
								End If
						End Select

						Dim tLC As Single = 0
						Dim bLC As Single = 0
						Dim nRC As Single = 0
						Dim lC As Single = 0

						' These corrections go in as the trailing arguments to
						' CreatePartGeoBOM_GetCompSettings. Heads and sills get −0.078125 (−5/64)
						' for Classic or a clad profile. Sides get a series-specific value:
						' −0.7475 for Classic or clad, −0.7695 for Heritage, −0.765625 for Ultra.
						If bOrient = "Head" Or bOrient = "Sill" Then
							If bIsClassic Or bCladdProfile = "Yes" Then
								bLC = -0.078125
								lC = -0.078125
							End If
						ElseIf bOrient = "LeftSide" Or bOrient = "RightSide" Then
							If bIsClassic Or bCladdProfile = "Yes" Then
								tLC = -0.7475
								nRC = -0.7475
							ElseIf bIsHeritage Then
								tLC = -0.7695
								nRC = -0.7695
							ElseIf bIsUltra Then
								tLC = -.765625
								nRC = -.765625
							End If
						End If

						' The jamb part's four edge values start from the thicknesses. A left
						' post-mull mitre then zeroes nR and bLC and puts the mitred side offset
						' in nLWL; a right one does the same with nT, lC and nLWT.
						nL = nSHT
						nR = nSST
						nB = nJST
						nT = nSST

						If bHasLPMA Then
							nR = 0
							nLWL = nLPMA_OA + GetMiteredCornerInfo_SideOffset_ByValues(bLHMA, nLWBevA, 0, 0)
							bLC = 0
						End If

						If bHasRPMA Then
							nT = 0
							nLWT = nRPMA_OA + GetMiteredCornerInfo_SideOffset_ByValues(bRHMA, nRWBevA, 0, 0)
							lC = 0
						End If

						' Rectangles, and radius heads that got code 2098 or 2099, pass an empty
						' 19th flag. Every other shape passes "T" in that position as well as the
						' 12th.
						If oWindow.Shape = WindowTypes.Rectangle_Frame Or (bRadHead And (bPCode = "2098" Or bPCode = "2099")) Then

							CreatePartGeoBOM_GetCompSettings(nL, nR, nB, nT, nBH, nLWL, nLWM, nLWT, "", "", "", "T", "", "", "", "", "", "", "", "", "", "", tCS, tLC, bLC, nRC, lC)

						Else
							CreatePartGeoBOM_GetCompSettings(nL, nR, nB, nT, nBH, nLWL, nLWM, nLWT, "", "", "", "T", "", "", "", "", "", "", "T", "", "", "", tCS, tLC, bLC, nRC, lC)

						End If

						bWPDesc = BOM_CreatePartDescription(bBSP, bWPSpecies, "", bOrient)

						' The jamb's "Color" instruction is the stop color chosen above, not the
						' exterior color.
						InsCol.Add(New MultilevelBomInstruction("Color", bStopsColor))
						InsCol.Add(New MultilevelBomInstruction("Species", bWPSpecies))

						' The first two tests are grouped by parentheses, so this reads as
						' (Hemlock Fir species or Mixed Grain Fir exterior) and (one of the two
						' packages, or an EP/XL crank or push model).
						If ((bWPSpecies = "Hemlock Fir") Or (bESpc = "Mixed Grain Fir")) And (bUnitPkg = "Mountain Air Package" Or bUnitPkg = "Improved Energy Package" Or bModel.Contains("EP Crank Out") Or bModel.Contains("EP Push Out") Or bModel.Contains("XL Crank Out")) Then
							InsCol.Add(New MultilevelBomInstruction("Treat as Pine for Fingerjoints", "Yes"))
						End If

						InsCol.Add(New MultilevelBomInstruction("Orientation", bOrientation))

						' Geometric Ultra and VistaLuxe frames put their wood and extrusion
						' lengths into a shared rounding group.
						If bIsGeo And (oWindow.SeriesName = "Ultra Series" Or oWindow.SeriesName = "VistaLuxe Collection") Then
							InsCol.Add(New MultilevelBomInstruction("Wood/Extrusion Length Rounding Group", "Geometric Ultra Frame"))
						End If

						If Not (nLEABev = 0 And nTEABev = 0) Then
							InsCol.AddRange(AddBevelAndEdgeAngleInstructions(nLEABev, nTEABev))
						End If

						' After a part is created, the code takes the last entry in
						' oAssembly.Parts as that part. It forces the cut angle at the mull end to
						' 90: angle 1 for a Head with a left mull, angle 2 for a Sill with a left
						' mull, and the reverse for a right mull. A part without that instruction
						' is left unchanged.
						If CreatePartGeoBOM_CreatePart(bWPDesc, bPCode, "Wood Part", bBSP, 0, tCS, oWindow, oAssembly, bWinSegs, bWinSegs(i), InsCol) Then
							Dim bCWBomPart As MultiLevelBomPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
							Dim bCWCAI1 As MultiLevelBomInstruction = bCWBomPart.Instructions.Item("Cut Angle 1")
							Dim bCWCAI2 As MultiLevelBomInstruction = bCWBomPart.Instructions.Item("Cut Angle 2")

							' Associates cut angle instruction values with cut angle 1 and 2
							If bHasLPMA Then
								If bOrient = "Head" Then
									If bCWCAI1 IsNot Nothing Then bCWCAI1.Value = "90"
								ElseIf bOrient = "Sill" Then
									If bCWCAI2 IsNot Nothing Then bCWCAI2.Value = "90"
								End If
							End If
							If bHasRPMA Then
								If bOrient = "Head" Then
									If bCWCAI2 IsNot Nothing Then bCWCAI2.Value = "90"
								ElseIf bOrient = "Sill" Then
									If bCWCAI1 IsNot Nothing Then bCWCAI1.Value = "90"
								End If
							End If
						End If

						' Cleared so the nosing or cladding part below starts from zero offsets
						' instead of the jamb's values.
						nL = 0
						nR = 0
						nB = 0
						nT = 0
						nBH = 0
						nLWL = 0
						nLWM = 0
						nLWT = 0

						' Only Ultra gets an exterior nosing extrusion here and only Classic gets
						' cladding; Heritage gets no exterior part in this pass.
						If bIsUltra Then
							'*************************************************************************
							' Add Extrusion proshop item line
							'*************************************************************************
							bBSP = "Exterior Nosing"

							' BU136 is used for the XL models and for EP crank or push models with
							' a radius head; every other Ultra model gets BU108.
							If bModel = "XL Crank Out" Or bModel = "Match XL Crank Out Profile" Or ((bModel.Contains("EP Crank Out") Or bModel.Contains("EP Push Out")) And bRadHead) Then
								bPCode = "BU136"
							Else
								bPCode = "BU108"
							End If

							' Heads and sills shorten their long-side offsets by 1/64 inch. Sides
							' apply the same 1/64 to nBH and nLWM instead.
							Select Case bOrient
								Case "Sill", "Head"
									nLWL = -0.015625
									nLWT = -0.015625

								Case "LeftSide", "RightSide"
									nBH = -0.015625
									nLWM = -0.015625
							End Select

							' All four edges of the nosing take 0.78125 (25/32) before any mitre
							' zeroing below.
							nL = 0.78125
							nR = 0.78125
							nB = 0.78125
							nT = 0.78125

							bWPDesc = BOM_CreatePartDescription(bBSP, "", bECol, bOrient)

							InsCol.Add(New MultilevelBomInstruction("Color", bECol))
							InsCol.Add(New MultilevelBomInstruction("Finish Type", bFinish))

							InsCol.Add(New MultilevelBomInstruction("Milenix Color Code", bECC))
							InsCol.Add(New MultilevelBomInstruction("Color Abbreviation", bECA))
							InsCol.Add(New MultilevelBomInstruction("Color_QA", bECPC))

							If bIsGeo And (oWindow.SeriesName = "Ultra Series" Or oWindow.SeriesName = "VistaLuxe Collection") Then
								InsCol.Add(New MultilevelBomInstruction("Wood/Extrusion Length Rounding Group", "Geometric Ultra Frame"))
							End If

							If Not (nLEABev = 0 And nTEABev = 0) Then
								InsCol.AddRange(AddBevelAndEdgeAngleInstructions(nLEABev, nTEABev))
							End If

							' Only the nosing extrusion is tagged with the clockwise join index,
							' and only when the join info gave one for this segment.
							If Not bPartJoinFirstCW_CWIndex = "" Then
								InsCol.Add(New MultilevelBomInstruction("GeoBomSegJoinCWIndex", bPartJoinFirstCW_CWIndex))
							End If

							If bHasLPMA Then
								nR = 0
								' For the nosing the mitre offset uses 0 as its last argument, the
								' same as the jamb part.
								nLWL = nLPMA_OA + GetMiteredCornerInfo_SideOffset_ByValues(bLHMA, nLWBevA, 0, 0)
							End If

							If bHasRPMA Then
								nT = 0
								nLWT = nRPMA_OA + GetMiteredCornerInfo_SideOffset_ByValues(bRHMA, nRWBevA, 0, 0)
							End If

							CreatePartGeoBOM_GetCompSettings(nL, nR, nB, nT, nBH, nLWL, nLWM, nLWT, "", "", "", "", "", "", "", "", "", "", "", "", "", "", tCS)

							If CreatePartGeoBOM_CreatePart(bWPDesc, bPCode, "Aluminum Extrusion", bBSP, 0, tCS, oWindow, oAssembly, bWinSegs, bWinSegs(i), InsCol) Then
								Dim bAlumBomPart As MultiLevelBomPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
								Dim bCWCAI1 As MultiLevelBomInstruction = bAlumBomPart.Instructions.Item("Cut Angle 1")
								Dim bCWCAI2 As MultiLevelBomInstruction = bAlumBomPart.Instructions.Item("Cut Angle 2")

								' Associates cut angle instruction values with cut angle 1 and 2
								If bHasLPMA Then
									If bOrient = "Head" Then
										If bCWCAI1 IsNot Nothing Then bCWCAI1.Value = "90"
									ElseIf bOrient = "Sill" Then
										If bCWCAI2 IsNot Nothing Then bCWCAI2.Value = "90"
									End If
								End If
								If bHasRPMA Then
									If bOrient = "Head" Then
										If bCWCAI2 IsNot Nothing Then bCWCAI2.Value = "90"
									ElseIf bOrient = "Sill" Then
										If bCWCAI1 IsNot Nothing Then bCWCAI1.Value = "90"
									End If
								End If
							End If

						ElseIf bIsClassic Then
							' Add Cladding proshop item line
							bBSP = "Frame Cladding"
							If bRadHead Then
								Select Case bOrient
									Case "Head"
										bPCode = "B8073"
										nLWL = 0.4165
										nLWT = 0.4165
									Case "Sill"
										bPCode = "B8073"
										nLWL = 0.1665
										nLWT = 0.1665
									Case "LeftSide", "RightSide"
										bPCode = "B8073"
										nBH = -0.069
										nLWM = -0.069
								End Select
							Else
								Select Case bOrient
									Case "Head"
										bPCode = "B0017"
										nLWL = 0.4165
										nLWT = 0.4165
									Case "Sill"
										bPCode = "B0016"
										nLWL = 0.1665
										nLWT = 0.1665
									Case "LeftSide", "RightSide"
										bPCode = "B0017"
										nBH = -0.069
										nLWM = -0.069
								End Select
							End If

							Dim bFinishType As String = bExtFinishType
							' The finish override applies only to codes starting "B0" with a
							' Polyester finish and this one color. The color test upper-cases the
							' value first, so any letter case matches.
							If bPCode.StartsWith("B0") And bExtFinishType = "Polyester" And bECol.ToUpper = "HARTFORD GREEN" Then bFinishType = "Baked Enamel"

							bWPDesc = BOM_CreatePartDescription("Cladding", "", bECol, bOrient)

							InsCol.Add(New MultilevelBomInstruction("Color", bECol))
							InsCol.Add(New MultilevelBomInstruction("Finish Type", bFinishType))

							InsCol.Add(New MultilevelBomInstruction("Milenix Color Code", bECC))
							InsCol.Add(New MultilevelBomInstruction("Color Abbreviation", bECA))
							InsCol.Add(New MultilevelBomInstruction("Color_QA", bECPC))

							If Not (nLEABev = 0 And nTEABev = 0) Then
								InsCol.AddRange(AddBevelAndEdgeAngleInstructions(nLEABev, nTEABev))
							End If

							If bHasLPMA Then
								nR = 0
								' Cladding passes 0.019 as the last argument of the mitre offset,
								' where the jamb and the nosing pass 0.
								nLWL = nLPMA_OA + GetMiteredCornerInfo_SideOffset_ByValues(bLHMA, nLWBevA, 0, 0.019)
							End If

							If bHasRPMA Then
								nT = 0
								nLWT = nRPMA_OA + GetMiteredCornerInfo_SideOffset_ByValues(bRHMA, nRWBevA, 0, 0.019)
							End If

							' Cladding uses "SD" in both flag positions, where the jamb uses "T".
							CreatePartGeoBOM_GetCompSettings(nL, nR, nB, nT, nBH, nLWL, nLWM, nLWT, "", "", "", "SD", "", "", "", "", "", "", "SD", "", "", "", tCS)

							If CreatePartGeoBOM_CreatePart(bWPDesc, bPCode, "Aluminum Extrusion", bBSP, 0, tCS, oWindow, oAssembly, bWinSegs, bWinSegs(i), InsCol) Then
								Dim bCladBomPart As MultiLevelBomPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
								Dim bCWCAI1 As MultiLevelBomInstruction = bCladBomPart.Instructions.Item("Cut Angle 1")
								Dim bCWCAI2 As MultiLevelBomInstruction = bCladBomPart.Instructions.Item("Cut Angle 2")
								' Associates cut angle instruction values with cut angle 1 and 2
								If bHasLPMA Then
									If bOrient = "Head" Then
										If bCWCAI1 IsNot Nothing Then bCWCAI1.Value = "90"
									ElseIf bOrient = "Sill" Then
										If bCWCAI2 IsNot Nothing Then bCWCAI2.Value = "90"
									End If
								End If
								If bHasRPMA Then
									If bOrient = "Head" Then
										If bCWCAI2 IsNot Nothing Then bCWCAI2.Value = "90"
									ElseIf bOrient = "Sill" Then
										If bCWCAI1 IsNot Nothing Then bCWCAI1.Value = "90"
									End If
								End If
							End If

						End If

					End With
				Next

				' Corner keys are added only when the first window's series is Ultra or VistaLuxe,
				' one lookup part per kind with the counted quantity. Example: four
				' square-cornered segments with no mulls give one "Corner Key" line with a
				' quantity of 4 and no adjustable keys.
				If sProgID = "Ultra Series" Or sProgID = "VistaLuxe Collection" Then
					If nJoinAngCKs > 0 Then
						InsCol.Add(New MultilevelBomInstruction("Component Part Name", "Corner Key"))
						CreatePartByLookup(oAssembly, "Hardware", "", "5128250", "Corner Key", nJoinAngCKs, "", "Corner Key", bPGSC, InsCol)
					End If
					If nFullYCK > 0 Then
						InsCol.Add(New MultilevelBomInstruction("Component Part Name", "Adjustable Corner Key"))
						CreatePartByLookup(oAssembly, "Hardware", "", "5075290", "Adjustable Corner Key", nFullYCK, "", "Adjustable Corner Key", bPGSC, InsCol)
					End If
				End If
			End If
		End If

		' This pass runs for every window with segments, whether or not it leads a group, and it
		' builds stops and weatherstrip from the window's own segments.
		If Not oSegs Is Nothing Then

			oSegs = RotateCompSegments(oSegs)

			Dim bSegJoinFirstCW_CWIndex As New List(Of String)
			Dim bSegJoinFirstCW_Orientation As New List(Of String)

			' Fills the same per-segment lists as in the jamb pass, this time for this window's
			' rotated segments.
			CreatePartGeoBom_CombineGeoBomParts_GetInfo(oSegs, bSegJoinFirstCW_CWIndex, bSegJoinFirstCW_Orientation)

			For i As Integer = 0 To oSegs.Length - 1

				With oSegs(i)

					' Assign orientation of current seg to bOrient
					bOrient = .Orientation.ToString

					' Get orientation of seg rotated CCW from current seg
					Dim iOrientIndexCCW As Integer = i - 1
					If iOrientIndexCCW < 0 Then iOrientIndexCCW = oSegs.Length - 1
					Dim bOrientCCW = oSegs(iOrientIndexCCW).Orientation.ToString()
					' Get orientation of seg rotated CW from current seg
					Dim iOrientIndexCW As Integer = i + 1
					If iOrientIndexCW > oSegs.Length - 1 Then iOrientIndexCW = 0
					Dim bOrientCW As String = oSegs(iOrientIndexCW).Orientation.ToString()

					Dim bCWIndex As String = bSegJoinFirstCW_CWIndex(i)
					Dim bOrientation As String = bSegJoinFirstCW_Orientation(i)

					Dim nMW_H As Single = 0
					Dim nMW_V As Single = 0

					Dim nMW_JS As Single = 0

					Dim bStopsCode As String = ""
					Dim bTopBM As String = ""
					Dim bBottomBM As String = ""

					' These default stop trims subtract the frame thicknesses. Only the Classic
					' square-stop path and the later weatherstrip and filler sections replace
					' them.
					nBH = -nSHT
					nLWL = -nSST
					nLWM = -nJST
					nLWT = -nSST

					' These offsets go in as the four trailing arguments of the stop's
					' CreatePartGeoBOM_GetCompSettings call; noffstpipcZ is never changed from 0.
					Dim noffstpi5Y As Single = 0
					Dim noffstpipcY As Single = 0
					Dim noffstpipcZ As Single = 0
					Dim noffstpipcSY As Single = 0

					Dim bIsPfSeg As Boolean = False
					Dim tWSet As MultilevelBom = Nothing

					' For a window in a common frame, oCurrentBOM is the lead's Frame BOM, so
					' stops can land inside a shared mull post. Only mull posts with a "Standard"
					' connection count. A side segment matches when one of its mulls has a
					' VisualIndicator starting with the indicator plus ":": "A" matches "A:1" but
					' not "AB:1". Exit For leaves only the mull loop, so a later matching post
					' replaces tWSet.
					If Not oCurrentBOM Is Nothing And Not bCompPartType = "Stops/Operator Cover" And isFO Then
						For Each tBOM As MultilevelBom In oCurrentBOM
							If tBOM.Name.Contains("Mull Post") Then

								Dim bMPConnectionType As String = GetInstructionValues(tBOM.Instructions.Item("Mull Connection Type"))
								If bMPConnectionType.Contains("Standard") Then
									bIsPfSeg = True
									Dim bMPOrientIndc As String = GetInstructionValues(tBOM.Instructions.Item("Mull Orientation Indicator"))
									Select Case bOrient
										Case "LeftSide"
											For Each tMull As Mull In oWindow.LeftMulls
												If tMull.VisualIndicator.StartsWith(bMPOrientIndc & ":") Then
													tWSet = tBOM
													Exit For
												End If
											Next
										Case "RightSide"
											For Each tMull As Mull In oWindow.RightMulls
												If tMull.VisualIndicator.StartsWith(bMPOrientIndc & ":") Then
													tWSet = tBOM
													Exit For
												End If
											Next
									End Select
									' The unit's "Mull Connection Type" is written once, from the
									' first Standard post found, and only when the instruction is
									' still missing.
									If bIsPfSeg AndAlso oUnit.Instructions.Item("Mull Connection Type") Is Nothing Then AddNewAssembyInstruction(oUnit, "Mull Connection Type", bMPConnectionType)
								End If
							End If
						Next
					End If

					' Allocate mull post to current bom if no mull post is present
					If tWSet Is Nothing Then tWSet = oAssembly

					Dim bStopOrientation As String = ""
					Select Case bOrient
						Case "Head", "Sill"
							bStopOrientation = "Horizontal"
						Case "LeftSide", "RightSide"
							bStopOrientation = "Vertical"
					End Select

					bBSP = "Interior Stop"

					Dim nPartWidth As Single = 0

					' "Lock Box" vintage is checked before any series test. Casement, awning,
					' picture and transom units get 4066 all around. A sill on L or R hinging gets
					' 4064 with a 7/32 Y offset; every other segment gets 29/128.
					If bVintage = "Lock Box" And (bIsCasement Or bIsAwning Or bFSH Or bIsTransom) Then

						bStopsCode = "4066"
						bTopBM = "4066"
						bBottomBM = "4066"
						nL = 0.75
						nR = 0.75
						nB = 0.75
						nT = 0.75
						If bOrient = "Sill" And (bHingingPattern = "L" Or bHingingPattern = "R") Then
							bStopsCode = "4064"
							noffstpipcY = -0.21875
							noffstpipcSY = -0.21875
						Else
							noffstpipcY = -0.2265625
							noffstpipcSY = -0.2265625
						End If

					ElseIf bDWP <> "French Casement" Then

						If bIsHeritage Then

							Select Case bModel
								Case "Crank Out", "Match Crank Out Profile"
									' Heritage crank units that are stationary, picture or transom
									' choose by impact performance. Non-impact units then choose
									' by stop profile or radius head; impact units use the
									' 4220/4219 or 4208/4207 sets, which also get an impact filler
									' later.
									If bHingingPattern = "S" Or bFSH Or bIsTransom Then
										If Not bProductPerformance.Contains("Impact") Then
											If bStopProfile = "Square" Then
												bStopsCode = "4210"
												bTopBM = "4210"
												bBottomBM = "4210"
												nL = 1.09375
												nR = 1.09375
												nB = 1.09375
												nT = 1.09375
												noffstpipcY = -1.0625
												noffstpipcSY = -1.0625
											ElseIf bRadHead Then
												bStopsCode = "4206"
												bTopBM = "4213"
												bBottomBM = "4213"
												nL = 1.09375
												nR = 1.0625
												nB = 1.0625
												nT = 1.0625
												noffstpipcY = -0.875
												noffstpipcSY = -0.875
											Else
												bStopsCode = "4206"
												bTopBM = "4206"
												bBottomBM = "4206"
												nL = 1.09375
												nR = 1.09375
												nB = 1.09375
												nT = 1.09375
												noffstpipcY = -0.875
												noffstpipcSY = -0.875
											End If
										Else
											If bStopProfile = "Square" Then
												bStopsCode = "4220"
												bTopBM = "4219"
												bBottomBM = "4219"
												nL = 0.84375
												nR = 1.09375
												nB = 1.09375
												nT = 1.09375
												noffstpipcY = -1.0625
												noffstpipcSY = -1.0625
											Else
												bStopsCode = "4208"
												bTopBM = "4207"
												bBottomBM = "4207"
												nL = 0.84375
												nR = 1.09375
												nB = 1.09375
												nT = 1.09375
												noffstpipcY = -0.875
												noffstpipcSY = -0.875
											End If
										End If
									ElseIf bScreenShutterTypeI Then
										' With a retractable screen the Head gets no stop code at
										' all. Later, bRegSPIs is false for crank models, so the
										' Head is also excluded from stop creation.
										If bOrient <> "Head" Then
											If bWDO.Contains("Marvel") Then
												bStopsCode = "2045"
												bTopBM = "4206"
											ElseIf bStopProfile = "Square" Then
												bStopsCode = "4071"
												bTopBM = "4210"
												nL = 1.21875
												nR = 1.09375
												nT = 1.09375
												noffstpipcY = -1.0625
												noffstpipcSY = -1.0625
											Else
												bStopsCode = "4071"
												bTopBM = "4206"
												nL = 1.21875
												nR = 1.09375
												nT = 1.09375
												noffstpipcY = -0.875
												noffstpipcSY = -0.875
											End If
										End If

									ElseIf bWDO.Contains("Marvel") Then
										bStopsCode = "2045"
										bTopBM = "4206"
										bBottomBM = "4203" '4203 stop at based on 2045 rev profile - see detail 111-0021-B.
										' The Y offset on the nL side is twice nL: 2 × 1.011 =
										' 2.022. The sill drops the other offsets to 0, and the
										' other segments keep −0.875.
										nL = 1.011
										nR = 0.78125
										nB = 1
										nT = 0.78125

										If bOrient = "Sill" Then
											noffstpi5Y = -2.022
											noffstpipcY = 0
											noffstpipcSY = 0
										Else
											noffstpi5Y = -2.022
											noffstpipcY = -0.875
											noffstpipcSY = -0.875
										End If
									ElseIf bStopProfile = "Square" Then
										bStopsCode = "4071"
										bTopBM = "4210"
										bBottomBM = "4210"
										nL = 1.21875
										nR = 1.09375
										nB = 1.09375
										nT = 1.09375
										noffstpipcY = -1.0625
										noffstpipcSY = -1.0625
									ElseIf oWindow.Shape = WindowTypes.Half_Round Then
										bStopsCode = "4069"
										bTopBM = "4069"
										bBottomBM = "4069"
										nL = 1
										nR = 1
										nB = 1
										nT = 1

									ElseIf bRadHead Or bIsGeo Then
										' This is an exact match on the full answer, unlike
										' bNoScreen, which only needs the substring "No Screen".
										If bScreen = "No Screen - No Prep" Then
											bStopsCode = "4205"
											bTopBM = "4213"
											bBottomBM = "4213"
											nL = 1.469
											nR = 1.0625
											nB = 1.0625
											nT = 1.0625
											noffstpipcY = -0.875
											noffstpipcSY = -0.875
										Else
											bStopsCode = "4191"
											bTopBM = "4206"
											bBottomBM = "4209"
											nL = 1.469
											nR = 1.09375
											nB = 1.0625
											nT = 1.09375
											noffstpipcY = -0.875
											noffstpipcSY = -0.875
										End If
									ElseIf bScreen = "No Screen - No Prep" Then
										bStopsCode = "4205"
										bTopBM = "4206"
										bBottomBM = "4206"
										nL = 1.469
										nR = 1.09375
										nB = 1.09375
										nT = 1.09375
										noffstpipcY = -0.875
										noffstpipcSY = -0.875
									Else
										bStopsCode = "4205"
										bTopBM = "4206"
										bBottomBM = "4203"
										nL = 1.469
										nR = 1.09375
										nB = 1
										nT = 1.09375
										noffstpipcY = -0.875
										noffstpipcSY = -0.875
									End If

								Case "Push Out", "Match Push Out Profile"
									If bHingingPattern = "S" Or bFSH Or bIsTransom Then
										bStopsCode = "4210"
										bTopBM = "4210"
										bBottomBM = "4210"
										nL = 1.09375
										nR = 1.09375
										nB = 1.09375
										nT = 1.09375
										noffstpipcY = -1.0625
										noffstpipcSY = -1.0625
									ElseIf bScreenFrame Then
										' For Heritage push-out awnings with a multi-point lock,
										' only the sill code changes, to 4150; heads and sides
										' keep 4201.
										If bDWP = "Awnings" Then
											If bWDO = "Multi-Point Lock" Then
												bStopsCode = "4150"
												bTopBM = "4201"
												bBottomBM = "4201"
											Else
												bStopsCode = "4201"
												bTopBM = "4201"
												bBottomBM = "4201"
											End If
										Else
											bStopsCode = "4201"
											bTopBM = "4201"
											bBottomBM = "4201"
										End If
										nL = 0.5625
										nR = 0.5625
										nB = 0.5625
										nT = 0.5625
										noffstpipcY = -0.28125
										noffstpipcSY = -0.28125
									ElseIf bScreenShutterTypeI Then
										' A retractable screen on a push-out unit gets the 4198
										' set with a 9/16 Y offset. An awning changes only the
										' sill code, to 4151.
										If bDWP = "Awnings" Then
											bStopsCode = "4151"
											bTopBM = "4198"
											bBottomBM = "4198"
										Else
											bStopsCode = "4198"
											bTopBM = "4198"
											bBottomBM = "4198"
										End If

										nL = 0.5625
										nR = 0.5625
										nB = 0.5625
										nT = 0.5625
										noffstpipcY = -0.5625
										noffstpipcSY = -0.5625

									ElseIf bNoScreen Then
										If bDWP = "Awnings" Then
											If bWDO = "Multi-Point Lock" Then
												bStopsCode = "4150"
												bTopBM = "4201"
												bBottomBM = "4201"
											Else
												bStopsCode = "4201"
												bTopBM = "4201"
												bBottomBM = "4201"
											End If
										Else
											bStopsCode = "4201"
											bTopBM = "4201"
											bBottomBM = "4201"
										End If

										nL = 0.5625
										nR = 0.5625
										nB = 0.5625
										nT = 0.5625
										noffstpipcY = -0.28125
										noffstpipcSY = -0.28125
									End If

							End Select

						ElseIf bIsUltra Then
							Select Case bModel
								Case "Crank Out", "Match Crank Out Profile", "XL Crank Out", "Match XL Crank Out Profile", "EP Crank Out", "Match EP Crank Out Profile"

									' Ultra crank, XL crank and EP crank models share one table.
									' Stationary, picture and transom units take 4083 with square
									' stops and 4204 otherwise, all at 25/32.
									If bHingingPattern = "S" Or bFSH Or bIsTransom Then
										If bStopProfile = "Square" Then
											bStopsCode = "4083"
											bTopBM = "4083"
											bBottomBM = "4083"
											nL = 0.78125
											nR = 0.78125
											nB = 0.78125
											nT = 0.78125
											noffstpipcY = -0.78125
											noffstpipcSY = -0.78125
										Else
											bStopsCode = "4204"
											bTopBM = "4204"
											bBottomBM = "4204"
											nL = 0.78125
											nR = 0.78125
											nB = 0.78125
											nT = 0.78125
											noffstpipcY = -0.59375
											noffstpipcSY = -0.59375
										End If
									ElseIf bScreenShutterTypeI Then
										If bOrient <> "Head" Then
											If bStopProfile = "Square" Then
												bStopsCode = "4071"
												bTopBM = "4083"
												nL = 1.21875
												nR = 0.78125
												nT = 0.78125
												noffstpipcY = -0.78125
												noffstpipcSY = -0.78125
											Else
												bStopsCode = "4071"
												bTopBM = "4204"
												nL = 1.21875
												nR = 0.78125
												nT = 0.78125
												noffstpipcY = -0.59375
												noffstpipcSY = -0.59375
											End If
										End If
									ElseIf bWDO.Contains("Marvel") Then
										bStopsCode = "2045"
										bTopBM = "4204"
										bBottomBM = "4203"
										nL = 1.011
										nR = 0.78125
										nB = 1
										nT = 0.78125

										If bOrient = "Sill" Then
											noffstpi5Y = -2.022
											noffstpipcY = 0
											noffstpipcSY = 0
										Else
											noffstpi5Y = -2.022
											noffstpipcY = -0.59375
											noffstpipcSY = -0.59375
										End If
									ElseIf bStopProfile = "Square" Then
										bStopsCode = "4071"
										bTopBM = "4083"
										bBottomBM = "4083"
										nL = 1.21875
										nR = 0.78125
										nB = 0.78125
										nT = 0.78125
										noffstpipcY = -0.78125
										noffstpipcSY = -0.78125
									ElseIf oWindow.Shape = WindowTypes.Half_Round Then
										bStopsCode = "4069"
										bTopBM = "4069"
										bBottomBM = "4069"
										nL = 1
										nR = 1
										nB = 1
										nT = 1
									ElseIf bRadHead Or bIsGeo Then
										If bScreen = "No Screen - No Prep" Then
											bStopsCode = "4205"
											bTopBM = "4204"
											bBottomBM = "4204"
											nL = 1.375
											nR = 0.78125
											nB = 1
											nT = 0.78125
											noffstpipcY = -0.59375
											noffstpipcSY = -0.59375
										Else
											bStopsCode = "4191"
											bTopBM = "4204"
											bBottomBM = "4190"
											nL = 1.469
											nR = 0.78125
											nB = 0.78125
											nT = 0.78125
											noffstpipcY = -0.59375
											noffstpipcSY = -0.59375
										End If
									ElseIf bScreen = "No Screen - No Prep" Then
										bStopsCode = "4205"
										bTopBM = "4204"
										bBottomBM = "4204"
										nL = 1.469
										nR = 0.78125
										nB = 0.78125
										nT = 0.78125
										noffstpipcY = -0.59375
										noffstpipcSY = -0.59375
									Else
										bStopsCode = "4205"
										bTopBM = "4204"
										bBottomBM = "4203"
										nL = 1.469
										nR = 0.78125
										nB = 1
										nT = 0.78125
										noffstpipcY = -0.59375
										noffstpipcSY = -0.59375
									End If

								Case "Push Out", "Match Push Out Profile", "EP Push Out", "Match EP Push Out Profile"

									If bHingingPattern = "S" Or bFSH Or bIsTransom Then
										bStopsCode = "4083"
										bTopBM = "4083"
										bBottomBM = "4083"
										nL = 0.78125
										nR = 0.78125
										nB = 0.78125
										nT = 0.78125
										noffstpipcY = -0.78125
										noffstpipcSY = -0.78125
									ElseIf bScreenFrame Then
										' Not applies only to the first test, so this reads as (a
										' non-EP awning) and then a multi-point lock. The EP
										' awning case below gets 4150 with any hardware.
										If Not bModel.Contains("EP") And bDWP = "Awnings" AndAlso bWDO = "Multi-Point Lock" Then
											bStopsCode = "4150"
											bTopBM = "4201"
											bBottomBM = "4201"
										ElseIf bModel.Contains("EP") And bDWP = "Awnings" Then
											bStopsCode = "4150"
											bTopBM = "4201"
											bBottomBM = "4201"
										Else
											bStopsCode = "4201"
											bTopBM = "4201"
											bBottomBM = "4201"
										End If
										nL = 0.5625
										nR = 0.5625
										nB = 0.5625
										nT = 0.5625
										noffstpipcY = -0.28125
										noffstpipcSY = -0.28125
									ElseIf bScreenShutterTypeI Then
										' A "#1219" or empty vintage uses the 4229/4273 family;
										' any other vintage keeps the 4198 set.
										If bVintage = "#1219" Or bVintage = "" Then
											' Special casing here for Awnings configuration

											If bDWP = "Awnings" AndAlso bWDO = "Multi-Point Lock" And Not bRTZScreen = "Yes" Then
												bStopsCode = "4151"
												bTopBM = "4273"
												bBottomBM = "4273"
												nL = 0.28125
												nR = 0.5625
												nB = 0.5625
												nT = 0.5625
											ElseIf bModel.Contains("EP") AndAlso bWDO = "Multi-Point Lock" And Not bRTZScreen = "Yes" Then
												bStopsCode = "4229"
												bTopBM = "4151"
												bBottomBM = "4273"
												nL = 0.28125
												nR = 0.28125
												nB = 0.5625
												nT = 0.28125
											Else
												bStopsCode = "4229"
												bTopBM = "4273"
												bBottomBM = "4273"
												nL = 0.5625
												nR = 0.5625
												nB = 0.5625
												nT = 0.5625
											End If
											' Segments whose Orientation value is not 1 get a 9/16
											' Y offset; value 1 keeps 0. noffstpi5Y mirrors nL, so
											' an nL of 0.28125 gives −0.28125.
											If oSegs(i).Orientation <> 1 Then
												noffstpipcY = -0.5625
												noffstpipcSY = -0.5625
											End If
											noffstpi5Y = -nL
										Else
											If Not bModel.Contains("EP") And bDWP = "Awnings" AndAlso bWDO = "Multi-Point Lock" Then
												bStopsCode = "4151"
												bTopBM = "4198"
												bBottomBM = "4198"
											ElseIf bModel.Contains("EP") And bDWP = "Awnings" Then
												bStopsCode = "4151"
												bTopBM = "4198"
												bBottomBM = "4198"
											Else
												bStopsCode = "4198"
												bTopBM = "4198"
												bBottomBM = "4198"
											End If
											nL = 0.5625
											nR = 0.5625
											nB = 0.5625
											nT = 0.5625
											noffstpipcY = -0.5625
											noffstpipcSY = -0.5625
										End If
									ElseIf bNoScreen Then
										If Not bModel.Contains("EP") And bDWP = "Awnings" AndAlso bWDO = "Multi-Point Lock" Then
											bStopsCode = "4150"
											bTopBM = "4201"
											bBottomBM = "4201"
										ElseIf bModel.Contains("EP") And bDWP = "Awnings" Then
											bStopsCode = "4201"
											bTopBM = "4201"
											bBottomBM = "4201"
										ElseIf bModel.Contains("EP") And bDWP = "Casement" AndAlso bWDO = "Multi-Point Lock" Then
											bStopsCode = "4201"
											bTopBM = "4201"
											bBottomBM = "4201"
											' And binds tighter than Or. The lock side, meaning
											' the LeftSide on R hinging or the RightSide on L
											' hinging, switches its side stop to 4150.
											If bOrient = "LeftSide" And bHingingPattern = "R" Or bOrient = "RightSide" And bHingingPattern = "L" Then bTopBM = "4150"
										ElseIf bModel.Contains("EP") And bDWP = "Casement" Then
											bStopsCode = "4201"
											bTopBM = "4201"
											bBottomBM = "4201"
										Else
											bStopsCode = "4201"
											bTopBM = "4201"
											bBottomBM = "4201"
										End If
										nL = 0.5625
										nR = 0.5625
										nB = 0.5625
										nT = 0.5625
										noffstpipcY = -0.28125
										noffstpipcSY = -0.28125

									End If

							End Select
						ElseIf bIsClassic Then
							' Classic square stops on stationary, picture or transom units are the
							' only stop choice that replaces the default trims, with −1.25 and
							' −2.125.
							If bHingingPattern = "S" Or bFSH Or bIsTransom Then
								If Not bProductPerformance.Contains("Impact") Then

									If bStopProfile = "Square" Then
										bStopsCode = "4210"
										bTopBM = "4210"
										bBottomBM = "4210"
										nBH = -1.25
										nLWL = -2.125
										nLWM = -1.25
										nLWT = -2.125
										nL = 1.09375
										nR = 1.09375
										nB = 1.09375
										nT = 1.09375
										noffstpipcY = -1.0625
										noffstpipcSY = -1.0625

									ElseIf bRadHead Then
										bStopsCode = "4206"
										bTopBM = "4213"
										bBottomBM = "4213"
										nL = 1.09375
										nR = 1.0625
										nB = 1.0625
										nT = 1.0625
										noffstpipcY = -0.875
										noffstpipcSY = -0.875
									Else
										bStopsCode = "4206"
										bTopBM = "4206"
										bBottomBM = "4206"
										nL = 1.09375
										nR = 1.09375
										nB = 1.09375
										nT = 1.09375
										noffstpipcY = -0.875
										noffstpipcSY = -0.875
									End If
								Else
									If bStopProfile = "Square" Then
										bStopsCode = "4220"
										bTopBM = "4219"
										bBottomBM = "4219"
										nL = 0.84375
										nR = 1.09375
										nB = 1.09375
										nT = 1.09375
										noffstpipcY = -1.0625
										noffstpipcSY = -1.0625
									Else
										bStopsCode = "4208"
										bTopBM = "4207"
										bBottomBM = "4207"
										nL = 0.84375
										nR = 1.09375
										nB = 1.09375
										nT = 1.09375
										noffstpipcY = -0.875
										noffstpipcSY = -0.875
									End If
								End If
							Else
								If bScreenShutterTypeI Then
									If bOrient <> "Head" Then
										If bStopProfile = "Square" Then
											bStopsCode = "4071"
											bTopBM = "4210"
											nL = 1.21875
											nR = 1.09375
											nT = 1.09375
											noffstpipcY = -1.0625
											noffstpipcSY = -1.0625
										Else
											bStopsCode = "4071"
											bTopBM = "4206"
											nL = 1.21875
											nR = 1.09375
											nT = 1.09375
											noffstpipcY = -0.875
											noffstpipcSY = -0.875
										End If
									End If
								ElseIf bStopProfile = "Square" Then
									bStopsCode = "4071"
									bTopBM = "4210"
									bBottomBM = "4210"
									nL = 1.21875
									nR = 1.09375
									nB = 1.09375
									nT = 1.09375

									noffstpipcY = -1.0625
									noffstpipcSY = -1.0625

								ElseIf oWindow.Shape = WindowTypes.Half_Round Then
									bStopsCode = "4069"
									bTopBM = "4069"
									bBottomBM = "4069"
									nL = 1
									nR = 1
									nB = 1
									nT = 1

								ElseIf bScreen = "No Screen - No Prep" Then
									bStopsCode = "4205"
									bTopBM = "4206"
									bBottomBM = "4206"
									nL = 1.469
									nR = 1.09375
									nB = 1.09375
									nT = 1.09375
									noffstpipcY = -0.875
									noffstpipcSY = -0.875

								Else
									bStopsCode = "4205"
									bTopBM = "4206"
									bBottomBM = "4203"
									nL = 1.469
									nR = 1.09375
									nB = 1
									nT = 1.09375
									noffstpipcY = -0.875
									noffstpipcSY = -0.875
								End If
							End If
						End If

					ElseIf bIsHeritage Then
						Select Case bModel
							Case "Crank Out", "Match Crank Out Profile"
								If bRadHead Then
									If bNoScreen Then
										If bStopProfile = "Square" Then
											bStopsCode = "4071"
											bTopBM = "4206"
											bBottomBM = "4210"
											nL = 1.21875
											nR = 1.09375
											nB = 1.09375
											nT = 1.09375
											noffstpipcY = -0.875
											noffstpipcSY = -0.875
										Else
											bStopsCode = "4192"
											bTopBM = "4206"
											bBottomBM = "4213"
											nL = 1.469
											nR = 1.09375
											nB = 1.0625
											nT = 1.09375
											noffstpipcY = -0.875
											noffstpipcSY = -0.875
										End If
									Else
										bStopsCode = "4193"
										bTopBM = "4206"
										bBottomBM = "4209"
										nL = 1.469
										nR = 1.09375
										nB = 1.0625
										nT = 1.09375
										noffstpipcY = -0.875
										noffstpipcSY = -0.875
									End If
								Else
									bStopsCode = "4192"
									bTopBM = "4206"
									bBottomBM = "4203"
									nL = 1.469
									nR = 1.09375
									nB = 1
									nT = 1.09375
									noffstpipcY = -0.875
									noffstpipcSY = -0.875
								End If
							Case "Push Out", "Match Push Out Profile"
								If bScreenFrame Then
									bStopsCode = "4201"
									bTopBM = "4201"
									bBottomBM = "4201"
									nL = 0.5625
									nR = 0.5625
									nB = 0.5625
									nT = 0.5625
									noffstpipcY = -0.28125
									noffstpipcSY = -0.28125
								ElseIf bScreenShutterTypeI Then
									bStopsCode = "4198"
									bTopBM = "4198"
									bBottomBM = "4198"
									nL = 0.5625
									nR = 0.5625
									nB = 0.5625
									nT = 0.5625
									noffstpipcY = -0.5625
									noffstpipcSY = -0.5625
								ElseIf bNoScreen Then
									bStopsCode = "4201"
									bTopBM = "4201"
									bBottomBM = "4201"
									nL = 0.5625
									nR = 0.5625
									nB = 0.5625
									nT = 0.5625
									noffstpipcY = -0.28125
									noffstpipcSY = -0.28125
								End If
						End Select

					ElseIf bIsUltra Then
						Select Case bModel
							Case "Crank Out", "Match Crank Out Profile"
								If bRadHead Then
									bStopsCode = "4193"
									bTopBM = "4206"
									bBottomBM = "4190"
									nL = 1.46875
									nR = 1.09375
									nB = 0.78125
									nT = 1.09375
									noffstpipcY = -0.875
									noffstpipcSY = -0.875
								Else
									bStopsCode = "4192"
									bTopBM = "4204"
									bBottomBM = "4203"
									nL = 1.46875
									nR = 0.78125
									nB = 1
									nT = 0.78125
									noffstpipcY = -0.59375
									noffstpipcSY = -0.59375
								End If
							Case "Push Out", "Match Push Out Profile"
								If bScreenFrame Then
									bStopsCode = "4201"
									bTopBM = "4201"
									bBottomBM = "4201"
									nL = 0.5625
									nR = 0.5625
									nB = 0.5625
									nT = 0.5625
									noffstpipcY = -0.28125
									noffstpipcSY = -0.28125
								ElseIf bScreenShutterTypeI Then
									' Same vintage rule as the non-French Ultra push-out, but with
									' fixed 9/16 values and a 9/16 offset on the nL side.
									If bVintage = "#1219" Or bVintage = "" Then
										bStopsCode = "4229"
										bTopBM = "4273"
										bBottomBM = "4273"
										nL = 0.5625
										nR = 0.5625
										nB = 0.5625
										nT = 0.5625
										If oSegs(i).Orientation <> 1 Then
											noffstpipcY = -0.5625
											noffstpipcSY = -0.5625
										End If
										noffstpi5Y = -0.5625
									Else
										bStopsCode = "4198"
										bTopBM = "4198"
										bBottomBM = "4198"
										nL = 0.5625
										nR = 0.5625
										nB = 0.5625
										nT = 0.5625
										noffstpipcY = -0.5625
										noffstpipcSY = -0.5625
									End If
								ElseIf bNoScreen Then
									bStopsCode = "4201"
									bTopBM = "4201"
									bBottomBM = "4201"
									nL = 0.5625
									nR = 0.5625
									nB = 0.5625
									nT = 0.5625
									noffstpipcY = -0.28125
									noffstpipcSY = -0.28125

								End If

						End Select

					ElseIf bIsClassic Then
						' A French Casement Classic unit always uses this one set.
						bStopsCode = "4192"
						bTopBM = "4206"
						bBottomBM = "4203" 'stops at based on 2192 rev profile - see detail 111-0021-B.
						nL = 1.469
						nR = 1.09375
						nB = 1.0625
						nT = 1.09375
						noffstpipcY = -0.875
						noffstpipcSY = -0.875
					End If

					' This maps the three chosen codes onto the segments: the Head uses bBottomBM,
					' the sides bTopBM, and the Sill bStopsCode. Example: Heritage crank
					' "4205/4206/4203" gives the Head 4203, the sides 4206 and the Sill 4205.
					If bOrient = "Head" Then
						bPCode = bBottomBM
					ElseIf bOrient = "LeftSide" Or bOrient = "RightSide" Then
						' Comparison binds tighter than Not, so this means EP Push Out, not an
						' awning, and a multi-point lock. The side opposite the hinge then takes
						' 4150 with a swinging screen. The sides keep bTopBM with no screen, and
						' all other screens use 4151.
						If bModel.Contains("EP Push Out") And Not bDWP = "Awnings" AndAlso bWDO = "Multi-Point Lock" Then
							If bScreenFrame Then
								If bHingingPattern = "L" And bOrient = "RightSide" Then
									bPCode = "4150"
								ElseIf bHingingPattern = "R" And bOrient = "LeftSide" Then
									bPCode = "4150"
								Else
									bPCode = bTopBM
								End If
							ElseIf bNoScreen Then
								bPCode = bTopBM
							Else
								bPCode = "4151"
							End If
						Else
							bPCode = bTopBM
						End If
					ElseIf bOrient = "Sill" Then
						bPCode = bStopsCode
					End If

					' Stops are made for every segment of a push-out model or a unit without a
					' retractable screen. With a retractable screen on any other model, only the
					' non-Head segments get stops.
					Dim bRegSPIs As Boolean = (bModel.Contains("Push Out") Or Not bScreenShutterTypeI)

					If bRegSPIs Or (bScreenShutterTypeI AndAlso bOrient <> "Head") Then

						bWPDesc = BOM_CreatePartDescription(bBSP, bIntStopsSpecies, "", bOrient)

						InsCol.Add(New MultilevelBomInstruction("Color", bStopsFinishType))
						InsCol.Add(New MultilevelBomInstruction("Species", bIntStopsSpecies))
						InsCol.Add(New MultilevelBomInstruction("Orientation", bStopOrientation))

						If bIsTransom Then
							InsCol.Add(New MultilevelBomInstruction("Component Part Name", "Stops"))
						Else
							InsCol.Add(New MultilevelBomInstruction("Component Part Name", "Stops/Operator Cover"))
						End If

						Dim bCreateLockSubKIS As Boolean = False

						' Codes 4204 and 4066 on the side opposite the hinge are marked "For Lock
						' Side": that is the RightSide for L hinging and the LeftSide for R
						' hinging. Only a 4066 lock-side stop is split into pieces afterwards.
						If (bPCode = "4204" Or bPCode = "4066") And (bOrient = "LeftSide" Or bOrient = "RightSide") Then
							If (bHingingPattern = "L" And bOrient = "RightSide") Or (bHingingPattern = "R" And bOrient = "LeftSide") Then
								bWPDesc = bWPDesc & " For Lock Side"
								InsCol.Add(New MultilevelBomInstruction("For Lock Side", "Yes"))
								If bPCode = "4066" Then
									bCreateLockSubKIS = True
								End If
							End If
						End If
						' Later tests replace earlier ones, so a "Single" hardware value beats
						' "Standard" or "Dual". Unrecognised hinge letters are kept as they are.
						' Example: "None" with "V" gives "No Operator Prep, Hinge Venting"; an
						' unmatched hardware value with "L" gives ", Hinge Left".
						If bPCode = "4205" And bUnitType = "Component Part Kit" Then
							Dim bOpPrepDesc As String = ""
							If bWDO = "None" Then bOpPrepDesc = "No Operator Prep"
							If bWDO.Contains("Standard") Or bWDO.Contains("Dual") Then bOpPrepDesc = "Prep for Dual Arm Operator"
							If bWDO.Contains("Single") Then bOpPrepDesc = "Prep for Single Arm Operator"
							Dim bHingeDesc As String = bHingingPattern
							If bHingingPattern = "L" Then bHingeDesc = "Left"
							If bHingingPattern = "R" Then bHingeDesc = "Right"
							If bHingingPattern = "V" Then bHingeDesc = "Venting"
							If bHingingPattern.Length > 0 Then bOpPrepDesc = bOpPrepDesc & ", Hinge " & bHingeDesc
							InsCol.Add(New MultilevelBomInstruction("Operator Prep", bOpPrepDesc))
						End If

						' Width examples: 4229 is 2.875, or 3.1875 when the
						' retractable-with-recessed-head answer is "Yes". For 4151, an Ultra unit
						' with a retractable screen gets 2.875 on Orientation value 1 and 1.625 on
						' other segments; every other case gets 2.
						Select Case bPCode
							Case "4229"

								nPartWidth = 2.875
								If bRTZScreen = "Yes" Then
									nPartWidth = nPartWidth + 0.3125
								End If

							Case "4151"

								If bScreen.Contains("Retractable") And bIsUltra And oSegs(i).Orientation = 1 Then
									nPartWidth = 2.875
								ElseIf bScreen.Contains("Retractable") And bIsUltra And oSegs(i).Orientation <> 1 Then
									nPartWidth = 1.625
								Else
									nPartWidth = 2
								End If

						End Select

						If nPartWidth > 0 Then
							InsCol.Add(New MultilevelBomInstruction("Part Width", nPartWidth))
						End If

						CreatePartGeoBOM_GetCompSettings(nL, nR, nB, nT, nBH, nLWL, nLWM, nLWT, "", "", "", "T", "", "", "", "", "", "", "T", "", "", "", tCS, noffstpi5Y, noffstpipcY, noffstpipcZ, noffstpipcSY)

						' The stop is created in tWSet, which is either the matching mull post
						' sub-BOM or oAssembly, so split pieces must be read back from that same
						' list.
						CreatePartGeoBOM_CreatePart(bWPDesc, bPCode, "Wood Part", bBSP, 0, tCS, oWindow, tWSet, oSegs, oSegs(i), InsCol)

						If bCreateLockSubKIS Then
							' The new stop is taken as the last entry of tWSet.Parts, and its "Cut
							' Length" is the full length that gets split.
							Dim tSBP As MultilevelBomPart = tWSet.Parts(tWSet.Parts.Count - 1)
							If tSBP IsNot Nothing Then
								Dim sPL As Single = GetInstructionValues_Numeric(tSBP.Instructions("Cut Length"))
								Dim nL1 As Single = 0
								Dim nL2 As Single = 0
								Dim nL3 As Single = 0
								Dim bH As Single = oWindow.Height
								' The height bands set the piece lengths, and 3 is subtracted for
								' each gap. Example: a height of 40 falls under 42, so nL1 =
								' 15.25, and with sPL = 38, nL2 = 38 − 15.25 − 3 = 19.75. A height
								' of 50 gives two pieces of 9.25 and, with sPL = 48, nL3 = 48 −
								' 9.25 − 9.25 − 6 = 23.5.
								If bH < 30 Then
									nL1 = 9.25
									nL2 = sPL - nL1 - 3
								ElseIf bH < 36 Then
									nL1 = 12.25
									nL2 = sPL - nL1 - 3
								ElseIf bH < 42 Then
									nL1 = 15.25
									nL2 = sPL - nL1 - 3
								ElseIf bH < 48 Then
									nL1 = 18.25
									nL2 = sPL - nL1 - 3
								ElseIf bH < 54 Then
									nL1 = 9.25
									nL2 = nL1
									nL3 = sPL - nL1 - nL2 - 3 - 3

								ElseIf bH < 60 Then
									nL1 = 9.25
									nL2 = nL1
									nL3 = sPL - nL1 - nL2 - 3 - 3

								ElseIf bH < 66 Then
									nL1 = 12.25
									nL2 = nL1
									nL3 = sPL - nL1 - nL2 - 3 - 3

								Else
									nL1 = 15.25
									nL2 = nL1
									nL3 = sPL - nL1 - nL2 - 3 - 3
								End If
								' The original part is shortened to nL1 first, and the copies made
								' after this start from the shortened part. Each copy then gets
								' its own length, and the third piece is added only when nL3 is
								' positive.
								AddNewPartInstruction(tSBP, "Cut Length", nL1)
								AddNewPartInstruction(tSBP, "Cut Length (Fractional Inches)", CommonConstants.Num2Frac(nL1) & """")
								Dim tSBP2 As MultilevelBomPart = CopyBOMParts(New MultilevelBomPart, tSBP)
								tWSet.Parts.Add(tSBP2)
								AddNewPartInstruction(tSBP2, "Cut Length", nL2)
								AddNewPartInstruction(tSBP2, "Cut Length (Fractional Inches)", CommonConstants.Num2Frac(nL2) & """")
								If nL3 > 0 Then
									Dim tSBP3 As MultilevelBomPart = CopyBOMParts(New MultilevelBomPart, tSBP)
									tWSet.Parts.Add(tSBP3)
									AddNewPartInstruction(tSBP3, "Cut Length", nL3)
									AddNewPartInstruction(tSBP3, "Cut Length (Fractional Inches)", CommonConstants.Num2Frac(nL3) & """")
								End If
							End If
						End If
					End If
					' Sill segments with that hardware get an extra interior stop. Option Strict
					' Off turns the number 2063 into the string "2063".
					If bWDO.Contains("Marvel") And bOrient = "Sill" Then

						bBSP = "Interior Stop"
						bPCode = 2063
						' Heritage and the three listed Ultra models reset the long-side trims to
						' −nSST. Other models keep the nLWL and nLWT values the stop section left.
						If bIsHeritage Then
							nLWL = -nSST
							nLWT = -nSST
						ElseIf bIsUltra Then
							Select Case bModel

								Case "Crank Out"
									nLWL = -nSST
									nLWT = -nSST
								Case "EP Crank Out"
									nLWL = -nSST
									nLWT = -nSST
								Case "XL Crank Out"
									nLWL = -nSST
									nLWT = -nSST
							End Select
						End If

						bWPDesc = BOM_CreatePartDescription(bBSP, bIntStopsSpecies, "", bOrient)

						InsCol.Add(New MultilevelBomInstruction("Color", bStopsFinishType))

						InsCol.Add(New MultilevelBomInstruction("Species", bIntStopsSpecies))


						InsCol.Add(New MultilevelBomInstruction("Orientation", bStopOrientation))

						If bIsTransom Then
							InsCol.Add(New MultilevelBomInstruction("Component Part Name", "Stops"))
						Else
							InsCol.Add(New MultilevelBomInstruction("Component Part Name", "Stops/Operator Cover"))
						End If


						' The four edge values are passed as 0 here, so only the trims and the
						' "SD" flags shape this part.
						CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, nBH, nLWL, nLWM, nLWT, "", "", "", "SD", "", "", "", "", "", "", "SD", "", "", "", tCS)

						CreatePartGeoBOM_CreatePart(bWPDesc, bPCode, "Wood Part", bBSP, 0, tCS, oWindow, tWSet, oSegs, oSegs(i), InsCol)


					End If
					' Heritage or Classic impact units that are stationary, picture or transom get
					' a filler: 4160 on the sill and 4099 elsewhere.
					If (bIsHeritage Or bIsClassic) AndAlso (bHingingPattern = "S" Or bFSH Or bIsTransom) AndAlso bProductPerformance.Contains("Impact") Then
						'*************************************************************************
						' Add impact filler (4099) proshop item line
						'*************************************************************************
						bBSP = "Impact Filler"

						If bOrient = "Sill" Then
							bPCode = "4160"
						Else
							bPCode = "4099"
						End If

						nBH = -1.25
						nLWL = -2.3125
						nLWM = -1.25
						nLWT = -2.3125

						bWPDesc = BOM_CreatePartDescription(bBSP, bIntStopsSpecies, "", bOrient)

						InsCol.Add(New MultilevelBomInstruction("Color", bStopsFinishType))
						InsCol.Add(New MultilevelBomInstruction("Species", bIntStopsSpecies))
						InsCol.Add(New MultilevelBomInstruction("Orientation", bStopOrientation))

						If bIsTransom Then
							InsCol.Add(New MultilevelBomInstruction("Component Part Name", "Stops"))
						Else
							InsCol.Add(New MultilevelBomInstruction("Component Part Name", "Stops/Operator Cover"))
						End If

						CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, nBH, nLWL, nLWM, nLWT, "", "", "", "SD", "", "", "", "", "", "", "SD", "", "", "", tCS)

						CreatePartGeoBOM_CreatePart(bWPDesc, bPCode, "Wood Part", bBSP, 0, tCS, oWindow, tWSet, oSegs, oSegs(i), InsCol)
					End If
					If bIsUltra Then

						If bOrient = "Sill" Or bOrient = "Head" Then

							' On heads and sills, XL models get two weatherstrip parts (B5251,
							' then B5152) and other models one B5256. Weatherstrip goes to
							' oAssembly, never to a mull post sub-BOM.
							If bModel.Contains("XL") Then
								bPCode = "B5251"
								bBSP = "Water Dam Cap"
								nLWL = -0.625
								nLWT = -0.625
								nLWM = -nJST
								nBH = -nSHT

								bWPDesc = BOM_CreatePartDescription(bBSP, "", "", bOrient)

								CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, nBH, nLWL, nLWM, nLWT, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", tCS)

								CreatePartGeoBOM_CreatePart(bWPDesc, bPCode, "Weatherstrip", bBSP, 0, tCS, oWindow, oAssembly, oSegs, oSegs(i), InsCol)

								bPCode = "B5152"

								bBSP = "Wstp Holder"
								nLWL = -1.140625
								nLWT = -1.140625
								nLWM = -nJST
								nBH = -nSHT

								bWPDesc = BOM_CreatePartDescription(bBSP, "", "", bOrient)

								CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, nBH, nLWL, nLWM, nLWT, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", tCS)

								CreatePartGeoBOM_CreatePart(bWPDesc, bPCode, "Weatherstrip", bBSP, 0, tCS, oWindow, oAssembly, oSegs, oSegs(i), InsCol)

							Else
								bPCode = "B5256"
								bBSP = "Wstp Holder / Jamb Cover"
								nLWL = -0.625
								nLWT = -0.625
								nLWM = -nJST
								nBH = -nSHT

								bWPDesc = BOM_CreatePartDescription(bBSP, "", "", bOrient)

								CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, nBH, nLWL, nLWM, nLWT, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", tCS)

								CreatePartGeoBOM_CreatePart(bWPDesc, bPCode, "Weatherstrip", bBSP, 0, tCS, oWindow, oAssembly, oSegs, oSegs(i), InsCol)
							End If

						Else
							' Ultra sides always get B5152, with B5251 added first for XL models.
							' Both use a fixed −1.171875 on nBH and nLWM, and −nSST on the long
							' sides.
							If bModel.Contains("XL") Then
								bPCode = "B5251"
								bBSP = "Water Dam Cap"
								nBH = -1.171875
								nLWM = -1.171875
								nLWL = -nSST
								nLWT = -nSST

								bWPDesc = BOM_CreatePartDescription(bBSP, "", "", bOrient)

								CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, nBH, nLWL, nLWM, nLWT, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", tCS)

								CreatePartGeoBOM_CreatePart(bWPDesc, bPCode, "Weatherstrip", bBSP, 0, tCS, oWindow, oAssembly, oSegs, oSegs(i), InsCol)
							End If

							bPCode = "B5152"
							bBSP = "Wstp Holder"
							nBH = -1.171875
							nLWM = -1.171875
							nLWL = -nSST
							nLWT = -nSST

							bWPDesc = BOM_CreatePartDescription(bBSP, "", "", bOrient)

							CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, nBH, nLWL, nLWM, nLWT, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", tCS)

							CreatePartGeoBOM_CreatePart(bWPDesc, bPCode, "Weatherstrip", bBSP, 0, tCS, oWindow, oAssembly, oSegs, oSegs(i), InsCol)

						End If
					ElseIf bIsClassic Or bIsHeritage Then

						' Classic and Heritage use B5047 on the sill and B5048 elsewhere. Both
						' take 1.04685 off the long sides.
						If bOrient = "Sill" Then
							bPCode = "B5047"
							bBSP = "Sill Weatherstrip"
							nLWL = -1.04685
							nLWT = -1.04685
							nLWM = -nJST
							nBH = -nSHT

							bWPDesc = BOM_CreatePartDescription(bBSP, "", "", bOrient)

							CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, nBH, nLWL, nLWM, nLWT, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", tCS)

							CreatePartGeoBOM_CreatePart(bWPDesc, bPCode, "Weatherstrip", bBSP, 0, tCS, oWindow, oAssembly, oSegs, oSegs(i), InsCol)

						Else
							bPCode = "B5048"
							bBSP = "Head/Side Frame Weatherstrip"
							nBH = -1.25
							nLWM = -1.25
							nLWL = -1.04685
							nLWT = -1.04685

							bWPDesc = BOM_CreatePartDescription(bBSP, "", "", bOrient)

							CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, nBH, nLWL, nLWM, nLWT, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", tCS)

							CreatePartGeoBOM_CreatePart(bWPDesc, bPCode, "Weatherstrip", bBSP, 0, tCS, oWindow, oAssembly, oSegs, oSegs(i), InsCol)

						End If
					End If
				End With
			Next

			If bIsUltra Then

				bPCode = "B5172"
				bBSP = "Frame Weatherstrip"
				' Ultra adds one frame weatherstrip whose cut length is the window's perimeter,
				' rounded before use. Example: width 30 and height 48 give 2 × 30 + 2 × 48 = 156.
				nWSLength = (nW * 2 + nH * 2)
				nWSLength = MathHelpers.Round(nWSLength, 1)
				bWPDesc = BOM_CreatePartDescription(bBSP, "", "", "")
				InsCol.Add(New MultilevelBomInstruction("Cut Length", nWSLength))
				CreatePartByLookup(oAssembly, "Weatherstrip", bPCode, "5142330", bWPDesc, 1, , bBSP, bPGSC, InsCol)


			End If
		End If

		' This runs even when both passes were skipped, so every call ends with the geometry parts
		' combined and the parts list sorted.
		CreatePartGeoBom_CombineGeoBomParts(oAssembly)

		' Sort Parts List created
		oAssembly.Parts.Sort()

	End Sub

#End Region

End Class
