' Builds the bill-of-materials parts for one casement, awning or French casement sash, adding them
' to oAssembly. It reads the window's product, series, operation, hinging, vintage, sash material,
' shape flags, species and colors once, then walks the rotated segments of the window's first
' Glass sub-unit. For each segment, nested Select Case tables choose a wood rail or stile, then
' any interior mull casing, an aluminum cover or cladding, and weatherstrip. Each part is made in
' two calls: CreatePartGeoBOM_GetCompSettings fills oComSettings from the chosen amounts and joint
' types, then CreatePartGeoBOM_CreatePart adds the part with the instructions gathered in
' oMLBOMList. After the loop, CreatePartGeoBom_CombineGeoBomParts runs once on the whole assembly.
Imports WeltaRia
Imports TormeVex
Imports TormeVex.MultilevelBom
Imports WeltaRia.PKLibrary.CSSharedFunctions
Imports WeltaRia.PKLibrary.CommonConstants
Imports WeltaRia.PKLibrary.CSSharedFunctions.MilenixCustomFunction
Partial Public Class BillOfMaterials_Frame_Sash
	Inherits WeltaRia.VSAPKLibrary

#Region "CREATE BOM PARTS FOR A SASH MUNTIN ASSEMBLY BILL OF MATERIALS"

#Region "Archived"

#Region "Keep"

#Region "CREATE NEW SASH BILL OF MATERIALS"
	''' <summary>
	''' The oSegs argument is replaced before it is read, so whatever the caller passes is ignored;
	''' because it is ByVal, the caller's array is not changed either. oAssembly receives the OSM
	''' instructions and every part created here.
	''' </summary>
	Private Sub CreateBOMParts_CasementSash_NEW(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal oSegs() As CompSegment)
		Dim oVSAWindow As VSACommon = oWindow.ParentCommon()
		Dim oComSettings As CompSettings
		Dim oGlazingSeal As AWindow
		' One list feeds every CreatePartGeoBOM_CreatePart call in this method. The code here only
		' adds to it and never makes a new one, so instructions keep accumulating across parts and
		' segments.
		Dim oMLBOMList As New MultilevelBomInstructionList
		Dim oSpeciesFinishColorA As MilenixSpeciesFinishColorInfo
		Dim oSpeciesFinishColorB As MilenixSpeciesFinishColorInfo
		Dim eWindowType As WindowTypes
		Dim sColorCode As String
		Dim sColorAbbreviation As String
		Dim sColorQA As String
		Dim sSashHinging As String
		Dim sSashOperation As String
		Dim sExteriorSpecies As String
		Dim sInteriorSpecies As String
		Dim sExteriorColor As String
		Dim sExteriorColorFinish As String
		Dim sInteriorColor As String
		Dim sFinalColor As String
		Dim sFinishType As String
		Dim sPartNumber As String
		Dim sPartDescription As String
		Dim sPartMaterialType As String
		Dim sPartGroup As String
		Dim sPartGroupDescription As String
		Dim dblExtraBOMLength As Single
		Dim sRailStileHinge As String
		Dim sSashWeatherStrip As String
		Dim sAccessoryA As String
		Dim sBaseGroupNumber As String
		Dim sClassicSeries As Boolean
		Dim sPanelWeatherstrip As String
		Dim GlassWindow As AWindow
		Dim sSashSpacerSystem As String
		Dim sWindowHardwareStyle As String
		Dim bIsHeritageSeries As Boolean
		Dim bIsUltraSeries As Boolean
		Dim bIsRadiusHead As Boolean
		Dim bIsGeometric As Boolean
		Dim bIsRadiusInSquareOut As Boolean
		Dim bIsSegmentInSquareOut As Boolean
		Dim bIsHalfInSquareOut As Boolean
		Dim sShowSquareVS As String
		Dim sPerformance As String
		Dim sProductName As String
		Dim sScreen As String
		Dim sVintage As String
		Dim dblSashOSMWidth As Single
		Dim dblSashOSMHeight As Single
		Dim sSashSegmentOrientation As String
		Dim sAdditionalTenonType As String
		Dim sStartJointType As String
		Dim sEndJointType As String
		Dim dblPartWidth As Single
		Dim dblPartLength As Single
		Dim dblStartWidthAmount As Single
		Dim dblEndWidthAmount As Single
		Dim dblStartHeightAmount As Single
		Dim dblEndHeightAmount As Single
		Dim dblRotatedStartWidthAmount As Single
		Dim dblRotatedEndWidthAmount As Single
		Dim dblRotatedStartHeightAmount As Single
		Dim dblRotatedEndHeightAmount As Single
		Dim sPartPointHeightAdjust As Single
		Dim sPartPointWidthAdjust As Single
		Dim sRotatedPartPointHeightAdjust As Single
		Dim sRotatedPartPointWidthAdjust As Single
		Dim bIsCutToFit As Boolean
		Dim bIsOBL As Boolean
		Dim bIsOBT As Boolean
		Dim bIsJoinedSegment As Boolean

#Region "GET MAIN PART Data Values"
		Dim sProductSequenceCode As String = CSSharedFunctions.CustomString("ReturnProductSequenceCodeSash", oWindow.ParentCommon, oWindow)

		' Exact comparisons on the series name. A window in none of these three series leaves all
		' three flags False and takes the default (Else) branches in the tables below.
		' sClassicSeries is a Boolean despite its prefix.
		bIsHeritageSeries = (oWindow.SeriesName.ToString = "Heritage Series")
		sClassicSeries = (oWindow.SeriesName.ToString = "Classic Series")
		bIsUltraSeries = (oWindow.SeriesName.ToString = "Ultra Series")


		sProductName = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)

		' The Model answer is the operation string that the Select Case tables match, such as
		' "Crank Out", "Push Out", "XL Crank Out" or their "Match ... Profile" forms.
		sSashOperation = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True)
		' "Extruded" or "Clad" decides later which cover part, if any, is added and which
		' weatherstrip part number is used. It also gates the Ultra wood-profile branches.
		sSashSpacerSystem = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material", True)
		' Only checked for the substring "Zone", which makes the whole performance text get
		' appended to each wood part description.
		sPerformance = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True)

		sProductName = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)
		sSashHinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True)
		' Transom and picture units are treated as hinging "S". Every later branch that tests
		' sSashHinging = "S" then applies to them, whatever the Hinging question says.
		If sProductName = "Casement/Awning Transom" Or sProductName = "Casement/Awning Picture" Then
			sSashHinging = "S"
		End If

		' Only substrings of this value are tested below, namely "Single", "Multi", "Multi-Point"
		' and "Euro Hinge", so several hardware names can select the same part.
		sWindowHardwareStyle = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Window Hardware", True)
		sShowSquareVS = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Weatherstrip Color", True)
		sScreen = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen", True)

		' These shape flags are computed once and steer joint types, part choice, rounding groups
		' and the extra radius instructions for every segment.
		bIsRadiusHead = CSSharedFunctions.CC_IsRadiusHead(oWindow)
		bIsGeometric = CSSharedFunctions.CC_IsGeometric(oWindow)
		sVintage = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Vintage", True)
		bIsRadiusInSquareOut = CSSharedFunctions.CC_IsRadiusInSquareOut(oWindow)
		bIsSegmentInSquareOut = CSSharedFunctions.CC_IsSegmentInSquareOut(oWindow)
		bIsHalfInSquareOut = CSSharedFunctions.CC_IsHalfInSquareOut(oWindow)


		' Only the first Glass sub-unit is used. If there is none, GlassWindow stays Nothing, and
		' the GlassWindow.WindowType read below needs a real sub-unit.
		GlassWindow = Nothing
		For Each oGlazingSeal In CommonConstants.FindSubUnits(oWindow, "Glass")
			GlassWindow = oGlazingSeal
			Exit For
		Next
		' Runs before the Instructions lookups below, which read species, exterior color and
		' finish type back from oAssembly.
		AddSpeciesFinishAssemblyInstructions_WindowSash(GlassWindow, oAssembly)

		'Get OSM info
		dblSashOSMWidth = CSSharedFunctions.CustomValue("CalculateSashOSMWidth", oWindow.ParentCommon, oWindow)
		dblSashOSMHeight = CSSharedFunctions.CustomValue("CalculateSashOSMHeight", oWindow.ParentCommon, oWindow)

		' These are stored on the assembly now because dblSashOSMHeight is reused as a per-segment
		' scratch value inside the loop and is overwritten there.
		AddNewAssembyInstruction(oAssembly, "Sash OSM Width", dblSashOSMWidth)
		AddNewAssembyInstruction(oAssembly, "Sash OSM Height", dblSashOSMHeight)



		sInteriorSpecies = GetInstructionValues(oAssembly.Instructions("Interior Species"))
		sExteriorSpecies = GetInstructionValues(oAssembly.Instructions("Exterior Species"))
		sExteriorColor = GetInstructionValues(oAssembly.Instructions("Exterior Color"))
		sFinishType = GetInstructionValues(oAssembly.Instructions("Finish Type"))

		' A is the exterior description and B the interior one. The color code, abbreviation and
		' QA value all come from the exterior, and the wood color comes from the interior finish.
		oSpeciesFinishColorA = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Sash", "Exterior", True)
		oSpeciesFinishColorB = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Sash", "Interior", True)
		sColorCode = oSpeciesFinishColorA.ColorCode
		sColorAbbreviation = oSpeciesFinishColorA.ColorAbbreviation
		sColorQA = oSpeciesFinishColorA.Color_QA
		sInteriorColor = oSpeciesFinishColorB.ColorFinish
		sExteriorColorFinish = oSpeciesFinishColorA.ColorFinish
		sFinalColor = sInteriorColor
		' Heritage Series wood parts carry both finishes. For example, an interior finish "A" and
		' an exterior finish "B" give "A/B"; other series give just "A".
		If oWindow.SeriesName = "Heritage Series" Then
			sFinalColor = sFinalColor & "/" & sExteriorColorFinish
		End If

		sRailStileHinge = ""
		sAccessoryA = ""
		sBaseGroupNumber = ""
		sSashWeatherStrip = ""
		dblExtraBOMLength = 0
		sPanelWeatherstrip = ""
		eWindowType = GlassWindow.WindowType
		' A sash assembly whose first glass has exactly four segments is handed to the segment
		' calculation as a full assembly. Any other count keeps the original window type.
		If eWindowType = WindowTypes.SashAssembly AndAlso GlassWindow.glass.Count > 0 Then
			If GlassWindow.glass(0).GlassSegments.Count = 4 Then
				eWindowType = WindowTypes.SashFullAssembly
			End If
		End If
		' This indexes glass(0) without the Count check above, so the Glass sub-unit must hold at
		' least one glass entry here.
		oSegs = SharedLibrary.CalcComLengthHelpers.CalcCompLengths(SharedLibrary.CalcComLengthHelpers.GetCompSegments(GlassWindow.glass(0).GlassSegments, eWindowType, GlassWindow.Facing), Nothing)

		' For radius-in-square-out sashes, the glass segments are swapped for those of a temporary
		' rectangle-head shape with the same start point, width and height. The sash parts then
		' follow that rectangle-head outline instead of the radius glass.
		If bIsRadiusInSquareOut Then
			Dim GeoShape As GeneralShapeParametric = Nothing
			GeoShape = New GeneralShapeParametric
			Dim NewTempWindow As New WeltaRia.Window()
			GeoShape.Shape = ExtendedShapes.RectangleHead
			GeoShape.StartX = GlassWindow.StartX
			GeoShape.StartY = GlassWindow.StartY
			GeoShape.Width = GlassWindow.Width
			GeoShape.Height = GlassWindow.Height
			GeoShape.GenerateComponentsFromShape()
			NewTempWindow.ADP = GeoShape
			oSegs = SharedLibrary.CalcComLengthHelpers.GetConfigurationsCompSegs(New WindowList(New WeltaRia.Window() {NewTempWindow}), True, True, False)
		End If
		' Both the normal and the replaced segment arrays go through this rotation, and the loop,
		' part creation and symbol lists all use the rotated array.
		oSegs = CSSharedFunctions.RotateCompSegments(oSegs)

		' Starts empty. Every part below is preceded by a CreatePartGeoBOM_GetCompSettings call
		' that receives it before CreatePartGeoBOM_CreatePart uses it.
		oComSettings = Nothing

#Region "Calculate Symbol Start and End Text Values for JT Combine (HD/TD)"
		Dim SymbolStartText As New List(Of String)
		Dim SymbolEndText As New List(Of String)
		' Fills the two lists from the rotated segments. The loop indexes them by iIndex, so they
		' must hold one entry per segment or the lookups throw.
		CreatePartGeoBom_CombineGeoBomParts_GetInfo(oSegs, SymbolStartText, SymbolEndText)
#End Region

		Dim iIndex As Integer

		For iIndex = 0 To oSegs.Length - 1
			Dim oComSeg As CompSegment = oSegs(iIndex)
			Dim sSymbolStartText As String = SymbolStartText(iIndex)
			Dim sSymbolEndText As String = SymbolEndText(iIndex)
			' The tables match only "Head", "Sill", "LeftSide" and "RightSide". Any other
			' orientation matches no Case and keeps the defaults set below.
			sSashSegmentOrientation = oComSeg.Orientation.ToString

			' Every amount is zeroed per segment. Within one iteration the wood, cover and
			' weatherstrip blocks each overwrite only some of them, so without this reset a
			' previous segment's values would reach this segment's first part.
			sAdditionalTenonType = ""
			dblStartWidthAmount = 0
			dblEndWidthAmount = 0
			dblStartHeightAmount = 0
			dblEndHeightAmount = 0
			dblRotatedStartWidthAmount = 0
			dblRotatedEndWidthAmount = 0
			dblRotatedStartHeightAmount = 0
			dblRotatedEndHeightAmount = 0
			sPartPointHeightAdjust = 0
			sPartPointWidthAdjust = 0
			sRotatedPartPointHeightAdjust = 0
			sRotatedPartPointWidthAdjust = 0

			' "SD" is the default joint at both ends. Geometric sashes use blank joint types, and
			' because the cut-to-fit branches only turn "SD" into "T", geometric joints stay blank
			' there too.
			sStartJointType = "SD"
			sEndJointType = "SD"
			If bIsGeometric Then
				sStartJointType = ""
				sEndJointType = ""
			End If

			'Start with Defaults. OverRide with Logic below
			dblPartWidth = 1.281
			' These are the fallbacks when no table row matches, for example an operation the
			' current product's table does not list. Such a part is created as 9998, 1.281 wide,
			' not cut-to-fit.
			sPartNumber = "9998"
			dblPartLength = 0
			' This is now a scratch value, not the OSM height already stored on the assembly.
			dblSashOSMHeight = 0
			bIsCutToFit = False

			' Every product other than French Casement and Awnings, including the transom and
			' picture units, uses this first table, which also accepts the "Match ... Profile"
			' operations.
			If sProductName <> "French Casement" And sProductName <> "Awnings" Then
				Select Case sSashOperation
					Case "Crank Out", "Match Crank Out Profile"
						' Ultra extruded crank-out with a vintage that is neither "#106" nor "Lock
						' Box" gives a cut-to-fit part. Here the width is 1.625, the length is
						' 1.625 + 0.125 = 1.75, and the scratch height is 1.75 - 1.734375 =
						' 0.015625, which becomes the rails' end width and end height.
						If bIsUltraSeries And sVintage.Contains("#106") = False And sVintage <> "Lock Box" And sSashSpacerSystem = "Extruded" Then
							dblPartWidth = 1.625
							dblPartLength = dblPartWidth + 0.125
							dblSashOSMHeight = dblPartLength - 1.734375
							dblStartWidthAmount = dblPartWidth
							dblEndWidthAmount = dblPartWidth
							dblStartHeightAmount = dblPartWidth
							dblEndHeightAmount = dblPartWidth
							dblRotatedStartWidthAmount = dblPartLength
							dblRotatedEndWidthAmount = dblPartLength
							dblRotatedStartHeightAmount = dblPartLength
							dblRotatedEndHeightAmount = dblPartLength
							Select Case sSashSegmentOrientation
								Case "Head", "Sill"
									' For geometric sashes, "S" hinging makes both rails 1071.
									' Otherwise only the head is 1071 and the sill is 1070.
									' Non-geometric rails are always 1070.
									If bIsGeometric Then
										If sSashHinging = "S" Then
											sPartNumber = "1071"
										Else
											If sSashSegmentOrientation = "Head" Then
												sPartNumber = "1071"
											Else
												sPartNumber = "1070"
											End If
										End If
									Else
										sPartNumber = "1070"
									End If
									dblEndWidthAmount = dblSashOSMHeight
									dblEndHeightAmount = dblSashOSMHeight
								Case "LeftSide", "RightSide"
									sPartNumber = "1071"
									' When oWindow.Shape equals 8, the stiles take the rail part
									' 1070 instead of 1071.
									If oWindow.Shape = 8 Then
										sPartNumber = "1070"
									End If
							End Select
							' With cut-to-fit set, the settings call later passes the separate
							' start and end amounts, joint types and point adjustments, not the
							' part width four times.
							bIsCutToFit = True
						ElseIf (bIsUltraSeries Or sClassicSeries) And (sVintage.Contains("#106") Or sVintage = "Lock Box") And bIsRadiusHead And sSashHinging = "S" And sSashSpacerSystem = "Extruded" Then
							Select Case sSashSegmentOrientation
								Case "Head", "Sill", "LeftSide", "RightSide"
									sPartNumber = "1874"
									dblPartWidth = 1.28125
									' These branches are not cut-to-fit, so only the part width
									' and these rotated amounts reach the settings call. Start
									' rotated amounts are larger than end ones here.
									dblRotatedStartWidthAmount = 2.316
									dblRotatedEndWidthAmount = 1.7890625
									dblRotatedStartHeightAmount = 2.316
									dblRotatedEndHeightAmount = 1.7890625
							End Select
						ElseIf bIsUltraSeries And (sVintage.Contains("#106") Or sVintage = "Lock Box") And sSashSpacerSystem = "Extruded" Then
							Select Case sSashSegmentOrientation
								Case "Head", "Sill", "LeftSide", "RightSide"
									sPartNumber = "1875"
									dblPartWidth = 1.28125
									dblRotatedStartWidthAmount = 1.40625
									dblRotatedEndWidthAmount = 1.390625
									dblRotatedStartHeightAmount = 1.40625
									dblRotatedEndHeightAmount = 1.390625
							End Select
						Else
							' Default crank-out profile: the width is 1.90625 and the length is
							' 1.90625 - 0.5 = 1.40625. "SD" joints become "T", and both point
							' width adjustments are -0.015625.
							bIsCutToFit = True
							If sStartJointType = "SD" Then sStartJointType = "T"
							If sEndJointType = "SD" Then sEndJointType = "T"
							sPartNumber = "1000"
							dblPartWidth = 1.90625
							dblPartLength = dblPartWidth - 0.5
							dblStartWidthAmount = dblPartWidth
							dblEndWidthAmount = dblPartWidth
							dblStartHeightAmount = dblPartWidth
							dblEndHeightAmount = dblPartWidth
							dblRotatedStartWidthAmount = dblPartLength
							dblRotatedEndWidthAmount = dblPartLength
							dblRotatedStartHeightAmount = dblPartLength
							dblRotatedEndHeightAmount = dblPartLength
							sPartPointHeightAdjust = 0
							sPartPointWidthAdjust = -0.015625
							sRotatedPartPointHeightAdjust = 0
							sRotatedPartPointWidthAdjust = -0.015625
							' A segment-in-square-out head moves its point width adjustment to
							' 0.625 - 1.90625 = -1.28125, for both the normal and the rotated
							' point.
							If bIsSegmentInSquareOut Then
								If sSashSegmentOrientation = "Head" Then
									sPartPointWidthAdjust = 0.625 - dblPartWidth
									sRotatedPartPointWidthAdjust = sPartPointWidthAdjust
								End If
							End If
						End If
					' On Ultra push-out rails, the tenon depends on hinging. "S" or Single
					' hardware gives "RL"; "L" gives "TLBR" on the head and "TRBL" on the sill,
					' and "R" gives the mirror of that. Any other hinging leaves the tenon blank,
					' so it later defaults to "RL" with zero rotated end amounts.
					Case "Push Out", "Match Push Out Profile"
						If bIsUltraSeries Then
							Select Case sSashSegmentOrientation
								Case "Head"
									sPartNumber = "1232"
									dblPartWidth = 2
									If sSashHinging = "S" Or sWindowHardwareStyle.Contains("Single") Then
										sAdditionalTenonType = "RL"
										dblRotatedEndWidthAmount = 2.109375
										dblRotatedEndHeightAmount = 2.109375
									ElseIf sSashHinging = "L" Then
										sAdditionalTenonType = "TLBR"
										dblRotatedEndWidthAmount = 1.25
										dblRotatedEndHeightAmount = 2.109375
									ElseIf sSashHinging = "R" Then
										sAdditionalTenonType = "TRBL"
										dblRotatedEndWidthAmount = 2.109375
										dblRotatedEndHeightAmount = 1.25
									End If
								Case "Sill"
									sPartNumber = "1232"
									dblPartWidth = 2
									If sSashHinging = "S" Or sWindowHardwareStyle.Contains("Single") Then
										sAdditionalTenonType = "RL"
										dblRotatedEndWidthAmount = 2.109375
										dblRotatedEndHeightAmount = 2.109375
									ElseIf sSashHinging = "L" Then
										sAdditionalTenonType = "TRBL"
										dblRotatedEndWidthAmount = 2.109375
										dblRotatedEndHeightAmount = 1.25
									ElseIf sSashHinging = "R" Then
										sAdditionalTenonType = "TLBR"
										dblRotatedEndWidthAmount = 1.25
										dblRotatedEndHeightAmount = 2.109375
									End If
								Case "LeftSide"
									sPartNumber = "1233"
									' Inside this Case the orientation is always "LeftSide", so
									' this reduces to: hinging "L", hinging "S" or Single hardware
									' gives 1236, otherwise 1233. Radius heads with Multi-Point
									' hardware then switch to 1232.
									If (sSashHinging = "L" And sSashSegmentOrientation = "LeftSide") Or (sSashHinging = "R" And sSashSegmentOrientation = "RightSide") Or sSashHinging = "S" Or sWindowHardwareStyle.Contains("Single") Then
										sPartNumber = "1236"
										If bIsRadiusHead And sWindowHardwareStyle.Contains("Multi-Point") Then
											sPartNumber = "1232"
										End If
									End If
									dblPartWidth = 2
									dblRotatedStartWidthAmount = 2.125
									dblRotatedStartHeightAmount = 2.125
								Case "RightSide"
									sPartNumber = "1233"
									' Inside this Case the orientation is always "RightSide", so
									' hinging "R", hinging "S" or Single hardware gives 1236,
									' otherwise 1233. Radius heads with Multi-Point hardware
									' switch to 1232.
									If (sSashHinging = "L" And sSashSegmentOrientation = "LeftSide") Or (sSashHinging = "R" And sSashSegmentOrientation = "RightSide") Or sSashHinging = "S" Or sWindowHardwareStyle.Contains("Single") Then
										sPartNumber = "1236"
										If bIsRadiusHead And sWindowHardwareStyle.Contains("Multi-Point") Then
											sPartNumber = "1232"
										End If
									End If
									dblPartWidth = 2
									dblRotatedStartWidthAmount = 2.125
									dblRotatedStartHeightAmount = 2.125
							End Select
						Else
							bIsCutToFit = True
							If sStartJointType = "SD" Then sStartJointType = "T"
							If sEndJointType = "SD" Then sEndJointType = "T"
							' Without Single hardware, "R" hinging sets bIsOBL and "L" hinging
							' sets bIsOBT. These two flags are only assigned in this branch, and
							' the assignment always happens before they are read.
							bIsOBL = ((Not sWindowHardwareStyle.Contains("Single")) And sSashHinging = "R")
							bIsOBT = ((Not sWindowHardwareStyle.Contains("Single")) And sSashHinging = "L")

							' The stile on the bIsOBL left side or the bIsOBT right side becomes
							' 1217; every other segment is 1219.
							sPartNumber = "1219"
							If (bIsOBL And sSashSegmentOrientation = "LeftSide") Or (bIsOBT And sSashSegmentOrientation = "RightSide") Then
								sPartNumber = "1217"
							End If
							dblPartWidth = 2.625
							dblPartLength = dblPartWidth - 0.5
							dblStartWidthAmount = dblPartWidth
							dblEndWidthAmount = dblPartWidth
							dblStartHeightAmount = dblPartWidth
							dblEndHeightAmount = dblPartWidth
							dblRotatedStartWidthAmount = dblPartLength
							dblRotatedEndWidthAmount = dblPartLength
							dblRotatedStartHeightAmount = dblPartLength
							dblRotatedEndHeightAmount = dblPartLength
							sPartPointHeightAdjust = 0
							' The width is 2.625 and the length is 2.125. Both point width
							' adjustments are 2.609375 - 2.625 = -0.015625. bIsOBL changes only
							' the normal adjustment, and bIsOBT only the rotated one, to 1.75 -
							' 2.625 = -0.875.
							sPartPointWidthAdjust = 2.609375 - dblPartWidth
							sRotatedPartPointHeightAdjust = 0
							sRotatedPartPointWidthAdjust = 2.609375 - dblPartWidth
							If bIsOBL Then
								sPartPointWidthAdjust = 1.75 - dblPartWidth
							End If
							If bIsOBT Then
								sRotatedPartPointWidthAdjust = 1.75 - dblPartWidth
							End If
							' The first match wins. A segment-in-square-out head only gets its
							' point shift (-1.99 ≈ 0.625 - 2.625) and keeps a blank tenon, which
							' later becomes "RL". Stiles get "ST". Rails get "TLBR" or "TRBL" from
							' the flags, or "RL" when neither flag is set.
							If bIsSegmentInSquareOut And sSashSegmentOrientation = "Head" Then
								sPartPointWidthAdjust = 0.625 - dblPartWidth
								sRotatedPartPointWidthAdjust = sPartPointWidthAdjust
							ElseIf sSashSegmentOrientation.Contains("Side") Then
								sAdditionalTenonType = "ST"
							ElseIf (sSashSegmentOrientation = "Head" And bIsOBT) Or (sSashSegmentOrientation = "Sill" And bIsOBL) Then
								sAdditionalTenonType = "TLBR"
							ElseIf (sSashSegmentOrientation = "Head" And bIsOBL) Or (sSashSegmentOrientation = "Sill" And bIsOBT) Then
								sAdditionalTenonType = "TRBL"
							ElseIf sSashSegmentOrientation = "Head" Or sSashSegmentOrientation = "Sill" Then
								sAdditionalTenonType = "RL"
							End If
						End If
					Case "XL Crank Out", "Match XL Crank Out Profile"
						' An XL radius head is cut-to-fit part 6001 with length 1.75. Its point
						' width adjustment is -(1.625 - 1.344) = -0.281, and "SD" joints become
						' "T".
						If bIsRadiusHead Then
							sPartNumber = "6001"
							dblPartWidth = 1.625
							dblPartLength = dblPartWidth + 0.125
							dblStartWidthAmount = dblPartWidth
							dblEndWidthAmount = dblPartWidth
							dblStartHeightAmount = dblPartWidth
							dblEndHeightAmount = dblPartWidth
							dblRotatedStartWidthAmount = dblPartLength
							dblRotatedEndWidthAmount = dblPartLength
							dblRotatedStartHeightAmount = dblPartLength
							dblRotatedEndHeightAmount = dblPartLength
							sPartPointHeightAdjust = 0
							sPartPointWidthAdjust = -(dblPartWidth - 1.344)
							sRotatedPartPointHeightAdjust = 0
							sRotatedPartPointWidthAdjust = -(dblPartWidth - 1.344)
							bIsCutToFit = True
							If sStartJointType = "SD" Then sStartJointType = "T"
							If sEndJointType = "SD" Then sEndJointType = "T"
						Else
							Select Case sSashSegmentOrientation
								Case "Head", "Sill"
									sPartNumber = "1122"
									dblPartWidth = 1.625
									dblRotatedEndWidthAmount = 1.28125
									dblRotatedEndHeightAmount = 1.28125
								Case "LeftSide", "RightSide"
									sPartNumber = "1088"
									' Euro Hinge hardware swaps the XL stile from 1088 to 1084.
									' The rails stay 1122 either way.
									If sWindowHardwareStyle.Contains("Euro Hinge") Then sPartNumber = "1084"
									dblPartWidth = 1.625
									dblRotatedStartWidthAmount = 1.75
									dblRotatedStartHeightAmount = 1.75
							End Select
						End If
					Case "EP Crank Out", "Match EP Crank Out Profile"
						Select Case sSashSegmentOrientation
							Case "Head", "Sill"
								sPartNumber = "1084"
								dblPartWidth = 1.625
								dblRotatedEndWidthAmount = 1.453125
								dblRotatedEndHeightAmount = 1.453125
							Case "LeftSide", "RightSide"
								sPartNumber = "1084"
								dblPartWidth = 1.625
								dblRotatedStartWidthAmount = 1.75
								dblRotatedStartHeightAmount = 1.75
						End Select
					Case "EP Push Out", "Match EP Push Out Profile"
						Select Case sSashSegmentOrientation
							Case "Head", "Sill"
								sPartNumber = "1110"
								dblPartWidth = 2
								dblRotatedEndWidthAmount = 1.828125
								dblRotatedEndHeightAmount = 1.828125
							Case "LeftSide", "RightSide"
								sPartNumber = "1111"
								dblPartWidth = 2
								' The orientation test inside this Case reduces to: the hinge-side
								' stile, hinging "S" or Single hardware gives 1110, and the other
								' stile stays 1111.
								If (sSashHinging = "L" And sSashSegmentOrientation = "LeftSide") Or (sSashHinging = "R" And sSashSegmentOrientation = "RightSide") Or sSashHinging = "S" Or sWindowHardwareStyle.Contains("Single") Then
									sPartNumber = "1110"
								End If
								dblRotatedStartWidthAmount = 2.125
								dblRotatedStartHeightAmount = 2.125
						End Select
				End Select
			ElseIf sProductName = "Awnings" Then
				Select Case sSashOperation
					Case "Crank Out"
						If bIsUltraSeries And sVintage.Contains("#106") = False And sVintage <> "Lock Box" And sSashSpacerSystem = "Extruded" Then
							Select Case sSashSegmentOrientation
								Case "Head", "Sill"
									sPartNumber = "1070"
									dblPartWidth = 1.625
									dblRotatedEndWidthAmount = 1.734375
									dblRotatedEndHeightAmount = 1.734375
								Case "LeftSide", "RightSide"
									sPartNumber = "1071"
									dblPartWidth = 1.625
									dblRotatedStartWidthAmount = 1.75
									dblRotatedEndWidthAmount = 1.390625
									dblRotatedStartHeightAmount = 1.75
									dblRotatedEndHeightAmount = 1.390625
							End Select
						ElseIf bIsUltraSeries And (sVintage.Contains("#106") Or sVintage = "Lock Box") And sSashSpacerSystem = "Extruded" Then
							Select Case sSashSegmentOrientation
								Case "Head", "Sill", "LeftSide", "RightSide"
									sPartNumber = "1875"
									dblPartWidth = 1.28125
									dblRotatedStartWidthAmount = 1.40625
									dblRotatedEndWidthAmount = 1.390625
									dblRotatedStartHeightAmount = 1.40625
									dblRotatedEndHeightAmount = 1.390625
							End Select
						Else
							Select Case sSashSegmentOrientation
								Case "Head", "Sill", "LeftSide", "RightSide"
									sPartNumber = "1000"
									dblPartWidth = 1.90625
									dblRotatedStartWidthAmount = 1.40625
									dblRotatedEndWidthAmount = 1.390625
									dblRotatedStartHeightAmount = 1.40625
									dblRotatedEndHeightAmount = 1.390625
							End Select
						End If
					Case "Push Out"
						If bIsUltraSeries Then
							Select Case sSashSegmentOrientation
								Case "Sill"
									sPartNumber = "1232"
									' An Ultra push-out awning sill becomes 1233 for any hardware
									' containing "Multi"; the head always stays 1232.
									If sWindowHardwareStyle.Contains("Multi") Then
										sPartNumber = "1233"
									End If
									sAdditionalTenonType = "RL"
									dblPartWidth = 2
									dblRotatedEndWidthAmount = 2.109375
									dblRotatedEndHeightAmount = 2.109375
								Case "Head"
									sPartNumber = "1232"
									sAdditionalTenonType = "RL"
									dblPartWidth = 2
									dblRotatedEndWidthAmount = 2.109375
									dblRotatedEndHeightAmount = 2.109375
								Case "LeftSide"
									sPartNumber = "1232"
									' Stiles become 1236 only for "S" hinging. The tenon is "ST"
									' for "S" or Single hardware and "TRBL" otherwise, on both
									' sides.
									If sSashHinging = "S" Then
										sPartNumber = "1236"
									End If
									dblPartWidth = 2
									If sSashHinging = "S" Or sWindowHardwareStyle.Contains("Single") Then
										sAdditionalTenonType = "ST"
										dblRotatedStartWidthAmount = 2.125
										dblRotatedStartHeightAmount = 2.125
									Else
										sAdditionalTenonType = "TRBL"
										dblRotatedStartWidthAmount = 2.125
										dblRotatedStartHeightAmount = 2.125
									End If
								Case "RightSide"
									sPartNumber = "1232"
									If sSashHinging = "S" Then
										sPartNumber = "1236"
									End If
									dblPartWidth = 2
									If sSashHinging = "S" Or sWindowHardwareStyle.Contains("Single") Then
										sAdditionalTenonType = "ST"
										dblRotatedStartWidthAmount = 2.125
										dblRotatedStartHeightAmount = 2.125
									Else
										sAdditionalTenonType = "TRBL"
										dblRotatedStartWidthAmount = 2.125
										dblRotatedStartHeightAmount = 2.125
									End If
							End Select
						Else
							Select Case sSashSegmentOrientation
								Case "Sill"
									sPartNumber = "1219"
									' A non-Ultra push-out sill with hardware containing "Multi"
									' becomes 1217. Unlike the Ultra table, the non-Single stile
									' tenon is "TRBL" on the left and "TLBR" on the right.
									If sWindowHardwareStyle.Contains("Multi") Then
										sPartNumber = "1217"
									End If
									sAdditionalTenonType = "RL"
									dblPartWidth = 2.625
									dblRotatedEndWidthAmount = 2.109375
									dblRotatedEndHeightAmount = 2.109375
								Case "Head"
									sPartNumber = "1219"
									sAdditionalTenonType = "RL"
									dblPartWidth = 2.625
									dblRotatedEndWidthAmount = 2.109375
									dblRotatedEndHeightAmount = 2.109375
								Case "LeftSide"
									sPartNumber = "1219"
									dblPartWidth = 2.625
									If sSashHinging = "S" Or sWindowHardwareStyle.Contains("Single") Then
										sAdditionalTenonType = "ST"
										dblRotatedStartWidthAmount = 2.125
										dblRotatedStartHeightAmount = 2.125
									Else
										sAdditionalTenonType = "TRBL"
										dblRotatedStartWidthAmount = 2.125
										dblRotatedStartHeightAmount = 2.125
									End If
								Case "RightSide"
									sPartNumber = "1219"
									dblPartWidth = 2.625
									If sSashHinging = "S" Or sWindowHardwareStyle.Contains("Single") Then
										sAdditionalTenonType = "ST"
										dblRotatedStartWidthAmount = 2.125
										dblRotatedStartHeightAmount = 2.125
									Else
										sAdditionalTenonType = "TLBR"
										dblRotatedStartWidthAmount = 2.125
										dblRotatedStartHeightAmount = 2.125
									End If
							End Select
						End If
					Case "XL Crank Out"
						Select Case sSashSegmentOrientation
							Case "Head", "Sill"
								sPartNumber = "1088"
								dblPartWidth = 1.625
								dblRotatedEndWidthAmount = 1.28125
								dblRotatedEndHeightAmount = 1.28125
							Case "LeftSide", "RightSide"
								sPartNumber = "1088"
								dblPartWidth = 1.625
								dblRotatedStartWidthAmount = 1.75
								dblRotatedStartHeightAmount = 1.75
						End Select
					Case "EP Crank Out"
						Select Case sSashSegmentOrientation
							Case "Head", "Sill"
								sPartNumber = "1084"
								dblPartWidth = 1.625
								dblRotatedEndWidthAmount = 1.453125
								dblRotatedEndHeightAmount = 1.453125
							Case "LeftSide", "RightSide"
								sPartNumber = "1084"
								dblPartWidth = 1.625
								dblRotatedStartWidthAmount = 1.75
								dblRotatedStartHeightAmount = 1.75
						End Select
					Case "EP Push Out"
						Select Case sSashSegmentOrientation
							Case "Sill"
								sPartNumber = "1110"
								If sWindowHardwareStyle.Contains("Multi") Then
									sPartNumber = "1111"
								End If
								sAdditionalTenonType = "RL"
								dblPartWidth = 2
								dblRotatedEndWidthAmount = 1.828125
								dblRotatedEndHeightAmount = 1.828125
							Case "Head"
								sPartNumber = "1110"
								sAdditionalTenonType = "RL"
								dblPartWidth = 2
								dblRotatedEndWidthAmount = 1.828125
								dblRotatedEndHeightAmount = 1.828125
							Case "LeftSide", "RightSide"
								sPartNumber = "1110"
								sAdditionalTenonType = "ST"
								dblPartWidth = 2
								dblRotatedStartWidthAmount = 2.125
								dblRotatedStartHeightAmount = 2.125
						End Select
				End Select

			ElseIf sProductName = "French Casement" Then
				' On French casements, 0.0625 is taken off the meeting-side values. For example,
				' the left sash's right stile is 2.237 - 0.0625 = 2.1745 wide. The tables key on
				' oAssembly.Name being exactly "Sash - Left" or "Sash - Right"; any other name
				' keeps the defaults.
				Dim dblAddAmount As Single = 0.0625
				Select Case sSashOperation
					Case "Crank Out"
						' Unlike the other crank-out tables, this condition does not exclude "Lock
						' Box", so an Ultra extruded Lock Box French casement takes the 1070, 1071
						' and 1069 profiles.
						If bIsUltraSeries And sVintage.Contains("#106") = False And sSashSpacerSystem = "Extruded" Then
							If oAssembly.Name = "Sash - Left" Then
								Select Case sSashSegmentOrientation
									Case "Head", "Sill"
										sPartNumber = "1070"
										dblPartWidth = 1.625
										dblRotatedEndWidthAmount = 1.734375
										dblRotatedEndHeightAmount = 1.265625 - dblAddAmount
									Case "LeftSide"
										sPartNumber = "1071"
										dblPartWidth = 1.625
										dblRotatedStartWidthAmount = 1.75
										dblRotatedStartHeightAmount = 1.75
									Case "RightSide"
										sPartNumber = "1069"
										dblPartWidth = 2.237 - dblAddAmount
										dblRotatedStartWidthAmount = 1.75
										dblRotatedStartHeightAmount = 1.75
								End Select
							ElseIf oAssembly.Name = "Sash - Right" Then
								Select Case sSashSegmentOrientation
									Case "Head", "Sill"
										sPartNumber = "1070"
										dblPartWidth = 1.625
										dblRotatedEndWidthAmount = 1.453125 - dblAddAmount
										dblRotatedEndHeightAmount = 1.734375
									Case "LeftSide"
										sPartNumber = "1068"
										dblPartWidth = 1.625 - dblAddAmount
										dblRotatedStartWidthAmount = 1.75
										dblRotatedStartHeightAmount = 1.75
									Case "RightSide"
										sPartNumber = "1071"
										dblPartWidth = 1.625
										dblRotatedStartWidthAmount = 1.75
										dblRotatedStartHeightAmount = 1.75
								End Select
							End If
						Else
							If oAssembly.Name = "Sash - Left" Then
								Select Case sSashSegmentOrientation
									Case "Head", "Sill"
										sPartNumber = "1000"
										dblPartWidth = 1.90625
										dblRotatedEndWidthAmount = 1.40625
										dblRotatedEndHeightAmount = 1.40625 - dblAddAmount
									Case "LeftSide"
										sPartNumber = "1000"
										dblPartWidth = 1.90625
										dblRotatedStartWidthAmount = 1.40625
										dblRotatedStartHeightAmount = 1.40625
									Case "RightSide"
										sPartNumber = "1011"
										dblPartWidth = 2.518 - dblAddAmount
										dblRotatedStartWidthAmount = 1.40625
										dblRotatedStartHeightAmount = 1.40625
								End Select
							ElseIf oAssembly.Name = "Sash - Right" Then
								Select Case sSashSegmentOrientation
									Case "Head", "Sill"
										sPartNumber = "1000"
										dblPartWidth = 1.90625
										dblRotatedEndWidthAmount = 1.40625 - dblAddAmount
										dblRotatedEndHeightAmount = 1.40625
									Case "LeftSide"
										sPartNumber = "1007"
										dblPartWidth = 1.90625 - dblAddAmount
										dblRotatedStartWidthAmount = 1.40625
										dblRotatedStartHeightAmount = 1.40625
									Case "RightSide"
										sPartNumber = "1000"
										dblPartWidth = 1.625
										dblRotatedStartWidthAmount = 1.40625
										dblRotatedStartHeightAmount = 1.40625
								End Select
							End If
						End If
					Case "Push Out"
						If bIsUltraSeries Then
							If oAssembly.Name = "Sash - Left" Then
								Select Case sSashSegmentOrientation
									Case "Head", "Sill"
										sPartNumber = "1232"
										dblPartWidth = 2
										dblRotatedEndWidthAmount = 1.8828125
										dblRotatedEndHeightAmount = 1.8828125 - dblAddAmount
									Case "LeftSide"
										sPartNumber = "1236"
										dblPartWidth = 2
										dblRotatedStartWidthAmount = 2.125
										dblRotatedStartHeightAmount = 2.125
									Case "RightSide"
										sPartNumber = "1235"
										dblPartWidth = 2.612 - dblAddAmount
										dblRotatedStartWidthAmount = 2.125
										dblRotatedStartHeightAmount = 2.125
								End Select
							ElseIf oAssembly.Name = "Sash - Right" Then
								Select Case sSashSegmentOrientation
									Case "Head", "Sill"
										sPartNumber = "1232"
										dblPartWidth = 2
										dblRotatedEndWidthAmount = 1.9765625 - dblAddAmount
										dblRotatedEndHeightAmount = 1.9765625
									Case "LeftSide"
										sPartNumber = "1234"
										dblPartWidth = 2.0 - dblAddAmount
										dblRotatedStartWidthAmount = 2.125
										dblRotatedStartHeightAmount = 2.125
									Case "RightSide"
										sPartNumber = "1236"
										dblPartWidth = 2
										dblRotatedStartWidthAmount = 2.125
										dblRotatedStartHeightAmount = 2.125
								End Select
							End If
						Else
							If oAssembly.Name = "Sash - Left" Then
								Select Case sSashSegmentOrientation
									Case "Head", "Sill"
										sPartNumber = "1219"
										dblPartWidth = 2.625
										dblRotatedEndWidthAmount = 2.109375
										dblRotatedEndHeightAmount = 1.65625 - dblAddAmount
									Case "LeftSide"
										sPartNumber = "1219"
										dblPartWidth = 2.625
										dblRotatedStartWidthAmount = 2.125
										dblRotatedStartHeightAmount = 2.125
									Case "RightSide"
										sPartNumber = "1229"
										dblPartWidth = 3.237 - dblAddAmount
										dblRotatedStartWidthAmount = 2.125
										dblRotatedStartHeightAmount = 2.125
								End Select
							ElseIf oAssembly.Name = "Sash - Right" Then
								Select Case sSashSegmentOrientation
									Case "Head", "Sill"
										sPartNumber = "1219"
										dblPartWidth = 2.625
										dblRotatedEndWidthAmount = 1.828125 - dblAddAmount
										dblRotatedEndHeightAmount = 2.109375
									Case "LeftSide"
										sPartNumber = "1230"
										dblPartWidth = 2.625 - dblAddAmount
										dblRotatedStartWidthAmount = 2.125
										dblRotatedStartHeightAmount = 2.125
									Case "RightSide"
										sPartNumber = "1219"
										dblPartWidth = 1.625
										dblRotatedStartWidthAmount = 2.125
										dblRotatedStartHeightAmount = 2.125
								End Select
							End If
						End If
				End Select

				' Any tenon chosen in the tables is replaced here. The prefix is "C" unless the
				' assembly name contains "Right", which gives "P"; heads then add "TR", sills add
				' "BR", and stiles become "ST". For example, the right sash head gives "PTR".
				sAdditionalTenonType = "C"
				If oAssembly.Name.Contains("Right") Then
					sAdditionalTenonType = "P"
				End If

				If sSashSegmentOrientation.Contains("Head") Then
					sAdditionalTenonType = sAdditionalTenonType & "TR"
				Else
					If sSashSegmentOrientation.Contains("Sill") Then
						sAdditionalTenonType = sAdditionalTenonType & "BR"
					End If
				End If
				If sSashSegmentOrientation.Contains("Side") Then
					sAdditionalTenonType = "ST"
				End If
			End If
#End Region

			' Rails and stiles left with a blank tenon by the tables get "RL" or "ST" here, so the
			' Tenon Type instruction is never blank for these four orientations.
			Select Case sSashSegmentOrientation
				Case "Head", "Sill"
					sPartGroup = "Rail"
					If sAdditionalTenonType = "" Then sAdditionalTenonType = "RL"
				Case "LeftSide", "RightSide"
					sPartGroup = "Stile"
					If sAdditionalTenonType = "" Then sAdditionalTenonType = "ST"
			End Select

			sPartGroupDescription = sPartGroup

			' French casement descriptions replace plain Rail or Stile. For example, "PTR" becomes
			' "Primary Top Rail", and the left sash's right stile becomes "Secondary Meeting
			' Stile".
			If sProductName = "French Casement" Then
				If sAdditionalTenonType = "CTR" Then sPartGroupDescription = "Secondary Top Rail"
				If sAdditionalTenonType = "CBR" Then sPartGroupDescription = "Secondary Bottom Rail"
				If sAdditionalTenonType = "PTR" Then sPartGroupDescription = "Primary Top Rail"
				If sAdditionalTenonType = "PBR" Then sPartGroupDescription = "Primary Bottom Rail"
				If sAdditionalTenonType = "ST" And oAssembly.Name.Contains("Left") And sSashSegmentOrientation = "LeftSide" Then sPartGroupDescription = "Hinge Stile"
				If sAdditionalTenonType = "ST" And oAssembly.Name.Contains("Left") And sSashSegmentOrientation = "RightSide" Then sPartGroupDescription = "Secondary Meeting Stile"
				If sAdditionalTenonType = "ST" And oAssembly.Name.Contains("Right") And sSashSegmentOrientation = "LeftSide" Then sPartGroupDescription = "Primary Meeting Stile"
				If sAdditionalTenonType = "ST" And oAssembly.Name.Contains("Right") And sSashSegmentOrientation = "RightSide" Then sPartGroupDescription = "Hinge Stile"
			End If

			sPartDescription = BOM_CreatePartDescription(sPartGroupDescription, sInteriorSpecies, "", sSashSegmentOrientation, True)
			' The whole performance value is appended, so a value such as "X Zone" yields
			' "<description> X Zone".
			If sPerformance.Contains("Zone") Then sPartDescription = sPartDescription & " " & sPerformance

#Region "Add MLBOM Instructions"
			oMLBOMList.Add(New MultilevelBomInstruction("Part Width", dblPartWidth))
			oMLBOMList.Add(New MultilevelBomInstruction("Tenon Type", sAdditionalTenonType))
			oMLBOMList.Add(New MultilevelBomInstruction("Interior Species", sInteriorSpecies))
			' This test does not check the product, so any assembly named "Sash - Left" with an
			' Ultra crank-out sill gets Hard Maple as its exterior species.
			If oAssembly.Name = "Sash - Left" And bIsUltraSeries And sSashOperation = "Crank Out" And sSashSegmentOrientation = "Sill" Then
				oMLBOMList.Add(New MultilevelBomInstruction("Exterior Species", "Hard Maple"))
			Else
				oMLBOMList.Add(New MultilevelBomInstruction("Exterior Species", sExteriorSpecies))
			End If

			oMLBOMList.Add(New MultilevelBomInstruction("Color", sFinalColor))
			' The geometric extruded rounding group takes precedence. Otherwise only the stiles of
			' segment-in-square-out sashes get the numeric group 6.
			If bIsGeometric And sSashSpacerSystem = "Extruded" Then
				oMLBOMList.Add(New MultilevelBomInstruction("Wood/Extrusion Length Rounding Group", "Geometric Ultra Sash"))
			ElseIf bIsSegmentInSquareOut And sPartGroup = "Stile" Then
				oMLBOMList.Add(New MultilevelBomInstruction("Wood/Extrusion Length Rounding Group", 6))
			End If
			' The wood part carries this segment's end symbol text as its join index, while the
			' cover part further down carries the start symbol text.
			If sSymbolEndText <> "" Then
				oMLBOMList.Add(New MultilevelBomInstruction("GeoBomSegJoinCWIndex", sSymbolEndText))
			End If
#End Region

			' Non-cut-to-fit parts pass the part width as all four start and end amounts, blank
			' joint types and no point adjustments, leaving only the rotated amounts from the
			' tables.
			If bIsCutToFit Then
				CreatePartGeoBOM_GetCompSettings(dblStartWidthAmount, dblEndWidthAmount, dblStartHeightAmount, dblEndHeightAmount, dblRotatedStartWidthAmount, dblRotatedEndWidthAmount, dblRotatedStartHeightAmount, dblRotatedEndHeightAmount, "", "", "", sStartJointType, "", "", "", "", "", "", sEndJointType, "", "", "", oComSettings, sPartPointHeightAdjust, sPartPointWidthAdjust, sRotatedPartPointHeightAdjust, sRotatedPartPointWidthAdjust)
			Else
				CreatePartGeoBOM_GetCompSettings(dblPartWidth, dblPartWidth, dblPartWidth, dblPartWidth, dblRotatedStartWidthAmount, dblRotatedEndWidthAmount, dblRotatedStartHeightAmount, dblRotatedEndHeightAmount, "", "", "", "", "", "", "", "", "", "", "", "", "", "", oComSettings)
			End If

			' When creation succeeds, the last entry in oAssembly.Parts is taken to be the new
			' rail. It gets a radius of DLO Radius + 0.625, for example 20 + 0.625 = 20.625, but
			' only when that dimension exists and is positive.
			If CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Wood Part", sPartGroup, 0, oComSettings, oWindow, oAssembly, oSegs, oComSeg, oMLBOMList) Then
				If bIsSegmentInSquareOut And sSashSegmentOrientation = "Head" Then
					Dim oWidthDimension As Dimension = GlassWindow.Dimensions("DLO Radius")
					If Not oWidthDimension Is Nothing AndAlso oWidthDimension.Value > 0.0 Then
						AddNewPartInstruction(oAssembly.Parts(oAssembly.Parts.Count - 1), "Radius", oWidthDimension.Value + 0.625)
					End If
				End If
			End If
			' Half-in-square-out heads get a second "Rail Insert" part whatever the first call
			' returned. It uses the same part number, has its point width adjustments reset to
			' 0.625 minus the part width, and has its start and end joint types passed in swapped
			' positions.
			If bIsHalfInSquareOut And sSashSegmentOrientation = "Head" Then
				sPartDescription = Replace(sPartDescription, "Rail", "Rail Insert")
				oMLBOMList.Add(New MultilevelBomInstruction("Part Width", dblPartWidth))
				oMLBOMList.Add(New MultilevelBomInstruction("Interior Species", sInteriorSpecies))
				oMLBOMList.Add(New MultilevelBomInstruction("Exterior Species", sExteriorSpecies))
				oMLBOMList.Add(New MultilevelBomInstruction("Color", sFinalColor))
				sPartPointWidthAdjust = 0.625 - dblPartWidth
				sRotatedPartPointWidthAdjust = sPartPointWidthAdjust
				CreatePartGeoBOM_GetCompSettings(dblStartWidthAmount, dblEndWidthAmount, dblStartHeightAmount, dblEndHeightAmount, dblRotatedStartWidthAmount, dblRotatedEndWidthAmount, dblRotatedStartHeightAmount, dblRotatedEndHeightAmount, "", "", "", sEndJointType, "", "", "", "", "", "", sStartJointType, "", "", "", oComSettings, sPartPointHeightAdjust, sPartPointWidthAdjust, sRotatedPartPointHeightAdjust, sRotatedPartPointWidthAdjust)
				If CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Wood Part", sPartGroup, 0, oComSettings, oWindow, oAssembly, oSegs, oComSeg, oMLBOMList) Then
					Dim oWidthDimension As Dimension = GlassWindow.Dimensions("DLO Radius")
					If Not oWidthDimension Is Nothing AndAlso oWidthDimension.Value > 0.0 Then
						AddNewPartInstruction(oAssembly.Parts(oAssembly.Parts.Count - 1), "Radius", oWidthDimension.Value + 0.625)
					End If
				End If
			End If

			' Only the left French sash's right stile adds an interior mull casing. Its rotated
			' end amounts are not set here, so they keep whatever the wood-part table set for this
			' segment.
			If sProductName = "French Casement" And oAssembly.Name = "Sash - Left" Then
				sPartGroup = "Interior Mull Casing"
				If sSashSegmentOrientation = "RightSide" Then
					Select Case sSashOperation
						Case "Crank Out"
							sPartNumber = "4073"
							dblPartWidth = 2.5
							If bIsUltraSeries Then
								' For Ultra crank-out, the casing's rotated start amount depends
								' on the radius head: 0.15625 with one, -0.015625 without. Other
								' series use -0.09375.
								If bIsRadiusHead Then
									dblRotatedStartWidthAmount = 0.15625
									dblRotatedStartHeightAmount = 0.15625
								Else
									dblRotatedStartWidthAmount = -0.015625
									dblRotatedStartHeightAmount = -0.015625
								End If
							Else
								dblRotatedStartWidthAmount = -0.09375
								dblRotatedStartHeightAmount = -0.09375
							End If
						Case "Push Out"
							sPartNumber = "4125"
							dblPartWidth = 1.4375
							If bIsUltraSeries Then
								dblRotatedStartWidthAmount = 0.96875
								dblRotatedStartHeightAmount = 0.96875
							Else
								dblRotatedStartWidthAmount = 1.1875
								dblRotatedStartHeightAmount = 1.1875
							End If
					End Select

					sPartDescription = BOM_CreatePartDescription(sPartGroup, sInteriorSpecies, "", sSashSegmentOrientation, True)
					oMLBOMList.Add(New MultilevelBomInstruction("Part Width", dblPartWidth))
					oMLBOMList.Add(New MultilevelBomInstruction("Interior Species", sInteriorSpecies))
					oMLBOMList.Add(New MultilevelBomInstruction("Color", sFinalColor))
					oMLBOMList.Add(New MultilevelBomInstruction("1311W - Casement Frame Assembly", "20 Sash - Left"))

					CreatePartGeoBOM_GetCompSettings(dblPartWidth, dblPartWidth, dblPartWidth, dblPartWidth, dblRotatedStartWidthAmount, dblRotatedEndWidthAmount, dblRotatedStartHeightAmount, dblRotatedEndHeightAmount, "", "", "", "", "", "", "", "", "", "", "", "", "", "", oComSettings)
					CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Wood Part", sPartGroup, 0, oComSettings, oWindow, oAssembly, oSegs, oComSeg, oMLBOMList)
				End If
			End If

			' An extruded sash adds an aluminum sash cover for each segment. Only the plain start
			' and end amounts are zeroed here; rotated amounts not set by a branch keep their
			' wood-part values.
			If sSashSpacerSystem = "Extruded" Then

				sPartGroup = "Sash Cover"
				sPartMaterialType = "Aluminum Extrusion"
				dblStartWidthAmount = 0
				dblEndWidthAmount = 0
				dblStartHeightAmount = 0
				dblEndHeightAmount = 0

				Select Case sSashOperation
					Case "Crank Out", "EP Crank Out", "XL Crank Out", "Match Crank Out Profile", "Match EP Crank Out Profile", "Match XL Crank Out Profile"
						' Radius-head "S"-hinged Ultra or Classic #106 or Lock Box units take
						' BU106 with 2.90625 and 1.7890625. Any other #106 or Lock Box unit takes
						' BU106 with 1.40625 and -0.265625. In both cases the plain amounts stay
						' 0.
						If (bIsUltraSeries Or sClassicSeries) And (sVintage.Contains("#106") Or sVintage = "Lock Box") And sSashHinging = "S" And bIsRadiusHead Then
							Select Case sSashSegmentOrientation
								Case "Head", "Sill", "LeftSide", "RightSide"
									sPartNumber = "BU106"
									dblPartWidth = 1.90625
									dblRotatedStartWidthAmount = 2.90625
									dblRotatedEndWidthAmount = 1.7890625
									dblRotatedStartHeightAmount = 2.90625
									dblRotatedEndHeightAmount = 1.7890625
							End Select
						ElseIf sVintage.Contains("#106") Or sVintage = "Lock Box" Then
							Select Case sSashSegmentOrientation
								Case "Head", "Sill", "LeftSide", "RightSide"
									sPartNumber = "BU106"
									dblPartWidth = 1.90625
									dblRotatedStartWidthAmount = 1.40625
									dblRotatedEndWidthAmount = -0.265625
									dblRotatedStartHeightAmount = 1.40625
									dblRotatedEndHeightAmount = -0.265625
							End Select
						Else
							Select Case sSashSegmentOrientation
								Case "Head", "Sill", "LeftSide", "RightSide"
									sPartNumber = "BU107"
									dblPartWidth = 2.25
									' A segment counts as joined when its own start symbol text or
									' the previous segment's start symbol text is non-empty. For
									' example, at index 2 with its own text "" and index 1 holding
									' text, it is joined and becomes BU113. Index 0 checks only
									' its own text.
									bIsJoinedSegment = False
									If sSymbolStartText <> "" Then
										bIsJoinedSegment = True
									ElseIf iIndex > 0 Then
										Dim SymbolStart As String = SymbolStartText(iIndex - 1)
										If SymbolStart <> "" Then
											bIsJoinedSegment = True
										End If
									End If
									If (sSashSegmentOrientation = "Head" And bIsRadiusHead) Or bIsJoinedSegment Then
										sPartNumber = "BU113"
									End If
									Select Case sSashSegmentOrientation
										Case "Head", "Sill"
											' The rail cover ends narrow from 2.25 at the start to
											' 2 at the end. Stiles keep 2.25 at both ends, with
											' rotated 1.734375 and 1.75, which become 1.75 at both
											' ends on geometric sashes.
											dblStartWidthAmount = dblPartWidth
											dblEndWidthAmount = 2
											dblStartHeightAmount = dblPartWidth
											dblEndHeightAmount = 2
											dblRotatedStartWidthAmount = 1.75
											dblRotatedEndWidthAmount = 1.75
											dblRotatedStartHeightAmount = 1.75
											dblRotatedEndHeightAmount = 1.75
										Case "LeftSide", "RightSide"
											dblStartWidthAmount = dblPartWidth
											dblEndWidthAmount = dblPartWidth
											dblStartHeightAmount = dblPartWidth
											dblEndHeightAmount = dblPartWidth
											dblRotatedStartWidthAmount = 1.734375
											dblRotatedEndWidthAmount = 1.75
											dblRotatedStartHeightAmount = 1.734375
											dblRotatedEndHeightAmount = 1.75
											If bIsGeometric Then
												dblRotatedStartWidthAmount = 1.75
												dblRotatedEndWidthAmount = 1.75
												dblRotatedStartHeightAmount = 1.75
												dblRotatedEndHeightAmount = 1.75
											End If
									End Select
							End Select
						End If
					Case "Push Out", "EP Push Out", "Match Push Out Profile", "Match EP Push Out Profile"
						' Every push-out cover is BU115. Rails go from 2.625 to 2.375, stiles stay
						' 2.625, and all rotated amounts are 2.125.
						sPartNumber = "BU115"
						dblPartWidth = 2.625
						Select Case sSashSegmentOrientation
							Case "Head", "Sill"
								dblStartWidthAmount = dblPartWidth
								dblEndWidthAmount = 2.375
								dblStartHeightAmount = dblPartWidth
								dblEndHeightAmount = 2.375
								dblRotatedStartWidthAmount = 2.125
								dblRotatedEndWidthAmount = 2.125
								dblRotatedStartHeightAmount = 2.125
								dblRotatedEndHeightAmount = 2.125
							Case "LeftSide", "RightSide"
								dblStartWidthAmount = dblPartWidth
								dblEndWidthAmount = dblPartWidth
								dblStartHeightAmount = dblPartWidth
								dblEndHeightAmount = dblPartWidth
								dblRotatedStartWidthAmount = 2.125
								dblRotatedEndWidthAmount = 2.125
								dblRotatedStartHeightAmount = 2.125
								dblRotatedEndHeightAmount = 2.125
								If bIsGeometric Then
									dblRotatedStartWidthAmount = 2.125
									dblRotatedEndWidthAmount = 2.125
									dblRotatedStartHeightAmount = 2.125
									dblRotatedEndHeightAmount = 2.125
								End If
						End Select
				End Select

				sPartDescription = BOM_CreatePartDescription(sPartGroup, "", sExteriorColor, sSashSegmentOrientation, True)
				' Rails are marked saw type "R" and every other orientation "S". The cover takes
				' the exterior color codes instead of the wood's combined color.
				If sSashSegmentOrientation = "Sill" Or sSashSegmentOrientation = "Head" Then
					oMLBOMList.Add(New MultilevelBomInstruction("Saw Part Type", "R"))
				Else
					oMLBOMList.Add(New MultilevelBomInstruction("Saw Part Type", "S"))
				End If
				oMLBOMList.Add(New MultilevelBomInstruction("Color", sExteriorColor))
				oMLBOMList.Add(New MultilevelBomInstruction("Finish Type", sFinishType))
				oMLBOMList.Add(New MultilevelBomInstruction("Milenix Color Code", sColorCode))
				oMLBOMList.Add(New MultilevelBomInstruction("Color Abbreviation", sColorAbbreviation))
				oMLBOMList.Add(New MultilevelBomInstruction("Color_QA", sColorQA))
				If bIsGeometric And sSashSpacerSystem = "Extruded" Then
					oMLBOMList.Add(New MultilevelBomInstruction("Wood/Extrusion Length Rounding Group", "Geometric Ultra Sash"))
				End If
				If sSymbolStartText <> "" Then
					oMLBOMList.Add(New MultilevelBomInstruction("GeoBomSegJoinCWIndex", sSymbolStartText))
				End If
				' The joint types are reset because the wood-part branches may have turned "SD"
				' into "T"; the cover always starts again from "SD", or blank on geometric sashes.
				sStartJointType = "SD"
				sEndJointType = "SD"
				If bIsGeometric Then
					sStartJointType = ""
					sEndJointType = ""
				End If
				CreatePartGeoBOM_GetCompSettings(dblStartWidthAmount, dblEndWidthAmount, dblStartHeightAmount, dblEndHeightAmount, dblRotatedStartWidthAmount, dblRotatedEndWidthAmount, dblRotatedStartHeightAmount, dblRotatedEndHeightAmount, "", "", "", sStartJointType, "", "", "", "", "", "", sEndJointType, "", "", "", oComSettings)
				If CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, sPartMaterialType, sPartGroup, 0, oComSettings, oWindow, oAssembly, oSegs, oComSeg, oMLBOMList) Then
				End If
			ElseIf sSashSpacerSystem = "Clad" Then
				sPartGroup = "Sash Cladding"
				sPartMaterialType = "Aluminum Extrusion"
				Select Case sSashSegmentOrientation
					Case "Head"
						sPartNumber = "B0015"
						dblRotatedEndWidthAmount = 1.4296875
						dblRotatedEndHeightAmount = 1.4296875
					Case "Sill"
						sPartNumber = "B0015"
						dblRotatedEndWidthAmount = 1.6484375
						dblRotatedEndHeightAmount = 1.6484375
					Case "LeftSide", "RightSide"
						sPartNumber = "B0015"
						dblRotatedStartWidthAmount = 1.5390625
						dblRotatedStartHeightAmount = 1.5390625
				End Select
				sPartDescription = BOM_CreatePartDescription("Cladding", "", sExteriorColor, sSashSegmentOrientation, False)
				oMLBOMList.Add(New MultilevelBomInstruction("Color", sExteriorColor))
				oMLBOMList.Add(New MultilevelBomInstruction("Finish Type", sFinishType))
				oMLBOMList.Add(New MultilevelBomInstruction("Milenix Color Code", sColorCode))
				oMLBOMList.Add(New MultilevelBomInstruction("Color Abbreviation", sColorAbbreviation))
				oMLBOMList.Add(New MultilevelBomInstruction("Color_QA", sColorQA))
				' The checks run in sequence and the last match wins; with the four standard
				' orientations exactly one matches, giving "TR", "BR", "LS" or "RS".
				If sSashSegmentOrientation.Contains("Head") Then
					sAdditionalTenonType = "TR"
				End If
				If sSashSegmentOrientation.Contains("Sill") Then
					sAdditionalTenonType = "BR"
				End If
				If sSashSegmentOrientation.Contains("Left") Then
					sAdditionalTenonType = "LS"
				End If
				If sSashSegmentOrientation.Contains("Right") Then
					sAdditionalTenonType = "RS"
				End If
				oMLBOMList.Add(New MultilevelBomInstruction("Tenon Type", sAdditionalTenonType))
				CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, dblRotatedStartWidthAmount, dblRotatedEndWidthAmount, dblRotatedStartHeightAmount, dblRotatedEndHeightAmount, "", "", "", "SD", "", "", "", "", "", "", "SD", "", "", "", oComSettings)
				CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, sPartMaterialType, sPartGroup, 0, oComSettings, oWindow, oAssembly, oSegs, oComSeg, oMLBOMList)
			End If
			sPartGroup = "Sash Weatherstrip"
			' Extruded sashes use B5809 and every other sash material uses B5046, both in black.
			' All weatherstrip parts use "HD" at the start and "SL" at the end, with zero plain
			' amounts.
			If sSashSpacerSystem = "Extruded" Then
				sPartNumber = "B5809"
				oMLBOMList.Add(New MultilevelBomInstruction("Color", "Black"))
				Select Case sSashOperation
					Case "Crank Out", "EP Crank Out", "XL Crank Out", "Match Crank Out Profile", "Match EP Crank Out Profile", "Match XL Crank Out Profile"
						Select Case sSashSegmentOrientation
							Case "Head", "Sill", "LeftSide", "RightSide"
								dblRotatedStartWidthAmount = 1.375
								dblRotatedEndWidthAmount = 1.75
								dblRotatedStartHeightAmount = 1.375
								dblRotatedEndHeightAmount = 1.75
						End Select
					Case "Push Out", "EP Push Out", "Match Push Out Profile", "Match EP Push Out Profile"
						Select Case sSashSegmentOrientation
							' A push-out extruded head sets only its rotated end amounts to 2.25,
							' so its rotated start amounts come from the cover or wood part chosen
							' earlier for this segment.
							Case "Head"
								dblRotatedEndWidthAmount = 2.25
								dblRotatedEndHeightAmount = 2.25
							Case "Sill", "LeftSide", "RightSide"
								dblRotatedStartWidthAmount = 2.0625
								dblRotatedEndWidthAmount = 2.125
								dblRotatedStartHeightAmount = 2.0625
								dblRotatedEndHeightAmount = 2.125
						End Select
				End Select
			Else
				sPartNumber = "B5046"
				oMLBOMList.Add(New MultilevelBomInstruction("Color", "Black"))
				Select Case sSashOperation
					Case "Crank Out", "Match Crank Out Profile"
						Select Case sSashSegmentOrientation
							Case "Head", "Sill", "LeftSide", "RightSide"
								dblRotatedStartWidthAmount = 1.6640625
								dblRotatedEndWidthAmount = 1.6640625
								dblRotatedStartHeightAmount = 1.6640625
								dblRotatedEndHeightAmount = 1.6640625
						End Select
					Case "Push Out", "Match Push Out Profile"
						' Push-out B5046 weatherstrip uses 2.3828125 all round on French casements
						' and 1.6640625 on other products. Operations not listed keep the rotated
						' amounts from earlier in the iteration.
						If sProductName = "French Casement" Then
							Select Case sSashSegmentOrientation
								Case "Head", "Sill", "LeftSide", "RightSide"
									dblRotatedStartWidthAmount = 2.3828125
									dblRotatedEndWidthAmount = 2.3828125
									dblRotatedStartHeightAmount = 2.3828125
									dblRotatedEndHeightAmount = 2.3828125
							End Select
						Else
							Select Case sSashSegmentOrientation
								Case "Head", "Sill", "LeftSide", "RightSide"
									dblRotatedStartWidthAmount = 1.6640625
									dblRotatedEndWidthAmount = 1.6640625
									dblRotatedStartHeightAmount = 1.6640625
									dblRotatedEndHeightAmount = 1.6640625
							End Select
						End If
				End Select
				dblExtraBOMLength = GlassWindow.Width + 3.328125
			End If
			sPartDescription = BOM_CreatePartDescription(sPartGroup, "", "Black", sSashSegmentOrientation, False)
			CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, dblRotatedStartWidthAmount, dblRotatedEndWidthAmount, dblRotatedStartHeightAmount, dblRotatedEndHeightAmount, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oComSettings)
			CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Weatherstrip", sPartGroup, 0, oComSettings, oWindow, oAssembly, oSegs, oComSeg, oMLBOMList)
			' The right French sash's left stile also gets B5050 meeting-stile weatherstrip in
			' beige. Its start amount is 1.84375 for Ultra push-out, 1.46875 for other Ultra
			' units, 2.0 for non-Ultra push-out and 1.125 otherwise, and its end amounts are
			' passed as 0.
			If sProductName = "French Casement" And oAssembly.Name = "Sash - Right" And sSashSegmentOrientation = "LeftSide" Then
				sPartGroup = "Meeting Stile Weatherstrip"
				sPartNumber = "B5050"
				oMLBOMList.Add(New MultilevelBomInstruction("Color", "Beige"))
				If bIsUltraSeries And sSashOperation = "Push Out" Then
					dblRotatedStartWidthAmount = 1.84375
					dblRotatedStartHeightAmount = 1.84375
				ElseIf bIsUltraSeries Then
					dblRotatedStartWidthAmount = 1.46875
					dblRotatedStartHeightAmount = 1.46875
				ElseIf sSashOperation = "Push Out" Then
					dblRotatedStartWidthAmount = 2.0
					dblRotatedStartHeightAmount = 2.0
				Else
					dblRotatedStartWidthAmount = 1.125
					dblRotatedStartHeightAmount = 1.125
				End If
				sPartDescription = BOM_CreatePartDescription(sPartGroup, "", "", sSashSegmentOrientation, False)
				CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, dblRotatedStartWidthAmount, 0, dblRotatedStartHeightAmount, 0, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oComSettings)
				CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Weatherstrip", sPartGroup, 0, oComSettings, oWindow, oAssembly, oSegs, oComSeg, oMLBOMList)
			End If
		Next
		' This runs once, after every segment's parts exist, so that all the GeoBomSegJoinCWIndex
		' instructions added above are in place on the assembly's parts first.
		CreatePartGeoBom_CombineGeoBomParts(oAssembly)
	End Sub
#End Region

#End Region

#End Region

#End Region ' + CREATE BOM PARTS FOR A SASH MUNTIN ASSEMBLY BILL OF MATERIALS 

End Class ' End BillOfMaterials_Frame_Sash Class
