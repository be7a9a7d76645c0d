' Works out lengths and lumber for the wood parts of a multilevel bill of materials by reading and
' writing named instructions on parts and assemblies. GetFinishedWoodPartLength picks a finished
' length for a make-to-order wood part: a stocked finished length from a lookup table, or else the
' cut-stock length from GetCutstockLength or the rounded cut length.
' AddLumberPartsToCutstockAssembly turns each non-purchased cut-stock part into a lumber part with
' board feet. It also brings nominal thickness text into line and totals quantities per nominal
' thickness on the assembly. AddLumberSubAssembliesToCutstockAssembly groups parts tagged Part
' Type "Lumber" and Cutstock Class "Solid" into rip-length sub-assemblies and sets their saw
' routing and next operation.
Imports System.Collections.Generic
Imports System.Data
Imports System.Windows.Forms
Imports TormeVex
Imports ZALDETIA.DataLayer
Imports WeltaRia
Imports Microsoft.VisualBasic

Partial Public Class BillOfMaterials
	Inherits GeneratedScript_BillOfMaterials

	''' <summary>
	''' Starts from Part Length and revises it only for MakeToOrderWoodPart parts that have no
	''' Radius instruction; every other part returns Part Length unchanged.
	''' </summary>
	Private Function GetFinishedWoodPartLength(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal oPart As MultilevelBomPart) As Single
		Dim CutLength As Single = GetInstructionValues_Numeric(oPart.Instructions("Cut Length (Rounded)"))
		' A zero rounded cut length falls back to the plain Cut Length instruction.
		If CutLength = 0 Then
			CutLength = GetInstructionValues_Numeric(oPart.Instructions("Cut Length"))
		End If
		Dim intLength As Single = GetInstructionValues_Numeric(oPart.Instructions("Part Length"))
		Dim TotalFinishedLength As Single

		TotalFinishedLength = intLength
		If oPart.ID = "MakeToOrderWoodPart" Then
			Dim bMatch As Boolean
			Dim revisedprofile As String
			Dim strNotenon As String = GetInstructionValues(oPart.Instructions("No Tenon"))
			Dim strProfile As String = GetInstructionValues(oPart.Instructions("Profile"))
			' The production line unit is fetched as a string through the library class call;
			' below it only matters whether it equals one of the assembly names.
			Dim strUnit As String = CStr(LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "GetProductionLine_Units_Wood", New Object() {oWindow, "Unit"}))

			bMatch = False
			' A bottom sash on the radius and direct set line is treated as a double hung unit, so
			' it qualifies for the stocked-length match below.
			If oAssembly.Name = "Sash - Bottom" And strUnit = "Radius and Direct Set Assembly" Then
				strUnit = "Double Hung Assembly"
			End If
			' Parts carrying a Radius instruction skip both the stocked-length match and the No
			' Tenon fallback, so they keep Part Length.
			If oPart.Instructions("Radius") Is Nothing Then
				If CSSharedFunctions.CC_IsDoubleHung(oWindow) Or CSSharedFunctions.CC_IsSingleHung(oWindow) Or _
				CSSharedFunctions.CC_IsDoubleSingleHungStudio(oWindow) Or CSSharedFunctions.CC_IsDoubleSingleHungTransom(oWindow) Or _
				CSSharedFunctions.CC_IsSingleSliding(oWindow) Or CSSharedFunctions.CC_IsDoubleSliding(oWindow) Or _
				CSSharedFunctions.CC_IsTripleSliding(oWindow) Or CSSharedFunctions.CC_IsQuadSliding(oWindow) Or _
				strUnit = "Double Hung Assembly" Or strUnit = "Sliding Window Assembly" Then
					Dim dblTenon As Single
					Dim dtTenon As DataTable
					Dim TenonQty As Integer
					Dim dr As DataRow
					Dim dblCurrentTenon As Single

					' The profile is mapped through attribute 427. Only the three Double Hung
					' results in the Select try stocked parts; any other result leaves bMatch
					' False.
					revisedprofile = CommonConstants.PK_LookupAttribute(oWindow, "427", strProfile, "-", "-")
					' we want parts to match in tbls, header, sash and streetsheet bottom rail for the following Prods
					Select Case revisedprofile
						Case "Double Hung MJ", "Double Hung T-6 Machine #1", "Double Hung T-6 Machine #2"
							dblTenon = 0
							' dblTenon is zero here, so the stocked-part lookup uses the bare cut
							' length.
							dtTenon = CSSharedFunctions.BOM_GetFinishedPart(LibraryObject, strProfile, "Pine", "Pine", CutLength + dblTenon)
							If dtTenon.Rows.Count = 0 Then
								' With no stocked part the length becomes cut length plus 6,
								' rounded. bMatch stays False, so the No Tenon branch below still
								' replaces this value when No Tenon is "True" or "False".
								TotalFinishedLength = GeneralMath.Round(CutLength + 6, 1, GeneralMath.RoundDirection.Nearest)
							Else
								'get associated tenon types
								GetStockedFinishedParts_GetTenonTypes(oWindow.ParentCommon, oWindow, oAssembly, oPart, dtTenon)
								TenonQty = 0
								' Rows are taken shortest first. The first row is always accepted,
								' and a longer one replaces it only while it needs fewer pieces.
								' Example: cut length 50 with lengths 30, 60, 100 gives 30 (2
								' pieces), then 60 (1 piece); 100 still needs 1 piece, so the loop
								' exits and the result is 60.
								For Each dr In dtTenon.Select("", "Part Length")
									dblCurrentTenon = CSng(dr("Part Length"))
									If TenonQty = 0 OrElse (dblCurrentTenon <> 0 AndAlso Math.Ceiling(CutLength / dblCurrentTenon) < TenonQty) Then
										TenonQty = CInt(Math.Ceiling(CutLength / dblCurrentTenon))
										TotalFinishedLength = dblCurrentTenon
										bMatch = True
									Else
										Exit For
									End If
								Next
							End If
					End Select
				End If

				' Reached when no stocked length was chosen, including the no-rows case and
				' profiles outside the Select.
				If bMatch = False Then
					' Any other No Tenon value, such as an empty one, keeps the value already in
					' TotalFinishedLength.
					If strNotenon = "True" Then
						Dim dblstockedlen As Single = GetCutstockLength(oWindow, oPart)
						TotalFinishedLength = dblstockedlen
					ElseIf strNotenon = "False" Then
						' Reads the rounded cut length directly, without the fallback to Cut
						' Length used at the top.
						TotalFinishedLength = GetInstructionValues_Numeric(oPart.Instructions("Cut Length (Rounded)"))
					End If
				End If
			End If
		End If
		Return TotalFinishedLength
	End Function

	''' <summary>
	''' Adds a handling allowance to a base length and rounds the sum. The allowance is 0.5, or 2.0
	''' for VistaLuxe glazing bead outside complementary products, when the part has no Cutstock
	''' Template; it is 1 when a template exists.
	''' </summary>
	Private Function GetCutstockLength(ByVal oWindow As AWindow, ByVal oPart As MultilevelBomPart) As Single
		Dim CutLength As Single = GetInstructionValues_Numeric(oPart.Instructions("Cut Length (Rounded)"))
		' GetFinishedWoodPartLength calls this only when No Tenon is "True", so that caller never
		' takes this branch.
		If GetInstructionValues(oPart.Instructions("No Tenon")) = "False" Then
			CutLength = GetInstructionValues_Numeric(oPart.Instructions("Finished Wood Part Length"))
		End If
		' Example: a base of 30.2 without a template gives 30.7, or 32.2 for a qualifying glazing
		' bead; with a template it gives 31.2.
		If oPart.Instructions("Cutstock Template") Is Nothing Then
			CutLength = CutLength + 0.5
			If oWindow.SeriesName = "VistaLuxe Collection" AndAlso Not CSSharedFunctions.CC_IsComplementaryProducts(oWindow) AndAlso GetInstructionValues(oPart.Instructions("Part Type")) = "Glazing Bead" Then
				CutLength = CutLength + 1.5
			End If
			CutLength = GeneralMath.Round(CutLength, 1, GeneralMath.RoundDirection.Nearest)
		Else
			CutLength = CutLength + 1
			CutLength = GeneralMath.Round(CutLength, 1, GeneralMath.RoundDirection.Nearest)
		End If
		Return CutLength
	End Function

	''' <summary>
	''' Appends one lumber part per non-purchased cut-stock part. The original part's description
	''' and parts-list text are rewritten when the lumber lookup changes the nominal thickness.
	''' Per-thickness quantities, surface thickness and resaw notes are also recorded on the
	''' assembly.
	''' </summary>
	Private Sub AddLumberPartsToCutstockAssembly(ByVal Common As VSACommon, ByVal oCutstockAssembly As MultilevelBom)
		Dim newpart As MultilevelBomPart
		' Vivante is decided from the first window only, and it chooses which parts-list
		' instruction is rewritten below.
		Dim blnVivante As Boolean = CSSharedFunctions.CC_IsVivante(Common.Windows(0))

		' New parts are collected here and appended after the loop, so oCutstockAssembly.Parts is
		' not changed while it is being enumerated.
		Dim newparts As New MultilevelBomPartList

		For Each oPart As MultilevelBomPart In oCutstockAssembly.Parts
			Dim newpartinstruction As MultilevelBomInstruction
			Dim instcutstockthickness, CurrentCutstockThickness, intQty, intLength, intScrollWidth, PartBoardFeet As Single
			Dim instcutstocknominalthickness, strCutstockSpecies, CurrentCutstockNominalThickness, PartWoodMaterial As String
			Dim blnPart As Boolean

			blnPart = False

			' MakeToOrderCutstock parts are never checked as purchased, so they always get a
			' lumber part.
			If oPart.ID <> "MakeToOrderCutstock" Then
				blnPart = LookupTrackpointValue_CheckIfPurchasedPart(Common, oPart)
			End If
			' Defaults used when an instruction is missing or non-numeric: length 0, width 0,
			' thickness 0.75, quantity 1.
			intLength = 0
			intScrollWidth = 0
			instcutstockthickness = 0.75
			instcutstocknominalthickness = ""
			strCutstockSpecies = ""
			intQty = 1

			If blnPart = False Then
				If Not oPart.Instructions("Cut Length (Rounded)") Is Nothing Then
					If IsNumeric(oPart.Instructions("Cut Length (Rounded)").Value) = True Then
						intLength = CSng(oPart.Instructions("Cut Length (Rounded)").Value)
					End If
				End If
				If oPart.Instructions("Cutstock Width") Is Nothing = False Then
					If IsNumeric(oPart.Instructions("Cutstock Width").Value) = True Then
						intScrollWidth = CSng(oPart.Instructions("Cutstock Width").Value)
					End If
				End If
				If oPart.Instructions("Cutstock Thickness") Is Nothing = False Then
					If IsNumeric(oPart.Instructions("Cutstock Thickness").Value) = True Then
						instcutstockthickness = CSng(oPart.Instructions("Cutstock Thickness").Value)
					End If
				End If
				If oPart.Instructions("Cutstock Species") Is Nothing = False Then
					strCutstockSpecies = oPart.Instructions("Cutstock Species").Value
				End If
				If oPart.Instructions("Cutstock Nominal Thickness") Is Nothing = False Then
					instcutstocknominalthickness = oPart.Instructions("Cutstock Nominal Thickness").Value
				End If

				If oPart.Instructions("Quantity") Is Nothing = False Then
					If IsNumeric(oPart.Instructions("Quantity").Value) = True Then
						intQty = CSng(oPart.Instructions("Quantity").Value)
					End If
				End If
				' Because thickness defaults to 0.75, a nominal thickness is derived whenever none
				' is given, unless the instruction supplies zero or less.
				If instcutstockthickness > 0 And instcutstocknominalthickness = "" Then 'Part based
					instcutstocknominalthickness = GetCutstockNominalThickness_Old(instcutstockthickness, strCutstockSpecies)
				End If

				' Starts with the placeholder ID. The lookup at the ID assignment reads the
				' instructions added just below, so they must be present first.
				newpart = New MultilevelBomPart("SpecialOrderLumber", 1)
				AddNewPartInstruction(newpart, "Part Type", "Lumber")
				AddNewPartInstruction(newpart, "Cutstock Class", GetInstructionValues(oPart.Instructions("Cutstock Class")))
				AddNewPartInstruction(newpart, "Cut Length", CStr(intLength))
				AddNewPartInstruction(newpart, "Cutstock Width", CStr(intScrollWidth))
				AddNewPartInstruction(newpart, "Cutstock Thickness", CStr(instcutstockthickness))

				AddNewPartInstruction(newpart, "Cutstock Species", strCutstockSpecies)

				newpart.ID = LookupTrackpointValue_LumberPartID(Common, newpart)
				' Field mull, ship-loose and loose instructions of the cut-stock part are carried
				' onto the lumber part.
				For Each newpartinstruction In oPart.Instructions
					If newpartinstruction.Name.StartsWith("Field Mull Wood/Metal") Or newpartinstruction.Name.StartsWith("Ship Loose") Or newpartinstruction.Name.StartsWith("Loose ") Then
						AddNewPartInstruction(newpart, newpartinstruction.Name, newpartinstruction.Value)
					End If
				Next

				CurrentCutstockNominalThickness = instcutstocknominalthickness
				' A Lumber Nominal Thickness on the new part overrides the cut-stock value for the
				' description and for the thickness reconciliation below.
				If newpart.Instructions("Lumber Nominal Thickness") Is Nothing = False Then CurrentCutstockNominalThickness = newpart.Instructions("Lumber Nominal Thickness").Value
				newpart.Description = "Lumber " & CurrentCutstockNominalThickness & " " & strCutstockSpecies

				' The placeholder ID still being in place after the lookup marks the part as
				' special order with a purchase description.
				If newpart.ID = "SpecialOrderLumber" Then
					newpart.SpecialOrder = True
					PartWoodMaterial = strCutstockSpecies
					If PartWoodMaterial = "Custom" Then
						If Not Common.Windows(0).QuestionGroups("Species-Finish-Color") Is Nothing AndAlso Not Common.Windows(0).QuestionGroups("Species-Finish-Color").Questions("Custom Species") Is Nothing AndAlso Common.Windows(0).QuestionGroups("Species-Finish-Color").Questions("Custom Species").Visible AndAlso Common.Windows(0).QuestionGroups("Species-Finish-Color").Questions("Custom Species").CurrentStringValue.Length > 0 Then
							PartWoodMaterial = PartWoodMaterial & ", " & Common.Windows(0).QuestionGroups("Species-Finish-Color").Questions("Custom Species").CurrentStringValue
						End If
						' A non-empty back-end custom species replaces any species text built from
						' the visible question.
						Dim CustomSpeciesfromBackend As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Custom Species", True, "")
						If CustomSpeciesfromBackend.Length > 0 Then
							PartWoodMaterial = CustomSpeciesfromBackend
						End If
					End If
					Dim strPurchaseDesc As String = PartWoodMaterial & ", " & CurrentCutstockNominalThickness
					AddNewPartInstruction(newpart, "PurchaseDescription", strPurchaseDesc)
				End If
				AddNewPartInstruction(newpart, "Quantity", CStr(1))

				PartBoardFeet = 0
				' Board feet are thickness × (width + 0.125) × length / 144 × quantity. Example:
				' 0.75 × 3.5 × 48 / 144 × 2 = 1.75.
				PartBoardFeet = CSng(((instcutstockthickness * (intScrollWidth + 0.125) * intLength) / 144) * intQty)
				' The part value is set only for positive board feet, but the Board Feet
				' instruction is always added, even when it is 0.
				If PartBoardFeet > 0 Then newpart.Value = PartBoardFeet
				AddNewPartInstruction(newpart, "Board Feet", CStr(PartBoardFeet))

				newparts.Add(newpart)

				'-----look for cutting or parts list instructions and fix it to the right thickness-----
				CurrentCutstockThickness = instcutstockthickness
				If newpart.Instructions("Lumber Thickness") Is Nothing = False Then
					If IsNumeric(newpart.Instructions("Lumber Thickness").Value) Then CurrentCutstockThickness = CSng(newpart.Instructions("Lumber Thickness").Value)
				End If
				' Text is replaced only when the old thickness is present and the new one is not,
				' so a value already updated is left alone.
				If oPart.Description.Contains(instcutstocknominalthickness) And Not oPart.Description.Contains(CurrentCutstockNominalThickness) Then
					oPart.Description = oPart.Description.Replace(instcutstocknominalthickness, CurrentCutstockNominalThickness)
				End If
				If blnVivante = False Then
					If Not oPart.Instructions("1094W - Cutting Parts List") Is Nothing Then
						If oPart.Instructions("1094W - Cutting Parts List").Value.Contains(instcutstocknominalthickness) And Not oPart.Instructions("1094W - Cutting Parts List").Value.Contains(CurrentCutstockNominalThickness) Then
							oPart.Instructions("1094W - Cutting Parts List").Value = oPart.Instructions("1094W - Cutting Parts List").Value.Replace(instcutstocknominalthickness, CurrentCutstockNominalThickness)
							If Not oPart.Instructions("Cutstock Nominal Thickness") Is Nothing AndAlso Not oPart.Instructions("Cutstock Nominal Thickness").Value.Contains(CurrentCutstockNominalThickness) Then oPart.Instructions("Cutstock Nominal Thickness").Value = CurrentCutstockNominalThickness
						End If
					End If
				Else
					If Not oPart.Instructions("1094F - Saw Parts List") Is Nothing Then
						If oPart.Instructions("1094F - Saw Parts List").Value.Contains(instcutstocknominalthickness) And Not oPart.Instructions("1094F - Saw Parts List").Value.Contains(CurrentCutstockNominalThickness) Then
							oPart.Instructions("1094F - Saw Parts List").Value = oPart.Instructions("1094F - Saw Parts List").Value.Replace(instcutstocknominalthickness, CurrentCutstockNominalThickness)
							If Not oPart.Instructions("Cutstock Nominal Thickness") Is Nothing AndAlso Not oPart.Instructions("Cutstock Nominal Thickness").Value.Contains(CurrentCutstockNominalThickness) Then oPart.Instructions("Cutstock Nominal Thickness").Value = CurrentCutstockNominalThickness
						End If
					End If
				End If
				' When the lumber thickness differs, the original cut-stock thickness is kept as
				' Surface Cutstock Thickness. The assembly keeps only the first such value, and
				' only when it has no Cutstock Template.
				If instcutstockthickness <> CurrentCutstockThickness Then
					AddNewPartInstruction(oPart, "Surface Cutstock Thickness", CStr(instcutstockthickness))
					If oCutstockAssembly.Instructions("Cutstock Template") Is Nothing And oCutstockAssembly.Instructions("Surface Cutstock Thickness") Is Nothing Then
						AddNewAssembyInstruction(oCutstockAssembly, "Surface Cutstock Thickness", CStr(instcutstockthickness))
					End If
				End If
				If oPart.Instructions("Quantity") Is Nothing = False Then
					If IsNumeric(oPart.Instructions("Quantity").Value) = True Then
						' Uses the part's Cutstock Nominal Thickness, or the derived value
						' when the part has none.
						Dim CurrentCutstockNominalThicknessAssembly As String = instcutstocknominalthickness
						If Not oPart.Instructions("Cutstock Nominal Thickness") Is Nothing Then CurrentCutstockNominalThicknessAssembly = oPart.Instructions("Cutstock Nominal Thickness").Value
						' Trims thickness text to its nominal fraction for the key. Example: "5/4
						' Poplar" becomes "5/4 ", then "5/4", giving the key "5/4 Cutstock
						' Quantity"; "12/4 Oak" becomes "12/4".
						If CurrentCutstockNominalThicknessAssembly.Contains("/4 ") And CurrentCutstockNominalThicknessAssembly.Length > 4 Then
							CurrentCutstockNominalThicknessAssembly = CurrentCutstockNominalThicknessAssembly.Substring(0, 4)
							If CurrentCutstockNominalThicknessAssembly.EndsWith(" ") Then CurrentCutstockNominalThicknessAssembly = CurrentCutstockNominalThicknessAssembly.Remove(CurrentCutstockNominalThicknessAssembly.Length - 1, 1)
						End If
						' Quantities are totalled per nominal thickness key. A non-numeric
						' existing total is left unchanged.
						If oCutstockAssembly.Instructions(CurrentCutstockNominalThicknessAssembly & " Cutstock Quantity") Is Nothing Then
							AddNewAssembyInstruction(oCutstockAssembly, CurrentCutstockNominalThicknessAssembly & " Cutstock Quantity", oPart.Instructions("Quantity").Value)
						ElseIf oCutstockAssembly.Instructions(CurrentCutstockNominalThicknessAssembly & " Cutstock Quantity") Is Nothing = False Then
							If IsNumeric(oCutstockAssembly.Instructions(CurrentCutstockNominalThicknessAssembly & " Cutstock Quantity").Value) Then
								oCutstockAssembly.Instructions(CurrentCutstockNominalThicknessAssembly & " Cutstock Quantity").Value = CStr(CDbl(oCutstockAssembly.Instructions(CurrentCutstockNominalThicknessAssembly & " Cutstock Quantity").Value) + CSng(oPart.Instructions("Quantity").Value))
							End If
						End If
					End If
				End If
				' Thin 8/4 cut stock, at 0.90625 or less, flags the assembly for resawing in
				' cutting.
				If instcutstocknominalthickness = "8/4" AndAlso instcutstockthickness <= 0.90625 Then
					AddNewAssembyInstruction(oCutstockAssembly, "Resaw in Cutting", "One makes Two")
				End If
				AddNewPartInstruction(newpart, "Rip Width", GetInstructionValues(oPart.Instructions("Rip Width")))
			End If
		Next
		' Appended only after the loop; see the note on newparts.
		For Each newpart In newparts
			oCutstockAssembly.Parts.Add(newpart)
		Next
	End Sub

	''' <summary>
	''' Puts each solid lumber part into a rip-length sub-assembly shared by parts with the same
	''' thickness, species, class, rip width and cut length. It sets saw routing unless the parent
	''' holds a radius door sash, and picks the next operation from the template and thickness data.
	''' </summary>
	Private Sub AddLumberSubAssembliesToCutstockAssembly(ByVal Common As VSACommon, ByVal oWindow As AWindow, ByVal oCutstockAssembly As MultilevelBom)
		Dim LumberParts As New MultilevelBomPartList
		Dim bFirstAssembly As Boolean
		' Matching parts are gathered first, so only parts present before this method runs are
		' processed.
		For Each oPart As MultilevelBomPart In oCutstockAssembly.Parts
			If GetInstructionValues(oPart.Instructions("Cutstock Class")) = "Solid" AndAlso GetInstructionValues(oPart.Instructions("Part Type")) = "Lumber" Then
				LumberParts.Add(oPart)
			End If
		Next
		For Each oPart As MultilevelBomPart In LumberParts
			Dim LumberSpecies, NominalThickness, CutstockClass, strFracRipWidth, strFracCutLength As String
			Dim dblRipWidth, dblOldCutstockThickness, dblActualThickness As Single
			Dim newassembly As MultilevelBom
			Dim newpart As MultilevelBomPart
			Dim ParentAssembly As MultilevelBom
			Dim nextoperation, strProfile As String
			Dim boolAdeQt As Boolean
			Dim blnResaw As Boolean

			LumberSpecies = GetInstructionValues(oPart.Instructions("Species"))
			NominalThickness = GetInstructionValues(oPart.Instructions("Nominal Thickness"))
			CutstockClass = GetInstructionValues(oPart.Instructions("Cutstock Class"))
			strFracRipWidth = GetInstructionValues(oPart.Instructions("Rip Width (Fractional Inches)"))
			strFracCutLength = GetInstructionValues(oPart.Instructions("Cut Length (Fractional Inches)"))
			dblRipWidth = GetInstructionValues_Numeric(oPart.Instructions("Rip Width"))

			strProfile = GetInstructionValues(oCutstockAssembly.Instructions("Profile"))

			' The name combines five values; an existing sub-assembly with that name is reused,
			' which is how matching parts end up together.
			newassembly = New MultilevelBom("Rip Length " & NominalThickness & " " & LumberSpecies & " " & CutstockClass & " " & strFracRipWidth & " " & strFracCutLength, 1)
			If oCutstockAssembly(newassembly.Name) Is Nothing Then
				oCutstockAssembly.Add(newassembly)
			Else
				newassembly = oCutstockAssembly(newassembly.Name)
			End If

			AddNewAssembyInstruction(newassembly, "Lumber Type", LumberSpecies & " " & NominalThickness & " " & CutstockClass)
			AddNewAssembyInstruction(newassembly, "Species", LumberSpecies)
			AddNewAssembyInstruction(newassembly, "Nominal Thickness", NominalThickness)
			AddNewAssembyInstruction(newassembly, "Cutstock Class", CutstockClass)
			AddNewAssembyInstruction(newassembly, "Profile", strProfile)

			' A copy goes into the sub-assembly. The original is flagged RemoveAssembly for the
			' FilterMultiLevelBOMPartList call at the end.
			newpart = CopyBOMParts(New MultilevelBomPart, oPart)
			newassembly.Parts.Add(newpart)
			AddNewPartInstruction(oPart, "RemoveAssembly", "True")

			'report
			AddNewPartInstruction(newpart, "1231W - Wood Saw Parts List", strFracRipWidth)
			AddNewPartInstruction(newpart, "1315W - Rip Length Label", strFracRipWidth)
			AddNewPartInstruction(newpart, "Rip Width", CStr(dblRipWidth))
			AddNewAssembyInstruction(newassembly, "Rip Width", CStr(dblRipWidth))
			AddNewAssembyInstruction(newassembly, "Rip Length", CStr(CommonConstants.Frac2Num(strFracCutLength)))
			AddNewAssembyInstruction(newassembly, "Profile", strProfile)
			AddNewPartInstruction(newpart, "Profile", strProfile)

			bFirstAssembly = False

			' If any part of the parent assembly has a Radius Door Sash instruction, the saw
			' route, lead time and releasing view are skipped.
			ParentAssembly = CSSharedFunctions.BOM_GetParentAssembly(Common, oCutstockAssembly)

			If Not ParentAssembly Is Nothing Then
				For Each op As MultilevelBomPart In ParentAssembly.Parts
					If Not op.Instructions("Radius Door Sash") Is Nothing Then
						bFirstAssembly = True
					End If
				Next
			End If
			If bFirstAssembly = False Then

				CSSharedFunctions.BOM_AddRouteCodes(newassembly.Routing, "Bradedor Wood Saws", 216, 0, 0)

				AddNewAssembyInstruction(newassembly, "Leadtime Bradedor Wood Saws", CStr(1))
				AddNewAssembyInstruction(newassembly, "Releasing View", "Bradedor Wood Saws")
			End If
			boolAdeQt = False
			blnResaw = False
			dblOldCutstockThickness = GetInstructionValues_Numeric(oPart.Instructions("Cutstock Thickness"))
			dblActualThickness = GetInstructionValues_Numeric(oPart.Instructions("Actual Thickness"))

			' Example with cut-stock thickness 0.75: an actual thickness of 1.75 exceeds 1.5, so
			' it is resawn; 1.0 is resurfaced; 0.75 sets neither flag.
			If dblActualThickness > dblOldCutstockThickness * 2 Then
				blnResaw = True
			Else
				If dblOldCutstockThickness <> dblActualThickness Then
					boolAdeQt = True
				End If
			End If
			nextoperation = ""
			dblRipWidth = GetInstructionValues_Numeric(oPart.Instructions("Cutstock Width"))
			' The order of checks matters: without a template the next operation is always
			' Staging. Resurface is tested before Resaw, but the two flags never both hold.
			If GetInstructionValues(oCutstockAssembly.Instructions("Cutstock Template")).Length = 0 Then
				nextoperation = "Staging"
			ElseIf boolAdeQt Then
				nextoperation = "Resurface"
			ElseIf blnResaw Then
				nextoperation = "Resaw"
			Else
				nextoperation = "Glue"
			End If

			AddNewAssembyInstruction(newassembly, "Next Operation", nextoperation)

		Next
		' Runs once, after every sub-assembly has been built from the parts gathered earlier.
		FilterMultiLevelBOMPartList(oCutstockAssembly.Parts)
	End Sub
End Class
