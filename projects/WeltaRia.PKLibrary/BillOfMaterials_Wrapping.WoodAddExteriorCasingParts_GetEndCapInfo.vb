' Finds the end cap parts for an exterior casing or sill nosing profile and returns them, along
' with cap thickness, cap color and a color label, through ByRef parameters. The outputs are first
' reset to defaults, and a Horns option can swap the profile for another one. The profile is then
' matched by description. Custom profiles read their answers from the "Casing-Jambs-Trim" question
' group of the parent wrapping. Fixed profiles collapse color aliases and then pick a left/right
' part pair. A final pass settles the color and adds "(Painted)" when the cap color differs from
' the requested color.
Imports WeltaRia
Imports WeltaRia.CommonFunctions
Partial Public Class BillOfMaterials_Wrapping
	Inherits VSAPKLibrary

	Public Sub WoodAddExteriorCasingParts_GetEndCapInfo(ByVal strPartLookup As String, ByVal strOptionLookup As String, ByVal strColorLookup As String, ByRef strEndCapDescription As String, ByRef strEndCapColor As String, ByRef str1142WValue As String, _
						ByRef strLeftPartID As String, ByRef strRightPartID As String, ByRef sEndCapThickness As Single, _
						ByVal oWindow As AWindow)

		'set default return values
		strEndCapDescription = strPartLookup
		strEndCapColor = ""
		str1142WValue = ""
		strLeftPartID = ""
		strRightPartID = ""
		sEndCapThickness = 0


		' This swap happens before the Select, so the Stucco Nosing case is reached only without
		' Horns, and the caller gets the substituted description back.
		If strEndCapDescription = "Stucco Nosing (B8330)" And strOptionLookup = "Horns" Then
			strEndCapDescription = "Historic 2"" x 2"" Sill Nosing (B8321)"
		End If

		Select Case strEndCapDescription
			Case "Custom Casing"
				' Parts are set only for Ultra Series, a visible non-empty profile number, the
				' "Run Horizontal through" joinery answer and a thickness above 0. If any check
				' fails, all outputs keep their defaults.
				If oWindow.SeriesName = "Ultra Series" Then
					Dim oQG As QuestionGroup = CType(oWindow.ParentWrapping.QuestionGroups("Casing-Jambs-Trim"), QuestionGroup)
					If Not oQG Is Nothing Then
						Dim oQ As Question = CType(oQG.Questions("Custom Exterior Casing Profile#"), Question)
						If Not oQ Is Nothing Then
							If oQ.Visible Then
								If oQ.CurrentStringValue.Length > 0 Then
									Dim oQ2 As Question = CType(oQG.Questions("Custom Exterior Casing Profile Joinery"), Question)
									If Not oQ2 Is Nothing Then
										If Not oQ2.CurrentAnswer Is Nothing Then
											If oQ2.CurrentAnswerBackendName = "Run Horizontal through when available" Then
												Dim oQ3 As Question = CType(oQG.Questions("Custom Exterior Casing Profile End Cap Thickness"), Question)
												If Not oQ3 Is Nothing Then
													If oQ3.CurrentFloatValue > 0 Then
														sEndCapThickness = oQ3.CurrentFloatValue
														' "-" marks a cap with no color. It stops the final
														' pass from copying the color lookup, and it is then
														' cleared to empty.
														strEndCapColor = "-"
														strLeftPartID = "CustomSpecialOrderPart"
														strRightPartID = strLeftPartID
													End If
												End If
											End If
										End If
									End If
								End If
							End If
						End If
					End If
				End If
			Case "3 1/2"" Flat Casing (B822/BU921)"
				sEndCapThickness = 0.09375
				strEndCapColor = "-"
				strLeftPartID = "5155770"
				strRightPartID = strLeftPartID
			Case "Custom Sill Nosing"
				If oWindow.SeriesName = "Ultra Series" Then
					Dim oQG As QuestionGroup = CType(oWindow.ParentWrapping.QuestionGroups("Casing-Jambs-Trim"), QuestionGroup)
					If Not oQG Is Nothing Then
						Dim oQ As Question = CType(oQG.Questions("Custom Sill Nosing Profile#"), Question)
						If Not oQ Is Nothing Then
							If oQ.Visible Then
								If oQ.CurrentStringValue.Length > 0 Then
									Dim oQ3 As Question = CType(oQG.Questions("Custom Sill Nosing Profile End Cap Thickness"), Question)
									If Not oQ3 Is Nothing Then
										If oQ3.CurrentFloatValue > 0 Then
											sEndCapThickness = oQ3.CurrentFloatValue
											strEndCapColor = "-"
											strLeftPartID = "CustomSpecialOrderPart"
											strRightPartID = strLeftPartID
										End If
									End If
								End If
							End If
						End If
					End If
				End If
			Case "1 5/8"" Sill Nosing (B8309)"
				sEndCapThickness = 0.0625
				' Aliases are collapsed first so that the second Select needs only base colors.
				' For example, "Sahara" becomes "Sand", which gives 5545416/5545526.
				' strColorLookup is ByVal, so the mapped value is used only in this call,
				' including the comparison at the end.
				Select Case strColorLookup
					Case "Natural Cotton"
						strColorLookup = "Beige"
					Case "Abalone", "Cloud", "Ultra Pure White"
						strColorLookup = "White"
					Case "Khahi", "Sahara"
						strColorLookup = "Sand"
				End Select
				Select Case strColorLookup
					Case "Beige"
						strLeftPartID = "5545415"
						strRightPartID = "5545525"
					Case "Chutney"
						strLeftPartID = "5545419"
						strRightPartID = "5545529"
					Case "Hartford Green"
						strLeftPartID = "5545417"
						strRightPartID = "5545527"
					Case "Rustic"
						strLeftPartID = "5545414"
						strRightPartID = "5545524"
					Case "Sand"
						strLeftPartID = "5545416"
						strRightPartID = "5545526"
					' Any unlisted color gets the white pair with an explicit White color. For
					' example, "Red" ends up as "White (Painted)" because "Red" differs from
					' "White".
					Case Else
						strEndCapColor = "White"
						strLeftPartID = "5545413"
						strRightPartID = "5545523"
				End Select
			Case "2 1/8"" Sill Nosing (B8310)"
				sEndCapThickness = 0.0625
				Select Case strColorLookup
					Case "Natural Cotton"
						strColorLookup = "Beige"
					Case "Abalone", "Cloud", "Ultra Pure White"
						strColorLookup = "White"
					Case "Khahi", "Sahara"
						strColorLookup = "Sand"
					Case "Corbeau", "Midnight", "Onyx"
						strColorLookup = "Coal Black"
				End Select
				Select Case strColorLookup
					Case "Beige"
						strLeftPartID = "5586615"
						strRightPartID = "5586865"
					Case "Chutney"
						strLeftPartID = "5586619"
						strRightPartID = "5586869"
					Case "Coal Black"
						strLeftPartID = "6024161"
						strRightPartID = "6023161"
					Case "Hartford Green"
						strLeftPartID = "5586617"
						strRightPartID = "5586867"
					Case "Rustic"
						strLeftPartID = "5586614"
						strRightPartID = "5586864"
					Case "Sand"
						strLeftPartID = "5586616"
						strRightPartID = "5586866"
					Case Else
						strEndCapColor = "White"
						strLeftPartID = "5586613"
						strRightPartID = "5586863"
				End Select
			Case "Historic 2"" x 2"" Sill Nosing (B8321)"
				sEndCapThickness = 0.0625
				Select Case strColorLookup
					Case "Abalone", "Cloud", "Ultra Pure White"
						strColorLookup = "White"
				End Select
				' The only branch is Case Else, so every color gets the same white pair. The alias
				' mapping above only decides whether "(Painted)" is added.
				Select Case strColorLookup
					Case Else
						strEndCapColor = "White"
						strLeftPartID = "5514173"
						strRightPartID = "5510513"
				End Select
			Case "Stucco Nosing (B8330)"
				sEndCapThickness = 0.0625
				Select Case strColorLookup
					Case "Abalone", "Cloud", "Ultra Pure White"
						strColorLookup = "White"
				End Select
				Select Case strColorLookup
					Case Else
						strEndCapColor = "White"
						strLeftPartID = "5541613"
						strRightPartID = "5541623"
				End Select
			Case "3 1/2"" Sill Nosing (BU893/BU894)"
				sEndCapThickness = 0.0625
				strEndCapColor = "-"
				strLeftPartID = "5148970"
				strRightPartID = strLeftPartID
		End Select

		' When parts were found but no color was set, the cap takes the mapped lookup color. For
		' example, "Natural Cotton" on B8309 gives "Beige".
		If strEndCapColor = "" And (strLeftPartID <> "" Or strRightPartID <> "") Then
			strEndCapColor = strColorLookup
		ElseIf strEndCapColor = "-" Then
			strEndCapColor = ""
		End If

		str1142WValue = strEndCapColor
		' An empty cap color with a non-empty lookup gives just "(Painted)". For example, Flat
		' Casing with "Beige" returns "(Painted)", while "Abalone" on B8309 returns "White".
		If strColorLookup <> strEndCapColor Then
			If str1142WValue <> "" Then
				str1142WValue = str1142WValue + " "
			End If
			str1142WValue = str1142WValue + "(Painted)"
		End If
	End Sub

End Class
