' Sorts the extruded parts of window bill-of-materials assemblies and pairs each one with the wood
' part it is joined to, reading instruction values such as Part Class, Part Type, Part Orientation
' and Cut Length. Each joined pair gets a "Joined Wood/Extrusion Parts" instruction, and a copy of
' the extruded part is put into the wood part's sub-assembly. Parts and assemblies that have been
' copied elsewhere get a shared "RemoveAssembly" instruction, which later loops test so they can
' skip them. GetPDLBarAssemblyFromSamePanel supplies the panel tree that is searched for exterior
' PDL bars. MoveWoodExteriorPDLBarsToInterioPDLBarAssembly folds the children of an exterior PDL
' bar assembly into the interior PDL bar assembly of the same panel.
Imports WeltaRia.Window
Partial Public Class BillOfMaterials
	Inherits GeneratedScript_BillOfMaterials


	''' <summary>
	''' Picks from the assembly's direct parts those that have an extruded part class, or are
	''' flagged by BOM_AddAssemblyForPart. Vinyl, vinyl-extrusion and weatherstrip parts are also
	''' taken, but only when the window is not vinyl and the assembly is not a common-level
	''' assembly.
	''' </summary>
	Private Function GetExtrudedAluminumPartsInAssembly(ByVal oWindow As AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom) As CommonLibrary.MultilevelBomPartList
		Dim oVinylParts As New CommonLibrary.MultilevelBomPartList
		Dim bIsVinyl As Boolean = CSSharedFunctions.CC_IsVinyl(oWindow)
		Dim oPart As CommonLibrary.MultilevelBomPart
		Dim bl_AddAssembly As String
		Dim strPartClass As String
		Dim strPartType As String
		Dim bIsCommonLevelAssembly As Boolean = CSSharedFunctions.BOM_CheckIfCommonLevelAssembly(oWindow.ParentCommon, oAssembly)
		For Each oPart In oAssembly.Parts
			strPartClass = Me.GetInstructionValues(oPart.Instructions("Part Class"))
			strPartType = Me.GetInstructionValues(oPart.Instructions("Part Type"))
			bl_AddAssembly = Me.GetInstructionValues(oPart.Instructions("BOM_AddAssemblyForPart"))

			' The VB Or here does not short-circuit, so all three instruction values are read and
			' compared for every part. For example, a Weatherstrip part on a non-vinyl window is
			' kept, unless the assembly is common-level.
			If strPartClass = "Aluminum Extrusion" Or strPartClass = "Fiberglass" _
			Or bl_AddAssembly = "True" _
			Or ((bIsCommonLevelAssembly = False) And bIsVinyl = False And (strPartClass = "Vinyl Component" Or strPartClass = "Vinyl Extrusion" Or strPartClass = "Weatherstrip")) Then
				oVinylParts.Add(oPart)
			End If
		Next oPart
		Return oVinylParts
	End Function

	Private Function GetExtrudedPartsJoinedWithWoodParts(ByVal oWindow As AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal oExtrudedPartsList As CommonLibrary.MultilevelBomPartList) As CommonLibrary.MultilevelBomPartList
		Dim oExtrudedPartsJoinedWithWoodParts As New CommonLibrary.MultilevelBomPartList
		Dim strBarSize As String = ""
		Return oExtrudedPartsJoinedWithWoodParts
	End Function

	Private Function GetExtrudedPartsToBeMovedToNewSubAssembly(ByVal oWindow As AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal oExtrudedPartsList As CommonLibrary.MultilevelBomPartList, ByVal oExtrudedPartsJoinedWithWoodParts As CommonLibrary.MultilevelBomPartList) As CommonLibrary.MultilevelBomPartList
		Dim oExtrudedPartsNotJoined As New CommonLibrary.MultilevelBomPartList
		Dim oInstruction As New CommonLibrary.MultilevelBomInstruction("RemoveAssembly", "#$%&%")
		Dim oPanelAssembly As CommonLibrary.MultilevelBom = oAssembly
		' For an exterior PDL bar assembly, the search moves to the matching interior grille or
		' PDL bar assembly of the same panel, so the wood bars can be found there.
		If oAssembly.Name.Contains("Exterior PDL Bar") Then
			oPanelAssembly = GetPDLBarAssemblyFromSamePanel(oWindow, oPanelAssembly)
		End If
		Dim bFoundMatch As Boolean
		Dim oPDLAssembly As CommonLibrary.MultilevelBom
		Dim oPart, oPart1 As CommonLibrary.MultilevelBomPart
		Dim ostrPartType As String
		Dim ostrPartType1, strOrentation, astrCutLength1, radCutLength1 As String
		Dim intCutLength1, intCutLength2 As Single
		' For each joined extruded part, this loop looks through the sub-assemblies of the panel
		' for a wood part that has a Part Type, has not been joined yet and does not carry the
		' marker.
		For Each oPart In oExtrudedPartsJoinedWithWoodParts
			bFoundMatch = False
			If oPart.Instructions("Part Type") IsNot Nothing Then
				ostrPartType = oPart.Instructions("Part Type").Value
				For Each oPDLAssembly In oPanelAssembly
					For Each oPart1 In oPDLAssembly.Parts
						If oPart1.Instructions("Part Type") IsNot Nothing _
						AndAlso (oPart1.Instructions("Joined Wood/Extrusion Parts") Is Nothing _
						And oPart1.Instructions(oInstruction.Name) Is Nothing) Then
							If oPart1.Instructions("Part Type") IsNot Nothing Then
								ostrPartType1 = oPart1.Instructions("Part Type").Value
								' A frame extrusion joins a head or side jamb only when the two
								' orientations are equal and the two numeric cut lengths differ by
								' less than 6. For example, 48 and 53.5 differ by 5.5 and match,
								' but 48 and 54 do not.
								If ostrPartType = "Frame Extrusion" And (ostrPartType1 = "Head Jamb" Or ostrPartType1 = "Side Jamb") Then
									If (oPart.Instructions("Part Orientation") Is Nothing = False) And (oPart1.Instructions("Part Orientation") Is Nothing = False) Then
										If oPart.Instructions("Part Orientation").Value = oPart1.Instructions("Part Orientation").Value Then
											astrCutLength1 = Me.GetInstructionValues(oPart.Instructions("Cut Length"))
											radCutLength1 = Me.GetInstructionValues(oPart1.Instructions("Cut Length"))
											If IsNumeric(astrCutLength1) And IsNumeric(radCutLength1) Then
												intCutLength1 = CSng(astrCutLength1)
												intCutLength2 = CSng(radCutLength1)
												If (intCutLength1 >= intCutLength2 And (intCutLength1 - intCutLength2) < 6) Or (intCutLength2 >= intCutLength1 And (intCutLength2 - intCutLength1) < 6) Then
													bFoundMatch = True
													AddNewPartInstruction(oPart, "Joined Wood/Extrusion Parts", "True")
													AddNewPartInstruction(oPart1, "Joined Wood/Extrusion Parts", "True")
													Exit For
												End If
											End If
										End If
									End If
								ElseIf ostrPartType = "Door Panel Extrusion" Or ostrPartType = "Door Panel Cladding" _
								Or ostrPartType = "Sash Cover" Or ostrPartType = "Sash Extrusion" Then
									' A missing orientation gives an empty string, and the Length
									' check below stops that from matching every description. The
									' named cover and rail cases map description words to
									' orientations: a top checkrail cover pairs with "Sill" and a
									' bottom checkrail cover pairs with "Head".
									strOrentation = Me.GetInstructionValues(oPart1.Instructions("Part Orientation"))
									If oPart.Description.Contains(oPart1.Description) _
									Or (oPart.Description.Contains(strOrentation) And (strOrentation.Length) <> 0) _
									Or (oPart.Description.Contains("Top Rail") And strOrentation = "Head Rail") Or (oPart.Description.Contains("Top Sash Cover") And strOrentation = "Head") _
									Or (oPart.Description.Contains("Left Sash Cover") And strOrentation.Contains("Left")) Or (oPart.Description.Contains("Right Sash Cover") And strOrentation.Contains("Right")) _
									Or (oPart.Description.Contains("Bottom Sash Cover") And strOrentation.Contains("Sill")) _
									Or (oPart.Description.Contains("Top Checkrail Cover") And strOrentation = "Sill") Or (oPart.Description.Contains("Bottom Checkrail Cover") And strOrentation = "Head") Then
										If oPart1.Description.Contains("Meeting Stile Filler") = False Then
											bFoundMatch = True
											AddNewPartInstruction(oPart, "Joined Wood/Extrusion Parts", "True")
											AddNewPartInstruction(oPart1, "Joined Wood/Extrusion Parts", "True")
											Exit For
										End If
									End If
								ElseIf ostrPartType = "Flat Panel Extrusion" Or ostrPartType = "Raised Panel Cladding" Then
									If oPart.Description.Contains(oPart1.Description) Then
										bFoundMatch = True
										AddNewPartInstruction(oPart, "Joined Wood/Extrusion Parts", "True")
										AddNewPartInstruction(oPart1, "Joined Wood/Extrusion Parts", "True")
										Exit For
									End If
								ElseIf ostrPartType = "PDL Bar" And ostrPartType1.Contains("PDL Bar") Then
									' PDL bars pair only when both have a Match Bars ID and the
									' two IDs are equal.
									If (oPart.Instructions("Match Bars ID") Is Nothing = False) And (oPart1.Instructions("Match Bars ID") Is Nothing = False) Then
										If oPart.Instructions("Match Bars ID").Value = oPart1.Instructions("Match Bars ID").Value Then
											bFoundMatch = True
											AddNewPartInstruction(oPart, "Joined Wood/Extrusion Parts", "True")
											AddNewPartInstruction(oPart1, "Joined Wood/Extrusion Parts", "True")
											Exit For
										End If
									End If
								ElseIf ostrPartType = "Astragal Cover" AndAlso ostrPartType1 = "Astragal Extension" Then
									bFoundMatch = True
									AddNewPartInstruction(oPart, "Joined Wood/Extrusion Parts", "True")
									AddNewPartInstruction(oPart1, "Joined Wood/Extrusion Parts", "True")
									Exit For
								End If
							End If
						End If
					Next oPart1
					If bFoundMatch = True Then
						Dim oNewPart As CommonLibrary.MultilevelBomPart = CopyBOMParts(New CommonLibrary.MultilevelBomPart, oPart)
						oPDLAssembly.Parts.Add(oNewPart)
						AddExtrudedAssemblyToSchedules(oWindow, oPDLAssembly, oAssembly)
						AddNewAssembyInstruction(oPDLAssembly, "Extruded Profile", Me.GetInstructionValues(oNewPart.Instructions("Profile")))
						CopyAssemblyInstructionsToWoodAndExtrusionPartSubAssemblies(oPDLAssembly, oAssembly)
						If Me.GetInstructionValues(oNewPart.Instructions("Part Class")) = "Aluminum Extrusion" Then
							AddExtrudedAluminumPartInstructions_ColorFinishType(oWindow, oPDLAssembly, oNewPart, New CommonLibrary.MultilevelBomPartList)
						End If
						Dim oPartList As New CommonLibrary.MultilevelBomPartList
						Dim oMillPart As CommonLibrary.MultilevelBomPart
						' An anodized part paired by Match Anodized/Mill Parts is searched for
						' among the extruded parts. The first part with the specific anodized ID
						' and the same match value is taken.
						If (oNewPart.Instructions("Match Anodized/Mill Parts") Is Nothing = False) Then
							For Each oPart2 As CommonLibrary.MultilevelBomPart In oExtrudedPartsList
								If oPart2.ID = "Anodized-Linetec" AndAlso (oPart2 IsNot oNewPart And oPart2.Instructions("Match Anodized/Mill Parts") IsNot Nothing) Then
									If oNewPart.Instructions("Match Anodized/Mill Parts").Value = oPart2.Instructions("Match Anodized/Mill Parts").Value Then
										oPartList.Add(oPart2)
										Exit For
									End If
								End If
							Next
						End If
						For Each oPart2 As CommonLibrary.MultilevelBomPart In oPartList
							oMillPart = CopyBOMParts(New CommonLibrary.MultilevelBomPart, oPart2)
							oPDLAssembly.Parts.Add(oMillPart)
							AddNewPartInstruction(oMillPart, "Joined Wood/Extrusion Parts", "True")
							oPart2.Instructions.Add(oInstruction)
							Exit For 'I don't think there is ever more than one paired mill part for anodized part in an assembly
						Next

						' Renames a matched "Interior Grille Bars" sub-assembly, and its panel if
						' the panel has the same name, to "PDL Bars". All three Exit For
						' statements below leave the sub-assembly loop, so each joined part is
						' copied into at most one sub-assembly.
						If oPDLAssembly.Name.Contains("Interior Grille Bars") Then
							oPDLAssembly.Name = oPDLAssembly.Name.Replace("Interior Grille", "PDL")
							If oPanelAssembly.Name.Contains("Interior Grille Bars") Then
								oPanelAssembly.Name = oPanelAssembly.Name.Replace("Interior Grille", "PDL")
							End If
							Exit For
						ElseIf oPanelAssembly.Name.Contains("Interior PDL Bars") Then
							' Drops "Interior " from the panel name and description. Each child
							' "Interior PDL Bars" is then renamed with the bar size and
							' orientation of its first part; for example, size 5/8 and orientation
							' Vertical give "5/8 Vertical PDL Bars".
							oPanelAssembly.Name = oPanelAssembly.Name.Replace("Interior ", "")
							If Me.GetInstructionValues(oPanelAssembly.Instructions("Assembly Description")).Contains("Interior ") Then
								oPanelAssembly.Instructions("Assembly Description").Value = oPanelAssembly.Instructions("Assembly Description").Value.Replace("Interior ", "")
							End If
							Dim strBarDimensionDescription As String
							Dim strBarOrientation As String
							For Each oAssemby As CommonLibrary.MultilevelBom In oPanelAssembly
								If oAssemby.Name.Contains("Interior PDL Bars") Then
									strBarDimensionDescription = ""
									If oAssemby.Parts.Count > 0 Then
										strBarDimensionDescription = Me.GetInstructionValues(oAssemby.Parts(0).Instructions("Bar Size (Fractional Inches)"))
									End If
									strBarOrientation = ""
									If oAssemby.Parts.Count > 0 Then
										strBarOrientation = Me.GetInstructionValues(oAssemby.Parts(0).Instructions("Part Orientation"))
									End If
									oAssemby.Name = oAssemby.Name.Replace("Interior", strBarDimensionDescription & " " & strBarOrientation)
								End If
							Next
							Exit For
						End If
						Exit For
					End If
				Next oPDLAssembly
			End If
		Next oPart
		' Splits the extruded list. Parts that are neither joined nor marked are returned, and
		' joined parts that have no marker yet get one.
		For Each oPart In oExtrudedPartsList
			If oPart.Instructions("Joined Wood/Extrusion Parts") Is Nothing And oPart.Instructions(oInstruction.Name) Is Nothing Then
				oExtrudedPartsNotJoined.Add(oPart)
			ElseIf oPart.Instructions(oInstruction.Name) Is Nothing Then
				oPart.Instructions.Add(oInstruction)
			End If
		Next
		FilterMultiLevelBOMPartList(oAssembly.Parts)
		Return oExtrudedPartsNotJoined
	End Function

	''' <summary>
	''' Searches every unit of the window for a panel with the same Panel Label, or a panel named
	''' "Sash". It returns that panel if its name has "Interior PDL"; otherwise it returns its first
	''' interior grille or PDL sub-assembly, or a "Special PDL Bar" sub-assembly that holds a Wood
	''' Part. If there is no Panel Label or no hit, the input assembly is returned.
	''' </summary>
	Private Function GetPDLBarAssemblyFromSamePanel(ByVal oWindow As AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom) As CommonLibrary.MultilevelBom
		Dim oPDLBarAssembly As CommonLibrary.MultilevelBom = oAssembly
		Dim strProdDesc As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)
		If oAssembly.Instructions("Panel Label") IsNot Nothing Then
			Dim strPanelLabel As String = oAssembly.Instructions("Panel Label").Value
			For Each oUnitAssembly As CommonLibrary.MultilevelBom In oWindow.MultiLevelBOM
				For Each oPanelAssembly As CommonLibrary.MultilevelBom In oUnitAssembly
					' The parentheses make the label test a unit, so any panel named "Sash"
					' matches even when its label differs.
					If (oPanelAssembly.Instructions("Panel Label") IsNot Nothing _
						AndAlso strPanelLabel = oPanelAssembly.Instructions("Panel Label").Value) _
						Or oPanelAssembly.Name = "Sash" Then
						If oPanelAssembly.Name.Contains("Interior PDL") Then
							Return oPanelAssembly
						Else
							Dim strPaneAssemblyName As String
							For Each oSubAssembly As CommonLibrary.MultilevelBom In oPanelAssembly
								If oSubAssembly.Name.Contains("Interior Grille") Or oSubAssembly.Name.Contains("Interior PDL") Then
									strPaneAssemblyName = oSubAssembly.Name
									Return oSubAssembly
								ElseIf oSubAssembly.Name.Contains("Special PDL Bar") Then
									Dim strPartClass As String
									For Each oPart As CommonLibrary.MultilevelBomPart In oSubAssembly.Parts
										strPartClass = Me.GetInstructionValues(oPart.Instructions("Part Class"))
										If strPartClass = "Wood Part" Then
											Return oSubAssembly
										End If
									Next oPart
								End If
							Next oSubAssembly
						End If
					ElseIf strProdDesc = "Direct Set" Or strProdDesc = "Direct Set Corner Units" Then
						For Each oItemAssembly As CommonLibrary.MultilevelBom In oPanelAssembly
							If oItemAssembly.Name.Contains("Interior Grille") Or oItemAssembly.Name.Contains("Interior PDL") Then
								Dim strBarAssemblyName1 As String = oItemAssembly.Name
								Return oItemAssembly
							End If
						Next
					End If
				Next oPanelAssembly
			Next oUnitAssembly
		End If
		Return oPDLBarAssembly
	End Function

	''' <summary>
	''' Appends to the caller's list and returns that same list. It adds only Aluminum Extrusion
	''' parts that are special order, or that are Mill coloured and flagged
	''' BOM_MillPartForPaintedPart.
	''' </summary>
	Private Function GetExtrudedAluminumPartsInAssembly_AddToExistingList(ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal oExtrudedPartsList As CommonLibrary.MultilevelBomPartList) As CommonLibrary.MultilevelBomPartList
		Dim oPart As CommonLibrary.MultilevelBomPart
		For Each oPart In oAssembly.Parts
			If (oPart.Instructions("Part Class") Is Nothing = False) Then
				If (oPart.Instructions("Part Class").Value = "Aluminum Extrusion") Then
					If (oPart.SpecialOrder = True) Or (Me.GetInstructionValues(oPart.Instructions("Color")) = "Mill" And Me.GetInstructionValues(oPart.Instructions("BOM_MillPartForPaintedPart")) = "True") Then
						oExtrudedPartsList.Add(oPart)
					End If
				End If
			End If
		Next oPart
		Return oExtrudedPartsList
	End Function

	''' <summary>
	''' Returns True to exclude a profile. A fixed set of profile codes is excluded; BU650 and BU651
	''' hit the first, empty Case and give False. Any other profile is excluded only when the
	''' warehouse picklist table has a row for it.
	''' </summary>
	Private Function ExcludeExtrudedAluminumPartsFromList(ByVal strProfile As String) As Boolean
		Dim bExcludePart As Boolean = False
		Select Case strProfile
			Case "BU650", "BU651"
			Case "B8809", "BU805", "BU126", "BU123", "B8818", "BU943"
				Return True
			Case "BU925", "BU927", "BU928", "BU651"
				Return True
			Case "B1088", "BU661", "BU675", "BU815"
				Return True
			Case Else
				Dim oDt_Mill As DataTable = CSSharedFunctions.BOM_GetWarehousePicklistProfiles(LibraryObject)
				If oDt_Mill IsNot Nothing Then
					If oDt_Mill.Rows.Count > 0 Then
						' Single quotes in the profile are doubled so the value stays inside the
						' quoted literal of the DataTable.Select filter.
						Dim oExcludedRows() As DataRow = oDt_Mill.Select(String.Format("[Profile] = '{0}' AND ([Part Number] = '{1}' OR [Part Number] = '*')", If(strProfile, "").Replace("'", "''"), ""))
						If oExcludedRows IsNot Nothing Then
							If oExcludedRows.Length > 0 Then
								Return True
							End If
						End If
					End If
				End If
		End Select
		Return bExcludePart
	End Function

	Private Sub MoveWoodExteriorPDLBarsToInterioPDLBarAssembly(ByVal oWindow As AWindow, ByVal oUnitAssembly As CommonLibrary.MultilevelBom)
		' Only a non-aluminum exterior PDL finish is moved; the "PVC" material also widens which
		' interior assembly qualifies below.
		Dim strExteriorFinishType As String = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "PDL", "Exterior", True).DW_Material
		Dim oInstruction As New CommonLibrary.MultilevelBomInstruction("RemoveAssembly", "#$%&%")

		If strExteriorFinishType <> "Aluminum" Then
			For Each oPanelAssembly As CommonLibrary.MultilevelBom In oUnitAssembly
				Dim oExteriorPDLBarAssembly As CommonLibrary.MultilevelBom = Nothing
				Dim oInteriorPDLBarAssembly As CommonLibrary.MultilevelBom = Nothing
				For Each oSubAssembly As CommonLibrary.MultilevelBom In oPanelAssembly
					' The interior target is a sub-assembly that is not marked and holds child
					' assemblies but no parts. With PVC, a sub-assembly that holds parts also
					' qualifies. With no Exit For, the last qualifying sub-assembly in the panel
					' wins.
					If oSubAssembly.Name.Contains("Interior PDL Bar") And oSubAssembly.Count > 0 And oSubAssembly.Parts.Count = 0 _
					And oSubAssembly.Instructions(oInstruction.Name) Is Nothing Then
						oInteriorPDLBarAssembly = oSubAssembly
					ElseIf strExteriorFinishType = "PVC" And oSubAssembly.Name.Contains("Interior PDL Bar") And oSubAssembly.Parts.Count > 0 _
					And oSubAssembly.Instructions(oInstruction.Name) Is Nothing Then
						oInteriorPDLBarAssembly = oSubAssembly
					End If
				Next oSubAssembly
				If oInteriorPDLBarAssembly IsNot Nothing Then
					For Each oSubAssembly As CommonLibrary.MultilevelBom In oPanelAssembly
						' The exterior source must have the same Panel Label as the chosen
						' interior assembly. It must also hold no parts and carry no marker; the
						' first one found is used.
						If GetInstructionValues(oSubAssembly.Instructions("Panel Label")) = GetInstructionValues(oInteriorPDLBarAssembly.Instructions("Panel Label")) Then
							If oSubAssembly.Name.Contains("Exterior PDL Bar") And oSubAssembly.Count > 0 And oSubAssembly.Parts.Count = 0 _
							And oSubAssembly.Instructions(oInstruction.Name) Is Nothing Then
								oExteriorPDLBarAssembly = oSubAssembly
								Exit For
							ElseIf oSubAssembly.Name.Contains("Exterior PDL Bar") And oSubAssembly.Parts.Count = 0 _
							And oSubAssembly.Instructions(oInstruction.Name) Is Nothing Then
								oExteriorPDLBarAssembly = oSubAssembly
								Exit For
							End If
						End If
					Next oSubAssembly
				End If
				If oInteriorPDLBarAssembly IsNot Nothing And oExteriorPDLBarAssembly IsNot Nothing Then
					' "Interior " is removed from both the name and the description, because after
					' the move the assembly holds exterior bars as well.
					If oInteriorPDLBarAssembly.Name.Contains("Interior ") Then
						oInteriorPDLBarAssembly.Name = oInteriorPDLBarAssembly.Name.Replace("Interior ", "")
					End If
					If Me.GetInstructionValues(oInteriorPDLBarAssembly.Instructions("Assembly Description")).Contains("Interior ") Then
						oInteriorPDLBarAssembly.Instructions("Assembly Description").Value = oInteriorPDLBarAssembly.Instructions("Assembly Description").Value.Replace("Interior ", "")
					End If
					For Each oSubAssembly As CommonLibrary.MultilevelBom In oExteriorPDLBarAssembly
						' Children and grandchildren are copied into the interior assembly. Each
						' original is then tagged with the marker, and the tag is spread to
						' everything below it, so later passes skip the exterior copies.
						Dim oNewAssembly As CommonLibrary.MultilevelBom = CopyBOMAssemblies(New CommonLibrary.MultilevelBom, oSubAssembly, True, True)
						oInteriorPDLBarAssembly.Add(oNewAssembly)
						oSubAssembly.Instructions.Add(oInstruction)
						oExteriorPDLBarAssembly.Instructions.Add(oInstruction)
						For Each oSubSubAssembly As CommonLibrary.MultilevelBom In oSubAssembly
							Dim oNewSubAssembly As CommonLibrary.MultilevelBom = CopyBOMAssemblies(New CommonLibrary.MultilevelBom, oSubSubAssembly, True, True)
							oNewAssembly.Add(oNewSubAssembly)
							oSubSubAssembly.Instructions.Add(oInstruction)
							AddAssembyInstructionToAllSubassemblies(oSubSubAssembly, oInstruction)
						Next
					Next
				End If
			Next
		End If
	End Sub


End Class
