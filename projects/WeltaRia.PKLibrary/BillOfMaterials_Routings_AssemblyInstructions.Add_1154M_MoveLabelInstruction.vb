' Adds move-label and welder instructions to a window's sash or frame bill-of-materials assembly,
' using configurator answers and the mull layout. The method exits early for glass-only or
' standalone glass units. Outside the Forgent Series it picks a welder code and adds it twice:
' once as the 1154M instruction and once as a Welder Name instruction. Only assemblies whose names
' contain Sash or Frame then get the color, hardware, display, performance, unit-type and PTAC
' labels. Frame assemblies outside bow and bay products also get applied, half-screen, mull and
' notched-corner labels.
#Region "Imports"

Imports System
Imports System.Collections.Generic
Imports WeltaRia
Imports TormeVex
Imports Microsoft.VisualBasic

#End Region

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
	Inherits VSAPKLibrary

#Region "Instruction Code"
#Region "Instruction Code - Manufacturing Sections"




#Region "Drills"

#Region "1154M - Move Label Instruction"
	' ************************************************************************************************
	' * Works for all windows except PS- PD or Bay or Bow or not Drill and Fit window. Adds an assembly instruction with species and finish
	' ************************************************************************************************
	Private Sub Add_1154M_MoveLabelInstruction(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)

		' Starts with an empty value and is filled with a welder code below; it is added to the
		' assembly only in the non-Forgent branch.
		Dim oDYNInstruction As New MultilevelBomInstruction("1154M - Move Label", "")
		Dim oSMG As MullHelpers.SubMullGroup
		Dim CurrentUnitType As String
		Dim CurrentHinging As String
		Dim oCommon As VSACommon
		Dim blnISFenTechWindow As Boolean
		'*****************************
		'STD 1154M For Move Label Instruction and New Welder Instruction  
		'****************************
		Dim DrillandFitName As String = CustomString("ReturnWindowProductName", Nothing, oWindow)  'To Determine the Drill and Fit Window Name
		' Used later to keep the frame-only labels off bow and bay products.
		Dim ProductTreeName As String = CustomString("ReturnProductTreeName", Nothing, oWindow)

		' Unit Type drives the early exit and the Sash Only and Frame Only labels further down.
		CurrentUnitType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True)
		CurrentHinging = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True)
		blnISFenTechWindow = CSSharedFunctions.CC_IsFenTechUnit(oWindow)

		' Glass-only and standalone glass units get no instruction at all, not even the welder
		' one, because both tests return before anything is added.
		If CurrentUnitType = "Glass Only" Then
			'If window is Glass Only then no operation required
			Exit Sub
			'Check for standalone component
		ElseIf CSSharedFunctions.CC_IsStandAloneComponentPartsGlass(oWindow) = True Then
			Exit Sub
		End If

		' The test is case-sensitive and needs the full text "Forgent Series", while the color
		' branch below matches the shorter "Forgent".
		If oWindow.SeriesName.Contains("Forgent Series") = False Then

			' The default code is W4; the two tests below may replace it, in order.
			oDYNInstruction.Value = "W4"

			' Either dimension over 96 is enough. Because the Door test runs afterwards, a door
			' 100 wide ends up as W3, not 2 Point.
			If oWindow.Width > 96 Or oWindow.Height > 96 Then
				oDYNInstruction.Value = "2 Point"
			End If
			If DrillandFitName.Contains("Door") Then
				oDYNInstruction.Value = "W3"
			End If
			' The same value is stored twice: on this instruction and on a separate Welder Name
			' instruction.
			oAssembly.Instructions.Add(oDYNInstruction)
			AddNewAssemblyInstruction(oAssembly, "Welder Name", oDYNInstruction.Value)
		End If
		' The sub-mull group feeds the field-mull and notch checks, while the factory-mull flags
		' read every mull of the common.
		oSMG = MullHelpers.GetSMGFromWindow(oWindow)
		oCommon = oWindow.ParentCommon
		Dim CurrentLiteStyle As String
		Dim CurrentDisplayUnit As String
		Dim Int_ColorCode As String
		Dim EF_ColorCode As String
		Dim CurrentPerformance As String


		' Any other assembly keeps only the welder instructions added above.
		If oAssembly.Name.Contains("Sash") Or oAssembly.Name.Contains("Frame") Then

			' These checks need to be made on all windows in Cost Center 115
			If Not IsNothing(oAssembly.Instructions("Divided Lites")) AndAlso oAssembly.Instructions("Divided Lites").Value = "Performance Divided Lites" Then
				' AndAlso keeps the Value read from running when no Divided Lites instruction
				' exists. The value must match exactly to add the PDL label.
				Dim oNewInstruction As New MultilevelBomInstruction("Move Label Info-PDL", "PDL")
				oAssembly.Instructions.Add(oNewInstruction)
			End If
			Dim ExteriorFeatureFrame As String
			Dim ExteriorFeatureColorFrame As String
			Dim InteriorColorFrame As String
			Dim ExteriorFeatureColor As String
			Dim ExteriorFeatureSashColor As String
			Dim ExteriorFeatureFrameColor As String


			' All six answers come from the Species-Finish-Color section and feed the
			' slash-separated color string used for series other than Forgent and Teutonic.
			ExteriorFeatureFrame = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Feature", True)
			ExteriorFeatureColorFrame = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Color", True)
			InteriorColorFrame = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Color", True)
			ExteriorFeatureColor = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Feature Color", True)
			ExteriorFeatureSashColor = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Feature Sash Color", True)
			ExteriorFeatureFrameColor = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Feature Frame Color", True)

			' Blank starting values leave empty slots in the slash string, so a missing lookup
			' shows as nothing between the slashes.
			CurrentLiteStyle = ""
			CurrentDisplayUnit = ""

			EF_ColorCode = ""
			Int_ColorCode = ""

			' Int_ColorCode is looked up from the Exterior Color answer, not from Interior Color.
			' Every color lookup here uses attribute 329 with "-" for both fallbacks.
			Int_ColorCode = PK_LookupAttribute(oWindow, "329", ExteriorFeatureColorFrame, "-", "-")

			'If not display unit leave Interior Color Field blank
			If InteriorColorFrame <> "" Then
				' A blank Interior Color answer leaves the first slot of the color string empty.
				CurrentDisplayUnit = PK_LookupAttribute(oWindow, "329", InteriorColorFrame, "-", "-")
			End If

			' The first matching branch wins. Aluminum Cladding always gives CLD, ignoring every
			' feature color. A general feature color beats the frame- or sash-specific one. A
			' specific answer of "None" leaves the code blank.
			If ExteriorFeatureFrame = "Aluminum Cladding" Then
				EF_ColorCode = "CLD"
			ElseIf (ExteriorFeatureColor <> "") Then
				EF_ColorCode = PK_LookupAttribute(oWindow, "329", ExteriorFeatureColor, "-", "-")
			ElseIf oAssembly.Name.Contains("Frame") And ExteriorFeatureFrameColor <> "" Then
				If (ExteriorFeatureFrameColor <> "None") Then
					EF_ColorCode = PK_LookupAttribute(oWindow, "329", ExteriorFeatureFrameColor, "-", "-")
				End If
			ElseIf oAssembly.Name.Contains("Sash") And ExteriorFeatureSashColor <> "" Then
				If ExteriorFeatureSashColor <> "None" Then
					EF_ColorCode = PK_LookupAttribute(oWindow, "329", ExteriorFeatureSashColor, "-", "-")
				End If
			End If

			' For these series the color label is built from species-finish descriptions instead
			' of the attribute lookups above, so EF_ColorCode and the other codes go unused here.
			If oWindow.SeriesName.Contains("Forgent") Or oWindow.SeriesName.Contains("Teutonic") Then
				Dim NewInstructionValue As String
				Dim FrameInterior As CSSharedFunctions.MilenixSpeciesFinishColorInfo
				Dim FrameExterior As CSSharedFunctions.MilenixSpeciesFinishColorInfo
				Dim FrameExteriorFinish As CSSharedFunctions.MilenixSpeciesFinishColorInfo
				Dim SashExterior As CSSharedFunctions.MilenixSpeciesFinishColorInfo

				NewInstructionValue = ""
				FrameInterior = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior")
				FrameExterior = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior")
				FrameExteriorFinish = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior")
				SashExterior = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Sash", "Exterior")

				Dim FrameExteriorColor As String
				Dim FrameExteriorFinishType As String

				Dim FrameInteriorColor As String
				Dim FrameInteriorFinish As String
				Dim SashExteriorColor As String

				FrameExteriorFinishType = FrameExterior.Finish
				FrameExteriorColor = FrameExterior.Color

				FrameInteriorColor = FrameInterior.Color
				FrameInteriorFinish = FrameInterior.Finish
				SashExteriorColor = SashExterior.Color

				' Frame is tested first, so a name containing both words takes the frame exterior
				' color. The interior finish always comes from the frame, e.g. "Stain |  Black"
				' with two spaces after the bar.
				If oAssembly.Name.Contains("Frame") Then
					NewInstructionValue = FrameInteriorFinish & " |  " & FrameExteriorColor
				ElseIf oAssembly.Name.Contains("Sash") Then
					NewInstructionValue = FrameInteriorFinish & " |  " & SashExteriorColor
				End If

				Dim oNewInstruction As New MultilevelBomInstruction("Move Label Info-Color", NewInstructionValue)
				oAssembly.Instructions.Add(oNewInstruction)
			Else
				' The format is display/feature/interior. For example, a blank interior answer, a
				' CLD feature code and an exterior lookup of "A1" give "/CLD/A1".
				CurrentLiteStyle = CurrentDisplayUnit & "/" & EF_ColorCode & "/" & Int_ColorCode
				Dim oNewInstruction As New MultilevelBomInstruction("Move Label Info-Color", CurrentLiteStyle)
				oAssembly.Instructions.Add(oNewInstruction)
			End If
			'Window Opening Control Device (Hardware-Accessories)
			Dim Sash_WOCD As String
			' Only the exact answer "Yes, Applied" adds the label, and that text is copied into
			' the instruction value.
			Sash_WOCD = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Window Opening Control Device")
			If Sash_WOCD = "Yes, Applied" Then
				Dim oNewInst As New MultilevelBomInstruction("Move Label Info-WOCD", Sash_WOCD)
				oAssembly.Instructions.Add(oNewInst)

			End If
			'Display Unit and Performance Labels
			Dim CurrentCasingJambsTrimValue As String
			' Read from the wrapping of the common's first window rather than from oWindow. Any
			' answer other than blank or "No" adds the Display label.
			CurrentCasingJambsTrimValue = GetQuestionCurrentBackEndValue(oCommon.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Display Unit")
			If CurrentCasingJambsTrimValue <> "" And CurrentCasingJambsTrimValue <> "No" Then
				CurrentCasingJambsTrimValue = "Display Unit"
				If CurrentCasingJambsTrimValue = "Display Unit" Then
					Dim oNewInstruction As New MultilevelBomInstruction("Move Label Info-Display Unit", "Display")
					oAssembly.Instructions.Add(oNewInstruction)
				End If
			End If
			'Performance Label
			CurrentPerformance = GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance")
			' Contains is case-sensitive. Blast is tested first, and "BLAST" does not contain
			' "Impact", so text naming both stays BLAST. Performance values matching neither word
			' add no label.
			If CurrentPerformance.Contains("Blast") Then
				CurrentPerformance = "BLAST"
			End If
			If CurrentPerformance.Contains("Impact") Or CurrentPerformance.Contains("Hurricane Zone") Then
				CurrentPerformance = "IMPACT"
			End If
			If CurrentPerformance = "BLAST" Or CurrentPerformance = "IMPACT" Then
				Dim oNewInstruction As New MultilevelBomInstruction("Move Label Info-Performance", CurrentPerformance)
				oAssembly.Instructions.Add(oNewInstruction)
			End If
			'Sash Only
			If CurrentUnitType = "Sash Only" Then
				Dim oNewInstruction As New MultilevelBomInstruction("Move Label Info-Sash Only", "Sash Only")
				oAssembly.Instructions.Add(oNewInstruction)
			End If
			'Frame Only
			If CurrentUnitType = "Frame Only" Then
				Dim oNewInstruction As New MultilevelBomInstruction("Move Label Info-Frame Only", "Frame Only")
				oAssembly.Instructions.Add(oNewInstruction)
			End If

			Dim strSummaries As String
			' The summary is taken as a ", "-separated list of visual indicators that is compared
			' exactly against each window of the common.
			strSummaries = GetInstructionValues(oAssembly.Instructions("Windows In Current Frame Summary"))

			'Installed Shipped Loose PTAC qtn
			For Each oWin As AWindow In oCommon.Windows
				Dim blnPTAC As Boolean
				blnPTAC = False
				'If loose ship is no then the Installed _PTAC applied
				For Each SubString As String In Split(strSummaries, ", ")
					If SubString = oWin.VisualIndicator Then
						blnPTAC = True
						Exit For
					End If
				Next
				If blnPTAC = True Then

					Dim PTAC As String
					PTAC = GetQuestionCurrentBackEndValue(oWin, "PTAC", "Ship PTAC Loose")
					If PTAC = "No" Then

						Dim oNewInst As New MultilevelBomInstruction("Move Label Info-PTAC Installed", "PTAC")
						oAssembly.Instructions.Add(oNewInst)
						Exit For
					End If
				End If
			Next
			'End Installed Shipped Loose PTAC qtn
			' If frame assembly then add this below instructions
			If oAssembly.Name.Contains("Frame") Then
				' Both words are matched case-sensitively against the product tree name, and
				' either one skips every frame-only label below.
				If Not ProductTreeName.Contains("Bow") And Not ProductTreeName.Contains("Bay") Then
					Dim ApplyFrameCasingExterior As String
					Dim ApplyFrameCasingInterior As String
					Dim JambsApplied_Inside As String
					Dim InsertScreen As String
					'Jambs Applied
					ApplyFrameCasingExterior = GetQuestionCurrentBackEndValue(oCommon.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Apply Exterior Casing/Accessories")
					ApplyFrameCasingInterior = GetQuestionCurrentBackEndValue(oCommon.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Apply Interior Casing/Accessories")
					JambsApplied_Inside = GetQuestionCurrentBackEndValue(oCommon.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Jambs Applied")

					If ApplyFrameCasingExterior = "Yes" Or ApplyFrameCasingInterior = "Yes" Or JambsApplied_Inside = "Yes" Then
						Dim oNewInstruction As New MultilevelBomInstruction("Move Label Info-Applied", "Applied")
						oAssembly.Instructions.Add(oNewInstruction)
					End If
					'End Jambs Applied
					'Insert Screen
					InsertScreen = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen")

					' Only the exact answer "Half Screen" adds a label, and its value is written
					' as "1/2 Screen".
					If InsertScreen = "Half Screen" Then
						Dim oNewInstruction As New MultilevelBomInstruction("Move Label Info-Half Screen", "1/2 Screen")
						oAssembly.Instructions.Add(oNewInstruction)
					End If
					'End .Insert Screen
					'*****************************************************************
					'Process reqd for Mull Move labels  
					'*****************************************************************

					' Have the option of storing this
					Dim colHorizontalWindows As MullList
					Dim blnFactoryMullToken As Boolean
					Dim blnV707MullToken As Boolean
					Dim blnReinforcedMullToken As Boolean
					Dim blnFlushMullToken As Boolean
					Dim blnNarrowMullToken As Boolean
					Dim blnFieldMullToken As Boolean

					' The list is filled from every mull in the common, not just the sub-mull
					' group, so a factory mull anywhere in the unit sets the flags.
					colHorizontalWindows = New MullList
					colHorizontalWindows.AddRange(oCommon.Mulls)
					'  Factory mull 
					blnFactoryMullToken = False
					'V707 Mull
					blnV707MullToken = False

					'Reinforced mull
					blnReinforcedMullToken = False
					'Narrow mull
					blnNarrowMullToken = False
					'Flush Mull
					blnFlushMullToken = False

					' The flags only collect, so many matching mulls still add each label once.
					' Within one mull, V707 or Impact takes precedence over Reinforced, but
					' different mulls can set both. Narrow and Flush are tested independently. A
					' factory mull with no selected option sets nothing.
					For Each oMull As Mull In colHorizontalWindows
						If oMull.MullType = MullTypes.FactoryMull Then
							If Not IsNothing(oMull.SelectedMullOption) Then
								blnFactoryMullToken = True
								'  Factory mull 
								If oMull.SelectedMullOption.BackendName = "V707" Or oMull.SelectedMullOption.BackendName = "Impact" Then
									blnV707MullToken = True
								ElseIf oMull.SelectedMullOption.BackendName.Contains("Reinforced") Then
									blnReinforcedMullToken = True
								End If
								If oMull.SelectedMullOption.BackendName.Contains("Narrow") Then
									blnNarrowMullToken = True
								End If
								If oMull.SelectedMullOption.BackendName.Contains("Flush") Then
									blnFlushMullToken = True
								End If

							End If
						End If
					Next
					' The labels are added in a fixed order, factory first, whatever order the
					' mulls were found in.
					If blnFactoryMullToken Then
						Dim NewInstruction As New MultilevelBomInstruction("Move Label Info-Factory Mull", "Factory Mull")
						oAssembly.Instructions.Add(NewInstruction)
					End If
					If blnV707MullToken Then
						Dim NewInstruction As New MultilevelBomInstruction("Move Label Info-V707 Mull", "V707 Mull")
						oAssembly.Instructions.Add(NewInstruction)
					End If
					If blnReinforcedMullToken Then
						Dim NewInstruction As New MultilevelBomInstruction("Move Label Info-Reinforced Mull", "Reinf. Mull")
						oAssembly.Instructions.Add(NewInstruction)
					End If
					If blnNarrowMullToken Then
						Dim NewInstruction As New MultilevelBomInstruction("Move Label Info-Narrow Mull", "Narrow Mull")
						oAssembly.Instructions.Add(NewInstruction)
					End If
					If blnFlushMullToken Then
						Dim NewInstruction As New MultilevelBomInstruction("Move Label Info-Flush Mull", "Flush Mull")
						oAssembly.Instructions.Add(NewInstruction)
					End If

					'Field Mull
					blnFieldMullToken = False
					' Field mulls come from the window's sub-mull group only. A mull matches
					' if any side's window list contains this window, or if it is the window's
					' first mull on any side. The first match ends the search.
					For Each oMull As Mull In oSMG.Mulls
						If (oMull.MullType.ToString = "FieldMull") Then    'NOTE: Frame members are excluded because only concerned about window operations

							Dim blnCheckMull As Boolean = oMull.LeftWindows.Contains(oWindow) Or oMull.RightWindows.Contains(oWindow) Or oMull.TopWindows.Contains(oWindow) Or oMull.BottomWindows.Contains(oWindow)

							If blnCheckMull Or (oWindow.LeftMulls.Count > 0 AndAlso oMull Is oWindow.LeftMulls(0)) Or (oWindow.RightMulls.Count > 0 AndAlso oMull Is oWindow.RightMulls(0)) _
							   Or (oWindow.TopMulls.Count > 0 AndAlso oMull Is oWindow.TopMulls(0)) Or (oWindow.BottomMulls.Count > 0 AndAlso oMull Is oWindow.BottomMulls(0)) Then

								blnFieldMullToken = True
								Exit For

							End If

						End If
					Next
					' At most one Field Mull label is added, since the search above stops at the
					' first match.
					If blnFieldMullToken Then
						Dim NewInstruction As New MultilevelBomInstruction("Move Label Info-Field Mull", "Field Mull")
						oAssembly.Instructions.Add(NewInstruction)
					End If

					'Notched Corners
					Dim newNotchInst As MultilevelBomInstruction
					' Each corner found adds " XX," once, and the Contains guard blocks repeats
					' even when several mulls touch the same corner.
					Dim strCornerCodeNotch As String = "Notch" 'Assume its notched all around

					For Each oMull As Mull In oSMG.Mulls
						' Only factory and frame mulls of the sub-mull group can notch a corner,
						' and edges must meet by exact coordinate equality.
						If oMull.MullType = MullTypes.FactoryMull Or oMull.MullType = MullTypes.FrameMull Then
							Select Case oMull.MullOrientation
								Case MullOrientations.Horizontal

									' A horizontal mull gives the left corner when it starts at or
									' before the window's start X, and the right corner when it
									' ends at or past the window's end X. A mull spanning the
									' whole edge therefore adds both corners.
									If (oWindow.StartY = oMull.EndY) AndAlso (oMull.TopWindows.Contains(oWindow)) AndAlso oMull.StartX <= oWindow.StartX AndAlso Not strCornerCodeNotch.Contains("BL") Then  'Bottom of the window is at the mull and the mull is left of the window
										strCornerCodeNotch = strCornerCodeNotch + " BL,"
									End If

									If (oWindow.EndY = oMull.StartY) AndAlso (oMull.BottomWindows.Contains(oWindow)) AndAlso oMull.StartX <= oWindow.StartX AndAlso Not strCornerCodeNotch.Contains("TL") Then  'top of the window is at the mull and the mull is left of the window
										strCornerCodeNotch = strCornerCodeNotch + " TL,"
									End If

									If (oWindow.EndY = oMull.StartY) AndAlso (oMull.BottomWindows.Contains(oWindow)) AndAlso oMull.EndX >= oWindow.EndX AndAlso Not strCornerCodeNotch.Contains("TR") Then  'top of the window is at the mull and the mull is right of the window
										strCornerCodeNotch = strCornerCodeNotch + " TR,"
									End If

									If (oWindow.StartY = oMull.EndY) AndAlso (oMull.TopWindows.Contains(oWindow)) AndAlso oMull.EndX >= oWindow.EndX AndAlso Not strCornerCodeNotch.Contains("BR") Then  'bottom of the window is at the mull and the mull is right of the window
										strCornerCodeNotch = strCornerCodeNotch + " BR,"
									End If

								Case MullOrientations.Vertical
									' Vertical mulls apply the same idea on the Y axis: starting
									' at or below the window's start Y gives the bottom corner,
									' and ending at or past its end Y gives the top corner.
									If (oWindow.StartX = oMull.EndX) AndAlso (oMull.RightWindows.Contains(oWindow)) AndAlso oMull.StartY <= oWindow.StartY AndAlso Not strCornerCodeNotch.Contains("BL") Then   'left side of window is at mull and the mull is under the window
										strCornerCodeNotch = strCornerCodeNotch + " BL,"
									End If
									If (oWindow.StartX = oMull.EndX) AndAlso (oMull.RightWindows.Contains(oWindow)) AndAlso oMull.EndY >= oWindow.EndY AndAlso Not strCornerCodeNotch.Contains("TL") Then   'left side of window is at mull and the mull is over the window
										strCornerCodeNotch = strCornerCodeNotch + " TL,"
									End If
									If (oWindow.EndX = oMull.StartX) AndAlso (oMull.LeftWindows.Contains(oWindow)) AndAlso oMull.EndY >= oWindow.EndY AndAlso Not strCornerCodeNotch.Contains("TR") Then  'right side of window is at mull and the mull is over the window 
										strCornerCodeNotch = strCornerCodeNotch + " TR,"
									End If
									If (oWindow.EndX = oMull.StartX) AndAlso (oMull.LeftWindows.Contains(oWindow)) AndAlso oMull.StartY <= oWindow.StartY AndAlso Not strCornerCodeNotch.Contains("BR") Then  'right side of window is at mull and the mull is under the window
										strCornerCodeNotch = strCornerCodeNotch + " BR,"
									End If
							End Select
						End If
					Next
					' An unchanged string means no corner matched and no label is added. Otherwise
					' the trailing comma is dropped: for example, "Notch BL, TR," becomes "Notch
					' BL, TR".
					If strCornerCodeNotch <> "Notch" Then
						strCornerCodeNotch = strCornerCodeNotch.Remove(strCornerCodeNotch.Length - 1, 1)
						newNotchInst = New MultilevelBomInstruction("Move Label Info-Notching Corners", strCornerCodeNotch)
						oAssembly.Instructions.Add(newNotchInst)
					End If
				End If

			End If

		End If

	End Sub

#End Region

#End Region

#End Region


#End Region

End Class
