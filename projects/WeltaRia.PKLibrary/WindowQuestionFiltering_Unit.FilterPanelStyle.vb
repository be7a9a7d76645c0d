' Filters the answer list of the unit's panel-style question to suit the product being configured.
' It reads product-type flags and current back-end answers from the source window, and for door
' products picks a panel-frame type code through an ordered chain of conditions. That code drives
' an attribute lookup that decides which answers stay visible, and fixed rules then show or hide
' named answers on top of it. Hidden legacy combined answers are remapped to a base style plus an
' intermediate-rails answer. Last, the question is hidden for unsupported unit types and handed to
' the shared answer validators.
Imports WeltaRia
Imports TormeVex
Imports ZALDETIA.User
Imports ZALDETIA.PK2
Imports ZALDETIA.PK3
Imports ZALDETIA.PK200
Imports ZALDETIA.DataAccessInterface

Partial Public Class WindowQuestionFiltering_Unit
	Inherits VSAPKLibrary

#Region " Unit "
	''' <summary>
	''' Works on PanelStyle in place; every rule below changes visibility or the current answer of
	''' that question and its answers. Several branches return early, and those returns also skip
	''' the two validation calls at the end.
	''' </summary>
	Private Sub FilterPanelStyle(ByVal SourceWindow As AWindow, ByVal strSeries As String, ByRef PanelStyle As Question)
		' Because of this return, PanelStyle is non-null for the rest of the method; the later
		' Nothing checks always pass, and the calls made without a check cannot fail on a null
		' question.
		If PanelStyle Is Nothing Then Return
		Dim strSelAnswers As List(Of String) = New List(Of String)
		Dim strCurrentAnswers As List(Of String) = New List(Of String)
		' The product-type flags are each computed once here and reused by the branches below, so
		' they reflect the window as it was on entry.
		Dim bIsPivotDoor As Boolean = CC_IsPivotDoor(SourceWindow) 'v19.2 ALM 10941 - Alfa # 1079
		Dim bIsExteriorDoor As Boolean = CC_IsExteriorDoor(SourceWindow) 'ALM #5192 - 8/17/17
		Dim bIsFSCExteriorDoor As Boolean = CC_IsFSCExteriorDoor(SourceWindow)
		Dim bIsInteriorDoor As Boolean = CC_IsInteriorDoor(SourceWindow) 'ALM #5194 - 12/2/15
		Dim bIsSlidingDoor As Boolean = CC_IsSlidingDoor(SourceWindow) 'ALM #3906 - 11/04/14
		Dim bIsFSCSlidingDoor As Boolean = CC_IsFSCSlidingDoor(SourceWindow)
		Dim bIsMultiSlide As Boolean = CC_IsMultiSlide(SourceWindow)
		Dim bIsLiftandSlide As Boolean = CC_IsLiftandSlide(SourceWindow)
		Dim bIsSwingDoorTransom As Boolean = CC_IsSwingingDoorTransom(SourceWindow)
		Dim bIsSlidingDoorTransom As Boolean = CC_IsSlidingDoorTransom(SourceWindow)
		Dim bIsInteriorBifoldDoor As Boolean = CC_IsInteriorBifoldDoor(SourceWindow)
		Dim bIsInteriorCasedOpening As Boolean = CC_IsInteriorCasedOpening(SourceWindow)
		Dim bIsFoldingDoorOrWindow As Boolean = CC_IsFoldingDoorOrWindow(SourceWindow)
		Dim bIsFoldingWindow As Boolean = CC_IsFoldingWindow(SourceWindow)
		Dim bIsUltra As Boolean = CC_IsUltra(SourceWindow) 'ALM #3364 - 10/30/13 'v17.0 ALI 7569 - Ultra#4500
		Dim bIs4500 As Boolean = CC_Is4500(SourceWindow) 'v17.0 ALI 7569 - Ultra#4500
		Dim bIsVivante As Boolean = CC_IsVivante(SourceWindow) 'v20.9 ALM 14049 - 10/6/18
		Dim bIsVistaLuxe As Boolean = CC_IsVistaLuxe(SourceWindow) 'ALM #3746 - 9/11/14
		Dim bIsVistaLuxeAL As Boolean = CC_IsVistaLuxeAL(SourceWindow) 'v16.9 ALI 7316 - VistaLuxe-AL
		Dim bIsInternal As Boolean = CC_IsInternal(SourceWindow) 'v16.4 ALI 6471
		Dim bIsUserOnDevServer = CC_IsUserOnDevServer(SourceWindow) 'v17.1 ALI 8111
		Dim bIsUserOnTestServer = CC_IsUserOnTestServer(SourceWindow) 'v18.6 ALI 10243
		Dim bIsCompPartsPDLKit As Boolean = CC_IsComponentPartsPDLKit(SourceWindow) 'ALM #3906 - 7/28/14
		Dim bIsCompPartsGlazingBead As Boolean = CC_IsComponentPartsGlazingBead(SourceWindow) 'v18.1 ALI 10108
		Dim bIsCompPartsSaddle As Boolean = CC_IsComponentPartsSaddle(SourceWindow) 'v18.2 ALI 10134
		Dim bIsCornerSection As Boolean = CC_IsCornerSection(SourceWindow) 'ALM #4855 - 6/2/16
		Dim bIsMotFrameSeg As Boolean = CC_IsNewKDoorPanels(SourceWindow) 'v20.6 ALM 12987 - 9/10/18
		Dim bIsCGImyQ As Boolean = CC_IsCGImyQ(SourceWindow) 'imyQ v1
		' Stays empty unless a door branch picks a frame type; an empty value skips the lookup
		' filtering further down.
		Dim strPfrmType As String = ""
		Dim strCurSO As String = "" 'ALM #3757 - 9/23/13
		Dim strCurStilesRails As String = "" 'v15.1 ALI 6353
		Dim strType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True) 'v15.0 ALI 5440 - Add complete for hopper units
		strCurSO = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sidelite Operation", True) 'ALM #3757 - 9/23/13
		strCurStilesRails = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Modify Window Stiles and Rails", True) 'v15.1 ALI 6353

		'ALM #4307 - 4/28/15
		If bIsExteriorDoor = True Or bIsInteriorDoor = True Or bIsSlidingDoor = True Or bIsSwingDoorTransom = True _
		Or bIsSlidingDoorTransom = True Or bIsFoldingDoorOrWindow = True Or bIsMultiSlide = True Or bIsLiftandSlide = True _
		Or bIsPivotDoor = True Then
			' The value of the "Model" answer is what gets compared against series and collection
			' names below.
			Dim strUnion As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model") 'ALM #4844 - 5/31/16

			Dim strFrameSeries As String = GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Performance")
			Dim strSashMaterial As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material")
			Dim strHinging As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging")
			Dim strOperation As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation")
			Dim strFrameType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Frame Type")
			Dim strSizeType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Nominal Size", False)
			Dim strFireRating As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Fire Rating")

			'Exit function if glass only when a Forgent fiberglass door.
			If strSashMaterial = "Fiberglass" Or strSashMaterial.Contains("Steel") Then
				' Fiberglass or steel sashes on these products return right away when the unit
				' type or component-part flag matches, so no filtering and no validation run for
				' them.
				If (bIsMotFrameSeg = True Or bIsCGImyQ = True) And (strType = "Complete Unit" Or strType = "Mull Kit" Or strType = "Sash Only" Or strType = "Glass Only" _
				Or strType = "Astragal Only" Or strType = "Sill Only" Or bIsCompPartsGlazingBead = True Or bIsCompPartsSaddle = True _
				Or bIsCompPartsPDLKit = True) Then 'v20.6 ALM 12987 - 9/10/18, imyQ v1 'v18.1 ALI 10108 'v18.2 ALI 10134
					'ALM #5345  11/15/16
					Return
				End If
			End If

			' Interior doors are handled only here; other interior doors that are not Advantage
			' Series leave the answers untouched, and with no frame type chosen the lookup step is
			' skipped.
			If bIsInteriorDoor Then 'ALM #5194 - 12/2/15
				'ALM #4843 - 5/27/16 - The Union char was removed form the following changes.
				If strFrameSeries = "Flush" Then
					' A flush frame series hides the whole question and ends the method.
					PanelStyle.Visible = False
					Return
				End If

				If strSeries = "Advantage Series" Then 'ALM #4843 - 5/25/16
					Dim qVal As Answer
					' All answers are hidden first, so an answer shows only if the lookup below
					' returns the exact string "True".
					PanelStyle.HideAllAnswers()

					' Folding doors or windows use lookup "177" and other non-cased-opening doors
					' use "175", both keyed by the frame series; cased openings match neither case
					' and keep every answer hidden.
					If bIsFoldingDoorOrWindow = "False" And bIsInteriorCasedOpening = "False" Then	'ALM #3757 - 9/20/13
						For Each qVal In PanelStyle.Answers
							' The "-" argument is passed to the lookup along with the table, key
							' and answer name; any result other than "True" leaves the answer
							' hidden.
							Dim CurAnsVis As String = PK_LookupAttribute(SourceWindow, "175", strFrameSeries, qVal.BackendName, "-")
							If CurAnsVis = "True" Then qVal.Visible = True
						Next

					ElseIf bIsFoldingDoorOrWindow = "True" Then
						'ALM #3844 - 8/29/14 - changed 156 to 177
						For Each qVal In PanelStyle.Answers
							Dim CurAnsVis As String = PK_LookupAttribute(SourceWindow, "177", strFrameSeries, qVal.BackendName, "-")
							If CurAnsVis = "True" Then qVal.Visible = True
						Next

					End If
				End If

				'ALM #4307
			ElseIf bIsExteriorDoor = True _
			Or bIsFoldingDoorOrWindow = True _
			Or ((bIsMultiSlide = True Or bIsSlidingDoor = True) And IsStileAndRailOverlapProduct(SourceWindow) = True) _
			Or bIsPivotDoor Then 'v19.2 ALM 10941 - Alfa # 1079
				' The first true condition in this chain sets the frame type, so order matters.
				' Example: Wood sash, model "Craftsman", hinging other than "SDLT", circle shape
				' and a "Complete Unit" type skip every earlier test and reach "ALL141".
				If bIsCGImyQ Then 'imyQ v1
					strPfrmType = "1 Lite Over Pet Portal"
				ElseIf (bIsUltra = True And bIsFSCExteriorDoor = True) Or bIsVistaLuxeAL = True Then 'v17.0 ALI 7569 - Ultra#4500
					strPfrmType = "Full Lite"
				ElseIf strUnion = "Complementary Forgent - Wood" Then 'v20.3 ALM 12102 - 2/2/18
					strPfrmType = "Full Lite"
				ElseIf strSashMaterial = "Clad" Or strSeries = "Latitude Series" Or strSeries = "Windquest Series" Or ((bIsExteriorDoor = True Or bIsMultiSlide = True) And bIsCornerSection = True) Then 'ALM #4855 - 6/2/16
					strPfrmType = "Full Lite"
				ElseIf strSashMaterial = "Wood" And strUnion <> "Craftsman" And strHinging <> "SDLT" And strType <> "Glass Only" Then
					strPfrmType = "ALL110"
				ElseIf strSashMaterial = "Wood" And strUnion <> "Craftsman" And strHinging <> "SDLT" And strType = "Glass Only" Then
					strPfrmType = "ALL110-G"
				ElseIf strSashMaterial = "Wood" And strUnion <> "Craftsman" And strHinging = "SDLT" And strType <> "Glass Only" Then
					strPfrmType = "ALL114"
				ElseIf strSashMaterial = "Wood" And strUnion <> "Craftsman" And strHinging = "SDLT" And strType = "Glass Only" Then
					strPfrmType = "ALL113-G"
				ElseIf strSashMaterial = "Wood" And strUnion = "Craftsman" And strHinging <> "SDLT" Then
					' A non-circular shape gets "ALL141-A" whether or not the unit is glass only;
					' only circles split into "ALL141" and "ALL141-G".
					If SourceWindow.Shape = WindowTypes.Circle And strType <> "Glass Only" Then
						strPfrmType = "ALL141"
					ElseIf SourceWindow.Shape <> WindowTypes.Circle And strType <> "Glass Only" Then
						strPfrmType = "ALL141-A"
					ElseIf SourceWindow.Shape = WindowTypes.Circle And strType = "Glass Only" Then
						strPfrmType = "ALL141-G"
					ElseIf SourceWindow.Shape <> WindowTypes.Circle And strType = "Glass Only" Then
						strPfrmType = "ALL141-A"
					End If
				ElseIf strSashMaterial = "Wood" And strUnion = "Craftsman" And strHinging = "SDLT" And strType <> "Glass Only" Then
					strPfrmType = "ALL144"
				ElseIf strSashMaterial = "Wood" And strUnion = "Craftsman" And strHinging = "SDLT" And strType = "Glass Only" Then
					strPfrmType = "ALL144-G"
				ElseIf strSashMaterial = "Extruded" And strHinging <> "SDLT" And bIsVistaLuxe = False And strType <> "Glass Only" Then
					strPfrmType = "ALL111"
				ElseIf strSashMaterial = "Extruded" And strHinging <> "SDLT" And bIsVistaLuxe = False And strType = "Glass Only" Then
					strPfrmType = "ALL111-G"
				ElseIf strSashMaterial = "Extruded" And bIsVistaLuxe = True Then
					strPfrmType = "All116"
				ElseIf strSashMaterial = "Extruded" And strHinging = "SDLT" And strType <> "Glass Only" Then
					strPfrmType = "ALL113"
				ElseIf strSashMaterial = "Extruded" And strHinging = "SDLT" And strType = "Glass Only" Then
					strPfrmType = "ALL113-G"
				ElseIf strSashMaterial = "Fiberglass" And strHinging <> "SDLT" Then
					' For fiberglass without SDLT hinging, any fire rating other than "None" or
					' empty picks the "-F" code ahead of the glass-only split.
					If strFireRating = "None" Or strFireRating = "" Then
						If strType <> "Glass Only" Then
							strPfrmType = "ALL112"
						ElseIf strType = "Glass Only" Then 'v20.5 ALM 10856, 11827, & 10538 - 8/15/18, This code was missing from the Fiberglass only frames. 
							strPfrmType = "ALL112-G"
						End If
					Else
						strPfrmType = "ALL112-F"
					End If
				ElseIf strSashMaterial = "Fiberglass" And strHinging = "SDLT" And strType <> "Glass Only" Then
					strPfrmType = "FSDLT"
				ElseIf strSashMaterial = "Fiberglass" And strHinging = "SDLT" And strType = "Glass Only" Then
					strPfrmType = "FSDLT-G"
				End If

				'ALM #4517 - 109v2 exception for Direct Set Cladding
				If strSeries.Contains("Direct Set") Then strPfrmType = "Full Lite"

			ElseIf bIsSlidingDoor = True Then
				'INC0010840
				If strSeries = "Latitude Series" Or strSeries = "Windquest Series" Or strSeries = "Forgent Series" Then
					' These series hide the question but leave the frame type empty, so the lookup
					' step is skipped and the method still runs the later rules.
					If Not PanelStyle Is Nothing Then PanelStyle.Visible = False
				ElseIf strUnion = "Garden-Aire" Or strUnion = "Complementary Forgent - Wood" Then 'ALM #4307, #3844 -  #3746 9/11/14 'v20.3 ALM 12102 - 2/2/18
					' Impact or hurricane frame series, or an oversized nominal size on a window
					' with non-negative width and height, select wide stiles before the series
					' check.
					If strFrameSeries.Contains("Impact") Or strFrameSeries.Contains("Hurricane Zone") Or (strSizeType = "Oversized" And SourceWindow.Width > -1 And SourceWindow.Height > -1) Then
						strPfrmType = "Wide Stiles"
					ElseIf strSeries = "Classic Series" And strSashMaterial = "Clad" Then 'ALM #4864, 4868 - 6/3/16
						strPfrmType = "Regular Stiles"
					Else
						strPfrmType = "ALL142"
					End If
				End If

			ElseIf bIsSwingDoorTransom = True Or bIsSlidingDoorTransom = True Then 'ALM #4307, #3844 - 9/3/14 'v20.3 ALM 12102 - 2/2/18
				' These series, and VistaLuxe swing transoms, get the "None" frame type, which
				' still goes through the lookup below.
				If strSeries = "Latitude Series" Or strSeries = "Windquest Series" Or strSeries = "Forgent Series" Or (bIsVistaLuxe = True And bIsSwingDoorTransom = True) Then 'ALM #4864, 4868 - 6/3/16 
					strPfrmType = "None"
				ElseIf strFrameType.Contains("Direct Set") Then 'ALM #4517 - 109v2 exception for Direct Set Cladding
					strPfrmType = "None"
				ElseIf strSeries = "Classic Series" Or CC_IsSegmentNoLegs(SourceWindow) = True Or strUnion.Contains("Crank Out") Or strUnion.Contains("Push Out") Then 'ALM #4864, 4868 - 6/3/16
					strPfrmType = "Regular Stiles"
				Else
					strPfrmType = "ALL142"
				End If
			ElseIf bIsMultiSlide = True Then
				'ALM #4864, 4868 - 6/3/16
				If bIsCornerSection = False And bIsVistaLuxeAL = False Then	'v16.9 ALI 7316
					strPfrmType = "ALL115"
				Else
					strPfrmType = "Full Lite"
				End If

			ElseIf bIsLiftandSlide = True Then
				strPfrmType = "Full Lite"
			End If

			' Resets the list to the answers the lookup marks "True" for the chosen frame type;
			' the rules after this loop then force specific answers on or off on top of that
			' result.
			If Not PanelStyle Is Nothing And strPfrmType <> "" Then
				PanelStyle.HideAllAnswers()

				' The help-image assignments in this loop run for every answer, whether it ended
				' up visible or not.
				For Each qVal As Answer In PanelStyle.Answers
					Dim CurAnsVis As String = PK_LookupAttribute(SourceWindow, "109", strPfrmType, qVal.BackendName, "-")
					If CurAnsVis = "True" Then
						qVal.Visible = True
					ElseIf strPfrmType = "ALL110" And qVal.BackendName = "Specify" Then
						'v15.0 ALI 6698  Remove the 13 Panels from the list as it is not engineered.  We will keep it in the drawings for legacy orders
						If Not UserObject Is Nothing Then
							If Not UserObject.UserName Is Nothing Then
								If UserObject.UserName = "jdoe" Or UserObject.UserName = "asmith" Then
								End If
							End If
						End If
					End If

					'ALM #4516 - 7/27/15 - changed impact product to Option 1 instead of Option 4.
					If bIsVistaLuxe = True Then
						If (bIsExteriorDoor = True Or bIsMultiSlide = True) Then
							If qVal.BackendName = "1 Lite Over 1 Panel" Then
								qVal.HelpImage = "QA\K-Door Styles\1LiteOver1Panel.jpg"
							End If
						End If
					End If

					'ALM #4865 - 6/6/16
					If qVal.BackendName = "1 Lite Over Pet Portal" Then
						qVal.HelpImage = "QA\K-Door Styles\1LiteOverPetPortal.png" 'v19.1 ALM 10500 - 05/16/18
					End If
				Next
			End If

			'Begin, ALM #4300
			'ALM #4864, 4868 - 6/2/16
			If bIsExteriorDoor = True Or bIsFoldingDoorOrWindow = True Or bIsSlidingDoor = True Or _
			bIsSlidingDoorTransom = True Or (bIsSwingDoorTransom = True And bIsVistaLuxeAL = False) Then 'v16.9 ALI 7316
				'v16.9 ALI 7316
				If bIsCornerSection = False And bIsFSCExteriorDoor = False And bIsFSCSlidingDoor = False And PanelStyle Is Nothing = False Then 'ALM #4864, 4868 - 6/3/16
					If strUnion = "Ultra Series" Or strUnion = "Heritage Series" Or strUnion = "VistaLuxe Collection" Or strUnion = "Vivante Windows and Doors" Then 'v20.9 ALM 14049 - 10/4/18
						' Runs after the lookup filtering, so these custom styles appear for the
						' listed models even if the lookup hid them.
						PanelStyle.Answers.SetVisible(True, "Custom Panel Style w/ Glass") 'ALM #4864, 4868 - #4300 - Item 1
						' Glass-only units get only the with-glass custom style.
						If strType <> "Glass Only" Then 'ALM #4864, 4868 - 6/3/16
							PanelStyle.Answers.SetVisible(True, "Custom Panel Style w/o Glass") 'ALM #4864, 4868 - #4300 - Item 1
						End If
					End If
				End If
			End If

			'ALM #4864, 4868 - 6/3/16 - Corner Sections: These frame types are allowed to be configured.

			If (((bIsExteriorDoor = True Or bIsFoldingDoorOrWindow = True) And strUnion <> "Craftsman") Or bIsSlidingDoor = True _
				Or bIsMultiSlide = True) Then

				' Shown only for these models, for non-corner and non-FSC products, and only when
				' the user name is in a fixed list and the user is on the development server.
				If strUnion = "Ultra Series" Or strUnion = "Heritage Series" Or strUnion = "VistaLuxe Collection" Then
					If bIsCornerSection = False And bIsFSCExteriorDoor = False And bIsFSCSlidingDoor = False And UserObject IsNot Nothing Then
						If Not UserObject.UserName Is Nothing Then
							If UserObject.UserName = "jdoe" Or UserObject.UserName = "bjones" Or UserObject.UserName = "klee" Then
								If bIsUserOnDevServer = True Then
									PanelStyle.Answers.SetVisible(True, "Configure Panel Style") 'ALM #5194
									' Answers added to strCurrentAnswers are passed to
									' ValidateInternalAnswers at the end.
									strCurrentAnswers.Add("Configure Panel Style") 'v14.4 ALI xxxx - 5/26/13
								End If
							End If
						End If
					End If
				End If
			End If

			' Added on every call that reaches the door handling, whatever the product.
			strCurrentAnswers.Add("Full Panel") 'v14.4 ALI xxxx - 5/28/13

			'ALM #4307 - 4/28/15 - Added IsStileAndRailOverlapProduct condition to button exclusions below.
			If bIsFoldingWindow Then
				If PanelStyle Is Nothing = False Then 'ALM #5262 - 3/10/16
					' These hides run after the lookup and the custom-style rules, so they win
					' over both for folding windows.
					PanelStyle.Answers.SetVisible(False, "1 Lite Over Cross Buck Panels") 'Removed based on input.
					PanelStyle.Answers.SetVisible(False, "8 Panels") 'Removed based on input.
					PanelStyle.Answers.SetVisible(False, "1 Lite Over 1 Lite Over 1 Lite Over 1 Lite") 'Removed based on input.
				End If
			End If

			'ALM #5098
			If bIsVivante Then
				If PanelStyle Is Nothing = False Then PanelStyle.Answers.SetVisible(False, "1 Lite Over Cross Buck Panels")
			End If

			'ALM #4611 
			If Not PanelStyle Is Nothing Then 'v15.1 ALI 6361
				If PanelStyle.CurrentAnswer Is Nothing = False Then
					' Only a current answer that the filtering above made invisible is remapped; a
					' visible one is kept as it is.
					If PanelStyle.CurrentAnswer.Visible = False Then
						Dim strNewAnswer As String = ""
						Dim strIntRails As String = ""
						' Each legacy combined style maps to a base style plus a rail answer.
						' Example: "1 Lite Over 2 Panels - 8" Cross Rail at 40"" becomes "1 Lite
						' Over 2 Panels" with "8" Cross Rail at 40"".
						Select Case PanelStyle.CurrentAnswerBackendName
							Case "1 Lite Over 1 Panel - 4-5/8"" Cross Rail at 24"""
								strNewAnswer = "1 Lite Over 1 Panel"
								strIntRails = "4 5/8"" Cross Rail at 24"""
							Case "1 Lite Over 1 Panel - 4-5/8"" Cross Rail at 30"""
								strNewAnswer = "1 Lite Over 1 Panel"
								strIntRails = "4 5/8"" Cross Rail at 30"""
							Case "1 Lite Over 1 Panel - 8"" Cross Rail at 40"""
								strNewAnswer = "1 Lite Over 1 Panel"
								strIntRails = "8"" Cross Rail at 40"""
							Case "1 Lite Over 2 Panels - 4-5/8"" Cross Rail at 24"""
								strNewAnswer = "1 Lite Over 2 Panels"
								strIntRails = "4 5/8"" Cross Rail at 24"""
							Case "1 Lite Over 2 Panels - 4-5/8"" Cross Rail at 30"""
								strNewAnswer = "1 Lite Over 2 Panels"
								strIntRails = "4 5/8"" Cross Rail at 30"""
							Case "1 Lite Over 2 Panels - 8"" Cross Rail at 40"""
								strNewAnswer = "1 Lite Over 2 Panels"
								strIntRails = "8"" Cross Rail at 40"""
						End Select
						' Unmatched names leave both strings empty, so nothing changes for them.
						If Not strNewAnswer = "" And Not strIntRails = "" Then
							If Not PanelStyle.Answers.Item(strNewAnswer) Is Nothing Then
								' The base style is set only if it exists in the answer list, and
								' the rails answer only if that dimension and its answer both
								' exist; the style can therefore change while the rails stay as
								' they were.
								PanelStyle.CurrentAnswer = PanelStyle.Answers.Item(strNewAnswer)
								Dim qIntRails As Dimension = SourceWindow.Dimensions.Item("Modify Intermediate Rails")
								If qIntRails Is Nothing = False Then
									If qIntRails.Answers.Item(strIntRails) Is Nothing = False Then
										qIntRails.CurrentAnswer = qIntRails.Answers.Item(strIntRails)
										' AnsweredBy is set to 0 only along with the rails answer
										' this code picks.
										qIntRails.AnsweredBy = 0
									End If
								End If
							End If
						End If
					End If
				End If
			End If

			' Uses the frame type chosen earlier, so this must stay after the selection chain.
			If bIsSwingDoorTransom = True And strUnion = "Match Inswing Door Profile" And strPfrmType = "ALL142" Then
				If Not PanelStyle Is Nothing Then PanelStyle.Visible = False
			End If

		End If 'doors


		'ALM #3844 - 8/28/14 - added strSeries argument to exclusion logic
		If bIs4500 = True Or strCurStilesRails = "Yes" Then
			'v15.0 ALI 5745 - Check for product list items
			If Not PanelStyle Is Nothing Then PanelStyle.Visible = False
		End If

		'Exit function if not complete unit for glass only or for webbing
		'v19.2 ALM - 10941 - Alfa # 1079 - Added doors for pivot door combinations.
		If Not PanelStyle Is Nothing And Not (strType = "Complete Unit" Or strType = "Mull Kit" Or strType = "Sash Only" _
		Or strType = "Frame Only" Or strType = "Astragal Only" Or strType = "Sill Only" Or strType = "Glass Only" Or strType = "Grille Only" _
		Or bIsCompPartsPDLKit = True Or bIsCompPartsGlazingBead = True Or bIsSlidingDoor = True Or bIsMultiSlide = True _
		Or bIsPivotDoor Or bIsCornerSection = True Or bIsFoldingDoorOrWindow) Then 'v18.1 ALI 10108 'v18.2 ALI 10134
			' Any unit type or product flag outside this list hides the question and returns
			' before validation.
			PanelStyle.Visible = False
			Return
		End If

		'v20.5 ALM 12986 - 8/15/18
		If PanelStyle IsNot Nothing Then
			' For these products, a pet-portal construction answer that contains "Extruded" or is
			' empty forces the pet-portal panel style.
			If CC_IsCGImyQ(SourceWindow) = True Then 'imyQ v1
				Dim strPetGate As String = GetQuestionCurrentBackEndValue(SourceWindow, "myQ Pet Portal", "Please select a door panel construction", True)
				If strPetGate.Contains("Extruded") Or strPetGate = "" Then
					PanelStyle.SetCurrentAnswer("1 Lite Over Pet Portal")
					PanelStyle.AnsweredBy = 0
				End If
			End If
		End If

		'Store current answers for validation
		ValidateInternalAnswers(SourceWindow, PanelStyle, strCurrentAnswers, strSelAnswers)
		' Runs after every visibility change above, so it checks the question's final state.
		ValidateCurrentQuestion(PanelStyle)

	End Sub
#End Region

End Class
