' Builds the "1070M - Quality Assurance Schedule" block on every multilevel BOM entry named
' "Parent Window Assembly Instructions" by adding a header instruction and then a run of "QA ..."
' instructions that condense the order's configurator answers into comma-separated text. Unit-wide
' answers come from the first window and its parent wrapping, while hardware, screen, glass and
' some series-specific values are read per window or sub-unit. Instructions are added in a fixed
' order, and several are guarded by a lookup by name so only the first window that produces a
' value contributes. The code needs Common.Windows to hold at least one window and
' Windows(0).ParentWrapping to be castable to VSAWrapping.
Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
	Inherits VSAPKLibrary

#Region "    '  *** 1070M - Quality Assurance Schedule  *** "

	''' <summary>
	''' Every BOM entry with the matching name gets the full set, so a second matching entry would
	''' receive its own copy of each instruction.
	''' </summary>
	Private Sub Add_1070M_QualityAssuranceSchedule(Common As VSACommon)


		' These are declared outside the loop and are assigned only inside the branches that add
		' their instruction, so they carry no meaning between entries.
		Dim existExteriorValue, CASExisted, CASNotExisted As String
		Dim ins As CommonLibrary.MultilevelBomInstruction
		Dim exteriorColor, ExteriorCoatingColor, ExtCoatColor As String

		' An index loop is used because i addresses the target BOM entry for every Add below.
		For i As Integer = 0 To Common.MultiLevelBOM.Count - 1
			If (Common.MultiLevelBOM(i).Name = "Parent Window Assembly Instructions") Then

				' The header instruction's value is the production line, not a QA summary.
				Dim ProductionLine As String = GetProductionLine_Wrapping_Vinyl(Common)
				Dim QIns As New CommonLibrary.MultilevelBomInstruction("1070M - Quality Assurance Schedule", ProductionLine)
				Common.MultiLevelBOM(i).Instructions.Add(QIns)

				' This runs after the header is added and before any QA instruction exists on this
				' entry.
				AddUnitAssemlyInstructionsToCommonInstuctions(Common, Common.MultiLevelBOM(i))

				' Field and visual mull checks look only at the first window's sub-mull group,
				' while the factory mull check scans every window.
				Dim smg As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(Common.Windows(0))
				Dim seriesName As String = Common.Windows(0).SeriesName
				' Trimming the suffix lets the later comparisons with "Forgent" and "Teutonic"
				' match, for example "Forgent Series" becomes "Forgent".
				If seriesName.Contains(" Series") Then seriesName = Replace(seriesName, " Series", "")

				Dim UnitType As String = GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Unit Type", True, "")
				Dim ReplacementItem As String = GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Replacement Item", True, "")
				Dim Model As String = GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Model", True, "")

				Dim HaveFieldMull As Boolean = False
				For Each m As Mull In smg.Mulls
					' The mull type is compared by its enum name as text here, unlike the loops
					' below that compare enum values.
					If (m.MullType.ToString = "FieldMull") Then
						HaveFieldMull = True
						Exit For
					End If
				Next m

				Dim HaveVisualMull As Boolean = False
				For Each w As AWindow In smg.WIDs
					' Only the first mull on each side of a window is inspected, and the scan
					' stops after the first window where a visual mull is found.
					If (w.LeftMulls.Count > 0) Then If (w.LeftMulls.Item(0).MullType = MullTypes.VisualMull) Then HaveVisualMull = True
					If (w.TopMulls.Count > 0) Then If (w.TopMulls.Item(0).MullType = MullTypes.VisualMull) Then HaveVisualMull = True
					If (w.RightMulls.Count > 0) Then If (w.RightMulls.Item(0).MullType = MullTypes.VisualMull) Then HaveVisualMull = True
					If (w.BottomMulls.Count > 0) Then If (w.BottomMulls.Item(0).MullType = MullTypes.VisualMull) Then HaveVisualMull = True
					If (HaveVisualMull = True) Then Exit For
				Next w

				Dim HaveFactoryMull As Boolean = False
				For Each w As AWindow In Common.Windows
					' Only left mulls are checked here, and the loop exits on the first factory
					' mull.
					If (w.LeftMulls.Count > 0) Then If (w.LeftMulls.Item(0).MullType = MullTypes.FactoryMull) Then HaveFactoryMull = True : Exit For
				Next w

				' The unit line starts with the series and names at most one mull kind, with
				' factory taking priority over field, then visual.
				Dim unitQAValue As String = seriesName & ", "
				If (HaveFactoryMull = True) Then
					unitQAValue += "Factory Mull, "
				ElseIf (HaveFieldMull = True) Then
					unitQAValue += "Field Mull, "
				ElseIf (HaveVisualMull = True) Then
					unitQAValue += "Visual Mull, "
				End If

				' Unit Type is used only when Replacement Item is blank, and "Complete Unit" adds
				' nothing. For example, a factory-mulled "Forgent" unit whose Replacement Item is
				' "Screen Only" gives "Forgent, Factory Mull, Screen Only".
				If (ReplacementItem = "" And UnitType <> "" And UnitType <> "Complete Unit") Then
					unitQAValue += UnitType & ", "
				ElseIf (ReplacementItem <> "" And ReplacementItem <> "Complete Unit") Then
					unitQAValue += ReplacementItem & ", "
				End If

				' The " Frame" text is removed only when the model ends with it. The trimmed model
				' is reused later for the Forgent "QA Model" instruction.
				If (Model.EndsWith(" Frame")) Then Model = Replace(Model, " Frame", "")


				' The model joins the unit line only when it contains "Replacement". When a prep
				' answer exists, it is attached with a colon, as in "Model:Prep".
				Dim ExistingCoatingPrep As String = GetQuestionCurrentBackEndValue(CType(Common.Windows(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Replacement Prep", True, "")
				If (ExistingCoatingPrep = "") Then
					If (Model.Contains("Replacement")) Then
						unitQAValue += Model & ", "
					End If
				Else
					'----- Add Existing Coating Prep to Model -----
					If (ExistingCoatingPrep <> "" AndAlso Model.Contains("Replacement")) Then
						unitQAValue += Model & ":" & ExistingCoatingPrep & ", "
					End If
				End If

				' This drops the trailing separator. With nothing beyond the series, "Forgent, "
				' becomes "Forgent".
				If unitQAValue.EndsWith(", ") Then unitQAValue = unitQAValue.Remove(unitQAValue.Length - 2, 2)

				Dim UnitTypeIns As New CommonLibrary.MultilevelBomInstruction("QA Unit Type", unitQAValue)
				Common.MultiLevelBOM(i).Instructions.Add(UnitTypeIns)

				exteriorColor = GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Color", True, "")
				ExteriorCoatingColor = GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Match All Exterior Coating Colors", True, "")
				ExtCoatColor = GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Coating Color", True, "")
				' A missing overall coating color falls back to the frame color, then to the sash
				' color.
				If (ExtCoatColor = "") Then ExtCoatColor = GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Coating Frame Color", True, "")
				If (ExtCoatColor = "") Then ExtCoatColor = GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Coating Sash Color", True, "")
				' A blank "Match All Exterior Coating Colors" answer is treated as "Yes".
				If (ExteriorCoatingColor = "") Then ExteriorCoatingColor = "Yes"

				Dim interiorColor As String = GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Interior Color", True, "")

				existExteriorValue = exteriorColor
				' "Yes" appends one coating color, "No" lists the parts separately, and any other
				' answer leaves only the exterior color.
				If (ExteriorCoatingColor = "Yes" And ExtCoatColor <> "") Then
					existExteriorValue += " - " & ExtCoatColor
				ElseIf (ExteriorCoatingColor = "No") Then
					Dim sashColor As String = GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Coating Sash Color", True, "")
					Dim frameColor As String = GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Coating Frame Color", True, "")
					Dim pdlColor As String = GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Coating Divided Lite Bar Color", True, "")
					Dim casingColor As String = GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Coating Casing/Accessories Color", True, "")

					' Part colors that repeat are dropped. PDL is removed when it equals the sash,
					' or equals the frame while the sash is blank, and casing is removed when it
					' equals the frame. Frame "White", sash "White", PDL "White", casing "Bronze"
					' gives " - Frame White, Sash White, Casing Bronze".
					If pdlColor = frameColor And sashColor = "" Then pdlColor = ""
					If pdlColor = sashColor Then pdlColor = ""
					If casingColor = frameColor Then casingColor = ""
					If frameColor.Length > 0 Then existExteriorValue += " - Frame " & frameColor
					If sashColor.Length > 0 Then existExteriorValue += ", Sash " & sashColor
					If pdlColor.Length > 0 Then existExteriorValue += ", PDL " & pdlColor
					If casingColor.Length > 0 Then existExteriorValue += ", Casing " & casingColor
				End If


				' Non-Forgent units append the interior color to the text built above.
				If (seriesName <> "Forgent") Then
					If (interiorColor <> "") Then
						existExteriorValue += " - " & interiorColor
					End If
					Dim exColorIns As New CommonLibrary.MultilevelBomInstruction("QA Color", existExteriorValue)
					Common.MultiLevelBOM(i).Instructions.Add(exColorIns)
				Else
					' For Forgent, the colors are re-read from the instructions of every BOM entry
					' whose Description contains "Parent", and the last match wins.
					For Each iProdAssemblyBOM As CommonLibrary.MultilevelBom In Common.MultiLevelBOM
						If (iProdAssemblyBOM.Description.Contains("Parent")) Then
							exteriorColor = GetInstructionValueFromAssemblyInstruction("DW_Color_Exterior", iProdAssemblyBOM)
							interiorColor = GetInstructionValueFromAssemblyInstruction("DW_Color_Interior", iProdAssemblyBOM)
						End If
					Next
					' When the interior value found is blank, the text built from the coating
					' answers is kept unchanged.
					If (interiorColor <> "") Then
						existExteriorValue = exteriorColor & " - " & interiorColor
					End If
					Dim exColorIns As New CommonLibrary.MultilevelBomInstruction("QA Color", existExteriorValue)
					Common.MultiLevelBOM(i).Instructions.Add(exColorIns)
				End If

				'Casing - Jambs - Trim --- Exterior Casing ---
				Dim ExteriorCasing As String = GetQuestionCurrentBackEndValue(CType(Common.Windows(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Exterior Casing/Accessories", True, "")
				Dim ApplyExteriorCasing As String = GetQuestionCurrentBackEndValue(CType(Common.Windows(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Apply Exterior Casing/Accessories", True, "")
				' Exterior casing is reported only when both answers are present. "Yes" adds
				' "Applied", answers containing "No" or equal to "Component Back-Order" add
				' "Loose", and other answers add no suffix.
				If (ExteriorCasing <> "" And ApplyExteriorCasing <> "") Then
					CASExisted = ExteriorCasing
					If (ApplyExteriorCasing = "Yes") Then CASExisted += ", Applied"
					If (ApplyExteriorCasing.Contains("No") Or ApplyExteriorCasing = "Component Back-Order") Then CASExisted += ", Loose"
					ins = New CommonLibrary.MultilevelBomInstruction("QA Exterior Casing/Accessories", CASExisted)
					Common.MultiLevelBOM(i).Instructions.Add(ins)
				End If

				'Casing - Jambs - Trim --- Interior Casing ---
				Dim JambDepth As String = GetQuestionCurrentBackEndValue(CType(Common.Windows(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Jamb Depth", True, "")
				' "Other" is replaced by the free-entry depth so it can be compared and parsed as
				' a number below.
				If (JambDepth = "Other") Then JambDepth = GetQuestionCurrentBackEndValue(CType(Common.Windows(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Other Jamb Depth", True, "")
				Dim JambBase As String = GetQuestionCurrentBackEndValue(CType(Common.Windows(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Jamb Base", False, "")
				Dim JambsApplied As String = GetQuestionCurrentBackEndValue(CType(Common.Windows(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Jambs Applied", True, "")

				Dim interiorCAS As String = GetQuestionCurrentBackEndValue(CType(Common.Windows(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Interior Casing/Accessories", True, "")
				Dim applyInteriorCAS As String = GetQuestionCurrentBackEndValue(CType(Common.Windows(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Apply Interior Casing/Accessories", True, "")
				' Both branches write "QA Interior Casing/Accessories", so at most one is added.
				' Interior casing applies only when no "Jambs Applied" answer exists, and
				' extension jambs apply only when the chosen depth differs from the base.
				If (applyInteriorCAS <> "" And interiorCAS <> "None" And JambsApplied = "") Then
					CASNotExisted = interiorCAS
					If applyInteriorCAS = "Yes" Then CASNotExisted += ", Applied"
					If applyInteriorCAS.Contains("No") Then CASNotExisted += ", Loose"
					ins = New CommonLibrary.MultilevelBomInstruction("QA Interior Casing/Accessories", CASNotExisted)
					Common.MultiLevelBOM(i).Instructions.Add(ins)

				ElseIf (JambsApplied <> "" And JambBase <> JambDepth) Then

					Dim UnitDepth, JambsValue, ExtJambDepth, ExtJambFinish, ExtJambBase, ExtJambColor, ExtJambValue As String
					Dim UnitDepthValue As Single
					Dim BaseJamb, NewJamb As Single

					JambsValue = JambDepth
					UnitDepth = JambBase
					ExtJambBase = JambDepth
					' The inch mark is removed so Frac2Num receives a bare number or fraction.
					If (UnitDepth.EndsWith(Chr(34))) Then UnitDepth = UnitDepth.Replace(Chr(34), "")
					If (ExtJambBase.EndsWith(Chr(34))) Then ExtJambBase = ExtJambBase.Replace(Chr(34), "")

					BaseJamb = CommonConstants.Frac2Num(UnitDepth)
					NewJamb = CommonConstants.Frac2Num(ExtJambBase)

					' The extension size is the chosen depth minus the base depth. A depth of
					' 6.5625 and a base of 4.5625 give 2.0, which is then formatted as a fraction
					' rounded to the nearest 1/64 with an inch mark added.
					UnitDepthValue = NewJamb - BaseJamb

					Dim UnitDepthSG As String = CommonLibrary.GeneralMath.ConvertDecimalToFraction(UnitDepthValue, 0.015625, CommonLibrary.GeneralMath.RoundDirection.Nearest) & Chr(34)

					JambsValue = UnitDepthSG
					ExtJambValue = JambsValue & " Jambs"
					If (JambsApplied = "Yes") Then ExtJambValue += ", Applied"
					If (JambsApplied.Contains("No") Or JambsApplied = "Component Back-Order") Then ExtJambValue += ", Loose"

					'---- 5/29/2012	Extension Jamb Species, Finish and Color ----- 
					ExtJambDepth = GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Extension Jamb Species", True, "")
					ExtJambFinish = GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Extension Jamb Finish", True, "")
					ExtJambColor = GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Extension Jamb Color", True, "")

					' ExtJambDepth holds the "Extension Jamb Species" answer. Each non-empty
					' extension-jamb answer is appended in the order species, finish, color.
					If (ExtJambDepth.Length > 0) Then ExtJambValue += ", " & ExtJambDepth
					If (ExtJambFinish.Length > 0) Then ExtJambValue += ", " & ExtJambFinish
					If (ExtJambColor.Length > 0) Then ExtJambValue += ", " & ExtJambColor

					ins = New CommonLibrary.MultilevelBomInstruction("QA Interior Casing/Accessories", ExtJambValue)
					Common.MultiLevelBOM(i).Instructions.Add(ins)
				End If

				' The per-window blocks are guarded by name lookups, so only the first window that
				' yields a value sets each instruction and later windows are skipped.
				For Each w As AWindow In Common.Windows

					If (Common.MultiLevelBOM(i).Instructions("QA Hardware Color") Is Nothing) Then

						Dim HardwareColor, CrankHandleLoose, HandleLoose As String
						HardwareColor = GetQuestionCurrentBackEndValue(w, "Hardware-Accessories", "Hardware Color", True, "")
						CrankHandleLoose = GetQuestionCurrentBackEndValue(w, "Hardware-Accessories", "Crank Handle Loose", True, "")
						HandleLoose = GetQuestionCurrentBackEndValue(w, "Hardware-Accessories", "Handle(s) Shipped Loose", True, "")

						Dim hcTmp As String = ""
						' Answers of two characters or fewer are ignored. A bare "No" therefore
						' adds nothing, and only longer answers containing "No" produce the
						' "Applied" text.
						If (HardwareColor.Length > 2) Then hcTmp = HardwareColor
						If (CrankHandleLoose.Length > 2) Then
							If (CrankHandleLoose = "Yes") Then hcTmp += ", Loose Crank Handle"
							If (CrankHandleLoose.Contains("No")) Then hcTmp += ", Applied Crank Handle"
						End If
						If (HandleLoose.Length > 2) Then
							If (HandleLoose = "Yes") Then hcTmp += ", Handle(s) Shipped Loose"
							If (HandleLoose.Contains("No")) Then hcTmp += ", Handle(s) Applied"
						End If

						' The leading separator remains when no hardware color was taken, so it is
						' stripped here.
						If (hcTmp.StartsWith(", ")) Then hcTmp = hcTmp.Remove(0, 2)
						If (hcTmp.Length > 2) Then
							Dim hwColorIns As New CommonLibrary.MultilevelBomInstruction("QA Hardware Color", hcTmp)
							Common.MultiLevelBOM(i).Instructions.Add(hwColorIns)
						End If

					End If

					If (Common.MultiLevelBOM(i).Instructions("QA Screen") Is Nothing) Then

						Dim ScreenColor, ScreenApplied, ScreenExisted As String
						Dim ScreenQuestion As String = GetQuestionCurrentBackEndValue(w, "Hardware-Accessories", "Screen", True, "")
						ScreenColor = GetQuestionCurrentBackEndValue(w, "Species-Finish-Color", "Screen Color", True, "")
						ScreenApplied = GetQuestionCurrentBackEndValue(w, "Hardware-Accessories", "Screen(s) Applied", True, "")

						' The screen text starts with the "Screen" answer and then gains the
						' applied or loose state and the screen color.
						ScreenExisted = ScreenQuestion

						If (ScreenApplied = "Yes") Then ScreenExisted += ", Applied"
						If (ScreenApplied.Contains("No") Or ScreenApplied = "Component Back-Order") Then ScreenExisted += ", Loose"

						If (ScreenColor <> "") Then ScreenExisted += ", " & ScreenColor

						'--9/18/2009 PA-1514 --
						If (ScreenExisted.Length > 2) Then
							Dim ScreenIns As New CommonLibrary.MultilevelBomInstruction("QA Screen", ScreenExisted)
							' The value becomes "None" unless the order is a complete unit or
							' screen only. Replacement Item decides when it is set, otherwise Unit
							' Type does. The instruction is still added either way.
							If (Not (ReplacementItem = "Complete Unit" Or ReplacementItem = "Screen Only") And Not (ReplacementItem = "" And (UnitType = "Complete Unit" Or UnitType = "Screen Only"))) Then
								ScreenIns.Value = "None"
							End If
							Common.MultiLevelBOM(i).Instructions.Add(ScreenIns)
						End If
					End If

					' For Forgent, the model instruction uses the trimmed Model from the first
					' window. Performance is taken from the first window processed, because later
					' windows find it already present.
					If (seriesName = "Forgent") Then
						Dim modelIns As New CommonLibrary.MultilevelBomInstruction("QA Model", Model)
						If (Common.MultiLevelBOM(i).Instructions("QA Model") Is Nothing) Then
							Common.MultiLevelBOM(i).Instructions.Add(modelIns)
						End If

						Dim performance As String = GetQuestionCurrentBackEndValue(w, "Performance", "Performance", True, "")
						Dim perforIns As New CommonLibrary.MultilevelBomInstruction("QA Performance", performance)
						If (Common.MultiLevelBOM(i).Instructions("QA Performance") Is Nothing) Then
							Common.MultiLevelBOM(i).Instructions.Add(perforIns)
						End If
					End If
				Next w

				' The glass instruction defaults to "None" and is added exactly once per matching
				' BOM entry.
				Dim OpaqueGlassIns As New CommonLibrary.MultilevelBomInstruction("QA Obscure/Opaque Glass", "None")
				Dim OpaqueGlassValue As String = ""
				For Each iWin As AWindow In Common.Windows
					Dim UnitLocation As String = BOM_GetUnitLocationDescription(Common, iWin, Common.MultiLevelBOM(i), "Location ID")
					For Each sunit As AWindow In iWin.SubUnits
						Dim Opaque As String = GetQuestionCurrentBackEndValue(sunit, "Glass", "Obscure / Opaque Glass", True, "")
						Dim sub_Str As String = sunit.SubUnitName & "-"
						' A sub-unit named "Glass" contributes only "-", so the entry reads
						' "Location:-Pattern".
						If (sub_Str = "Glass-") Then sub_Str = "-"
						' Spandrel type is preferred over glass pattern. For example, location
						' "A", sub-unit "Sash" and pattern "Rain" give "A:Sash-Rain".
						If (Opaque <> "None" And Opaque <> "") Then
							Dim Spandrel_Type As String = GetQuestionCurrentBackEndValue(sunit, "Glass", "Spandrel Type", True, "")
							Dim Glass_Pattern As String = GetQuestionCurrentBackEndValue(sunit, "Glass", "Glass Pattern", True, "")
							If (Spandrel_Type <> "") Then
								OpaqueGlassValue &= UnitLocation & ":" & sub_Str & Spandrel_Type & ", "
							ElseIf (Glass_Pattern <> "") Then
								OpaqueGlassValue &= UnitLocation & ":" & sub_Str & Glass_Pattern & ", "
							End If
						End If
					Next sunit
				Next iWin
				If (OpaqueGlassValue.EndsWith(", ")) Then OpaqueGlassValue = OpaqueGlassValue.Remove(OpaqueGlassValue.Length - 2, 2)
				If (OpaqueGlassValue.Length > 0) Then OpaqueGlassIns.Value = OpaqueGlassValue
				Common.MultiLevelBOM(i).Instructions.Add(OpaqueGlassIns)

				' Frame assembly is reported only when the first window is both vinyl and a
				' sliding door.
				If (CC_IsVinyl(Common.Windows(0)) AndAlso CC_IsSlidingDoor(Common.Windows(0))) Then
					Dim FrameAssembly As String = GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Frame Assembly", True, "")
					Dim FrameAssemblyIns As New CommonLibrary.MultilevelBomInstruction("QA Frame Assembly", FrameAssembly)
					Common.MultiLevelBOM(i).Instructions.Add(FrameAssemblyIns)
				End If

				If (CC_IsForgentSlidingWindow(Common.Windows(0))) Then
					Dim unitHardware As String = GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Hinging", True, "")
					' The reverse-operation instruction is added only for the "FA" hinging answer.
					If (unitHardware = "FA") Then
						Dim ReverseOpt As New CommonLibrary.MultilevelBomInstruction("QA Reverse Operation", "Slider Reverse Operation")
						Common.MultiLevelBOM(i).Instructions.Add(ReverseOpt)
					End If
				End If

				' The sash limiter instruction is added for these two series even when the answer
				' is blank.
				If (seriesName = "Forgent" Or seriesName = "Teutonic") Then
					Dim SashLimiterAnswer As String = GetQuestionCurrentBackEndValue(Common.Windows(0), "Hardware-Accessories", "Sash Limiter", True, "")
					Dim SashLimiterIns As New CommonLibrary.MultilevelBomInstruction("QA Sash Limiter", SashLimiterAnswer)
					Common.MultiLevelBOM(i).Instructions.Add(SashLimiterIns)
				End If

			End If
		Next
	End Sub

#End Region

End Class
