' Prices a lift/slide panel unit as the sum of three parts: a base charge, a glass charge from
' each panel's glass area, and a perimeter charge from each panel's frame size. Glass widths and
' heights for up to ten panels come from the "Glass" child of each subunit named "Panel 1" to
' "Panel 10". Frame widths and heights come, by position, from the window's subunits of panel
' type. The rate lookups use the pricing-lookup answer and the price book ID, and the unit flags
' decide which panels are charged. The glass and perimeter sums are each rounded up before the
' base charge is added.
Option Strict Off
Option Explicit On

Imports TormeVex
Imports WeltaRia
Imports ZALDETIA.DataAccessInterface

Partial Public Class TaldaNix_2021
	Inherits VSAPKLibrary
	
	''' <summary>
	''' Returns the total price as a Single. The result is base charge plus rounded perimeter charge
	''' plus rounded glass charge. The result is 0 when the window is neither a complete unit nor a
	''' loose sash, because then no branch below assigns any price part.
	''' </summary>
	Private Function LiftSlidePanelPrice(ByVal oCommon As WeltaRia.VSACommon, ByVal oWindow As WeltaRia.Window) As Single
		
		' Starting value for the frame width and height slots. A slot is overwritten only when its
		' panel exists in the panel list, and it is read only right after that assignment, so this
		' value never reaches the price.
		Const BLANK_PRICE As Single = 9999999
		
		Dim oWinList As WindowList
		Dim oParentWinList As WindowList
		Dim iID As Integer
		Dim dPanelsWide As Single
		' Glass sizes indexed by panel number. Each one stays 0 when no matching panel, glass
		' child or dimension is found, and a 0 here makes that panel's glass area and glass charge
		' 0.
		Dim dLSPGlWidth1 As Single = 0
		Dim dLSPGlWidth2 As Single = 0
		Dim dLSPGlWidth3 As Single = 0
		Dim dLSPGlWidth4 As Single = 0
		Dim dLSPGlWidth5 As Single = 0
		Dim dLSPGlWidth6 As Single = 0
		Dim dLSPGlWidth7 As Single = 0
		Dim dLSPGlWidth8 As Single = 0
		Dim dLSPGlWidth9 As Single = 0
		Dim dLSPGlWidth10 As Single = 0
		Dim dLSPGlHeight1 As Single = 0
		Dim dLSPGlHeight2 As Single = 0
		Dim dLSPGlHeight3 As Single = 0
		Dim dLSPGlHeight4 As Single = 0
		Dim dLSPGlHeight5 As Single = 0
		Dim dLSPGlHeight6 As Single = 0
		Dim dLSPGlHeight7 As Single = 0
		Dim dLSPGlHeight8 As Single = 0
		Dim dLSPGlHeight9 As Single = 0
		Dim dLSPGlHeight10 As Single = 0
		' Frame width and height of the Nth panel-type subunit. These feed only the perimeter
		' figures below.
		Dim ParadigmDimWidth1 As Single = BLANK_PRICE
		Dim ParadigmDimWidth2 As Single = BLANK_PRICE
		Dim ParadigmDimWidth3 As Single = BLANK_PRICE
		Dim ParadigmDimWidth4 As Single = BLANK_PRICE
		Dim ParadigmDimWidth5 As Single = BLANK_PRICE
		Dim ParadigmDimWidth6 As Single = BLANK_PRICE
		Dim ParadigmDimWidth7 As Single = BLANK_PRICE
		Dim ParadigmDimWidth8 As Single = BLANK_PRICE
		Dim ParadigmDimWidth9 As Single = BLANK_PRICE
		Dim ParadigmDimWidth10 As Single = BLANK_PRICE
		Dim ParadigmDimHeight1 As Single = BLANK_PRICE
		Dim ParadigmDimHeight2 As Single = BLANK_PRICE
		Dim ParadigmDimHeight3 As Single = BLANK_PRICE
		Dim ParadigmDimHeight4 As Single = BLANK_PRICE
		Dim ParadigmDimHeight5 As Single = BLANK_PRICE
		Dim ParadigmDimHeight6 As Single = BLANK_PRICE
		Dim ParadigmDimHeight7 As Single = BLANK_PRICE
		Dim ParadigmDimHeight8 As Single = BLANK_PRICE
		Dim ParadigmDimHeight9 As Single = BLANK_PRICE
		Dim ParadigmDimHeight10 As Single = BLANK_PRICE
		
           ' Base-charge part of the price. It stays 0 unless one of the two unit-type branches
           ' after the base lookup assigns it.
           Dim dLSPPrice As Single = 0
		' dLSPPrice1 holds the glass-charge total and dLSPPrice2 holds the perimeter-charge total,
		' each rounded before the final sum.
		Dim dLSPPrice1 As Single = 0
		Dim dLSPPrice2 As Single = 0
		' Per-panel perimeter charge: the panel's perimeter figure times the PF rate. It stays 0
		' for panels the flags do not select.
		Dim dLSPPricePF1 As Single = 0
		Dim dLSPPricePF2 As Single = 0
		Dim dLSPPricePF3 As Single = 0
		Dim dLSPPricePF4 As Single = 0
		Dim dLSPPricePF5 As Single = 0
		Dim dLSPPricePF6 As Single = 0
		Dim dLSPPricePF7 As Single = 0
		Dim dLSPPricePF8 As Single = 0
		Dim dLSPPricePF9 As Single = 0
		Dim dLSPPricePF10 As Single = 0
		' Per-panel glass charge: the panel's glass area figure times the glass rate. It stays 0
		' for panels the flags do not select.
		Dim dLSPPricePane1 As Single = 0
		Dim dLSPPricePane2 As Single = 0
		Dim dLSPPricePane3 As Single = 0
		Dim dLSPPricePane4 As Single = 0
		Dim dLSPPricePane5 As Single = 0
		Dim dLSPPricePane6 As Single = 0
		Dim dLSPPricePane7 As Single = 0
		Dim dLSPPricePane8 As Single = 0
		Dim dLSPPricePane9 As Single = 0
		Dim dLSPPricePane10 As Single = 0
		' Per-panel glass area: glass width times glass height divided by 144. Set only for panels
		' present in the panel list.
		Dim dLSPPane1 As Single = 0
		Dim dLSPPane2 As Single = 0
		Dim dLSPPane3 As Single = 0
		Dim dLSPPane4 As Single = 0
		Dim dLSPPane5 As Single = 0
		Dim dLSPPane6 As Single = 0
		Dim dLSPPane7 As Single = 0
		Dim dLSPPane8 As Single = 0
		Dim dLSPPane9 As Single = 0
		Dim dLSPPane10 As Single = 0
		' Per-panel perimeter: twice the sum of frame width and height, divided by 12. Set only
		' for panels present in the panel list.
		Dim dLSPPerimeter1 As Single = 0
		Dim dLSPPerimeter2 As Single = 0
		Dim dLSPPerimeter3 As Single = 0
		Dim dLSPPerimeter4 As Single = 0
		Dim dLSPPerimeter5 As Single = 0
		Dim dLSPPerimeter6 As Single = 0
		Dim dLSPPerimeter7 As Single = 0
		Dim dLSPPerimeter8 As Single = 0
		Dim dLSPPerimeter9 As Single = 0
		Dim dLSPPerimeter10 As Single = 0
		
		' Unit-type flags. They choose how the base charge scales and which panels get glass and
		' perimeter charges. The 1st to 10th flags select single panels of a loose sash, and the
		' All flag selects every panel.
		Dim blIsCompleteUnit As Boolean
		Dim blIsLooseSash As Boolean
		Dim blIsSUAll As Boolean
		Dim blIsSU1st As Boolean
		Dim blIsSU2nd As Boolean
		Dim blIsSU3rd As Boolean
		Dim blIsSU4th As Boolean
		Dim blIsSU5th As Boolean
		Dim blIsSU6th As Boolean
		Dim blIsSU7th As Boolean
		Dim blIsSU8th As Boolean
		Dim blIsSU9th As Boolean
		Dim blIsSU10th As Boolean
		
		Dim strWindowsetType As String
		
		Dim dBaseCharge As Single = 0
		
		' This answer is the row key for all three pricing lookups below, so each rate depends on
		' it.
		strWindowsetType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Pricing Lookup", False, "")

		'Find if it's a complete unit, loose sash or a Sash-Up
		blIsCompleteUnit = CSSharedFunctions.CC_IsCompleteUnit(oWindow)
		blIsLooseSash = CSSharedFunctions.CC_IsLooseSash(oWindow)
		blIsSUAll = CSSharedFunctions.CC_IsSUAll(oWindow)
		blIsSU1st = CSSharedFunctions.CC_IsSU1st(oWindow)
		blIsSU2nd = CSSharedFunctions.CC_IsSU2nd(oWindow)
		blIsSU3rd = CSSharedFunctions.CC_IsSU3rd(oWindow)
		blIsSU4th = CSSharedFunctions.CC_IsSU4th(oWindow)
		blIsSU5th = CSSharedFunctions.CC_IsSU5th(oWindow)
		blIsSU6th = CSSharedFunctions.CC_IsSU6th(oWindow)
		blIsSU7th = CSSharedFunctions.CC_IsSU7th(oWindow)
		blIsSU8th = CSSharedFunctions.CC_IsSU8th(oWindow)
		blIsSU9th = CSSharedFunctions.CC_IsSU9th(oWindow)
		blIsSU10th = CSSharedFunctions.CC_IsSU10th(oWindow)
		
		' Price book ID passed to every pricing lookup, so the rates come from the book tied to
		' this window's library object.
		iID = GetPriceBookID(oWindow.LibraryObject)
		
		' Multiplier for the base charge in the complete-unit and all-panels branch. For example,
		' with a base charge of 50 and the layout answer 4, the base part is 200. With no parent
		' windowset or no such question, the base part is 500.
		dPanelsWide = 10 'Defaulting to the high end
		' Both levels are checked for Nothing, so a window without a parent windowset, or a layout
		' without this question, keeps the default of 10 and does not fail.
		If Not (oWindow.ParentWindowset Is Nothing) Then
			If Not (oWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide") Is Nothing) Then
				dPanelsWide = oWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide").CurrentFloatValue ' Hard Coded
			End If
		End If
		
		oWinList = oWindow.SubUnits.GetByType(WeltaRia.SubUnitTypes.ssutLiftSlide)
		
		
		' Set Variables sizes based on Glass Size from the WINDOW ATTRIBUTES
		If oWindow.glass.Count > 0 Then
			
			' Panel 1
			
			For Each oSU As WeltaRia.Window In oWindow.SubUnits
				If oSU.SubUnitName = "Panel 1" Then
					For Each oGl As WeltaRia.Window In oSU.SubUnits
						If oGl.SubUnitName = "Glass" Then
							For Each oDim As WeltaRia.Dimension In oGl.Dimensions
								If oDim.DisplayName = "Glass Width" Then
									dLSPGlWidth1 = oDim.Value
								End If
							Next
						End If
					Next
				End If
			Next
			
			
			' Same name-based search for the second panel's glass width. Glass is matched by the
			' name "Panel N", while frame sizes later come from the Nth item of the panel list.
			' Index N pairs the two only while the names follow the list order.
			For Each oSU As WeltaRia.Window In oWindow.SubUnits
				If oSU.SubUnitName = "Panel 2" Then
					For Each oGl As WeltaRia.Window In oSU.SubUnits
						If oGl.SubUnitName = "Glass" Then
							For Each oDim As WeltaRia.Dimension In oGl.Dimensions
								If oDim.DisplayName = "Glass Width" Then
									dLSPGlWidth2 = oDim.Value
								End If
							Next
						End If
					Next
				End If
			Next
			
			
			' Same search, third panel's glass width.
			For Each oSU As WeltaRia.Window In oWindow.SubUnits
				If oSU.SubUnitName = "Panel 3" Then
					For Each oGl As WeltaRia.Window In oSU.SubUnits
						If oGl.SubUnitName = "Glass" Then
							For Each oDim As WeltaRia.Dimension In oGl.Dimensions
								If oDim.DisplayName = "Glass Width" Then
									dLSPGlWidth3 = oDim.Value
								End If
							Next
						End If
					Next
				End If
			Next
			
			
			' Same search, fourth panel's glass width.
			For Each oSU As WeltaRia.Window In oWindow.SubUnits
				If oSU.SubUnitName = "Panel 4" Then
					For Each oGl As WeltaRia.Window In oSU.SubUnits
						If oGl.SubUnitName = "Glass" Then
							For Each oDim As WeltaRia.Dimension In oGl.Dimensions
								If oDim.DisplayName = "Glass Width" Then
									dLSPGlWidth4 = oDim.Value
								End If
							Next
						End If
					Next
				End If
			Next
			
			
			' Same search, fifth panel's glass width.
			For Each oSU As WeltaRia.Window In oWindow.SubUnits
				If oSU.SubUnitName = "Panel 5" Then
					For Each oGl As WeltaRia.Window In oSU.SubUnits
						If oGl.SubUnitName = "Glass" Then
							For Each oDim As WeltaRia.Dimension In oGl.Dimensions
								If oDim.DisplayName = "Glass Width" Then
									dLSPGlWidth5 = oDim.Value
								End If
							Next
						End If
					Next
				End If
			Next
			
			
			' Same search, sixth panel's glass width.
			For Each oSU As WeltaRia.Window In oWindow.SubUnits
				If oSU.SubUnitName = "Panel 6" Then
					For Each oGl As WeltaRia.Window In oSU.SubUnits
						If oGl.SubUnitName = "Glass" Then
							For Each oDim As WeltaRia.Dimension In oGl.Dimensions
								If oDim.DisplayName = "Glass Width" Then
									dLSPGlWidth6 = oDim.Value
								End If
							Next
						End If
					Next
				End If
			Next
			
			
			' Same search, seventh panel's glass width.
			For Each oSU As WeltaRia.Window In oWindow.SubUnits
				If oSU.SubUnitName = "Panel 7" Then
					For Each oGl As WeltaRia.Window In oSU.SubUnits
						If oGl.SubUnitName = "Glass" Then
							For Each oDim As WeltaRia.Dimension In oGl.Dimensions
								If oDim.DisplayName = "Glass Width" Then
									dLSPGlWidth7 = oDim.Value
								End If
							Next
						End If
					Next
				End If
			Next
			
			
			' Same search, eighth panel's glass width.
			For Each oSU As WeltaRia.Window In oWindow.SubUnits
				If oSU.SubUnitName = "Panel 8" Then
					For Each oGl As WeltaRia.Window In oSU.SubUnits
						If oGl.SubUnitName = "Glass" Then
							For Each oDim As WeltaRia.Dimension In oGl.Dimensions
								If oDim.DisplayName = "Glass Width" Then
									dLSPGlWidth8 = oDim.Value
								End If
							Next
						End If
					Next
				End If
			Next
			
			
			' Same search, ninth panel's glass width.
			For Each oSU As WeltaRia.Window In oWindow.SubUnits
				If oSU.SubUnitName = "Panel 9" Then
					For Each oGl As WeltaRia.Window In oSU.SubUnits
						If oGl.SubUnitName = "Glass" Then
							For Each oDim As WeltaRia.Dimension In oGl.Dimensions
								If oDim.DisplayName = "Glass Width" Then
									dLSPGlWidth9 = oDim.Value
								End If
							Next
						End If
					Next
				End If
			Next
			
			
			' Same search, tenth panel's glass width. Panels named beyond "Panel 10" are never
			' read.
			For Each oSU As WeltaRia.Window In oWindow.SubUnits
				If oSU.SubUnitName = "Panel 10" Then
					For Each oGl As WeltaRia.Window In oSU.SubUnits
						If oGl.SubUnitName = "Glass" Then
							For Each oDim As WeltaRia.Dimension In oGl.Dimensions
								If oDim.DisplayName = "Glass Width" Then
									dLSPGlWidth10 = oDim.Value
								End If
							Next
						End If
					Next
				End If
			Next
			
			
			
			' The height pass repeats the width pass for each panel name, matching the display
			' name "Glass Height" instead.
			For Each oSU As WeltaRia.Window In oWindow.SubUnits
				If oSU.SubUnitName = "Panel 1" Then
					For Each oGl As WeltaRia.Window In oSU.SubUnits
						If oGl.SubUnitName = "Glass" Then
							For Each oDim As WeltaRia.Dimension In oGl.Dimensions
								If oDim.DisplayName = "Glass Height" Then
									dLSPGlHeight1 = oDim.Value
								End If
							Next
						End If
					Next
				End If
			Next
			
			
			For Each oSU As WeltaRia.Window In oWindow.SubUnits
				If oSU.SubUnitName = "Panel 2" Then
					For Each oGl As WeltaRia.Window In oSU.SubUnits
						If oGl.SubUnitName = "Glass" Then
							For Each oDim As WeltaRia.Dimension In oGl.Dimensions
								If oDim.DisplayName = "Glass Height" Then
									dLSPGlHeight2 = oDim.Value
								End If
							Next
						End If
					Next
				End If
			Next
			
			
			For Each oSU As WeltaRia.Window In oWindow.SubUnits
				If oSU.SubUnitName = "Panel 3" Then
					For Each oGl As WeltaRia.Window In oSU.SubUnits
						If oGl.SubUnitName = "Glass" Then
							For Each oDim As WeltaRia.Dimension In oGl.Dimensions
								If oDim.DisplayName = "Glass Height" Then
									dLSPGlHeight3 = oDim.Value
								End If
							Next
						End If
					Next
				End If
			Next
			
			
			For Each oSU As WeltaRia.Window In oWindow.SubUnits
				If oSU.SubUnitName = "Panel 4" Then
					For Each oGl As WeltaRia.Window In oSU.SubUnits
						If oGl.SubUnitName = "Glass" Then
							For Each oDim As WeltaRia.Dimension In oGl.Dimensions
								If oDim.DisplayName = "Glass Height" Then
									dLSPGlHeight4 = oDim.Value
								End If
							Next
						End If
					Next
				End If
			Next
			
			
			For Each oSU As WeltaRia.Window In oWindow.SubUnits
				If oSU.SubUnitName = "Panel 5" Then
					For Each oGl As WeltaRia.Window In oSU.SubUnits
						If oGl.SubUnitName = "Glass" Then
							For Each oDim As WeltaRia.Dimension In oGl.Dimensions
								If oDim.DisplayName = "Glass Height" Then
									dLSPGlHeight5 = oDim.Value
								End If
							Next
						End If
					Next
				End If
			Next
			
			
			For Each oSU As WeltaRia.Window In oWindow.SubUnits
				If oSU.SubUnitName = "Panel 6" Then
					For Each oGl As WeltaRia.Window In oSU.SubUnits
						If oGl.SubUnitName = "Glass" Then
							For Each oDim As WeltaRia.Dimension In oGl.Dimensions
								If oDim.DisplayName = "Glass Height" Then
									dLSPGlHeight6 = oDim.Value
								End If
							Next
						End If
					Next
				End If
			Next
			
			
			For Each oSU As WeltaRia.Window In oWindow.SubUnits
				If oSU.SubUnitName = "Panel 7" Then
					For Each oGl As WeltaRia.Window In oSU.SubUnits
						If oGl.SubUnitName = "Glass" Then
							For Each oDim As WeltaRia.Dimension In oGl.Dimensions
								If oDim.DisplayName = "Glass Height" Then
									dLSPGlHeight7 = oDim.Value
								End If
							Next
						End If
					Next
				End If
			Next
			
			
			For Each oSU As WeltaRia.Window In oWindow.SubUnits
				If oSU.SubUnitName = "Panel 8" Then
					For Each oGl As WeltaRia.Window In oSU.SubUnits
						If oGl.SubUnitName = "Glass" Then
							For Each oDim As WeltaRia.Dimension In oGl.Dimensions
								If oDim.DisplayName = "Glass Height" Then
									dLSPGlHeight8 = oDim.Value
								End If
							Next
						End If
					Next
				End If
			Next
			
			
			For Each oSU As WeltaRia.Window In oWindow.SubUnits
				If oSU.SubUnitName = "Panel 9" Then
					For Each oGl As WeltaRia.Window In oSU.SubUnits
						If oGl.SubUnitName = "Glass" Then
							For Each oDim As WeltaRia.Dimension In oGl.Dimensions
								If oDim.DisplayName = "Glass Height" Then
									dLSPGlHeight9 = oDim.Value
								End If
							Next
						End If
					Next
				End If
			Next
			
			
			' Last height search. After this, every glass width and height slot is either a found
			' value or 0.
			For Each oSU As WeltaRia.Window In oWindow.SubUnits
				If oSU.SubUnitName = "Panel 10" Then
					For Each oGl As WeltaRia.Window In oSU.SubUnits
						If oGl.SubUnitName = "Glass" Then
							For Each oDim As WeltaRia.Dimension In oGl.Dimensions
								If oDim.DisplayName = "Glass Height" Then
									dLSPGlHeight10 = oDim.Value
								End If
							Next
						End If
					Next
				End If
			Next
			
		End If
		
		
		
		' Panel-type subunits in list order. The list count decides how many area and perimeter
		' slots are filled, and it also gates the complete-unit charges. Items past the tenth are
		' ignored.
		oParentWinList = oWindow.SubUnits.GetByType(WeltaRia.SubUnitTypes.sutPanel)
		
		If oParentWinList.Count > 0 Then
			ParadigmDimWidth1 = oParentWinList.Item(0).Width
			ParadigmDimHeight1 = oParentWinList.Item(0).Height
			' Example: a frame of 36 by 80 gives (36 + 80) * 2 / 12 = 19.33.
			dLSPPerimeter1 = (ParadigmDimWidth1 + ParadigmDimHeight1) * 2 / 12
			' The area is taken only when the first panel exists in the list, even though its
			' glass sizes were found by name. Example: glass of 36 by 80 gives 36 * 80 / 144 = 20.
			dLSPPane1 = dLSPGlWidth1 * dLSPGlHeight1 / 144
		End If
		
		' Each later block repeats the first for the next list position, so with 3 panels only
		' slots 1 to 3 get frame sizes, perimeters and areas.
		If oParentWinList.Count > 1 Then
			ParadigmDimWidth2 = oParentWinList.Item(1).Width
			ParadigmDimHeight2 = oParentWinList.Item(1).Height
			dLSPPerimeter2 = (ParadigmDimWidth2 + ParadigmDimHeight2) * 2 / 12
			dLSPPane2 = dLSPGlWidth2 * dLSPGlHeight2 / 144
		End If
		
		If oParentWinList.Count > 2 Then
			ParadigmDimWidth3 = oParentWinList.Item(2).Width
			ParadigmDimHeight3 = oParentWinList.Item(2).Height
			dLSPPerimeter3 = (ParadigmDimWidth3 + ParadigmDimHeight3) * 2 / 12
			dLSPPane3 = dLSPGlWidth3 * dLSPGlHeight3 / 144
		End If
		
		If oParentWinList.Count > 3 Then
			ParadigmDimWidth4 = oParentWinList.Item(3).Width
			ParadigmDimHeight4 = oParentWinList.Item(3).Height
			dLSPPerimeter4 = (ParadigmDimWidth4 + ParadigmDimHeight4) * 2 / 12
			dLSPPane4 = dLSPGlWidth4 * dLSPGlHeight4 / 144
		End If
		
		If oParentWinList.Count > 4 Then
			ParadigmDimWidth5 = oParentWinList.Item(4).Width
			ParadigmDimHeight5 = oParentWinList.Item(4).Height
			dLSPPerimeter5 = (ParadigmDimWidth5 + ParadigmDimHeight5) * 2 / 12
			dLSPPane5 = dLSPGlWidth5 * dLSPGlHeight5 / 144
		End If
		
		If oParentWinList.Count > 5 Then
			ParadigmDimWidth6 = oParentWinList.Item(5).Width
			ParadigmDimHeight6 = oParentWinList.Item(5).Height
			dLSPPerimeter6 = (ParadigmDimWidth6 + ParadigmDimHeight6) * 2 / 12
			dLSPPane6 = dLSPGlWidth6 * dLSPGlHeight6 / 144
		End If
		
		If oParentWinList.Count > 6 Then
			ParadigmDimWidth7 = oParentWinList.Item(6).Width
			ParadigmDimHeight7 = oParentWinList.Item(6).Height
			dLSPPerimeter7 = (ParadigmDimWidth7 + ParadigmDimHeight7) * 2 / 12
			dLSPPane7 = dLSPGlWidth7 * dLSPGlHeight7 / 144
		End If
		
		If oParentWinList.Count > 7 Then
			ParadigmDimWidth8 = oParentWinList.Item(7).Width
			ParadigmDimHeight8 = oParentWinList.Item(7).Height
			dLSPPerimeter8 = (ParadigmDimWidth8 + ParadigmDimHeight8) * 2 / 12
			dLSPPane8 = dLSPGlWidth8 * dLSPGlHeight8 / 144
		End If
		
		If oParentWinList.Count > 8 Then
			ParadigmDimWidth9 = oParentWinList.Item(8).Width
			ParadigmDimHeight9 = oParentWinList.Item(8).Height
			dLSPPerimeter9 = (ParadigmDimWidth9 + ParadigmDimHeight9) * 2 / 12
			dLSPPane9 = dLSPGlWidth9 * dLSPGlHeight9 / 144
		End If
		
		If oParentWinList.Count > 9 Then
			ParadigmDimWidth10 = oParentWinList.Item(9).Width
			ParadigmDimHeight10 = oParentWinList.Item(9).Height
			dLSPPerimeter10 = (ParadigmDimWidth10 + ParadigmDimHeight10) * 2 / 12
			dLSPPane10 = dLSPGlWidth10 * dLSPGlHeight10 / 144
		End If
		
		
		' The base rate is looked up before dBaseCharge is reused for the glass and PF rates. The
		' base part must therefore be set in the branch below, before the panel blocks overwrite
		' this variable.
		dBaseCharge = DataAccess.LookupPricingAttr("Lift\Slide Panel Base Charge 2017", "0", strWindowsetType, "", iID) 'BP2017LiftSlideBaseCharge
		' A complete unit, or a loose sash with all panels, pays the base rate once per panel
		' wide. Any other loose sash pays it once. The ElseIf keeps these two cases exclusive, so
		' the base charge is never added twice.
		If blIsCompleteUnit Or (blIsLooseSash And blIsSUAll) Then
			dLSPPrice = dBaseCharge * dPanelsWide
		ElseIf blIsLooseSash And Not blIsSUAll Then
			dLSPPrice = dBaseCharge
		End If
		' The first panel has one extra case: a loose sash whose panel list holds exactly one item
		' is charged even without its own flag. VB And/Or evaluate both sides here, which is
		' harmless because every operand is a plain value.
		If (oParentWinList.Count > 0 And blIsCompleteUnit) Or (oParentWinList.Count = 1 And blIsLooseSash) Or (blIsLooseSash And (blIsSU1st Or blIsSUAll)) Then
               ' dBaseCharge now holds the glass rate, then the PF rate two lines later. Each rate
               ' is used immediately, so the reuse is safe only while that order holds.
               dBaseCharge = DataAccess.LookupPricingAttr("Lift\Slide Panel Glass Charge 2017", "0", strWindowsetType, "", iID)
			' Example: area 20 at a glass rate of 5 gives 100.
			dLSPPricePane1 = dLSPPane1 * dBaseCharge
               dBaseCharge = DataAccess.LookupPricingAttr("Lift\Slide Panel PF Charge 2017", "0", strWindowsetType, "", iID)
			' Example: perimeter 19.33 at a PF rate of 3 gives 58.
			dLSPPricePF1 = dLSPPerimeter1 * dBaseCharge
		End If
		' From the second panel on, a complete unit is charged for panel N only when the list has
		' at least N items. A loose sash is charged when it has that panel's flag or the All flag.
		If (oParentWinList.Count > 1 And blIsCompleteUnit) Or (blIsLooseSash And (blIsSU2nd Or blIsSUAll)) Then
               dBaseCharge = DataAccess.LookupPricingAttr("Lift\Slide Panel Glass Charge 2017", "0", strWindowsetType, "", iID)
			dLSPPricePane2 = dLSPPane2 * dBaseCharge
               dBaseCharge = DataAccess.LookupPricingAttr("Lift\Slide Panel PF Charge 2017", "0", strWindowsetType, "", iID)
			dLSPPricePF2 = dLSPPerimeter2 * dBaseCharge			
		End If
		' With a loose sash and the All flag, every block through the tenth is entered. Panels
		' past the list count still have area and perimeter 0, so they add nothing.
		If (oParentWinList.Count > 2 And blIsCompleteUnit) Or (blIsLooseSash And (blIsSU3rd Or blIsSUAll)) Then
               dBaseCharge = DataAccess.LookupPricingAttr("Lift\Slide Panel Glass Charge 2017", "0", strWindowsetType, "", iID)
			dLSPPricePane3 = dLSPPane3 * dBaseCharge
               dBaseCharge = DataAccess.LookupPricingAttr("Lift\Slide Panel PF Charge 2017", "0", strWindowsetType, "", iID)
			dLSPPricePF3 = dLSPPerimeter3 * dBaseCharge
		End If
		' Fourth panel: same rule, using the fourth-panel flag.
		If (oParentWinList.Count > 3 And blIsCompleteUnit) Or (blIsLooseSash And (blIsSU4th Or blIsSUAll)) Then
               dBaseCharge = DataAccess.LookupPricingAttr("Lift\Slide Panel Glass Charge 2017", "0", strWindowsetType, "", iID)
			dLSPPricePane4 = dLSPPane4 * dBaseCharge
               dBaseCharge = DataAccess.LookupPricingAttr("Lift\Slide Panel PF Charge 2017", "0", strWindowsetType, "", iID)
			dLSPPricePF4 = dLSPPerimeter4 * dBaseCharge
		End If
		' Fifth panel: same rule.
		If (oParentWinList.Count > 4 And blIsCompleteUnit) Or (blIsLooseSash And (blIsSU5th Or blIsSUAll)) Then
               dBaseCharge = DataAccess.LookupPricingAttr("Lift\Slide Panel Glass Charge 2017", "0", strWindowsetType, "", iID)
			dLSPPricePane5 = dLSPPane5 * dBaseCharge
               dBaseCharge = DataAccess.LookupPricingAttr("Lift\Slide Panel PF Charge 2017", "0", strWindowsetType, "", iID)
			dLSPPricePF5 = dLSPPerimeter5 * dBaseCharge
		End If
		' Sixth panel: same rule.
		If (oParentWinList.Count > 5 And blIsCompleteUnit) Or (blIsLooseSash And (blIsSU6th Or blIsSUAll)) Then
               dBaseCharge = DataAccess.LookupPricingAttr("Lift\Slide Panel Glass Charge 2017", "0", strWindowsetType, "", iID)
			dLSPPricePane6 = dLSPPane6 * dBaseCharge
               dBaseCharge = DataAccess.LookupPricingAttr("Lift\Slide Panel PF Charge 2017", "0", strWindowsetType, "", iID)
			dLSPPricePF6 = dLSPPerimeter6 * dBaseCharge
		End If
		' Seventh panel: same rule.
		If (oParentWinList.Count > 6 And blIsCompleteUnit) Or (blIsLooseSash And (blIsSU7th Or blIsSUAll)) Then
               dBaseCharge = DataAccess.LookupPricingAttr("Lift\Slide Panel Glass Charge 2017", "0", strWindowsetType, "", iID)
			dLSPPricePane7 = dLSPPane7 * dBaseCharge
               dBaseCharge = DataAccess.LookupPricingAttr("Lift\Slide Panel PF Charge 2017", "0", strWindowsetType, "", iID)
			dLSPPricePF7 = dLSPPerimeter7 * dBaseCharge
		End If
		' Eighth panel: same rule.
		If (oParentWinList.Count > 7 And blIsCompleteUnit) Or (blIsLooseSash And (blIsSU8th Or blIsSUAll)) Then
               dBaseCharge = DataAccess.LookupPricingAttr("Lift\Slide Panel Glass Charge 2017", "0", strWindowsetType, "", iID)
			dLSPPricePane8 = dLSPPane8 * dBaseCharge
               dBaseCharge = DataAccess.LookupPricingAttr("Lift\Slide Panel PF Charge 2017", "0", strWindowsetType, "", iID)
			dLSPPricePF8 = dLSPPerimeter8 * dBaseCharge
		End If
		' Ninth panel: same rule.
		If (oParentWinList.Count > 8 And blIsCompleteUnit) Or (blIsLooseSash And (blIsSU9th Or blIsSUAll)) Then
               dBaseCharge = DataAccess.LookupPricingAttr("Lift\Slide Panel Glass Charge 2017", "0", strWindowsetType, "", iID)
			dLSPPricePane9 = dLSPPane9 * dBaseCharge
               dBaseCharge = DataAccess.LookupPricingAttr("Lift\Slide Panel PF Charge 2017", "0", strWindowsetType, "", iID)
			dLSPPricePF9 = dLSPPerimeter9 * dBaseCharge
		End If
		' Tenth panel: same rule, and it is the last slot. A panel list with more than ten items
		' adds no further charge.
		If (oParentWinList.Count > 9 And blIsCompleteUnit) Or (blIsLooseSash And (blIsSU10th Or blIsSUAll)) Then
               dBaseCharge = DataAccess.LookupPricingAttr("Lift\Slide Panel Glass Charge 2017", "0", strWindowsetType, "", iID)
			dLSPPricePane10 = dLSPPane10 * dBaseCharge
               dBaseCharge = DataAccess.LookupPricingAttr("Lift\Slide Panel PF Charge 2017", "0", strWindowsetType, "", iID)
			dLSPPricePF10 = dLSPPerimeter10 * dBaseCharge
		End If
		
		'Create RowTotal and add to Unit
		dLSPPrice1 = dLSPPricePane1 + dLSPPricePane2 + dLSPPricePane3 + dLSPPricePane4 + dLSPPricePane5 + dLSPPricePane6 + dLSPPricePane7 + dLSPPricePane8 + dLSPPricePane9 + dLSPPricePane10
		' The glass total is rounded upward at a 0.1 step, so for example 123.42 becomes 123.5.
		' Panel charges are summed first and rounded once, not rounded per panel.
		dLSPPrice1 = SharedLibrary.MathHelpers.Round(dLSPPrice1, 0.1, GeneralMath.RoundDirection.Up)
		' Perimeter charges are summed the same way. Unselected panels contribute their initial 0.
		dLSPPrice2 = dLSPPricePF1 + dLSPPricePF2 + dLSPPricePF3 + dLSPPricePF4 + dLSPPricePF5 + dLSPPricePF6 + dLSPPricePF7 + dLSPPricePF8 + dLSPPricePF9 + dLSPPricePF10
		' Rounded upward at a 0.1 step, like the glass total.
		dLSPPrice2 = SharedLibrary.MathHelpers.Round(dLSPPrice2, 0.1, GeneralMath.RoundDirection.Up)
		
		' The base part is added without rounding, so any fraction in the looked-up rate times the
		' panel count carries into the result.
		LiftSlidePanelPrice = dLSPPrice + dLSPPrice2 + dLSPPrice1
		
	End Function


End Class
