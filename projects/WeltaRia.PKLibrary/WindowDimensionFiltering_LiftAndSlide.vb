' Computes the layout of panels in sliding and folding door units, along with the product-specific
' offsets that the layout uses. A dimension change on a door first runs filtering, property
' setting and lock-state updates, then goes to door-level or slab-level change logic depending on
' the subunit type. The slab routine sets each panel's slab width and height from the frame, then
' places the panels left to right. It starts from a left corner width that a pocket overlap can
' adjust, moves each later panel by the connector overlap of the panel before it, and sets the
' vertical start from a sill offset. Most helpers look up a fixed offset by the product name
' returned from CustomString. They share no fields; all state lives in the window tree and its
' question answers.
Imports WeltaRia

Partial Public Class WindowDimensionFiltering_LiftAndSlide
	Inherits VSAPKLibrary

#Region "Dimension Order of Precedence Functions"
	''' <summary>
	''' Applies the door dimension filtering and the change logic before a window dimension changes.
	''' </summary>
	Public Sub LiftAndSlide_BeforeWindowDimensionChangeLogic(ByVal NewDimension As WeltaRia.Dimension, ByVal OldDimension As WeltaRia.Dimension, ByVal window As WeltaRia.AWindow)
		' The three CS steps run for every subunit type before the dispatch below, so door and
		' slab change logic both see the filtered dimensions, properties and lock states.
		CSDoorDimensionFiltering(window)
		CSSetDoorDimensioningProperties(NewDimension, OldDimension, window)
		CSDoorDimensionLockState(window)

		' OtherShape windows use door-level logic and Panel subunits use slab-level logic; any
		' other subunit type gets only the three steps above.
		Select Case window.SubUnitType
			Case SubUnitTypes.OtherShape
				DoorDimensionChangeLogic(NewDimension, OldDimension, window)
			Case SubUnitTypes.Panel
				SlabDimensionChangeLogic(NewDimension, OldDimension, window)
			Case Else
		End Select
	End Sub

	''' <summary>
	''' Standard Logic for Slab subunits 
	''' </summary>
	Public Sub LiftAndSlide_StandardSlabSubUnitDimenesionFiltering(ByVal SourceWindowset As AWindowset, ByVal SourceWindow As AWindow, ByVal SourceSubUnit As AWindow)

	End Sub

	''' <summary>
	''' Calculates the Slab Width/Glass Width and Height for Slab sub unit
	''' </summary>
	''' <remarks></remarks>
	Public Sub LiftAndSlide_StandardSlabSubUnitDimensionLogic(ByVal SourceWindowset As AWindowset, ByVal SourceWindow As AWindow, _
															  ByVal SourceSubUnit As AWindow, ByVal SourceParentSubUnit As AWindow)

		' The slab width is not entered directly. A glass width is derived from the whole frame
		' width, written into the panel's glass width dimension, and then
		' SetPanelWidthFromGlassWidth recomputes the panel width from it.
		Dim dimSlabWidthConn As WeltaRia.Dimension = SourceSubUnit.Dimensions("Slab Width")
		If dimSlabWidthConn IsNot Nothing Then
			Dim glassWidth As Single = GetGlassWidthForCustomFrameWidthEntry(SourceWindow, SourceWindow.Width)
			CSGetPanelGlassWidthDimension(SourceSubUnit).Value = glassWidth

			SetPanelWidthFromGlassWidth(SourceSubUnit, True)
		End If
		' The slab height follows the frame height and is only written when the subunit has a
		' "Slab Height" dimension.
		Dim dimSlabHeightConn As WeltaRia.Dimension = SourceSubUnit.Dimensions("Slab Height")
		If dimSlabHeightConn IsNot Nothing Then
			dimSlabHeightConn.Value = CSGetPanelHeightFromFrameHeight(SourceWindow)
		End If

		' Panels are placed in list order, and each panel after the first is positioned from the
		' one before it. The StartX values therefore depend on GetByType returning the panels left
		' to right.
		Dim panels As WindowList = SourceWindow.SubUnits.GetByType(SubUnitTypes.Panel)
		For i As Integer = 0 To panels.Count - 1
			Dim panel As AWindow = panels(i)

			Dim logs As New System.Text.StringBuilder
			If i > 0 Then
				Dim prevPanel As AWindow = panels(i - 1)
				Dim overlap As Single = CSGetRightConnectorOverlap(prevPanel)
				' Each panel starts at the previous panel's right edge minus its right connector
				' overlap. For example, a previous StartX of 1.46875, a width of 40 and an overlap
				' of 4 give 37.46875. A negative overlap opens a gap instead.
				panel.StartX = prevPanel.StartX + prevPanel.Width - overlap
				' Later panels take their sill offset from their own parent window, while the
				' first panel takes it from SourceWindow.
				panel.StartY = CSGetFrameSillPanelOffset(panel.ParentWindow)
				logs.Append(("StartX: " & panel.StartX.ToString() & ControlChars.NewLine & "StartY: " & panel.StartY.ToString() & ControlChars.NewLine & "Overlap: " & overlap.ToString() & ControlChars.NewLine & "Previous Panel Right Connector: " & CSGetPanelRightConnector(prevPanel, GetPanelType(prevPanel)).ToString()))
			Else
				' The first panel is offset from the frame's StartX by the left corner width,
				' which is the track end width without a left pocket or the widest left-hinged
				' panel with one.
				Dim leftOffset As Single = CSGetLeftCornerWidth(SourceWindow)
				If (HasLeftPocket(SourceWindow)) Then
					' GetPocketToPanelOverlap returns zero or a negative value, so subtracting it
					' moves the first panel right. For example, a Lift and Slide overlap of -1.875
					' adds 1.875 to leftOffset.
					leftOffset -= GetPocketToPanelOverlap(SourceWindow, panel)
				End If

				panel.StartX = SourceWindow.StartX + leftOffset
				panel.StartY = CSGetFrameSillPanelOffset(SourceWindow)
				logs.Append(("StartX: " & panel.StartX.ToString() & ControlChars.NewLine & "StartY: " & panel.StartY.ToString()))
			End If

			If (panel.ParentWindow IsNot Nothing) Then
				logs.Append(("" & ControlChars.NewLine & "Left Corner Width: " & CSGetLeftCornerWidth(panel.ParentWindow).ToString() & ControlChars.NewLine & "Right Corner Width: " & CSGetRightCornerWidth(panel.ParentWindow).ToString()))
			End If

			' One log entry is written per panel, with the panel's computed start point and, where
			' available, its overlap and the parent's corner widths.
			StatusLogging.WriteSimpleLogMessage("Panel " & i.ToString() & " Information", logs.ToString())
		Next
	End Sub

	''' <summary>
	''' Get the Panel Sill offset
	''' </summary>
	''' <remarks></remarks>
	Private Function CSGetFrameSillPanelOffset(ByVal SourceWindow As AWindow) As Single
		Dim ReturnName As String
		Dim SillType As String
		Dim sDoorFrameSill As String
		ReturnName = CustomString("ReturnWindowProductName", Nothing, SourceWindow)
		' The result starts at zero and stays zero for any product or sill answer that is not
		' listed below.
		CSGetFrameSillPanelOffset = 0
		Select Case ReturnName
			Case "Lift and Slide Door"
				SillType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sill Type")
				' For Lift and Slide the offset depends on the Unit "Sill Type" answer. Both flush
				' mount sills give 0.8125 and the four recessed variants give 0.0625.
				Select Case SillType
					Case "Flush Mount Non-Weep Sill"
						CSGetFrameSillPanelOffset = CSGetFrameSillPanelOffset + 0.8125
					Case "Flush Mount Weep Sill"
						CSGetFrameSillPanelOffset = CSGetFrameSillPanelOffset + 0.8125
					Case "Recessed Non-Weep Sill 1/2"" (Standard)"
						CSGetFrameSillPanelOffset = CSGetFrameSillPanelOffset + 0.0625
					Case "Recessed Non-Weep Sill 3/16"" (Not Tested/Rated)"
						CSGetFrameSillPanelOffset = CSGetFrameSillPanelOffset + 0.0625
					Case "Recessed Weep Sill 1/2"" (Standard)"
						CSGetFrameSillPanelOffset = CSGetFrameSillPanelOffset + 0.0625
					Case "Recessed Weep Sill 3/16"" (Not Tested/Rated)"
						CSGetFrameSillPanelOffset = CSGetFrameSillPanelOffset + 0.0625
				End Select
			Case "Multi Slide Door"
				CSGetFrameSillPanelOffset = CSGetFrameSillPanelOffset + 1.1875
			Case "Folding Door", "Folding Window"
				' Folding products return zero when the window has no ParentCommon. Otherwise they
				' read the sill through the "GetDoorSillFromWindowOrWrap" custom string, where a
				' weep sill gives 1.8125 and either recessed sill gives 0.359375.
				If SourceWindow.ParentCommon Is Nothing Then Return 0
				sDoorFrameSill = CustomString("GetDoorSillFromWindowOrWrap", Nothing, SourceWindow)
				Select Case sDoorFrameSill
					Case "Weep Sill"
						CSGetFrameSillPanelOffset = CSGetFrameSillPanelOffset + 1.8125
					Case "Recessed Non-Weep Sill", "Recessed Weep Sill"
						CSGetFrameSillPanelOffset = CSGetFrameSillPanelOffset + 0.359375
				End Select
			Case Else
		End Select
	End Function
	''' <summary>
	''' Get the Panel Head Offset
	''' </summary>
	''' <remarks></remarks>
	Private Function CSGetFrameHeadPanelOffset(ByVal SourceWindow As AWindow) As Single
		Dim ReturnName As String
		ReturnName = CustomString("ReturnWindowProductName", Nothing, SourceWindow)
		' Head offsets are fixed per product: 2 for Lift and Slide, 1.25 for Multi Slide, 3.3125
		' for both folding products, and 0 otherwise.
		CSGetFrameHeadPanelOffset = 0

		Select Case ReturnName
			Case "Lift and Slide Door"
				CSGetFrameHeadPanelOffset = CSGetFrameHeadPanelOffset + 2
			Case "Multi Slide Door"
				CSGetFrameHeadPanelOffset = CSGetFrameHeadPanelOffset + 1.25
			Case "Folding Door", "Folding Window"
				CSGetFrameHeadPanelOffset = CSGetFrameHeadPanelOffset + 3.3125
			Case Else
		End Select
	End Function
	''' <summary>
	''' Calculate the track end  width.
	''' </summary>
	Private Function CSGetTrackEndWidth(ByVal SourceWindow As AWindow) As Single
		Dim ReturnName As String
		ReturnName = CustomString("ReturnWindowProductName", Nothing, SourceWindow)
		CSGetTrackEndWidth = 0
		Select Case ReturnName
			Case "Lift and Slide Door"
				CSGetTrackEndWidth = CSGetTrackEndWidth + 1.46875
				' Rounding to six decimals keeps the result at 1.46875, which a Single holds
				' exactly.
				CSGetTrackEndWidth = System.Math.Round(CDbl(CSGetTrackEndWidth), 6)
			Case "Multi Slide Door"
				CSGetTrackEndWidth = CSGetTrackEndWidth + 1.0625
			Case "Folding Door", "Folding Window"
				CSGetTrackEndWidth = CSGetTrackEndWidth + 1.3125
			Case Else
		End Select
	End Function




	''' <summary>
	''' Calculates the overlap of the panel in the left pocket.
	''' </summary>
	''' <param name="ParentWindow"></param>
	''' <param name="SourcePanel"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function GetPocketToPanelOverlap(ByVal ParentWindow As AWindow, ByVal SourcePanel As AWindow) As Single
		Dim CSLeftSideGlassOffset As Single
		Dim sProduct As String

		' With no panel given, a left pocket uses the first subunit and a right pocket uses the
		' last. If there is no pocket, or no subunit is found, the function returns zero.
		If (SourcePanel Is Nothing) Then
			If HasLeftPocket(ParentWindow) Then
				If ParentWindow.SubUnits IsNot Nothing Then
					If (ParentWindow.SubUnits(0) IsNot Nothing) Then
						SourcePanel = ParentWindow.SubUnits(0)
					End If
				End If
			ElseIf HasRightPocket(ParentWindow) Then
				If ParentWindow.SubUnits IsNot Nothing Then
					If (ParentWindow.SubUnits(ParentWindow.SubUnits.Count - 1) IsNot Nothing) Then
						SourcePanel = ParentWindow.SubUnits(ParentWindow.SubUnits.Count - 1)
					End If
				End If
			End If
		End If


		If SourcePanel Is Nothing Then
			Return 0
		End If

		sProduct = CustomString("ReturnWindowProductName", Nothing, ParentWindow)
		CSLeftSideGlassOffset = 0
		' The overlap depends only on the product and does not vary with the chosen panel. It is
		' -1.875 for Lift and Slide, -3.15625 for Multi Slide when its pocket count is above zero,
		' and zero otherwise.
		Select Case sProduct
			Case "Lift and Slide Door"
				CSLeftSideGlassOffset = CSLeftSideGlassOffset + -1.875
			Case "Multi Slide Door"
				Dim pockets As Integer = CSGetPocketCount(ParentWindow)

				If pockets > 0 Then
					CSLeftSideGlassOffset = CSLeftSideGlassOffset + -3.15625
				End If
		End Select

		Return CSLeftSideGlassOffset
	End Function
	''' <summary>
	''' Get the distance between the Window Start X and the Panels on the left side
	''' </summary>
	''' <remarks></remarks>
	Private Function CSGetLeftCornerWidth(ByVal SourceWindow As AWindow, Optional ByVal IncludePocket As Boolean = True) As Single
		Dim panelsByType As WindowList = SourceWindow.SubUnits.GetByType(SubUnitTypes.Panel)
		Dim NumberOfTracks As Integer
		Dim SeriesOperator As String
		Dim IsSpecialOtherShape As Boolean
		Dim LeftPanel As AWindow
		Dim aPanel As WeltaRia.Window

		NumberOfTracks = CSGetNumberOfTracks(SourceWindow)
		SeriesOperator = CSGetSeries(SourceWindow)
		CSGetLeftCornerWidth = 0

		' For these special other-shape windows the function returns Nothing, which for a Single
		' is 0, so no left corner space is applied.
		IsSpecialOtherShape = CSSharedFunctions.CC_IsOtherShape(SourceWindow)
		If IsSpecialOtherShape Then
			Return Nothing
		End If

		Dim PanelHinging As String = Nothing

		LeftPanel = panelsByType(0) 'sorted by X position.

		' With a left pocket, the corner width is the width of the widest subunit whose hinging is
		' "L", and 0 if none is. Without a pocket it is the product's track end width.
		If HasLeftPocket(SourceWindow) Then
			Dim widest As Single = 0

			For Each aPanel In SourceWindow.SubUnits
				If aPanel.Width > widest Then
					PanelHinging = GetPanelHinging(aPanel)
					If PanelHinging = "L" Then
						widest = aPanel.Width
					End If
				End If
			Next

			CSGetLeftCornerWidth = widest
		Else
			CSGetLeftCornerWidth = CSGetTrackEndWidth(SourceWindow)
		End If
	End Function



	''' <summary>
	''' Get the segments width.
	''' </summary>
	''' <remarks></remarks>
	Private Function CSGetRightCornerWidth(ByVal SourceWindow As AWindow, Optional ByVal IncludePocket As Boolean = True) As Single
		Dim Pocket As Boolean

		' This mirrors the left corner: with a right pocket it takes the widest "R"-hinged
		' subunit, and otherwise the track end width.
		Pocket = HasRightPocket(SourceWindow)
		If Pocket Then
			Dim PanelHinging As String = Nothing

			Dim widest As Single = 0
			For Each aPanel As WeltaRia.Window In SourceWindow.SubUnits
				If aPanel.Width > widest Then
					PanelHinging = GetPanelHinging(aPanel)
					If PanelHinging = "R" Then
						widest = aPanel.Width
					End If
				End If
			Next

			CSGetRightCornerWidth = widest
		Else
			CSGetRightCornerWidth = CSGetTrackEndWidth(SourceWindow)
		End If
	End Function
	''' <summary>
	''' Calculates the pocket width from the mullion to the jamb.
	''' </summary>
	''' <param name="SourcePanel"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function CSGetPocketWidth(ByVal SourcePanel As AWindow) As Single
		Dim SlabWidth As Single

		SlabWidth = CSGetPanelGlassWidthDimension(SourcePanel).Value
		Dim width As Single = CSGetPanelWidthFromGlassWidth(SourcePanel, SlabWidth)
		' The pocket width is the panel's glass width dimension plus the pocket offset computed
		' for its parent window.
		CSGetPocketWidth = SlabWidth + CSGetPocketOffset(CSGetParentWindow(SourcePanel))

	End Function

	''' <summary>
	''' Calculates the leftover space in a given pocket
	''' </summary>
	''' <param name="SourceWindow"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function CSGetPocketOffset(ByVal SourceWindow As AWindow) As Single
		Dim panels As WindowList
		Dim SourcePanel As AWindow = Nothing
		Dim leftPocket As Boolean = False
		Dim rightPocket As Boolean = False
		Dim SlabWidth As Single
		Dim panelWidth As Single

		' A missing window, an empty subunit list or a window with no pocket all give 0 here,
		' because Nothing converts to 0 for a Single.
		If SourceWindow Is Nothing Then
			Return Nothing
		End If

		If SourceWindow.SubUnits Is Nothing OrElse SourceWindow.SubUnits.Count <= 0 Then
			Return Nothing
		End If

		panels = SourceWindow.SubUnits.GetByType(SubUnitTypes.Panel)

		leftPocket = HasLeftPocket(SourceWindow)
		rightPocket = HasRightPocket(SourceWindow)

		' A left pocket is measured on the first panel and a right pocket on the last. A left
		' pocket takes precedence when both are reported.
		If leftPocket Then
			SourcePanel = panels(0)
		ElseIf rightPocket Then
			SourcePanel = panels(panels.Count - 1)
		End If

		If SourcePanel Is Nothing Then
			Return Nothing
		End If

		SlabWidth = CSGetPanelGlassWidthDimension(SourcePanel).Value
		panelWidth = CSGetPanelWidthFromGlassWidth(SourcePanel, SlabWidth)

		Dim series As String = CSGetSeries(SourceWindow)
		Dim QuestionGroup_Unit As QuestionGroup
		Dim panelType As String
		QuestionGroup_Unit = SourcePanel.QuestionGroups("Unit")

		If QuestionGroup_Unit IsNot Nothing Then
			panelType = GetPanelType(SourcePanel)
			' The offset is the panel's left and right side glass offsets plus 1. When the panel
			' has no "Unit" question group, execution falls through and the function returns its
			' default of 0.
			Return CSGetPanelLeftSideGlassOffset(SourcePanel, panelType) + CSGetPanelRightSideGlassOffset(SourcePanel, panelType) + 1
		End If

	End Function

#Region " Connector Overlap Calculations "
	''' <summary>
	''' Calculates the default sill notch overlap for the pocket doors
	''' </summary>
	''' <param name="SourcePanel"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function CSGetRightConnectorOverlap(ByVal SourcePanel As AWindow) As Single
		Dim SourceSubUnits As WindowList
		Dim SourceParentWindow As AWindow
		Dim sTrackType As String
		Dim SlidingPanel As AWindow
		Dim Index As Integer
		Dim SlidingPanelHinging As String
		Dim SlidingPanelOpp As String
		Dim SlidingPanelHing As String
		Dim SlidingPanelStyle As String
		Dim SlidingPanelFrameThick As String
		Dim SlidingPanelGlazeThick As String
		Dim SlidingPanelVintage As String
		Dim result As OffsetSettings
		Dim RightConnector As Integer
		Dim SPanelName As String
		Dim BPanelOverride As Boolean
		Dim SourceWindow As AWindow
		Dim SourceDimension As AWindow
		Dim SourceSubUnit As AWindow
		Dim ChildDimension As WeltaRia.Dimension
		CSGetRightConnectorOverlap = 0

		' The branch is chosen by the product tree name. "Sliding Door" works from the hinging
		' string, and other products work from the panel's right connector code.
		sTrackType = CustomString("ReturnProductTreeName", Nothing, SourcePanel)

		Select Case sTrackType
			Case "Sliding Door"
				SourceParentWindow = GetParentWindow(SourcePanel, SubUnitTypes.OtherShape)

				SlidingPanelHinging = GetQuestionCurrentBackEndValue(SourceParentWindow, "Unit", "Hinging")
				SlidingPanelStyle = GetQuestionCurrentBackEndValue(SourceParentWindow, "Unit", "Sash Material")
				SlidingPanelFrameThick = GetQuestionCurrentBackEndValue(SourceParentWindow, "Unit", "Frame Thickness")
				SlidingPanelGlazeThick = GetQuestionCurrentBackEndValue(SourceParentWindow, "Unit", "Panel Thickness")

				SlidingPanelVintage = GetQuestionCurrentBackEndValue(SourceParentWindow, "Unit", "Vintage")

				Index = 0

				' After this loop, Index is the one-based position of SourcePanel among the
				' parent's panels, or the panel count if it was not found.
				SourceSubUnits = SourceParentWindow.SubUnits.GetByType(SubUnitTypes.Panel)
				For Each SlidingPanel In SourceSubUnits
					Index += 1
					If SlidingPanel Is SourcePanel Then
						Exit For
					End If
				Next
				' Only a panel that has another panel to its right gets an overlap. For example,
				' the second of three panels gives Index 2, reads hinging characters 2 and 3 for
				' itself and its neighbour, and passes because 2 < 3.
				If Index < SourceSubUnits.Count Then
					SlidingPanelOpp = Mid(SlidingPanelHinging, Index, 1)
					SlidingPanelHing = Mid(SlidingPanelHinging, Index + 1, 1)
					If SlidingPanelOpp = "A" And SlidingPanelHing = "A" Then

						CSGetRightConnectorOverlap = CSGetRightConnectorOverlap + -0.5

						If SlidingPanelVintage = "#217" Or SlidingPanelVintage = "#218 Lock Location" Or SlidingPanelVintage = "#418" Or SlidingPanelVintage = "#918" Or SlidingPanelVintage = "#220" Or SlidingPanelVintage = "Pre-#220" Or SlidingPanelFrameThick = "2 1/4""" Or (SlidingPanelFrameThick = "" And SlidingPanelGlazeThick = "2 1/4""") Then
							' This assignment replaces the -0.5 above rather than adding to it, so
							' a matching vintage or a 2 1/4" frame or panel thickness gives
							' exactly -0.75.
							CSGetRightConnectorOverlap = -0.75
						End If

					ElseIf SlidingPanelOpp = "S" Or SlidingPanelHing = "S" Then

						' When either panel's hinging letter is "S", the overlap is the negated
						' sum of the left and right frame-to-panel offsets that the PanelStyle
						' library function returns for the parent window.
						result = DirectCast(LibraryObject.RunPKLibraryClassFunction(1009, "WindowQuestionFiltering_PanelStyle", "GetFrameToPanelOffsets", New Object() {SourceParentWindow}), OffsetSettings)
						CSGetRightConnectorOverlap = CSGetRightConnectorOverlap + -(result.LeftSideOffset + result.RightSideOffset)
					ElseIf SlidingPanelStyle = "Extruded" Or SlidingPanelStyle = "Wood" Then

						' Extruded and wood sashes add 2.640625 when there are exactly four panels
						' and 2.625 otherwise; clad sashes add 2.6875.
						If SourceSubUnits.Count = 4 Then
							CSGetRightConnectorOverlap = CSGetRightConnectorOverlap + 2.640625
						Else
							CSGetRightConnectorOverlap = CSGetRightConnectorOverlap + 2.625
						End If
					ElseIf SlidingPanelStyle = "Clad" Then

						CSGetRightConnectorOverlap = CSGetRightConnectorOverlap + 2.6875
					End If
				End If
			Case Else

				SPanelName = SourcePanel.SubUnitName
				SPanelName = Replace(SPanelName, "Slab", "Panel")
				' Connector code 1 gives a product-specific overlap, code 2 gives 0, and code 3
				' gives a small negative value; any other code gives 0.
				RightConnector = CSGetPanelRightConnector(SourcePanel)
				Select Case sTrackType
					Case "Lift and Slide Door"

						If RightConnector = "1" Then
							CSGetRightConnectorOverlap = 4
						ElseIf RightConnector = "2" Then
							CSGetRightConnectorOverlap = 0
						ElseIf RightConnector = "3" Then
							CSGetRightConnectorOverlap = -0.03125
						Else

							CSGetRightConnectorOverlap = 0
						End If
					Case "Multi Slide Door"

						If RightConnector = "1" Then
							SourceWindow = GetParentWindow(SourcePanel, SubUnitTypes.OtherShape)


							If CSSharedFunctions.IsStileAndRailOverlapProduct(SourceWindow) Then

								BPanelOverride = False

								' The loop finds SourcePanel and then handles the panel right
								' after it. The overlap becomes the smaller of SourcePanel's right
								' stile width and the next panel's left stile width. If
								' SourcePanel is last, the loop ends and the result stays 0.
								For Each SourceDimension In SourceWindow.SubUnits.GetByType(SubUnitTypes.Panel)
									If BPanelOverride Then
										' This is the panel to the right of the source panel
										' and the right stile of source panel
										' we need to compare the width of the 2 stiles to get
										' the smallest number.
										For Each SourceSubUnit In FindSubUnits(SourcePanel, "Right Stile")
											ChildDimension = SourceSubUnit.Dimensions("Overall Stile Width")

											If ChildDimension Is Nothing Then
												Exit For
											End If

											CSGetRightConnectorOverlap = ChildDimension.Value

											Exit For
										Next


										' This is the width of the left stile of the source panel/right panel
										For Each SourceSubUnit In FindSubUnits(SourceDimension, "Left Stile")
											ChildDimension = SourceSubUnit.Dimensions("Overall Stile Width")

											If ChildDimension IsNot Nothing Then
												If ChildDimension.Value < CSGetRightConnectorOverlap Then

													CSGetRightConnectorOverlap = ChildDimension.Value
													' the left stile is the smallest

													Exit For
												End If
											End If

											Exit For
										Next

										' The function returns as soon as the neighbouring panel
										' has been compared, so any later panels are never
										' visited.
										Exit Function
									End If

									If SourcePanel Is SourceDimension Then

										BPanelOverride = True
									End If
								Next

							Else

								' Products that are not stile-and-rail overlap use the source
								' panel's own overall stile width as the overlap.
								CSGetRightConnectorOverlap = GetOverallStileWidth(SourcePanel)
							End If

						ElseIf RightConnector = "2" Then

							CSGetRightConnectorOverlap = 0
						ElseIf RightConnector = "3" Then

							CSGetRightConnectorOverlap = -0.875
						Else

							CSGetRightConnectorOverlap = 0
						End If
					Case "Folding Door", "Folding Window"
						If RightConnector = "1" Then

							CSGetRightConnectorOverlap = -0.15625
						ElseIf RightConnector = "2" Then

							CSGetRightConnectorOverlap = 0
						ElseIf RightConnector = "3" Then

							CSGetRightConnectorOverlap = -1
						Else

							CSGetRightConnectorOverlap = 0
						End If
					Case Else

				End Select
		End Select

	End Function


#End Region

#Region " Tracks and Panels Interface "
	Private Function CSGetTrackNumber(ByVal SourcePanel As AWindow) As Integer
		Dim QGFrame As QuestionGroup
		Dim Question As Question
		' The track number defaults to 1 when the panel has no "Frame" group or no "Track Number"
		' question.
		CSGetTrackNumber = 1

		QGFrame = SourcePanel.QuestionGroups("Frame")

		If QGFrame IsNot Nothing Then
			Question = QGFrame.Questions("Track Number")
			If Question IsNot Nothing Then
				If Question.QuestionType = QuestionTypes.Combo Then
					' A combo answer's backend name must be an integer string, because
					' Integer.Parse throws on anything else. Other question types truncate the
					' float value through CInt.
					CSGetTrackNumber = Integer.Parse(Question.CurrentAnswerBackendName)
				Else
					CSGetTrackNumber = CInt(Question.CurrentFloatValue)
				End If
			End If
		End If

	End Function


#End Region


	Private Function CSGetNumberOfTracks(ByVal SourceWindow As AWindow) As Integer
		Dim TrackNum As Integer
		Dim FrameTypeQuestion As Question
		Dim FrameTypeAnswer As Answer
		Dim FrameQuestionGroup As QuestionGroup
		' The track count defaults to 2 unless a visible Frame Type answer on an OtherShape window
		' names another count.
		TrackNum = 2

		' Please note that this private CSGetNumberOfTracks calculation does NOT handle custom frame menus properly.
		If SourceWindow.SubUnitType = SubUnitTypes.OtherShape AndAlso SourceWindow.QuestionGroups IsNot Nothing AndAlso SourceWindow.QuestionGroups("Frame") IsNot Nothing Then
			FrameQuestionGroup = SourceWindow.QuestionGroups("Frame")
			If FrameQuestionGroup.Questions IsNot Nothing AndAlso FrameQuestionGroup.Questions("Frame Type") IsNot Nothing Then
				FrameTypeQuestion = FrameQuestionGroup.Questions("Frame Type")

				If FrameTypeQuestion.Visible AndAlso FrameTypeQuestion.CurrentAnswer IsNot Nothing Then
					FrameTypeAnswer = FrameTypeQuestion.CurrentAnswer
					If FrameTypeAnswer.Visible Then
						'Instead of a match statement, we're performing a compare statement.
						If FrameTypeAnswer.BackendName.IndexOf("2") >= 0 Then
							TrackNum = 2
						ElseIf FrameTypeAnswer.BackendName.IndexOf("3") >= 0 Then
							TrackNum = 3
						ElseIf FrameTypeAnswer.BackendName.IndexOf("4") >= 0 Then
							TrackNum = 4
						End If
					End If
				End If
			End If
		End If

		Return TrackNum
	End Function


	Private Function CSGetPanelWidth(ByVal SourcePanel As AWindow) As Single
		Return SourcePanel.Dimensions("Slab Width").Value
	End Function

	Private Function CSGetPanelHeight(ByVal SourcePanel As AWindow) As Single
		Return SourcePanel.Dimensions("Slab Height").Value
	End Function

	Private Function CSIsLeftCornerInside(ByVal SourceWindow As AWindow, ByVal sDoorType As String) As Object
		Dim Question As Question
		Dim IsInside As Boolean = False
		Select Case sDoorType
			Case "90 90", "135 90", "90 135", "135 135"

				' For corner door types, the Operation answer comes from the previous window in
				' the windowset, because that window forms the left corner. The first window in
				' the set uses its own answer.
				Dim iIndex As Integer = SourceWindow.ParentWindowset.Windows.IndexOf(SourceWindow)
				If iIndex >= 1 Then
					Question = SourceWindow.ParentWindowset.Windows(iIndex - 1).QuestionGroups("Unit").Questions("Operation")
				Else
					Question = SourceWindow.QuestionGroups("Unit").Questions("Operation")
				End If

			Case Else
				Question = SourceWindow.QuestionGroups("Unit").Questions("Operation")
		End Select
		If Question IsNot Nothing AndAlso Question.CurrentAnswer IsNot Nothing Then
			' A corner counts as inside when the Operation backend name starts with "ISC". If the
			' question or its answer is missing, the result is False.
			IsInside = Question.CurrentAnswer.BackendName.StartsWith("ISC")
		End If
		Return IsInside
	End Function

	Private Function CSIsRightCornerInside(ByVal SourceWindow As AWindow) As Object

		Dim Question As Question
		Dim IsInside As Boolean = False
		' The right corner always reads the window's own Operation answer, whatever the door type.
		Question = SourceWindow.QuestionGroups("Unit").Questions("Operation")
		If Question IsNot Nothing AndAlso Question.CurrentAnswer IsNot Nothing Then
			IsInside = Question.CurrentAnswer.BackendName.StartsWith("ISC")
		End If
		Return IsInside
	End Function


	Private Function CSGetConnectorSideGlassOffset(ByVal SourcePanel As AWindow, ByVal ConnectorType As CSConnectorTypes) As Single
		Dim sProduct As String, sExtrusionType As String
		CSGetConnectorSideGlassOffset = 0
		sProduct = CustomString("ReturnWindowProductName", Nothing, SourcePanel)
		Select Case sProduct
			Case "Lift and Slide Door"
				CSGetConnectorSideGlassOffset = CSGetConnectorSideGlassOffset + 3.625
			Case "Multi Slide Door"
				' For Multi Slide the offset is the panel's overall stile width minus 0.5. The
				' other products use fixed values.
				CSGetConnectorSideGlassOffset = CSGetConnectorSideGlassOffset + GetOverallStileWidth(SourcePanel) - 0.5
			Case "Folding Door"
				CSGetConnectorSideGlassOffset = CSGetConnectorSideGlassOffset + 4.03125
			Case "Folding Window"

				Dim SourceParentWindow As AWindow = DirectCast(SourcePanel, AWindow)
				' The loop climbs to the topmost parent window, because Sash Material is read
				' there and not on the panel.
				Do While SourceParentWindow.ParentWindow IsNot Nothing
					SourceParentWindow = SourceParentWindow.ParentWindow
				Loop
				sExtrusionType = GetQuestionCurrentBackEndValue(SourceParentWindow, "Unit", "Sash Material")
				If sExtrusionType = "Extruded" Then
					CSGetConnectorSideGlassOffset = CSGetConnectorSideGlassOffset + 2.328125
				Else
					CSGetConnectorSideGlassOffset = CSGetConnectorSideGlassOffset + 2.5
				End If
			Case Else
		End Select

	End Function

#End Region

End Class
