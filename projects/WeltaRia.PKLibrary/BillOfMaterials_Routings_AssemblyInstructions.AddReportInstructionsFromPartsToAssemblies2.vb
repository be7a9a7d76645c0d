' Walks a multilevel bill of materials and promotes report parts-list instructions from each part
' up to the assembly that owns it, building each assembly value from the part, the assembly, up to
' two ancestor assemblies, window questions and mull data. For every part the instructions are
' matched by name in one Select Case, and the result is written through AddNewAssemblyInstruction.
' Most cases first check whether the assembly already has that instruction. Instructions picked
' for removal are queued and removed after the loop, and parts carrying the 1140W or 1141W lists
' then get derived Accessory cut, angle and bevel instructions. The routine then calls itself on
' each sub-assembly, so a parent's parts are always handled before its children's.
Imports TormeVex
Imports WeltaRia
Imports ZALDETIA.ComponentInterfaces
Imports System.Math
Imports System.Reflection
Imports ZALDETIA.ApplicationServices
Imports System.Text.RegularExpressions

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions 
	Inherits VSAPKLibrary

#Region "Report Instructions - Add Report Instructions From Parts to Assemblies"


	''' <summary>
	''' oWindow supplies the visual indicator, question answers, mull data and the common and
	''' wrapping parents used for ancestor lookups. oAssembly is the current level; its parts are
	''' read and sometimes changed, and its own instruction list receives the promoted values.
	''' </summary>
	Private Sub AddReportInstructionsFromPartsToAssemblies2(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)

		' Each part gets its own deletion list, so removals never cross between parts.
		For Each oPart As MultilevelBomPart In oAssembly.Parts
			'Instruction Cloning
			Dim oInstructionDeleteList As New MultilevelBomInstructionList

			' Removal is deferred to the loop after this one, because removing from
			' oPart.Instructions while this For Each enumerates it would break the enumeration.
			For Each oInstruction As MultilevelBomInstruction In oPart.Instructions
				Select Case oInstruction.Name
					' These four are promoted with the part's own value, only when the assembly
					' lacks them, so the first part seen sets the assembly value. For 1185W the
					' part instruction is then overwritten with a cut length, after the assembly
					' call has already been given the original value.
					Case "1129W - Multi Slide Door Frame Assembly Schedule", "1185W - Direct Set Exterior Parts List", "1228W - Radius Door Frame Assembly", "1244W - Transom Frame Metal Cutting Parts List" '(Window Morphing BOM) 
						If oAssembly.Instructions(oInstruction.Name) Is Nothing Then
							AddNewAssemblyInstruction(oAssembly, oInstruction.Name, oInstruction.Value)
						End If
						If oInstruction.Name = "1185W - Direct Set Exterior Parts List" Then
							Dim sCutLength As String = GetInstructionValues(oPart.Instructions("Cut Length (Fractional Inches)"))
							Dim sLengthRoundingGroup As String = GetInstructionValues(oPart.Instructions("Wood/Extrusion Length Rounding Group"))
							Dim sShipLoose As String = GetInstructionValues(oPart.Instructions("Ship Loose"))
							' And binds tighter than Or, so this reads: CNC Corner, or Mull Cover
							' for Radius Unit, or (Exterior Casing and Ship Loose is Yes), or Mull
							' Cover Exterior. An Exterior Casing part with Ship Loose "No" keeps
							' the unrounded length.
							If sLengthRoundingGroup = "CNC Corner" Or sLengthRoundingGroup = "Mull Cover for Radius Unit" Or GetInstructionValues(oPart.Instructions("Part Type")) = "Exterior Casing" And sShipLoose = "Yes" Or GetInstructionValues(oPart.Instructions("Part Type")) = "Mull Cover Exterior" Then
								Dim sCutRoundedLength As String = GetInstructionValues(oPart.Instructions("Cut Length (Rounded) (Fractional Inches)"))
								' The rounded length replaces the plain one only when it is
								' non-empty.
								If sCutRoundedLength <> "" Then sCutLength = sCutRoundedLength
							End If
							' A missing length is written as "-" instead of an empty value.
							If sCutLength = "" Then sCutLength = "-"

							oInstruction.Value = sCutLength
						ElseIf (oInstruction.Name = "1244W - Transom Frame Metal Cutting Parts List") Then
							'do nothing
						End If

					' Panel descriptions are built once per assembly as "20 Unit " + visual
					' indicator + label + panel or sash size + glass size, and each segment is
					' left out when its source is empty.
					Case "1105W - Multi Slide Door Panel Parts List", "1103W - Sliding Patio Panel Assembly", "1078W - Folding Door Panel Parts List", "1222W - Swing Door Panel Assembly", "1219W - Radius Door Panel Assembly", "1251W - Radius Door Panel Parts List"
						If oAssembly.Instructions(oInstruction.Name) Is Nothing Then
							Dim sVisInd As String = oWindow.VisualIndicator
							Dim sOutputString As String = ""
							Dim sWindowSize As String = ""
							Dim sLabel As String = ""
							Dim sGlassSize As String = ""
							Dim sPanelSize As String = ""

							If sPanelSize = "" Then
								' Panel OSM is searched on the assembly, then its parent, then its
								' grandparent, and the first non-empty value wins.
								Dim sPanelOSM As String = GetInstructionValues(oAssembly.Instructions("Panel OSM"))
								if sPanelOSM.Length = 0 then
									Dim oParentAssembly1 As MultilevelBom = BOM_GetParentAssembly(oWindow.ParentCommon,oAssembly)
									sPanelOSM = GetInstructionValues(oParentAssembly1.Instructions("Panel OSM"))
									if sPanelOSM.Length = 0 then
										Dim oParentAssembly2 As MultilevelBom = BOM_GetParentAssembly(oWindow.ParentCommon,oParentAssembly1)
										sPanelOSM = GetInstructionValues(oParentAssembly2.Instructions("Panel OSM"))
									end if
								end if
								' Once a panel size is found, the sash-size block below is
								' skipped, and the label comes from Panel Label.
								if sPanelOSM.Length <> 0 then sPanelSize = " - Panel Outside Measurement "  & sPanelOSM
								sLabel = GetInstructionValues(oAssembly.Instructions("Panel Label"))
								If sLabel <> "" Then sLabel = " - " & sLabel
							End If

							'---- Window size ----
							If sPanelSize = "" Then
								' Joining with " X " means two empty values give " X ", which is 3
								' characters, so Length < 4 means both dimensions are missing. "24
								' X " is 5 characters and counts as found. The same parent and
								' grandparent fallback then applies.
								Dim sWidthOSM As String = GetInstructionValues(oAssembly.Instructions("Sash OSM Width (Fractional Inches)")) & " X " & GetInstructionValues(oAssembly.Instructions("Sash OSM Height (Fractional Inches)"))
								'handle for sill angle assemblies
								If (sWidthOSM.Length < 4) Then
									Dim oParentAssembly1 As MultilevelBom = BOM_GetParentAssembly(oWindow.ParentCommon, oAssembly)
									sWidthOSM = GetInstructionValues(oParentAssembly1.Instructions("Sash OSM Width (Fractional Inches)")) & " X " & GetInstructionValues(oParentAssembly1.Instructions("Sash OSM Height (Fractional Inches)"))
									If (sWidthOSM.Length < 4) Then
										Dim oParentAssembly2 As MultilevelBom = BOM_GetParentAssembly(oWindow.ParentCommon, oParentAssembly1)
										sWidthOSM = GetInstructionValues(oParentAssembly2.Instructions("Sash OSM Width (Fractional Inches)")) & " X " & GetInstructionValues(oParentAssembly2.Instructions("Sash OSM Height (Fractional Inches)"))
									End If
								End If
								' In the sash path the label is replaced by Sash Label, also
								' searched up to the grandparent, which discards any Panel Label
								' read earlier.
								If sWidthOSM.Length >= 4 Then
									sPanelSize = " - Sash Outside Measurement " & sWidthOSM
									sLabel = GetInstructionValues(oAssembly.Instructions("Sash Label"))
									If sLabel.Length = 0 Then
										Dim oParentAssembly1 As MultilevelBom = BOM_GetParentAssembly(oWindow.ParentCommon, oAssembly)
										sLabel = GetInstructionValues(oParentAssembly1.Instructions("Sash Label"))
										If sLabel.Length = 0 Then
											Dim oParentAssembly2 As MultilevelBom = BOM_GetParentAssembly(oWindow.ParentCommon, oParentAssembly1)
											sLabel = GetInstructionValues(oParentAssembly2.Instructions("Sash Label"))
										End If
									End If
									If sLabel <> "" Then sLabel = " - " & sLabel
								End If
							End If

							'---- Glass Size ----
							If sGlassSize = "" Then
								' Glass size uses the same " X " length test and the same
								' two-level parent fallback as the sash size.
								Dim sGlassSizeDesc = GetInstructionValues(oAssembly.Instructions("Actual Glass Width (Fractional Inches)")) & " X " & GetInstructionValues(oAssembly.Instructions("Actual Glass Height (Fractional Inches)"))
								'handle for sill angle assemblies
								If (sGlassSizeDesc.Length < 4) Then
									Dim oParentAssembly1 As MultilevelBom = BOM_GetParentAssembly(oWindow.ParentCommon, oAssembly)
									sGlassSizeDesc = GetInstructionValues(oParentAssembly1.Instructions("Actual Glass Width (Fractional Inches)")) & " X " & GetInstructionValues(oParentAssembly1.Instructions("Actual Glass Height (Fractional Inches)"))
									If (sGlassSizeDesc.Length < 4) Then
										Dim oParentAssembly2 As MultilevelBom = BOM_GetParentAssembly(oWindow.ParentCommon, oParentAssembly1)
										sGlassSizeDesc = GetInstructionValues(oParentAssembly2.Instructions("Actual Glass Width (Fractional Inches)")) & " X " & GetInstructionValues(oParentAssembly2.Instructions("Actual Glass Height (Fractional Inches)"))
									End If
								End If
								If sGlassSizeDesc.Length >= 4 Then
									sGlassSize = " - Glass Size " & sGlassSizeDesc
								End If
							End If

							' For example, indicator A, label L1, Panel OSM 36 and glass 30 and 60
							' give "20 Unit A - L1 - Panel Outside Measurement 36 - Glass Size 30
							' X 60".
							sOutputString = "20 Unit " & sVisInd & sLabel & sPanelSize & sGlassSize
							AddNewAssemblyInstruction(oAssembly, oInstruction.Name, sOutputString)
						End If

					' There is no existence check here, so AddNewAssemblyInstruction is called for
					' every part carrying this list. BoxSize stays empty when the assembly name
					' matches none of the branches.
					Case "1187W - VistaLuxe Window Shipping Parts List"
						Dim BoxSize As String = ""

						' Frame and Sash are matched as substrings of the name, while the two
						' exterior names below must match exactly.
						If oAssembly.Name.Contains("Frame") Or oAssembly.Name.Contains("Sash") Then
							Dim sVisInd As String = oWindow.VisualIndicator
							Dim sSize As String = GetInstructionValues(oAssembly.Instructions("Box Size"))
							BoxSize = "10 Unit " & sVisInd & " - Frame Size " & sSize
						ElseIf oAssembly.Name = "Exterior Casing/Accessories" Or oAssembly.Name = "Exterior Packaging" Then
							Dim sSize As String = GetInstructionValues(oAssembly.Instructions("Overall Frame Width (Fractional Inches)")) & " X " & GetInstructionValues(oAssembly.Instructions("Overall Frame Height (Fractional Inches)"))
							BoxSize = "20 - Overall Frame Size " & sSize
						End If

						AddNewAssemblyInstruction(oAssembly, "1187W - VistaLuxe Window Shipping Parts List", BoxSize)

					' These lists receive a unit location: "Wrapping" for a common-level assembly,
					' otherwise "Unit " plus a looked-up location ID.
					Case "1179W - Direct Set/Geometric Assembly", "1203W - Double Hung Frame Assembly", "1186W - Radius Direct Set Interior Parts List", _
					  "1176W - Swing Door Transom Assembly", _
					  "1311W - Casement Frame Assembly", _
					  "1330W - Casement Extension Jambs And Casings List", _
					  "1331W - Casement Stops And Covers List"
						Dim sUnitLocation As String = ""

						'check to see if parent is a multilayered common assembly and if so, add instruction for wrapping
						'instead of unit number - used in casement applications and for corner wrapping and exterior packaging wrapping.
						If BOM_CheckIfCommonLevelAssembly(oWindow.ParentCommon, oAssembly) Then
							sUnitLocation = "Wrapping"
						Else
							' Radius Direct Set need to look up the Unit Location of the Frame to properly associate its components
							Dim sLookUpOverride As String = GetInstructionValues(oAssembly.Instructions("Unit Location ID"))
							If sLookUpOverride = "" Then
								Dim oUnit As MultilevelBom = oWindow.MultiLevelBOM("Unit")
								If Not oUnit Is Nothing Then
									Dim oFrame As MultilevelBom = oUnit("Frame")
									Dim oParent As MultilevelBom = BOM_GetParentAssembly(oWindow.ParentCommon, oAssembly)
									If Not oFrame Is Nothing And oParent.Name <> "Sash" Then
										If DoesSubAssemblyExistInAssembly(oFrame, oAssembly) Then sLookUpOverride = GetInstructionValues(oFrame.Instructions("Unit Location ID"))
									End If
								End If
							End If
							' The window's visual indicator is the last fallback, so the value is
							' never just "Unit ".
							If sLookUpOverride = "" Then sLookUpOverride = oWindow.VisualIndicator
							sUnitLocation = "Unit " & sLookUpOverride
						End If
						AddNewAssemblyInstruction(oAssembly, oInstruction.Name, sUnitLocation)

					' The value is built as "Applied" or "Loose", then " | " and "Interior" or
					' "Exterior", then optionally a finish or colour, chosen by words in the part
					' description. It is added for every part, with no existence check.
					Case "1281M - Cut Accessories Parts List"
						Dim sModel As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model")
						Dim sValue As String = ""
						Dim sLocation As String = ""

						Dim sJambsApplied As String = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Jambs Applied")
						Dim sJambDepthString As String = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth")
						Dim sOtherJambDepthString As String = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Other Jamb Depth")
						' An answer of "Other" is replaced by the free-text depth before Frac2Num
						' turns the fraction into a number.
						If sJambDepthString = "Other" Then sJambDepthString = sOtherJambDepthString

						Dim nJambDepth As Single = CommonConstants.Frac2Num(sJambDepthString)
						Dim sShipLooseUnit As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Ship Interior Stops Loose")
						Dim sCasingStops As String = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Casing Stops")
						Dim sOffsetJambs As String = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Offset Jambs")
						Dim bOffset As Boolean = False
						' Only the exact answer "All Sides Offset" counts as offset.
						If sOffsetJambs = "All Sides Offset" Then bOffset = True

						Dim sExtensionJambsFinish As String = GetSpeciesFinishColorDescription(oWindow, "Extension Jambs", "Interior").Finish
						Dim sFrameInteriorFinish As String = GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior").Finish
						Dim sFrameExteriorColor As String = GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior").Color
						Dim sExteriorCasingColor As String = GetSpeciesFinishColorDescription(oWindow, "Exterior Casing/Accessories", "Exterior").Color

						Dim oMullSMG As MullHelpers.SubMullGroup = Nothing
						oMullSMG = MullHelpers.GetSMGFromWindow(oWindow)

						' Precedence: an Extension Jamb part, or an offset Casing Stop part, takes
						' the extension-jamb finish instead of the frame interior finish.
						If oPart.Description.Contains("Extension Jamb") Or bOffset And oPart.Description.Contains("Casing Stop") Then sFrameInteriorFinish = sExtensionJambsFinish

						Dim bMullSMG_RDM As Boolean = False
						' The flag is set when any mull's selected option has the reinforced 1/2"
						' backend name.
						If (oMullSMG.Mulls.Count > 0) Then
							For Each oMull As Mull In oMullSMG.Mulls
								If Not oMull.SelectedMullOption Is Nothing AndAlso oMull.SelectedMullOption.BackendName = "Reinforced 1/2"" Mull" Then
									bMullSMG_RDM = True
								End If
							Next

							' Jambs 7 inches or deeper with a reinforced mull that ship loose are
							' treated as not applied. For example, "7 1/2" becomes 7.5, which is
							' at least 7, so the jamb parts below fall into the Loose branch.
							If (sJambsApplied = "Yes") AndAlso (nJambDepth >= 7) Then
								If (bMullSMG_RDM = True) Then
									Dim bShipJambLoose As Boolean = CC_AreJambsShippingLoose(oWindow)
									If (bShipJambLoose = True) Then
										sJambsApplied = "No"
									End If
								End If
							End If
						End If

						' The branches are tested in order and the first description match wins,
						' so "Casing Stop" is caught before the general "Casing" test and "Mull
						' Post Cladding" before "Mull Cladding".
						If oPart.Description.Contains("Extension Jamb") Then
							If sJambsApplied = "Yes" Then
								' Shipping protectors get no finish segment.
								If oPart.Description.Contains("Shipping Protector") Then
									sValue = sValue & "Applied"
									sLocation = "Interior"
									sValue = sValue & " | " & sLocation
								Else
									sValue = sValue & "Applied"
									sLocation = "Interior"
									sValue = sValue & " | " & sLocation
									If sFrameInteriorFinish <> "" Then sValue = sValue & " | " & sFrameInteriorFinish
								End If
							Else
								sValue = "Loose"
								sLocation = "Interior"
								sValue = sValue & " | " & sLocation
								If sFrameInteriorFinish <> "" Then sValue = sValue & " | " & sFrameInteriorFinish
							End If
						ElseIf oPart.Description.Contains("Casing Stop") Then
							Dim bShipLoose As Boolean = False
							' Ship Loose counts as true whenever the instruction exists, whatever
							' its value.
							If Not oPart.Instructions("Ship Loose") Is Nothing Then
								bShipLoose = True
							End If
							' Precedence: an answer containing Applied, or (offset or None, with
							' jambs applied), or no Ship Loose instruction gives Applied. For
							' example, answer "Loose", no offset and a Ship Loose instruction
							' present give Loose.
							If sCasingStops.Contains("Applied") Or (bOffset Or sCasingStops = "None") And sJambsApplied = "Yes" Or Not bShipLoose Then
								sValue = sValue & "Applied"
								sLocation = "Interior"
								sValue = sValue & " | " & sLocation
								If sFrameInteriorFinish <> "" Then sValue = sValue & " | " & sFrameInteriorFinish
							Else
								sValue = sValue & "Loose"
								sLocation = "Interior"
								sValue = sValue & " | " & sLocation
								If sFrameInteriorFinish <> "" Then sValue = sValue & " | " & sFrameInteriorFinish
							End If
						ElseIf oPart.Description.Contains("Groove Filler") Then
							' In effect Applied results when some mull is a MullPost and none is
							' Meeting, because the reinforced flag needs both. With no mulls at
							' all the filler is Applied.
							If oMullSMG.Mulls.Count >= 1 Then
								Dim hasReinforcedMull As Boolean = False
								Dim hasMeetingMull As Boolean = False
								Dim hasMullPost As Boolean = False
								Dim hasInterlockMull As Boolean = False

								For Each oMull As Mull In oMullSMG.Mulls
									If oMull.MullType = MullTypes.Meeting Then hasMeetingMull = True
									If oMull.MullType = MullTypes.MullPost Then hasMullPost = True
									If hasMeetingMull And hasMullPost Then hasReinforcedMull = True
								Next
								If (hasMullPost Or hasInterlockMull) And Not hasReinforcedMull Then
									sValue = "Applied"
								Else
									sValue = "Loose"
								End If
							Else
								sValue = "Applied"
							End If
							sLocation = "Interior"
							sValue = sValue & " | " & sLocation
						ElseIf oPart.Description.Contains("Brickmould") _
						   Or oPart.Description.Contains("Casing") _
						   Or oPart.Description.Contains("Expander") _
						   Or oPart.Description.Contains("Channel") Then
							' Exterior trim always ships loose, with the exterior casing colour
							' appended when known.
							sValue = sValue & "Loose"
							sLocation = "Exterior"
							sValue = sValue & " | " & sLocation
							If sExteriorCasingColor <> "" Then sValue = sValue & " | " & sExteriorCasingColor
						ElseIf oPart.Description.Contains("Mull Post Cladding") Then
							sValue = "Applied"
							sLocation = "Interior"
							sValue = sValue & " | " & sLocation
							If sFrameInteriorFinish <> "" Then sValue = sValue & " | " & sFrameInteriorFinish
						ElseIf oPart.Description.Contains("Mull Cladding") Or oPart.Description.Contains("Mull Cover") Then
							Dim bShipLoose As Boolean = False
							If Not oPart.Instructions("Ship Loose") Is Nothing Then
								bShipLoose = True
							End If
							' The value becomes Applied at the first MullPost mull, but only when
							' the part has no Ship Loose instruction. Otherwise it is Loose.
							If oMullSMG.Mulls.Count >= 1 Then
								For Each oMull As Mull In oMullSMG.Mulls
									If oMull.MullType = MullTypes.MullPost And Not bShipLoose Then
										sValue = "Applied"
										Exit For
									Else
										sValue = "Loose"
									End If
								Next
							Else
								sValue = "Loose"
							End If
							sLocation = "Interior"
							sValue = sValue & " | " & sLocation
							If sFrameInteriorFinish <> "" Then sValue = sValue & " | " & sFrameInteriorFinish
						ElseIf oPart.Description.Contains("Stop Protector") Then
							sValue = "Applied"
							sLocation = "Interior"
							sValue = sValue & " | " & sLocation
						End If

						' When no description branch matched, sValue is still empty and is added
						' as empty.
						AddNewAssemblyInstruction(oAssembly, "1281M - Cut Accessories Parts List", sValue)

					' Uses the same unit location lookup as the frame assembly cases, but only
					' once per assembly.
					Case "1288W - Radius and Direct Set Window Frame Parts List", "1289W - Radius and Direct Set Window Sash Parts List"
						If oAssembly.Instructions(oInstruction.Name) Is Nothing Then
							Dim sOutputString As String = ""
							' Radius Direct Set need to look up the Unit Location of the Frame to properly associate its components
							Dim sLookUpOverride As String = GetInstructionValues(oAssembly.Instructions("Unit Location ID"))
							If sLookUpOverride = "" Then
								Dim oUnit As MultilevelBom = oWindow.MultiLevelBOM("Unit")
								If Not oUnit Is Nothing Then
									Dim oFrame As MultilevelBom = oUnit("Frame")
									Dim oParent As MultilevelBom = BOM_GetParentAssembly(oWindow.ParentCommon, oAssembly)
									If Not oFrame Is Nothing And oParent.Name <> "Sash" Then
										If DoesSubAssemblyExistInAssembly(oFrame, oAssembly) Then sLookUpOverride = GetInstructionValues(oFrame.Instructions("Unit Location ID"))
									End If
								End If
							End If
							If sLookUpOverride = "" Then sLookUpOverride = oWindow.VisualIndicator
							sOutputString = "Unit " & sLookUpOverride
							AddNewAssemblyInstruction(oAssembly, oInstruction.Name, sOutputString)
						End If

					Case "1298W - Radius Double Hung Sub Assembly Parts List", "1299W - Radius Double Hung Final Assembly Parts List"
						Dim boolInclude As Boolean = False
						' A part is picked when its value names neither "Sash - Bottom" nor PDL,
						' it is a Wood Part, and its ID is one of the two make-to-order IDs.
						' Picked instructions are removed from the part and not promoted.
						If Not (oInstruction.Value.Contains("Sash - Bottom") Or oInstruction.Value.Contains("PDL")) Then
							If GetInstructionValues(oPart.Instructions("Part Class")) = "Wood Part" Then
								If oPart.ID = "MakeToOrderWoodPart" Or oPart.ID = "MakeToOrderRadiusWoodPart" Then boolInclude = True
							End If
						End If
						If boolInclude = True Then
							oInstructionDeleteList.Add(oInstruction)
						Else
							If boolInclude = False Then
								'Check if current parts list instruction has been added.  If not add it.
								If oAssembly.Instructions.Item(oInstruction.Name) Is Nothing Then
									' Parts that are not picked promote "Unit " plus the visual
									' indicator, only when the assembly lacks this list.
									AddNewAssemblyInstruction(oAssembly, oInstruction.Name, "Unit " & oWindow.VisualIndicator.ToString())
								End If
							End If
						End If

					Case "1313W - Mull Before Paint Parts List"
						If oAssembly.Instructions.Item(oInstruction.Name) Is Nothing Then
							' Promotes the assembly's own Releasing View value, once per assembly.
							AddNewAssemblyInstruction(oAssembly, oInstruction.Name, GetInstructionValues(oAssembly.Instructions("Releasing View")))
						End If

					' The branch is chosen by name in this order, so a name containing both Frame
					' and Sash takes the Frame branch. sBoxSize stays empty when nothing matches,
					' and it is added on every call.
					Case "1364W - Metal Bending Parts List"
						Dim sBoxSize As String = ""
						Dim sVisInd As String = oWindow.VisualIndicator
						Dim strBoxLength As String = GetInstructionValues(oAssembly.Instructions("Box Size"))
						Dim strSashWidth As String = GetInstructionValues(oAssembly.Instructions("Sash OSM Width (Fractional Inches)"))
						Dim strSashHeight As String = GetInstructionValues(oAssembly.Instructions("Sash OSM Height (Fractional Inches)"))
						If oAssembly.Name.Contains("Frame") Or oAssembly.Name.Contains("Exterior Stop") Or oAssembly.Name.Contains("Exterior Nosing") Then '(Window Morphing BOM)
							sBoxSize = "10 Frame - Unit " & sVisInd & " Frame Size " & strBoxLength
						ElseIf oAssembly.Name.Contains("Sash") Then
							'Handle if common assembly
							Dim oAssemblyParent As MultilevelBom = BOM_GetParentAssembly(oWindow.ParentCommon, oAssembly)
							' For a sash inside a sash (a common assembly), the parent's sash OSM
							' values replace the assembly's own.
							If Not oAssemblyParent Is Nothing AndAlso oAssemblyParent.Name.Contains("Sash") Then
								strSashWidth = GetInstructionValues(oAssemblyParent.Instructions("Sash OSM Width (Fractional Inches)"))
								strSashHeight = GetInstructionValues(oAssemblyParent.Instructions("Sash OSM Height (Fractional Inches)"))
							End If
							sBoxSize = "20 " & oAssembly.Name & " - Unit " & sVisInd & " Sash OSM " & strSashWidth & " X " & strSashHeight
						ElseIf oAssembly.Name.Contains("Exterior Casing") Then
							Dim sSize As String = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories")
							sBoxSize = "60 " & oAssembly.Name & " - " & sSize
							Dim sApplyExteriorCasingAccessories As String = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Apply Exterior Casing/Accessories")
							' Unless exterior casing is applied, the size answer is dropped,
							' leaving "60 " plus the name.
							If sApplyExteriorCasingAccessories <> "Yes" Then sBoxSize = "60 " & oAssembly.Name
						ElseIf oAssembly.Name.Contains("PDL") Then
							sBoxSize = "30 Unit " & sVisInd & " - PDL"
						ElseIf oAssembly.Name.Contains("Screen") Then
							sBoxSize = "40 Unit " & sVisInd & " - Screen"
						End If

						AddNewAssemblyInstruction(oAssembly, oInstruction.Name, sBoxSize)

				End Select
			Next
			'Delete the Instructions marked for deletion
			For Each oInstruction As MultilevelBomInstruction In oInstructionDeleteList
				' The Contains check skips instructions that are no longer in the part's list.
				If oPart.Instructions.Contains(oInstruction) Then oPart.Instructions.Remove(oInstruction)
			Next


			'For parts with the 1140W - Angled Cut Accessory Parts List or the 1141W - Straight Cut Accessory Parts List instruction,
			' create new instructions on the part called Accessory Cut Length, Accessory Cut Angle 1,
			' Accessory Cut Angle 2, Accessory Bevel 1, Accessory Bevel 2.
			Dim AngledInstruction As Boolean = Not oPart.Instructions("1140W - Angled Cut Accessory Parts List") Is Nothing
			' Either list makes the part get Accessory instructions, and each one is added only
			' when its source value is non-empty.
			Dim StraightInstruction As Boolean = Not oPart.Instructions("1141W - Straight Cut Accessory Parts List") Is Nothing

			If AngledInstruction Or StraightInstruction Then
				Dim sLengthRoundingGroup As String = GetInstructionValues(oPart.Instructions("Wood/Extrusion Length Rounding Group"))
				' The rounded cut length is preferred, with the unrounded length as fallback.
				Dim sCutLength As String = GetInstructionValues(oPart.Instructions("Cut Length (Rounded) (Fractional Inches)"))
				If sCutLength = "" Then
					sCutLength = GetInstructionValues(oPart.Instructions("Cut Length (Fractional Inches)"))
				End If
				If sCutLength <> "" Then
					oPart.Instructions.Add(New MultilevelBomInstruction("Accessory Cut Length", sCutLength))
				End If
				Dim sCutAngle1 As String = GetInstructionValues(oPart.Instructions("Cut Angle 1"))
				Dim sCutAngle2 As String = GetInstructionValues(oPart.Instructions("Cut Angle 2"))

				' Straight is tested first, so a part with both lists is treated as straight and
				' gets 90 for each angle that exists.
				If StraightInstruction Then
					If sCutAngle1 <> "" Then oPart.Instructions.Add(New MultilevelBomInstruction("Accessory Cut Angle 1", "90"))
					If sCutAngle2 <> "" Then oPart.Instructions.Add(New MultilevelBomInstruction("Accessory Cut Angle 2", "90"))
				ElseIf AngledInstruction Then
					If sCutAngle1 <> "" Then oPart.Instructions.Add(New MultilevelBomInstruction("Accessory Cut Angle 1", sCutAngle1))
					If sCutAngle2 <> "" Then oPart.Instructions.Add(New MultilevelBomInstruction("Accessory Cut Angle 2", sCutAngle2))
				End If

				Dim sBevel1 As String = GetInstructionValues(oPart.Instructions("Bevel 1"))
				Dim sBevel2 As String = GetInstructionValues(oPart.Instructions("Bevel 2"))

				' The Bow/Bay rounding group forces 0 bevels even on angled parts; other angled
				' parts copy their bevels.
				If StraightInstruction Or sLengthRoundingGroup = "Bow/Bay Head/Sill Casing/Xjmb" Then
					If sBevel1 <> "" Then oPart.Instructions.Add(New MultilevelBomInstruction("Accessory Bevel 1", "0"))
					If sBevel2 <> "" Then oPart.Instructions.Add(New MultilevelBomInstruction("Accessory Bevel 2", "0"))
				ElseIf AngledInstruction Then
					If sBevel1 <> "" Then oPart.Instructions.Add(New MultilevelBomInstruction("Accessory Bevel 1", sBevel1))
					If sBevel2 <> "" Then oPart.Instructions.Add(New MultilevelBomInstruction("Accessory Bevel 2", sBevel2))
				End If
			End If
		Next

		' Sub-assemblies are processed after all of this level's parts, in enumeration order,
		' giving a depth-first pre-order walk.
		For Each oSubAssembly As MultilevelBom In oAssembly
			AddReportInstructionsFromPartsToAssemblies2(oWindow, oSubAssembly)
		Next

	End Sub

#End Region

End Class
