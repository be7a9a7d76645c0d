' Attaches named manufacturing-routing instructions to the assemblies and parts of a window's
' multilevel bill of materials, covering hung-sash welding, hung-frame cut and fabbing lists, and
' patio saw, assembly and welding schedules. Each private routine works independently on one
' assembly or part. It reads question answers from the window through CSSharedFunctions or
' CommonConstants, looks up existing instructions by name (a Nothing result means the instruction
' is absent), and appends new MultilevelBomInstruction objects. The routines depend on
' instructions placed earlier, such as Cart Name, Sash OSM sizes, Product Sequence, Glass Location
' and Welder Name. Within the hung-sash routine, the order of additions is significant.
Imports TormeVex
Imports WeltaRia
Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
	Inherits VSAPKLibrary

#Region "       1052M - Hung Sash Welding Schedule"
	Private Sub Add_1052M_HungSashWeldingScheduleInstruction(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)
		'The Instruction is added to the sash.
		If Not oAssembly.Name.Contains("Sash") Then : Exit Sub : End If
		' Set True for any "Sash Only" order whose sub unit is anything other than "All", not only
		' when it is "Bottom". For example, unit "Sash Only" with sub unit "Top" gives True, and
		' the later grouped lookup then falls back to the Welder OSM values.
		Dim bIsBottomSash As Boolean = False

		Dim oWelderOSMWidthInstruction As MultilevelBomInstruction
		Dim oWelderOSMHeightInstruction As MultilevelBomInstruction
		Dim oWelderOSMWidthFractionalInstruction As MultilevelBomInstruction
		Dim oWelderOSMHeightFractionalInstruction As MultilevelBomInstruction
		Dim oHungSashWeldingScheduleInstruction As MultilevelBomInstruction

		Dim sUnitQuestionValue As String = ""
		Dim sSubUnitQuestionValue As String = ""
		' Field-service orders keep the unit and sub unit answers under different question names,
		' so the two values are read from whichever question pair applies.
		If CSSharedFunctions.CC_IsFieldService(oWindow) Then
			sUnitQuestionValue = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Replacement Item", True, "")
			sSubUnitQuestionValue = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "For Which Sub Unit", True, "")
		Else
			sUnitQuestionValue = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True, "")
			sSubUnitQuestionValue = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sub Unit Type", True, "")
		End If

		If sUnitQuestionValue = "Sash Only" And Not sSubUnitQuestionValue = "All" Then bIsBottomSash = True

		' These exits come after the question reads but before anything is added, so glass-only
		' and stand-alone glass-component orders get none of the welding instructions.
		If CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True, "") = "Glass Only" Then Exit Sub
		If CSSharedFunctions.CC_IsStandAloneComponentPartsGlass(oWindow) Then Exit Sub

		' The value defaults to "Both" and is replaced by the assembly's Cart Name value when that
		' instruction exists. The value then chooses the branch at each of the two lookups below.
		oHungSashWeldingScheduleInstruction = New MultilevelBomInstruction("1052M - Hung Sash Welding Schedule", "Both")
		If Not oAssembly.Instructions("Cart Name") Is Nothing Then
			oHungSashWeldingScheduleInstruction.Value = oAssembly.Instructions("Cart Name").Value
		End If

		oAssembly.Instructions.Add(oHungSashWeldingScheduleInstruction)

		' All four sizes start as "N/A" and keep that value when no source instruction is found.
		oWelderOSMWidthInstruction = New MultilevelBomInstruction("Welder OSM Width", "N/A")
		oWelderOSMHeightInstruction = New MultilevelBomInstruction("Welder OSM Height", "N/A")
		oWelderOSMWidthFractionalInstruction = New MultilevelBomInstruction("Welder OSM Width (Fractional Inches)", "N/A")
		oWelderOSMHeightFractionalInstruction = New MultilevelBomInstruction("Welder OSM Height (Fractional Inches)", "N/A")


		' For a "Both" or "Active" cart, the sizes come from the keeper sash elsewhere in the
		' window. The exception is a sash-only order for the bottom sub unit, which uses the
		' sash's own sizes. For example, cart "Active" with "Sash Only"/"Top" scans for the keeper
		' sash, while "Sash Only"/"Bottom" takes the else branch.
		If (oHungSashWeldingScheduleInstruction.Value = "Both" Or oHungSashWeldingScheduleInstruction.Value = "Active") And _
			Not (sUnitQuestionValue = "Sash Only" And sSubUnitQuestionValue = "Bottom") Then

			Dim iCounter As Integer
			For iCounter = 0 To oWindow.MultiLevelBOM.Count - 1
				' Exit For leaves only this inner loop, so the outer loop goes on to later
				' top-level items. If several of them hold a keeper sash, the last one found
				' supplies the values.
				For Each oSashAssembly As MultilevelBom In oWindow.MultiLevelBOM(iCounter)
					If Not oSashAssembly.Instructions("Glass Location") Is Nothing Then
						If oSashAssembly.Instructions("Glass Location").Value = "Keeper Sash" Then
							If Not oSashAssembly.Instructions("Sash OSM Width") Is Nothing Then oWelderOSMWidthInstruction.Value = oSashAssembly.Instructions("Sash OSM Width").Value
							If Not oSashAssembly.Instructions("Sash OSM Height") Is Nothing Then oWelderOSMHeightInstruction.Value = oSashAssembly.Instructions("Sash OSM Height").Value
							If Not oSashAssembly.Instructions("Sash OSM Width (Fractional Inches)") Is Nothing Then oWelderOSMWidthFractionalInstruction.Value = oSashAssembly.Instructions("Sash OSM Width (Fractional Inches)").Value
							If Not oSashAssembly.Instructions("Sash OSM Height (Fractional Inches)") Is Nothing Then oWelderOSMHeightFractionalInstruction.Value = oSashAssembly.Instructions("Sash OSM Height (Fractional Inches)").Value
							Exit For
						End If
					End If
				Next
			Next
		Else
			' Each size is copied only if that instruction exists on this assembly. Any missing
			' size stays "N/A".
			If Not oAssembly.Instructions("Sash OSM Width") Is Nothing Then oWelderOSMWidthInstruction.Value = oAssembly.Instructions("Sash OSM Width").Value
			If Not oAssembly.Instructions("Sash OSM Height") Is Nothing Then oWelderOSMHeightInstruction.Value = oAssembly.Instructions("Sash OSM Height").Value
			If Not oAssembly.Instructions("Sash OSM Width (Fractional Inches)") Is Nothing Then oWelderOSMWidthFractionalInstruction.Value = oAssembly.Instructions("Sash OSM Width (Fractional Inches)").Value
			If Not oAssembly.Instructions("Sash OSM Height (Fractional Inches)") Is Nothing Then oWelderOSMHeightFractionalInstruction.Value = oAssembly.Instructions("Sash OSM Height (Fractional Inches)").Value

		End If


		' These four must be added before the grouped lookup below, because its fallback branches
		' read "Welder OSM …" back from this same assembly's instructions.
		oAssembly.Instructions.Add(oWelderOSMWidthInstruction)
		oAssembly.Instructions.Add(oWelderOSMHeightInstruction)
		oAssembly.Instructions.Add(oWelderOSMWidthFractionalInstruction)
		oAssembly.Instructions.Add(oWelderOSMHeightFractionalInstruction)

		Dim oGroupedSashOSMWidthInstruction As MultilevelBomInstruction
		Dim oGroupedSashOSMHeightInstruction As MultilevelBomInstruction
		Dim oGroupedSashOSMWidthFractionalInstruction As MultilevelBomInstruction
		Dim oGroupedSashOSMHeightFractionalInstruction As MultilevelBomInstruction

		oGroupedSashOSMWidthInstruction = New MultilevelBomInstruction("Grouped Sash OSM Width", "N/A")
		oGroupedSashOSMHeightInstruction = New MultilevelBomInstruction("Grouped Sash OSM Height", "N/A")
		oGroupedSashOSMWidthFractionalInstruction = New MultilevelBomInstruction("Grouped Sash OSM Width (Fractional Inches)", "N/A")
		oGroupedSashOSMHeightFractionalInstruction = New MultilevelBomInstruction("Grouped Sash OSM Height (Fractional Inches)", "N/A")

		' A grouped size is taken from the "Lock Sash" sub-assembly only when a top-level item's
		' Product Sequence contains L110, L155 or L105 and bIsBottomSash is False. Otherwise the
		' grouped sizes copy the Welder OSM values set just above. Items without a Product
		' Sequence are skipped entirely. If no item has one, all four grouped sizes stay "N/A".
		If oHungSashWeldingScheduleInstruction.Value = "Both" Or oHungSashWeldingScheduleInstruction.Value = "Active" Then
			Dim iCounter As Integer
			For iCounter = 0 To oWindow.MultiLevelBOM.Count - 1
				If Not oWindow.MultiLevelBOM.Item(iCounter).Instructions("Product Sequence") Is Nothing Then
					Dim sProductSequence As String = oWindow.MultiLevelBOM.Item(iCounter).Instructions("Product Sequence").Value
					If (sProductSequence.Contains("L110") Or sProductSequence.Contains("L155") Or sProductSequence.Contains("L105")) And bIsBottomSash = False Then
						For Each oSashAssembly As MultilevelBom In oWindow.MultiLevelBOM.Item(iCounter)
							If Not oSashAssembly.Instructions("Glass Location") Is Nothing Then
								If oSashAssembly.Instructions("Glass Location").Value = "Lock Sash" Then
									'This is the assembly that will be used for the Grouped Center Horizontal Bar and the group siilicone.
									If Not oSashAssembly.Instructions("Sash OSM Width") Is Nothing Then oGroupedSashOSMWidthInstruction.Value = oSashAssembly.Instructions("Sash OSM Width").Value
									If Not oSashAssembly.Instructions("Sash OSM Height") Is Nothing Then oGroupedSashOSMHeightInstruction.Value = oSashAssembly.Instructions("Sash OSM Height").Value
									If Not oSashAssembly.Instructions("Sash OSM Width (Fractional Inches)") Is Nothing Then oGroupedSashOSMWidthFractionalInstruction.Value = oSashAssembly.Instructions("Sash OSM Width (Fractional Inches)").Value
									If Not oSashAssembly.Instructions("Sash OSM Height (Fractional Inches)") Is Nothing Then oGroupedSashOSMHeightFractionalInstruction.Value = oSashAssembly.Instructions("Sash OSM Height (Fractional Inches)").Value

									Exit For
								End If
							End If
						Next
					Else
						If Not oAssembly.Instructions("Welder OSM Width") Is Nothing Then oGroupedSashOSMWidthInstruction.Value = oAssembly.Instructions("Welder OSM Width").Value
						If Not oAssembly.Instructions("Welder OSM Height") Is Nothing Then oGroupedSashOSMHeightInstruction.Value = oAssembly.Instructions("Welder OSM Height").Value
						If Not oAssembly.Instructions("Welder OSM Width (Fractional Inches)") Is Nothing Then oGroupedSashOSMWidthFractionalInstruction.Value = oAssembly.Instructions("Welder OSM Width (Fractional Inches)").Value
						If Not oAssembly.Instructions("Welder OSM Height (Fractional Inches)") Is Nothing Then oGroupedSashOSMHeightFractionalInstruction.Value = oAssembly.Instructions("Welder OSM Height (Fractional Inches)").Value
					End If
				End If
			Next
		Else
			If Not oAssembly.Instructions("Welder OSM Width") Is Nothing Then oGroupedSashOSMWidthInstruction.Value = oAssembly.Instructions("Welder OSM Width").Value
			If Not oAssembly.Instructions("Welder OSM Height") Is Nothing Then oGroupedSashOSMHeightInstruction.Value = oAssembly.Instructions("Welder OSM Height").Value
			If Not oAssembly.Instructions("Welder OSM Width (Fractional Inches)") Is Nothing Then oGroupedSashOSMWidthFractionalInstruction.Value = oAssembly.Instructions("Welder OSM Width (Fractional Inches)").Value
			If Not oAssembly.Instructions("Welder OSM Height (Fractional Inches)") Is Nothing Then oGroupedSashOSMHeightFractionalInstruction.Value = oAssembly.Instructions("Welder OSM Height (Fractional Inches)").Value
		End If

		oAssembly.Instructions.Add(oGroupedSashOSMWidthInstruction)
		oAssembly.Instructions.Add(oGroupedSashOSMHeightInstruction)
		oAssembly.Instructions.Add(oGroupedSashOSMWidthFractionalInstruction)
		oAssembly.Instructions.Add(oGroupedSashOSMHeightFractionalInstruction)

	End Sub

#End Region

#Region "       1040M - Hung Frame Sub Assembly Cut Parts List Instruction"

	''' <summary>
	''' The Product Sequence step runs for every call. The cut-list step runs only for frame parts
	''' whose Part Type is in the listed set.
	''' </summary>
	Private Sub Add_1040M_HungFrameSubAssemblyCutPartsListInstruction(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal oFramePart As MultilevelBomPart)
		'This instruction is added to all the Frame parts.

		If oAssembly.Instructions("Product Sequence") Is Nothing Then
			Dim iCounter As Integer
			' This branch runs only when the assembly has no Product Sequence. The Product
			' Sequence instruction of each top-level item that has one is added to this assembly,
			' so several items can each contribute one.
			For iCounter = 0 To oWindow.MultiLevelBOM.Count - 1
				If Not oWindow.MultiLevelBOM.Item(iCounter).Instructions("Product Sequence") Is Nothing Then
					oAssembly.Instructions.Add(oWindow.MultiLevelBOM.Item(iCounter).Instructions("Product Sequence"))
				End If
			Next
		End If


		If Not oFramePart.Instructions("Part Type") Is Nothing Then
			Dim oCutPartsListInstruction As MultilevelBomInstruction

			Dim sFramePartType As String = oFramePart.Instructions("Part Type").Value
			' The list value starts as the part type itself and may be renamed below before it is
			' added.
			oCutPartsListInstruction = New MultilevelBomInstruction("1040M - Hung Frame Sub Assembly Cut Parts List", oFramePart.Instructions("Part Type").Value)

			Select Case sFramePartType
				Case "Meeting Stile", "Meeting Rails", "Head Adapter", "Sill Adapter", "Frame Adapter", "Screen Adapter", "Sash Stop", "Sill Cover", "Sloped Sill", "Sill Track", "Frame Filler", "Sash Retainer", "Screen Track", "Frame Expander", "Head Expander", "Rail Filler", "Balance Cover", "Sash Limiter", "Sash Stop"

					' Any listed part type whose description contains "Frame Meeting Stile" is
					' moved to the "Meeting Stiles" value.
					If oFramePart.Description.Contains("Frame Meeting Stile") = True Then
						'Change Value to add Frame Meeting Stiles to its own drop down.
						oCutPartsListInstruction.Value = "Meeting Stiles"
					End If

					If sFramePartType = "Sill Adapter" Then
						'Change the value to save as Sill Adapter Horizontal or Sill Adapter Vertical.
						If Not oFramePart.Instructions("Part Orientation") Is Nothing Then
							' Only the orientations "Horizontal" and "Vertical" are appended,
							' giving for example "Sill Adapter Horizontal". Any other or missing
							' orientation leaves the value "Sill Adapter".
							If oFramePart.Instructions("Part Orientation").Value = "Horizontal" Or oFramePart.Instructions("Part Orientation").Value = "Vertical" Then
								oCutPartsListInstruction.Value = "Sill Adapter " & oFramePart.Instructions("Part Orientation").Value
							End If
						End If
					End If

					oFramePart.Instructions.Add(oCutPartsListInstruction)

					' The numeric cut length is rounded in 0.0625 steps in the Closest direction.
					' For example, 35.54 becomes 35.5625 (568.64 steps rounds to 569). The result
					' is saved as text in "Cut Length (Rounded)".
					Dim sngOSMLength As Single = GetInstructionValues_Numeric(oFramePart.Instructions("Cut Length"))
					sngOSMLength = GeneralMath.Round(sngOSMLength, 0.0625F, GeneralMath.RoundDirection.Closest)
					AddNewPartInstruction(oFramePart, "Cut Length (Rounded)", CStr(sngOSMLength))

			End Select
		End If
	End Sub

#End Region

#Region "       1041M - Hung Frame Fabbing Parts List Instruction"

	Private Sub Add_1041M_HungFrameFabbingPartsListInstruction(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal oPart As MultilevelBomPart)
		'This instruction is added to all the Frame parts.

		Dim sFrameOrientation As String = ""
		' A part with no Part Orientation, or an empty one, gets nothing from this routine,
		' including the balance placeholders further down.
		If Not oPart.Instructions("Part Orientation") Is Nothing Then
			sFrameOrientation = oPart.Instructions("Part Orientation").Value
		End If

		If sFrameOrientation = "" Then
			Exit Sub
		End If

		Dim sWindowProductName As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)

		' These product checks run in order. Studio, Transom and Basement products are skipped for
		' every part. Double and Single Hung skip only horizontal parts, and Double Slider skips
		' every part.
		If sWindowProductName.Contains("Studio") Or sWindowProductName.Contains("Transom") Or sWindowProductName.Contains("Basement") Then
			Exit Sub
		ElseIf (sWindowProductName = "Double Hung" Or sWindowProductName = "Single Hung") And sFrameOrientation = "Horizontal" Then
			Exit Sub
		ElseIf sWindowProductName = "Double Slider" Then
			'The Channel that is on Double Slider is not a Cut from Horizontal material.
			Exit Sub
		End If

		Dim ofabbingPartsListInstruction As MultilevelBomInstruction

		ofabbingPartsListInstruction = New MultilevelBomInstruction("1041M - Hung Frame Fabbing Parts List", "")

		' Horizontal parts become "Head/Sill" only when the description mentions Head or Sill.
		' Otherwise, like parts of any orientation other than Vertical, they keep the empty value
		' but still receive the instruction.
		If sFrameOrientation = "Horizontal" Then
			If oPart.Description.Contains("Head") Then
				ofabbingPartsListInstruction.Value = "Head/Sill"
			ElseIf oPart.Description.Contains("Sill") Then
				ofabbingPartsListInstruction.Value = "Head/Sill"
			End If
		ElseIf sFrameOrientation = "Vertical" Then
			ofabbingPartsListInstruction.Value = "Jamb"
		End If

		oPart.Instructions.Add(ofabbingPartsListInstruction)

		' Each balance placeholder is added as "N/A" only when the assembly lacks it. Because of
		' this, the check can run for every frame part of the same assembly without adding
		' duplicates, and values set elsewhere are never overwritten.
		If oAssembly.Instructions("Top Balance Callout") Is Nothing Then
			Dim oTopBalanceInstruction As New MultilevelBomInstruction("Top Balance Callout", "N/A")
			oAssembly.Instructions.Add(oTopBalanceInstruction)
		End If
		If oAssembly.Instructions("Top Balance Location") Is Nothing Then
			Dim oTopBalanceLocationInstruction As New MultilevelBomInstruction("Top Balance Location", "N/A")
			oAssembly.Instructions.Add(oTopBalanceLocationInstruction)
		End If
		If oAssembly.Instructions("Top Balance Location (Fractional Inches)") Is Nothing Then
			Dim oTopBalanceLocationFractionalInstruction As New MultilevelBomInstruction("Top Balance Location (Fractional Inches)", "N/A")
			oAssembly.Instructions.Add(oTopBalanceLocationFractionalInstruction)
		End If

		If oAssembly.Instructions("Bottom Balance Callout") Is Nothing Then
			Dim oBottomBalanceInstruction As New MultilevelBomInstruction("Bottom Balance Callout", "N/A")
			oAssembly.Instructions.Add(oBottomBalanceInstruction)
		End If
		If oAssembly.Instructions("Bottom Balance Location") Is Nothing Then
			Dim oBottomBalanceLocationInstruction As New MultilevelBomInstruction("Bottom Balance Location", "N/A")
			oAssembly.Instructions.Add(oBottomBalanceLocationInstruction)
		End If
		If oAssembly.Instructions("Bottom Balance Location (Fractional Inches)") Is Nothing Then
			Dim oBottomBalanceLocationFractionalInstruction As New MultilevelBomInstruction("Bottom Balance Location (Fractional Inches)", "N/A")
			oAssembly.Instructions.Add(oBottomBalanceLocationFractionalInstruction)
		End If
	End Sub

#End Region

#Region "       1035M - Patio Saw Parts List Instruction"

	Private Sub Add_1035M_PatioSawPartsListInstruction(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal oPart As MultilevelBomPart)
		'This instruction is added to the frame parts in the frame and sash
		Dim sPartsList As String = " - Frame"
		' The suffix is " - Frame" unless the assembly name contains "Sash". For example, a
		' profile value "X" on a sash gives "X - Sash".
		If oAssembly.Name.Contains("Sash") Then sPartsList = " - Sash"

		'This instruction will be on all the parts.
		Dim oSawPartListInstruction As New MultilevelBomInstruction("1035M - Patio Saw Parts List", "")
		' This reads Profile's value directly, so the part must already carry a Profile
		' instruction.
		oSawPartListInstruction.Value = oPart.Instructions("Profile").Value & sPartsList
		oPart.Instructions.Add(oSawPartListInstruction)

		' The default is "1". A name containing "Frame" ends at "2" even if it also contains
		' "Sash", because the Frame check runs last.
		Dim oSawLoadingOrderInstruction As New MultilevelBomInstruction("Saw Loading Order", "1")
		If oAssembly.Name.Contains("Sash") Then oSawLoadingOrderInstruction.Value = "1"
		If oAssembly.Name.Contains("Frame") Then oSawLoadingOrderInstruction.Value = "2"
		oPart.Instructions.Add(oSawLoadingOrderInstruction)
	End Sub

#End Region

#Region "       1054M - Patio Assembly Schedule Instruction"

	Private Sub Add_1054M_PatioAssemblyScheduleInstruction(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)
		'This instruction is added to the frame.
		Dim oPatioAssemblyInstruction As MultilevelBomInstruction
		Dim oPullGlazingTapeInstruction As MultilevelBomInstruction

		Dim sUnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True, "")
		Dim sFrameAssembly As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Assembly", True, "")

		' Assemblies whose names start with "Mull" are left without any of this routine's
		' instructions.
		If oAssembly.Name.StartsWith("Mull") Then Exit Sub

		' The glazing-tape step runs before the unit-type exits below, so it can apply even to
		' units that then receive no 1054M instruction. With "Panel(s) Loose" the note goes
		' straight on the assembly.
		If sFrameAssembly = "Frame Setup - Panel(s) Loose" Or sUnitType = "Sash Only" Then
			oPullGlazingTapeInstruction = New MultilevelBomInstruction("Pull Glazing Tape", "Do Not Pull Glazing Tape in Stationary Panel")
			If sFrameAssembly = "Frame Setup - Panel(s) Loose" Then
				oAssembly.Instructions.Add(oPullGlazingTapeInstruction)
			ElseIf sUnitType = "Sash Only" Then
				' For a sash-only order, the note is added to the parent assembly once for every
				' child sash whose Panel Operation is "Fixed". No fixed sash means no note.
				For Each oSashAssembly As MultilevelBom In oAssembly
					If oSashAssembly.Name.Contains("Sash") Then
						If Not oSashAssembly.Instructions("Panel Operation") Is Nothing Then
							If oSashAssembly.Instructions("Panel Operation").Value = "Fixed" Then oAssembly.Instructions.Add(oPullGlazingTapeInstruction)
						End If
					End If
				Next
			End If
		End If

		If sUnitType = "Glass Only" Or sUnitType = "Screen Only" Then Exit Sub
		If CSSharedFunctions.CC_IsStandAloneComponentPartsGlass(oWindow) Then Exit Sub

		' A frame-only Windquest order ends here, after any glazing-tape note has been added.
		If sUnitType = "Frame Only" And oWindow.SeriesName = "Windquest Series" Then Exit Sub

		oPatioAssemblyInstruction = New MultilevelBomInstruction("1054M - Patio Assembly Schedule", "Patio Line")
		' For a "Unit" assembly, the schedule goes on each child whose name contains Frame or
		' Sash. The one exception is the child named exactly "Frame" in a Windquest unit that is
		' "Frame Knocked Down - Panel(s) Loose".
		If oAssembly.Name = "Unit" Then
			For Each oAssembly1 As MultilevelBom In oAssembly
				If oAssembly1.Name.Contains("Frame") Or oAssembly1.Name.Contains("Sash") Then
					If Not (oWindow.SeriesName.ToString = "Windquest Series" And oAssembly1.Name = "Frame" And sFrameAssembly = "Frame Knocked Down - Panel(s) Loose") Then
						oAssembly1.Instructions.Add(oPatioAssemblyInstruction)
					End If
				End If
			Next
		ElseIf oAssembly.Name = "Mull Components" Then
			oAssembly.Instructions.Add(oPatioAssemblyInstruction)
			For Each oAssembly1 As MultilevelBom In oAssembly
				oAssembly1.Instructions.Add(oPatioAssemblyInstruction)
			Next
		End If

	End Sub

#End Region

#Region "       1063M - Patio Welding Schedule Instruction"

	Private Sub Add_1063M_PatioWeldingScheduleInstruction(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)
		' Windquest units receive no patio welding schedule.
		If oWindow.SeriesName.ToString = "Windquest Series" Then Exit Sub

		Dim oWeldingScheduleInstruction As MultilevelBomInstruction

		Dim sValue As String = oAssembly.Name
		' Any sash variant is reduced to "Sash", so an assembly named, for example, "Left Sash"
		' schedules as "Sash", while "Frame" keeps its own name.
		If oAssembly.Name.Contains("Sash") Then sValue = "Sash"

		oWeldingScheduleInstruction = New MultilevelBomInstruction("1063M - Patio Welding Schedule", sValue)
		oAssembly.Instructions.Add(oWeldingScheduleInstruction)
	End Sub

#End Region

#Region "       1153M - Welding Schedule"
	Private Sub Add_1153M_WeldingSchedule(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)
		' Forgent windows skip all of the logic below and use the separate Forgent saw, welding
		' and color-code routine instead.
		Dim bIsForgent As Boolean = CSSharedFunctions.CC_IsForgent(oWindow)
		If bIsForgent = False Then
			Dim oPatioAssemblyInstruction As MultilevelBomInstruction

			'Add the Welder Name instruction.
			Dim sAssembly As String = oAssembly.Name
			If oAssembly.Name.Contains("Sash") Then sAssembly = "Sash"

			Dim sValue As String = "W3"

			' Both rough-opening sizes are compared with 96 using a strict greater-than. For
			' example, width 100 with height 60 gives "2 Point", while exactly 96 by 96 keeps
			' "W3".
			Dim sngManawaROWidth As Single = GetInstructionValues_Numeric(oAssembly.Instructions("Manawa Rough Opening Width"))
			Dim sngManawaROHeight As Single = GetInstructionValues_Numeric(oAssembly.Instructions("Manawa Rough Opening Height"))

			' An existing Welder Name is never replaced. The size test here only chooses the value
			' used when the name has to be added.
			If oAssembly.Instructions("Welder Name") Is Nothing Then
				If sngManawaROWidth > 96 Or sngManawaROHeight > 96 Then
					sValue = "2 Point"
				End If
				AddNewAssemblyInstruction(oAssembly, "Welder Name", sValue)
			End If

			' Oversized assemblies stop here whether or not a Welder Name was just added, so they
			' get no 1153M schedule and no sash setup or position.
			If sngManawaROWidth > 96 Or sngManawaROHeight > 96 Then
				Exit Sub
			End If

			oPatioAssemblyInstruction = New MultilevelBomInstruction("1153M - Welding Schedule", sAssembly)
			oAssembly.Instructions.Add(oPatioAssemblyInstruction)

			If oAssembly.Name.Contains("Sash") Then
				'This instruction is used for potentially adding the gel coat footage.
				Dim sProductSequence As String = GetInstructionValues(oAssembly.Instructions("Product Sequence"))
				Dim sHingeDirection As String = GetInstructionValues(oAssembly.Instructions("Sash Hinging"))
				' This joins sequence, hinging and the normalized assembly name. For example,
				' "L110", "S" and "Sash" give "L110 - S - Sash".
				Dim sWelderSetup As String = sProductSequence & " - " & sHingeDirection & " - " & sAssembly
				AddNewAssemblyInstruction(oAssembly, "Welder Setup", sWelderSetup)

				Dim sStationaryOrSliding As String = ""
				Dim sWindowProduct As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)
				' For Tilt-Turn and Fixed products, "S" and "Stationary" both become "Stationary".
				' Tilt-Slide, Swinging and Entrance doors pass the hinging value through
				' unchanged. Any other product leaves Welder Position empty.
				If sWindowProduct = "Tilt-Turn" Or sWindowProduct = "Fixed" Then
					Select Case sHingeDirection
						Case "S", "Stationary"
							sStationaryOrSliding = "Stationary"
						Case Else
							sStationaryOrSliding = sHingeDirection
					End Select
				ElseIf sWindowProduct = "Tilt-Slide Door" Then
					sStationaryOrSliding = sHingeDirection
				ElseIf sWindowProduct = "Swinging Door" Or sWindowProduct = "Entrance Door" Then
					sStationaryOrSliding = sHingeDirection
				End If
				AddNewAssemblyInstruction(oAssembly, "Welder Position", sStationaryOrSliding)
			End If

		Else

			AddForgent_Saw_Welding_ColorCodeInstructions(oWindow, oAssembly)

		End If

	End Sub
#End Region

End Class
