Imports System.Math

Imports TormeVex
Imports ZALDETIA.DataAccessInterface
Imports ZALDETIA.UIInterface

Imports PK2

#Region " Partial GrilleAppQuestionFiltering_Grids "

Partial Public Class GrilleAppQuestionFiltering_Grids
	Inherits VSAPKLibrary

#Region " Methods "

#Region " Grille BOM Calculation "

	''' <summary>
	''' Builds grille bar BOM entries for each pane and each grille type, then runs the report
	''' selected by GrilleBOMType once per type with bars.
	''' </summary>
	Public Sub CalcGrilleBom(ByVal oW As Window, ByVal GrilleBOMType As GrilleBOMTypes)

		'Verify that the window has a grille app and also has a grille pattern.
		'Also verify that the window width/height has a positive number.
		If oW.Width <= 0 Or oW.Height <= 0 Then Exit Sub
		' Comparisons with NaN are always False, so the check above does not catch NaN sizes.
		If Single.IsNaN(oW.Width) Or Single.IsNaN(oW.Height) Then Exit Sub

		'------------------------------------------------------------------------------
		'BT-894 Initialize grilleapp settings
		'------------------------------------------------------------------------------
		Dim oGrilleAppSettings As UnitsGrillesSettings = Nothing
		' Single.MinValue is below zero, so unless GetGrilleAppSettings supplies a
		' non-negative value, the check on BarEdgeToStemOffsetForLength keeps the configured
		' T-intersection bar width.
		oGrilleAppSettings.InteriorGrilles.BarEdgeToStemOffsetForLength = Single.MinValue
		oGrilleAppSettings.ExteriorGrilles.BarEdgeToStemOffsetForLength = Single.MinValue
		oGrilleAppSettings.InternalGrilles.BarEdgeToStemOffsetForLength = Single.MinValue

		'Check grille pattern...If no grille pattern then exit sub
		If IsNothing(oW.Grillepattern) Then Exit Sub

		Dim dPitchAngle As Double
		Dim sGrillType As String = ""
		Dim oGrilleBar As GrilleBar
		Dim dBarLength As Single
		Dim dMaxSegLength As Single
		Dim i As Integer
		Dim i2 As Integer
		Dim ii As Integer
		Dim iGrillePiece As Integer
		Dim aGrillBars As GrilleBarBom()
		Dim aGrillRadBars As GrilleBarBom()
		Dim dBarWidth As Single 'used for length calculation
		Dim dBarWidth_4_Tscrn As Single 'used for length calculation at Tscrn intersection
		Dim dScrnThickness As Single
		Dim dStemThickX As Single

		Dim dTopTdimension As Double

		Dim bHasSpacerX2 As Boolean
		Dim aGrillBarNotchInfo As NotchLocation
		Dim oNotchInfo As NotchLocation

		Dim tmpNotchStartX As Single
		Dim tmpNotchStartY As Single
		Dim dStartAngle As Double

		'------------------------------------------------------------------------------
		'BT-894 This variable is used to determine what type of grille settings
		'       we need to be using. They are 
		'       Index 0 is oGrilleAppSettings.InteriorGrilles
		'       Index 1 is oGrilleAppSettings.InternalGrilles
		'       Index 2 is oGrilleAppSettings.ExteriorGrilles
		'       We add the GATypes enum to have the zero based index.
		'------------------------------------------------------------------------------
		Dim currentGrillType As Integer

		Dim aInteriorBars As GrilleBarList
		Dim aExteriorBars As GrilleBarList
		Dim currentGrilleAppSettings As GrilleSettings
		Dim dStemThickX_R As Single
		Dim dStemThickT As Single
		Dim dOffsetDist As Double
		Dim oOffsetOrientation As OffsetOrientation
		Dim oStartSeg As ISegment
		Dim oGrilleLineSeg As LineSegment
		Dim oGrilleRadSeg As RadiusSegment
		Dim bSplitSuccess As Boolean

		Dim dParallelLineDistance_BarStart As Single

		For Each oGlass As Glass In oW.glass

			GetGrilleAppSettings(oW, oGlass, oGrilleAppSettings, GrilleBOMType)

			aInteriorBars = New GrilleBarList
			aExteriorBars = New GrilleBarList

			currentGrilleAppSettings = Nothing
			' The pane number advances before the skip below, so panes without bars still use
			' up a number in the reports.
			iGrillePiece += 1

			For Each oGrilleBar In oW.Grillepattern.GrilleBars

				If oGrilleBar.GrilleBarType = GrilleBarTypes.Spacer Then
					' This swaps the ends on the pattern's own bar, so DrawStartY <= DrawEndY
					' holds for later panes and for the spacer notch lengths measured from
					' DrawStartY.
					If (oGrilleBar.DrawStartY > oGrilleBar.DrawEndY) Then
						Dim dSwapValue As Single = oGrilleBar.DrawStartY
						oGrilleBar.DrawStartY = oGrilleBar.DrawEndY
						oGrilleBar.DrawEndY = dSwapValue
					End If
				End If

				'following condition added for CR 428. A scallop across the bottom(stile) no longer has CenterX or CenterY equal to 0.
				'Coming from OpenLines properties. If the CenterX or CenterY is equal to 0, the bar is a scallop across the bottom(stile).
				If oW.WindowType = WindowTypes.QuadFixed And oGrilleBar.GrilleBarType = GrilleBarTypes.Scallop And (oGrilleBar.DrawStartX = 0 Or oGrilleBar.DrawStartY = 0 Or oGrilleBar.DrawEndX = 0 Or oGrilleBar.DrawEndY = 0) Then
					'Scallop across the bottom(stile) for Quad fixed does not save draw start X/Y or draw end X/Y. 
					tmpNotchStartX = oGrilleBar.CenterX
					tmpNotchStartY = oGrilleBar.CenterY
				Else
					tmpNotchStartX = oGrilleBar.DrawStartX + ((oGrilleBar.DrawEndX - oGrilleBar.DrawStartX) / 2)
					tmpNotchStartY = oGrilleBar.DrawStartY + ((oGrilleBar.DrawEndY - oGrilleBar.DrawStartY) / 2)
				End If

				' A bar belongs to this pane when its midpoint lies within the daylight
				' opening widened by 1/32 on every side. For example, with DOStartX 10 and
				' DOWidth 20, midpoint X values from 9.96875 to 30.03125 are accepted. A bar
				' centred on an edge shared by two panes is added to both.
				If tmpNotchStartX + 0.03125 >= oGlass.DOStartX And tmpNotchStartX - 0.03125 <= oGlass.DOStartX + oGlass.DOWidth And tmpNotchStartY + 0.03125 >= oGlass.DOStartY And tmpNotchStartY - 0.03125 <= oGlass.DOStartY + oGlass.DOHeight Then
					' Radius bars go into aExteriorBars and all other bars into aInteriorBars.
					' Only the second list drives the main bar BOM.
					If oGrilleBar.GrilleBarType = GrilleBarTypes.Radius Then
						aExteriorBars.Add(oGrilleBar)
					Else
						aInteriorBars.Add(oGrilleBar)
					End If
				End If
			Next

			' A pane with no bars of either kind is skipped entirely.
			If aInteriorBars.Count <= 0 AndAlso aExteriorBars.Count <= 0 Then Continue For

			'------------------------------------------------------------------------------
			'BT-894 Interior Grilles, Interior/External Wide Checkrails
			'------------------------------------------------------------------------------
			For currentGrillType = GATypes.Interior To GATypes.Exterior
				'Find the right grille App settings object...          
				Select Case currentGrillType

					Case GATypes.Interior
						currentGrilleAppSettings = oGrilleAppSettings.InteriorGrilles

					Case GATypes.Internal
						currentGrilleAppSettings = oGrilleAppSettings.InternalGrilles

					Case GATypes.Exterior
						currentGrilleAppSettings = oGrilleAppSettings.ExteriorGrilles

				End Select


				'---------------------------------------------------------------------
				'---------------------------------------------------------------------

				If GrilleBOMType = GrilleBOMTypes.RunGrilleDimensionDrawing _
				 AndAlso currentGrilleAppSettings.GrilleDrawingSettings IsNot Nothing _
				 AndAlso currentGrilleAppSettings.GrilleDrawingSettings.Count = 0 Then

					' For a drawing run, a type with an empty drawing list is treated as
					' having no grilles. A Nothing list still computes and is skipped below.
					currentGrilleAppSettings.HasGrilles = False

				End If

				If currentGrilleAppSettings.HasGrilles Then

					'Set the grille type string...
					Select Case currentGrillType

						Case GATypes.Interior
							sGrillType = "Interior"

						Case GATypes.Internal
							sGrillType = "Internal"

						Case GATypes.Exterior
							sGrillType = "Exterior"

					End Select

					dScrnThickness = currentGrilleAppSettings.BarThickness
					dStemThickX = currentGrilleAppSettings.Stem_Thickness_X_Intersection
					dStemThickX_R = currentGrilleAppSettings.Radius_Stem_Thickness
					dBarWidth_4_Tscrn = currentGrilleAppSettings.Bar_Width_4_Length_Calc_at_T_Intersection
					dStemThickT = currentGrilleAppSettings.Stem_Thickness_T_Intersection
					dBarWidth = currentGrilleAppSettings.Bar_Width_4_Length_Calc
					' Thickness falls back in order to the settings value, the grille app
					' value, a rerun of the question logic, and finally 0.25.
					If dScrnThickness <= 0 Then dScrnThickness = oW.Grilleapp.BarThickness

					'If statement added below because HO and quad bow/bay may not have 
					'screen thickness saved in the data model. If no screen thickness is	
					'saved at this point then run the grille app left/right question change
					'logic...This will fix the units.
					If dScrnThickness <= 0 And oW.Grilleapp.Questions.Count > 0 Then
						oW.Grilleapp.QuestionChangeLogic(oW.Grilleapp.Questions.Item(0), oW.Grilleapp.Questions.Item(0))
						dScrnThickness = oW.Grilleapp.BarThickness
					End If

					'If statement added 3-26-07 to check for the above issue (for grille screen thickness reporting)
					If dScrnThickness <= 0 Then
						dScrnThickness = 0.25
					End If

					Dim oBOMGroup As New BOMGroup(sGrillType & " Grilles")

					'Set pitch angle, miter reduction...based upon window type...

					If currentGrilleAppSettings.Coping_Offset_4_Sides <> 0 Then
						' A non-zero uniform offset overrides the per-side offsets. The end
						' work types are still taken from Coping_Offset below.
						oOffsetOrientation.Head = currentGrilleAppSettings.Coping_Offset_4_Sides
						oOffsetOrientation.LeftSide = currentGrilleAppSettings.Coping_Offset_4_Sides
						oOffsetOrientation.RightSide = currentGrilleAppSettings.Coping_Offset_4_Sides
						oOffsetOrientation.Sill = currentGrilleAppSettings.Coping_Offset_4_Sides
					Else
						oOffsetOrientation = currentGrilleAppSettings.Coping_Offset
					End If

					If currentGrilleAppSettings.Glass_Based Then
						'Adjust offset euations for glass based
						oOffsetOrientation.Sill -= (oGlass.DOStartY - oGlass.StartY)
						oOffsetOrientation.LeftSide -= (oGlass.DOStartX - oGlass.StartX)
						oOffsetOrientation.RightSide -= (oGlass.StartX + oGlass.Width - oGlass.DOStartX - oGlass.DOWidth)

						If oW.Dimensions.Item("Frame Pitch Angle") IsNot Nothing Then
							' dPitchAngle is only assigned when the dimension exists.
							' Otherwise it keeps the value from an earlier pane, or 0.
							' Math.Cos and Math.Tan take radians.
							dPitchAngle = oW.Dimensions.Item("Frame Pitch Angle").Value
						End If

						Select Case oW.WindowType
							Case WindowTypes.TopTransom, WindowTypes.BottomTransom
								dTopTdimension = oGlass.StartY + oGlass.Height - (oGlass.DOStartY) - (oGlass.DOHeight)
								oOffsetOrientation.Head -= CSng(dTopTdimension * Cos(dPitchAngle))

							Case WindowTypes.LeftTransom, WindowTypes.RightTransom, WindowTypes.Rectangular
								Dim dFlatWidth As Double
								If oW.Facing = FacingTypes.Inswing Then
									dFlatWidth = (oGlass.StartX + oGlass.Width - oGlass.DOStartX - oGlass.DOWidth)
								Else
									dFlatWidth = (oGlass.DOStartX - oGlass.StartX)
								End If

								dTopTdimension = oGlass.StartY + oGlass.Height - (oGlass.DOStartY + oGlass.DOHeight)
								' The head gap at the DO corner is reduced by the rise across
								' the flat width, then projected by Cos. For example, a gap of
								' 1.0, a flat width of 0.5 and a pitch of 0.2 rad give 1.0 -
								' 0.101 = 0.899, and 0.899 * 0.980 = 0.881.
								dTopTdimension = dTopTdimension - ((dFlatWidth) * Tan(dPitchAngle))
								oOffsetOrientation.Head -= CSng(dTopTdimension * Cos(dPitchAngle))

							Case WindowTypes.RadLeftTransom, WindowTypes.RadRightTransom, WindowTypes.RadBottomTransom, WindowTypes.RadTopTransom, WindowTypes.RadRectangular, WindowTypes.RadRectDiamondIntersect, WindowTypes.RadRectElliptic, WindowTypes.RadRectSemiCircIntersect
								Dim oDOSeg As ISegment
								Dim oOSSeg As ISegment
								For Each oDOSeg In oGlass.GlassSegments

									If oDOSeg.SegmentType = SegmentTypes.Radius Then

										For Each oOSSeg In oGlass.DOSegments

											If oOSSeg.SegmentType = SegmentTypes.Radius Then
												' Only the first radius glass segment and the first
												' radius DO segment are paired. The head offset
												' drops by the difference in their radii.
												oOffsetOrientation.Head -= (CType(oDOSeg, RadiusSegment).Radius - CType(oOSSeg, RadiusSegment).Radius)
												Exit For
											End If

										Next

										Exit For

									End If

								Next

							Case Else 'For all other types of windows....
								oOffsetOrientation.Head -= (oGlass.StartY + oGlass.Height - (oGlass.DOStartY) - (oGlass.DOHeight))

						End Select
					End If


					oOffsetOrientation.HeadEndWorkType = currentGrilleAppSettings.Coping_Offset.HeadEndWorkType
					oOffsetOrientation.LeftSideEndWorkType = currentGrilleAppSettings.Coping_Offset.LeftSideEndWorkType
					oOffsetOrientation.RightSideEndWorkType = currentGrilleAppSettings.Coping_Offset.RightSideEndWorkType
					oOffsetOrientation.SillEndWorkType = currentGrilleAppSettings.Coping_Offset.SillEndWorkType

					' The adjusted offsets are written back, so every later call in this pass
					' receives settings with pane-specific offsets.
					currentGrilleAppSettings.Coping_Offset = oOffsetOrientation

					ReDim aGrillBars(aInteriorBars.Count - 1)
					For ii = 0 To UBound(aGrillBars)
						aGrillBars(ii) = New GrilleBarBom()
						' Index 0 holds the start cut angle and index 1 the end cut angle.
						aGrillBars(ii).BarCutAngle = New Single(1) {}
					Next

					For ii = 0 To aInteriorBars.Count - 1

						aGrillBars(ii).Quantity = 1
						aGrillBars(ii).GrilleBar = aInteriorBars.Item(ii)

						'Option for BarThickness based upon the parallel distance between the lines
						If aGrillBars(ii).GrilleBar.GrilleBarType <> GrilleBarTypes.Circle Then
							GetParallelLines(aGrillBars(ii).GrilleBar, aGrillBars(ii).BarThickness)
							' A measured thickness more than 1/32 away from the grille app
							' thickness marks the bar as a wide checkrail. Circle bars skip
							' the measurement and are never flagged.
							If Not (Abs(aGrillBars(ii).BarThickness - oW.Grilleapp.BarThickness) <= 0.03125) Then

								aGrillBars(ii).BarIsWideCheckrail = True

							End If
						End If

						aGrillBars(ii).BarType = aInteriorBars.Item(ii).GrilleBarType
						aGrillBars(ii).BarType_Radius = GetRadiusGrilleBarBOMType(oGrilleBar, oGlass)
					Next

					' This is cleared per grille type so SplitGrilleBarBOMAtWideCR collects
					' only this type's pieces.
					aGrillRadBars = Nothing

					For ii = 0 To aInteriorBars.Count - 1
						oGrilleBar = aInteriorBars.Item(ii)

						If currentGrilleAppSettings.BarEdgeToStemOffsetForLength >= 0 Then
							' This overrides the T width per bar. For example, BarThickness
							' 0.75 and an offset of 0.125 give (0.375 - 0.125) * 2 = 0.5.
							dBarWidth_4_Tscrn = (aGrillBars(ii).BarThickness / 2 - currentGrilleAppSettings.BarEdgeToStemOffsetForLength) * 2
						End If

						Select Case oGrilleBar.GrilleBarType
							Case GrilleBarTypes.Scallop, GrilleBarTypes.Circle
							' Scallop and circle bars have no straight direction, so BarAngle
							' keeps its default.
							Case Else : aGrillBars(ii).BarAngle = GetAngle(oGrilleBar)
						End Select

						aGrillBars(ii).BarCutAngle = GetCutAngle(oGrilleBar, aGrillBars(ii).BarThickness)
						aGrillBars(ii).BarType = oGrilleBar.GrilleBarType
						aGrillBars(ii).BarType_Radius = GetRadiusGrilleBarBOMType(oGrilleBar, oGlass)

						'For radius bars,....
						If aGrillBars(ii).BarType = GrilleBarTypes.Radius Then

							'Get the length of the bar segment, either 
							'line or arc that is closest to the mid points
							'of offset line...
							'This works because if there is a line terminus
							'at the offset, the bar segment endpoint generally
							'will only stick over the offset 1.5 screen 
							'thicknesses...
							dMaxSegLength = 0
							For Each oStartSeg In oGrilleBar.GrilleBarSegments

								If oStartSeg.SegmentType = SegmentTypes.LineSegment Then
									oGrilleLineSeg = CType(oStartSeg, LineSegment)
									dBarLength = System.Math.Sqrt(System.Math.Pow(oGrilleLineSeg.StartX - oGrilleLineSeg.EndX, 2) + System.Math.Pow(oGrilleLineSeg.StartY - oGrilleLineSeg.EndY, 2))
								Else
									oGrilleRadSeg = CType(oStartSeg, RadiusSegment)
									' Arc length is taken as |EndAngle| * Radius, so EndAngle
									' acts as the sweep in radians. For example, 1.5708 * 10 =
									' 15.708.
									dBarLength = System.Math.Abs(oGrilleRadSeg.EndAngle * oGrilleRadSeg.Radius)
								End If

								If dBarLength > dMaxSegLength Then

									dMaxSegLength = dBarLength
									aGrillBars(ii).Length = dMaxSegLength

									If oStartSeg.SegmentType = SegmentTypes.LineSegment Then

										aGrillBars(ii).StartX = oGrilleLineSeg.StartX
										aGrillBars(ii).StartY = oGrilleLineSeg.StartY
										aGrillBars(ii).EndX = oGrilleLineSeg.EndX
										aGrillBars(ii).EndY = oGrilleLineSeg.EndY

									Else

										aGrillBars(ii).EndX = oGrilleBar.DrawEndX
										aGrillBars(ii).EndY = oGrilleBar.DrawEndY
										aGrillBars(ii).StartX = oGrilleBar.DrawStartX
										aGrillBars(ii).StartY = oGrilleBar.DrawStartY
										aGrillBars(ii).OSRadius = oGrilleRadSeg.Radius
										aGrillBars(ii).CenterX = oGrilleRadSeg.CenterX
										aGrillBars(ii).CenterY = oGrilleRadSeg.CenterY

									End If

								End If

							Next

						ElseIf aGrillBars(ii).BarType = GrilleBarTypes.Scallop Then

							'NOTE: With circular radius bars, there is only one length value, it
							'does not change at all the way across the bar as with ...
							'so the logic below is important to figure out how...
							aGrillBars(ii).OSRadius = oGrilleBar.Radius + (dScrnThickness / 2)
							aGrillBars(ii).ISRadius = oGrilleBar.Radius - (dScrnThickness / 2)
							aGrillBars(ii).CenterX = oGrilleBar.CenterX
							aGrillBars(ii).CenterY = oGrilleBar.CenterY

							'Get the start point and the end point of the radius offset arc...
							If oGrilleBar.StartTouch Then
								'if this end of the bar touches a sash....
								If oGrilleBar.DrawStartY + (dScrnThickness / 2) > oGlass.DOStartY AndAlso oGrilleBar.DrawStartY - (dScrnThickness / 2) < oGlass.DOStartY AndAlso aGrillBars(ii).BarType_Radius <> RadiusGrilleBarBOMType.Scallop Then
									'then need to make sure the point goes on the horizontal leg...
									aGrillBars(ii).StartY = oGrilleBar.DrawStartY + oOffsetOrientation.Sill
									' The start takes the root on the right of the centre and
									' the end takes the root on the left. If the Y value lies
									' farther than OSRadius from the centre, Sqrt returns NaN.
									aGrillBars(ii).StartX = oGrilleBar.CenterX + Sqrt(System.Math.Pow(aGrillBars(ii).OSRadius, 2) - System.Math.Pow((aGrillBars(ii).StartY - oGrilleBar.CenterY), 2))

								ElseIf oGrilleBar.DrawStartX + (dScrnThickness / 2) > oGlass.DOStartX + oGlass.DOWidth And oGrilleBar.DrawStartX - (dScrnThickness / 2) < oGlass.DOStartX + oGlass.DOWidth Then
									'if the oGrilleBar.DrawStartY touches the vertical 'offset line
									'then need to make sure the point goes on the vertical leg...
									aGrillBars(ii).StartX = oGrilleBar.DrawStartX - oOffsetOrientation.RightSide
									aGrillBars(ii).StartY = oGrilleBar.CenterY + Sqrt(System.Math.Pow(aGrillBars(ii).OSRadius, 2) - System.Math.Pow((aGrillBars(ii).StartX - oGrilleBar.CenterX), 2))

								Else
									' This scales the drawn point radially from Radius out to
									' OSRadius along the same ray. A zero Radius divides by
									' zero.
									aGrillBars(ii).StartX = aGrillBars(ii).OSRadius * (oGrilleBar.DrawStartX - oGrilleBar.CenterX) / oGrilleBar.Radius + oGrilleBar.CenterX
									aGrillBars(ii).StartY = aGrillBars(ii).OSRadius * (oGrilleBar.DrawStartY - oGrilleBar.CenterY) / oGrilleBar.Radius + oGrilleBar.CenterY
								End If

							Else
								' Math.Round rounds midpoints to even, so 2.5 and 1.5 both
								' round to 2. Ends that round to the same point are treated as
								' a closed bar.
								If Round(oGrilleBar.DrawStartX) = Round(oGrilleBar.DrawEndX) And Round(oGrilleBar.DrawStartY) = Round(oGrilleBar.DrawEndY) Then
									aGrillBars(ii).StartX = oGrilleBar.DrawStartX - (dScrnThickness / 2) + (dBarWidth_4_Tscrn / 2)
									aGrillBars(ii).StartY = oGrilleBar.DrawStartY
								Else
									If (oW.Grillepattern.GPI = 12 Or oW.Grillepattern.GPI = 1312) And oW.WindowType = WindowTypes.RadLeftTransom Then
										aGrillBars(ii).StartX = oGrilleBar.DrawStartX
										aGrillBars(ii).StartY = oGrilleBar.DrawStartY
									Else
										aGrillBars(ii).StartY = oGrilleBar.DrawStartY - (dScrnThickness / 2) + (dBarWidth_4_Tscrn / 2)
										aGrillBars(ii).StartX = oGrilleBar.CenterX + Sqrt(System.Math.Pow(aGrillBars(ii).OSRadius, 2) - System.Math.Pow((aGrillBars(ii).StartY - oGrilleBar.CenterY), 2))
									End If
								End If
							End If


							If oGrilleBar.EndTouch Then
								'if this end of the bar touches a sash....
								If (oGrilleBar.DrawEndY + (dScrnThickness / 2) > oGlass.DOStartY AndAlso oGrilleBar.DrawEndY - (dScrnThickness / 2) < oGlass.DOStartY) AndAlso aGrillBars(ii).BarType_Radius <> RadiusGrilleBarBOMType.Scallop Then
									'then need to make sure the point goes on the horizontal leg...
									aGrillBars(ii).EndY = oGrilleBar.DrawEndY + oOffsetOrientation.Sill
									aGrillBars(ii).EndX = oGrilleBar.CenterX - Sqrt(System.Math.Pow(aGrillBars(ii).OSRadius, 2) - System.Math.Pow((aGrillBars(ii).EndY - oGrilleBar.CenterY), 2))

								ElseIf oGrilleBar.DrawEndX + (dScrnThickness / 2) > oGlass.DOStartX And oGrilleBar.DrawEndX - (dScrnThickness / 2) < oGlass.DOStartX Then
									'if the oGrilleBar.DrawEndY touches the vertical 'offset line
									'then need to make sure the point goes on the vertical leg...
									aGrillBars(ii).EndX = oGrilleBar.DrawEndX + oOffsetOrientation.LeftSide
									aGrillBars(ii).EndY = oGrilleBar.CenterY + Sqrt(System.Math.Pow(aGrillBars(ii).OSRadius, 2) - System.Math.Pow((aGrillBars(ii).EndX - oGrilleBar.CenterX), 2))

								Else
									aGrillBars(ii).EndX = aGrillBars(ii).OSRadius * (oGrilleBar.DrawEndX - oGrilleBar.CenterX) / oGrilleBar.Radius + oGrilleBar.CenterX
									aGrillBars(ii).EndY = aGrillBars(ii).OSRadius * (oGrilleBar.DrawEndY - oGrilleBar.CenterY) / oGrilleBar.Radius + oGrilleBar.CenterY
								End If

							Else
								If Round(oGrilleBar.DrawStartX) = Round(oGrilleBar.DrawEndX) And Round(oGrilleBar.DrawStartY) = Round(oGrilleBar.DrawEndY) Then
									aGrillBars(ii).EndX = oGrilleBar.DrawStartX - (dScrnThickness / 2) + (dBarWidth_4_Tscrn / 2)
									aGrillBars(ii).EndY = oGrilleBar.DrawStartY
								Else
									aGrillBars(ii).EndY = oGrilleBar.DrawEndY - (dScrnThickness / 2) + (dBarWidth_4_Tscrn / 2)
									aGrillBars(ii).EndX = oGrilleBar.CenterX - Sqrt(System.Math.Pow(aGrillBars(ii).OSRadius, 2) - System.Math.Pow((aGrillBars(ii).EndY - oGrilleBar.CenterY), 2))
								End If
							End If

							dOffsetDist = System.Math.Sqrt(System.Math.Pow(aGrillBars(ii).StartX - aGrillBars(ii).EndX, 2) + System.Math.Pow(aGrillBars(ii).StartY - aGrillBars(ii).EndY, 2))
							' Converts the chord between the offset end points into arc length
							' with L = 2R * asin(c / 2R). For example, R = 10.125 and c =
							' 10.125 give asin(0.5) = 0.5236, so L = 10.6. A chord longer than
							' 2R makes Asin return NaN.
							aGrillBars(ii).Length = 2 * aGrillBars(ii).OSRadius * System.Math.Asin(dOffsetDist / 2 / aGrillBars(ii).OSRadius)

							'If we are dealing with a Scallop Across the Bottom-Top, then we must make sure the length
							'does not exceed the screen thickness (4-2014)
							If aGrillBars(ii).Length < dScrnThickness Then
								' When start and end land together, the chord is near zero, so
								' the bar is taken as a full ring of 2 * Pi * OSRadius.
								aGrillBars(ii).Length = 2 * Pi * aGrillBars(ii).OSRadius
							End If

						Else
							dStartAngle = GetAngle(oGrilleBar)

							If oGrilleBar.StartTouch Then
								'if this end of the bar touches a sash....
								If (Abs(oGrilleBar.DrawStartX - oGlass.DOStartX) <= 0.0625) Then
									'if grille intersection starts on the vertical leg use that offset
									dOffsetDist = -oOffsetOrientation.LeftSide / Cos(aGrillBars(ii).BarCutAngle(0))
								ElseIf (Abs(oGrilleBar.DrawStartY - oGlass.DOStartY) <= 0.0625) Then
									'if grille intersection starts on the Horizontal leg use that offset
									dOffsetDist = -oOffsetOrientation.Sill / Cos(aGrillBars(ii).BarCutAngle(0))
								ElseIf (Abs(oGrilleBar.DrawStartX - (oGlass.DOStartX + oGlass.DOWidth)) <= 0.0625) Then
									'if grille intersection starts on the Vertical leg use that offset
									dOffsetDist = -oOffsetOrientation.RightSide / Cos(aGrillBars(ii).BarCutAngle(0))
								Else
									'if grille intersection is Not ON the Horizontal leg use the Head offset
									dOffsetDist = -oOffsetOrientation.Head / Cos(aGrillBars(ii).BarCutAngle(0))
								End If
								'Extend to centerline of the arc stop
								dOffsetDist += (dBarWidth / 2) * Tan(aGrillBars(ii).BarCutAngle(0))
							Else
								'Start from the Glass (OS) line and Extend to centerline of the arc stop
								dOffsetDist = ((aGrillBars(ii).BarThickness / 2) - (dBarWidth_4_Tscrn / 2)) / Cos(aGrillBars(ii).BarCutAngle(0))
								dOffsetDist += (dBarWidth / 2) * Tan(aGrillBars(ii).BarCutAngle(0))
							End If

							'GrillBar Offset from Drawing to DO
							aGrillBars(ii).StartX = oGrilleBar.DrawStartX - dOffsetDist * Cos(dStartAngle)
							aGrillBars(ii).StartY = oGrilleBar.DrawStartY - dOffsetDist * Sin(dStartAngle)

							If oGrilleBar.EndTouch Then
								'if this end of the bar touches a sash....
								If (Abs(oGrilleBar.DrawEndX - oGlass.DOStartX) <= 0.0625) Then
									'if grille intersection starts on the vertical leg use that offset
									dOffsetDist = oOffsetOrientation.LeftSide / Cos(aGrillBars(ii).BarCutAngle(1))
								ElseIf (Abs(oGrilleBar.DrawEndY - oGlass.DOStartY) <= 0.0625) Then
									'if grille intersection starts on the Horizontal leg use that offset
									dOffsetDist = oOffsetOrientation.Sill / Cos(aGrillBars(ii).BarCutAngle(1))
								ElseIf (Abs(oGrilleBar.DrawEndX - (oGlass.DOStartX + oGlass.DOWidth)) <= 0.0625) Then
									'if grille intersection starts on the Vertical leg use that offset
									dOffsetDist = oOffsetOrientation.RightSide / Cos(aGrillBars(ii).BarCutAngle(1))
								Else
									'if grille intersection is Not ON the Horizontal leg use the Head offset
									dOffsetDist = oOffsetOrientation.Head / Cos(aGrillBars(ii).BarCutAngle(1))
								End If
								'Extend to centerline of the arc stop
								dOffsetDist = -(dOffsetDist - (dBarWidth / 2) * Tan(aGrillBars(ii).BarCutAngle(1)))
							Else
								'Start from the Glass (OS) line and Extend to centerline of the arc stop
								dOffsetDist = ((aGrillBars(ii).BarThickness / 2) - (dBarWidth_4_Tscrn / 2)) / Cos(aGrillBars(ii).BarCutAngle(1))
								dOffsetDist += (dBarWidth / 2) * Tan(aGrillBars(ii).BarCutAngle(1))
							End If

							'GrillBar Offset from Drawing to DO
							aGrillBars(ii).EndX = oGrilleBar.DrawEndX + dOffsetDist * Cos(dStartAngle)
							aGrillBars(ii).EndY = oGrilleBar.DrawEndY + dOffsetDist * Sin(dStartAngle)
							aGrillBars(ii).Length = System.Math.Sqrt(System.Math.Pow(aGrillBars(ii).EndX - aGrillBars(ii).StartX, 2) + System.Math.Pow(aGrillBars(ii).EndY - aGrillBars(ii).StartY, 2))

						End If


						'Get the notch information for this grille bar....
						GetNotchLocations(aGrillBars(ii), aGrillBars, aGrillBars(ii).BarThickness, dStemThickX, dStemThickX_R, dStemThickT, currentGrilleAppSettings.Stem_Thickness_X_Intersection_WideCR)

						'which end start or end grille bar starts/ends on the offset and the lit cutting 
						'will be based on the grille intersection to the component of per end of the bar... so the length of the
						'of the grille bar is different depending on the component start and end of the bar
						'ie 5/8 walkers for bar at the start and upper glue chip for the end. start is longer than the end of the bar because of the offset... 

						If currentGrilleAppSettings.SplitBarAtWideCheckRail Then

							bSplitSuccess = SplitGrilleBarBOMAtWideCR(aGrillBars(ii), aGrillRadBars)

						End If

					Next ii

					' Split pieces are appended after the per-bar loop, so they get no offsets
					' or notches here. They do get coping angles and combining below.
					If Not aGrillRadBars Is Nothing Then
						For ii = 0 To UBound(aGrillRadBars)
							If Not aGrillRadBars(ii).GrilleBar Is Nothing Then
								ReDim Preserve aGrillBars(UBound(aGrillBars) + 1)
								aGrillBars(UBound(aGrillBars)) = aGrillRadBars(ii)
							End If
						Next
					End If

					' - - -

					bHasSpacerX2 = True

					' This adds a vertical spacer along the left DO edge when no spacer
					' touches the sash, which includes having no spacers at all, and at least
					' one stile/rail exists.
					For i = 0 To aInteriorBars.Count - 1

						If aInteriorBars.Item(i).GrilleBarType = GrilleBarTypes.Spacer Then

							If aInteriorBars.Item(i).StartTouch Then
								bHasSpacerX2 = False
							End If

						End If

					Next i

					If bHasSpacerX2 Then

						bHasSpacerX2 = False

						For i = 0 To aInteriorBars.Count - 1

							If aInteriorBars.Item(i).GrilleBarType = GrilleBarTypes.StileRail Then

								bHasSpacerX2 = True

							End If

						Next i

					End If

					' - - -

					If bHasSpacerX2 Then

						ReDim Preserve aGrillBars(UBound(aGrillBars) + 1)

						aGrillBars(UBound(aGrillBars)) = New GrilleBarBom()
						aGrillBars(UBound(aGrillBars)).BarCutAngle = New Single(1) {}

						aGrillBars(UBound(aGrillBars)).BarType = GrilleBarTypes.Spacer
						aGrillBars(UBound(aGrillBars)).StartX = oGlass.DOStartX
						aGrillBars(UBound(aGrillBars)).StartY = oGlass.DOStartY
						aGrillBars(UBound(aGrillBars)).EndX = oGlass.DOStartX
						aGrillBars(UBound(aGrillBars)).EndY = oGlass.DOStartY + oGlass.DOHeight
						' Notch distances are measured from the offset-adjusted lower-left
						' corner, not from the DO corner.
						tmpNotchStartX = oGlass.DOStartX + oOffsetOrientation.LeftSide
						tmpNotchStartY = oGlass.DOStartY + oOffsetOrientation.Sill
						aGrillBars(UBound(aGrillBars)).Quantity = 1
						aGrillBars(UBound(aGrillBars)).Length = 0

						For i = 0 To aInteriorBars.Count - 1

							If aInteriorBars.Item(i).GrilleBarType = GrilleBarTypes.StileRail Then

								aGrillBarNotchInfo = New NotchLocation()
								With aGrillBarNotchInfo

									'get the length for the X scrn legnth calc
									aGrillBarNotchInfo.Length = aInteriorBars.Item(i).DrawStartY - tmpNotchStartY - (dStemThickT / 2)
									'get the width for the X scrn legnth calc
									aGrillBarNotchInfo.NotchCenterP = New Point(0, aInteriorBars.Item(i).DrawStartY - tmpNotchStartY)
									' Length is the distance less half the stem, and
									' NotchCenterP's magnitude is the full distance, so
									' NotchWidth always comes out as dStemThickT. For example,
									' a distance of 10 and a stem of 0.5 give a length of 9.75
									' and a width of 2 * |10 - 9.75| = 0.5.
									.NotchWidth = 2 * Abs(Sqrt((.NotchCenterP.X ^ 2) + (.NotchCenterP.Y ^ 2)) - .Length)

								End With

								aGrillBars(UBound(aGrillBars)).Notches.Add(aGrillBarNotchInfo)

							End If

						Next i

					End If

					' - - -

					bHasSpacerX2 = True

					' This is the mirror case. When there is no stile/rail but at least one
					' spacer, a horizontal stile/rail is added along the bottom DO edge.
					For i = 0 To aInteriorBars.Count - 1
						If aInteriorBars.Item(i).GrilleBarType = GrilleBarTypes.StileRail Then
							bHasSpacerX2 = False
						End If
					Next i
					If bHasSpacerX2 Then
						bHasSpacerX2 = False

						For i = 0 To aInteriorBars.Count - 1
							If aInteriorBars.Item(i).GrilleBarType = GrilleBarTypes.Spacer Then
								bHasSpacerX2 = True
							End If
						Next i
					End If

					If bHasSpacerX2 Then

						ReDim Preserve aGrillBars(UBound(aGrillBars) + 1)

						aGrillBars(UBound(aGrillBars)) = New GrilleBarBom()
						aGrillBars(UBound(aGrillBars)).BarCutAngle = New Single(1) {}
						' The first notch entry is left empty, ahead of one notch per spacer.
						aGrillBars(UBound(aGrillBars)).Notches.Add(New NotchLocation())

						aGrillBars(UBound(aGrillBars)).BarType = GrilleBarTypes.StileRail
						aGrillBars(UBound(aGrillBars)).StartX = oGlass.DOStartX
						aGrillBars(UBound(aGrillBars)).StartY = oGlass.DOStartY
						aGrillBars(UBound(aGrillBars)).EndX = oGlass.DOStartX + oGlass.DOWidth
						aGrillBars(UBound(aGrillBars)).EndY = oGlass.DOStartY

						tmpNotchStartX = oGlass.DOStartX + oOffsetOrientation.LeftSide
						tmpNotchStartY = oGlass.DOStartY + oOffsetOrientation.Sill

						aGrillBars(UBound(aGrillBars)).Quantity = 1
						aGrillBars(UBound(aGrillBars)).Length = 0

						For i = 0 To aInteriorBars.Count - 1
							If aInteriorBars.Item(i).GrilleBarType = GrilleBarTypes.Spacer Then
								oNotchInfo = New NotchLocation()
								oNotchInfo.Length = aInteriorBars.Item(i).DrawStartX - tmpNotchStartX - (dStemThickT / 2)
								aGrillBars(UBound(aGrillBars)).Notches.Add(oNotchInfo)
							End If
						Next i
					End If

					' - - -

					'Use CuttingLengths.vb
					For i2 = 0 To UBound(aGrillBars)
						' Synthetic bars have no GrilleBar and keep default cope angles. Ends
						' touching the sash use the sash coping angle, and other ends use the
						' bar coping angle.
						If Not aGrillBars(i2).GrilleBar Is Nothing Then
							GetParallelLines(aGrillBars(i2).GrilleBar, aGrillBars(i2).BarThickness)

							If aGrillBars(i2).GrilleBar.StartTouch Then
								aGrillBars(i2).StartCopeAngle = currentGrilleAppSettings.CopingAngleSash
							Else
								aGrillBars(i2).StartCopeAngle = currentGrilleAppSettings.CopingAngleBar
							End If
							If aGrillBars(i2).GrilleBar.EndTouch Then
								aGrillBars(i2).EndCopeAngle = currentGrilleAppSettings.CopingAngleSash
							Else
								aGrillBars(i2).EndCopeAngle = currentGrilleAppSettings.CopingAngleBar
							End If
						End If
					Next

					' This runs after cope angles are set, so they are already in place when
					' bars are combined.
					CombineLikeBars(oW, aGrillBars)

					' ReDim to Count - 1 gives an empty array when there are no radius bars.
					' This discards the split pieces held here, which have already been copied
					' into aGrillBars above.
					ReDim aGrillRadBars(aExteriorBars.Count - 1)
					For ii = 0 To UBound(aGrillRadBars)
						aGrillRadBars(ii) = New GrilleBarBom()
						aGrillRadBars(ii).BarCutAngle = New Single(1) {}
					Next

					For ii = 0 To aExteriorBars.Count - 1

						oGrilleBar = aExteriorBars.Item(ii)
						aGrillRadBars(ii).GrilleBar = oGrilleBar
						aGrillRadBars(ii).Quantity = 1
						' Radius bars use the screen thickness here rather than a measured
						' thickness.
						aGrillRadBars(ii).BarCutAngle = GetCutAngle(oGrilleBar, dScrnThickness)
						aGrillRadBars(ii).BarType = oGrilleBar.GrilleBarType

						'Get the length of the bar segment, either 
						'line or arc that is closest to the mid points
						'of offset line...
						'This works because if there is a line terminus
						'at the offset, the bar segment endpoint generally
						'will only stick over the offset 1.5 screen 
						'thicknesses...
						dMaxSegLength = 0
						For Each oStartSeg In oGrilleBar.GrilleBarSegments

							If oStartSeg.SegmentType = SegmentTypes.LineSegment Then
								oGrilleLineSeg = CType(oStartSeg, LineSegment)
								dBarLength = System.Math.Sqrt(System.Math.Pow(oGrilleLineSeg.StartX - oGrilleLineSeg.EndX, 2) + System.Math.Pow(oGrilleLineSeg.StartY - oGrilleLineSeg.EndY, 2))
							Else
								oGrilleRadSeg = CType(oStartSeg, RadiusSegment)
								dBarLength = System.Math.Abs(oGrilleRadSeg.EndAngle * oGrilleRadSeg.Radius)
							End If

							If dBarLength > dMaxSegLength Then

								dMaxSegLength = dBarLength
								aGrillRadBars(ii).Length = dMaxSegLength

								If oStartSeg.SegmentType = SegmentTypes.LineSegment Then

									aGrillRadBars(ii).StartX = oGrilleLineSeg.StartX
									aGrillRadBars(ii).StartY = oGrilleLineSeg.StartY
									aGrillRadBars(ii).EndX = oGrilleLineSeg.EndX
									aGrillRadBars(ii).EndY = oGrilleLineSeg.EndY

								Else

									aGrillRadBars(ii).EndX = oGrilleBar.DrawEndX
									aGrillRadBars(ii).EndY = oGrilleBar.DrawEndY
									aGrillRadBars(ii).StartX = oGrilleBar.DrawStartX
									aGrillRadBars(ii).StartY = oGrilleBar.DrawStartY
									aGrillRadBars(ii).OSRadius = oGrilleRadSeg.Radius
									GetParallelLines(oGrilleBar, dParallelLineDistance_BarStart)
									' The inner radius is the outer radius less the distance
									' between the bar's parallel lines.
									aGrillRadBars(ii).ISRadius = aGrillRadBars(ii).OSRadius - dParallelLineDistance_BarStart

								End If

							End If

						Next

						' Radius bars are notched against the straight bars, with the screen
						' thickness standing in for every stem thickness.
						GetNotchLocations(aGrillRadBars(ii), aGrillBars, dScrnThickness, dScrnThickness, dScrnThickness, dScrnThickness, currentGrilleAppSettings.Stem_Thickness_X_Intersection_WideCR)

					Next ii

					'---------------------------------------
					' - Run the desired function -
					'---------------------------------------

					Select Case GrilleBOMType

						Case GrilleBOMTypes.RunGrilleBOMs '1
							ReportGrilles(oW, oGlass, iGrillePiece, aGrillBars, aGrillRadBars, currentGrillType, currentGrilleAppSettings)

						Case GrilleBOMTypes.RunGrilleDimensionDrawing '2

							If currentGrilleAppSettings.GrilleDrawingSettings Is Nothing Then

								' This skips to the next grille type, not the next pane.
								Continue For

							End If

							For Each dimensionProperties As DrawingDimensionProperties In currentGrilleAppSettings.GrilleDrawingSettings

								DrawGrilleDimensions(oW, oGlass, aGrillBars, dimensionProperties, currentGrilleAppSettings)

							Next

						Case GrilleBOMTypes.RunGrilleLimitations '3
							ReportGrilleLimitations(oW, oGlass, iGrillePiece, aGrillBars, aGrillRadBars, currentGrillType, currentGrilleAppSettings)

						Case GrilleBOMTypes.RunGrilleQAFiltering
							'obselete

						Case GrilleBOMTypes.GetLiteCountInformation '5
							GetLiteCountInformation(oW, oGlass, aGrillBars)

					End Select

				End If

			Next

		Next

	End Sub

#End Region

#End Region

#Region " Event Handlers "

#End Region


End Class

#End Region
