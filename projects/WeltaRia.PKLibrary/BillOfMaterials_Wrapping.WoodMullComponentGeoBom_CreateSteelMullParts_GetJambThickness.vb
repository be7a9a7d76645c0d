' Computes the jamb thickness, in inches, used when building steel mull parts next to a window,
' and narrows two mull lists to the steel stiffener mulls they share. The thickness function first
' classifies the window with the CC_Is predicates and reads several unit answers plus the parent
' wrapping's jamb depth. It then walks one ordered If/ElseIf chain that picks a fixed value by
' product type, series, frame model and mull side. The list function is independent of it and
' keeps mulls present in both lists by object identity.
Option Strict Off
Option Explicit On

Imports System.Math
Imports ZALDETIA.Components.Utils
Imports ZALDETIA.Components.XmlMgt
Imports ZALDETIA.ComponentLibraries
Imports WeltaRia.PKLibrary.CSSharedFunctions
Imports WeltaRia.PKLibrary.CommonConstants
Partial Public Class BillOfMaterials_Wrapping
	Inherits VSAPKLibrary

#Region "GeometricBom Routines"

#Region "Lib3 Version Only"

	''' <summary>
	'''     This function returns jamb hook depth of Hook Stiffener Mull.
	''' </summary>
	''' <param name="oMull"> The Hook Stiffener mull windows to check. Mainly use oMull.SelectedMullOption.BackendName = Hook Stiffener occurance for Lib3 version </param>
	''' <param name="oWindow"> The current occurrence in the loop. </param>
	''' <param name="strWhichSide"> The side to check. </param>
	''' <returns>The jamb hook depth of Hook Stiffener Mull.</returns>
	''' <remarks>   2/16/2015. Need to review Lib2 and Lib3 series version for Match Outswing Door Profile for proper hook length on out swing doors. Need to be determine where Lib3 series need extra different since Ultra use 1-1/8 but Sentinel use 1-3/16 </remarks>
	Private Function WoodMullComponentGeoBom_CreateSteelMullParts_GetJambThickness(ByVal oMull As Mull, ByVal oWindow As AWindow, ByVal strWhichSide As String, ByVal strWhichScrew As String) As Single

		#If CONFIG = "Debug" Then
			Call DebugThis()
		#End If

		Dim WinIsDoubleSingleHungTransom As Boolean = False
		Dim WinIsDoubleSingleHungStudio As Boolean = False
		Dim WinIsDoubleHung As Boolean = False
		Dim WinIsSingleHung As Boolean = False
		Dim WinIsDoubleSlider As Boolean = False
		Dim WinIsTripleSlider As Boolean = False
		Dim WinIsAwning As Boolean = False
		Dim WinIsCasementAwningPicture As Boolean = False
		Dim WinIsCasementAwningTransom As Boolean = False
		Dim WinIsCasement As Boolean = False
		Dim WinIsSlidingDoor As Boolean = False
		Dim WinIsSlidingDoorTransom As Boolean = False
		Dim WinIsComplementaryProducts As Boolean = False
		Dim WinIsExteriorDoor As Boolean = False
		Dim WinIsSwingingDoorTransom As Boolean = False
		Dim WinIsVistaLuxeDirectSet As Boolean = False
		Dim WinIsVistaLuxeCasementAwningDirectSet As Boolean = False
		Dim WinSeriesName As String = ""
		Dim strSLTFrameThickness As String = ""
		Dim strOperation As String = ""
		Dim WinHingeDirection As String = ""
		Dim WinDrFrameType As String = ""
		Dim SDrSLTFrameType As String = ""
		Dim strFrameModel As String = ""
		Dim strJambDepth As String = ""
		' Sentinel returned unchanged when no branch matches, for example an exterior door whose
		' Operation answer is neither "Outswing" nor "Inswing".
		Dim sngJambThickness As Single = -999

		WinSeriesName = oWindow.SeriesName

		'Figure out what kind of unit we are working with.
		WinIsComplementaryProducts = CC_IsComplementaryProducts(oWindow)
		WinIsCasement = CC_IsCasement(oWindow)
		WinIsAwning = CC_IsAwning(oWindow)
		WinIsCasementAwningPicture = CC_IsCasementAwningPicture(oWindow)
		WinIsCasementAwningTransom = CC_IsCasementAwningTransom(oWindow)
		WinIsDoubleHung = CC_IsDoubleHung(oWindow)
		WinIsSingleHung = CC_IsSingleHung(oWindow)
		WinIsDoubleSingleHungStudio = CC_IsDoubleSingleHungStudio(oWindow)
		WinIsDoubleSingleHungTransom = CC_IsDoubleSingleHungTransom(oWindow)
		WinIsDoubleSlider = CC_IsDoubleSlider(oWindow)
		WinIsTripleSlider = CC_IsTripleSlider(oWindow)
		WinIsExteriorDoor = CC_IsExteriorDoor(oWindow)
		WinIsSwingingDoorTransom = CC_IsSwingingDoorTransom(oWindow)
		WinIsSlidingDoor = CC_IsSlidingDoor(oWindow)
		WinIsSlidingDoorTransom = CC_IsSlidingDoorTransom(oWindow)
		WinIsVistaLuxeDirectSet = CC_IsVistaLuxeDirectSet(oWindow)
		WinIsVistaLuxeCasementAwningDirectSet = CC_IsVistaLuxeCasementAwningDirectSet(oWindow)

		'get the door hinging direction
		WinHingeDirection = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")

		'get the frame type

		WinDrFrameType = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Type", True, "")
		strOperation = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation", True, "")


		SDrSLTFrameType = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sidelite Operation", True, "")
		strFrameModel = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
		strSLTFrameThickness = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Thickness", True, "")
		' Jamb depth comes from the parent wrapping's Casing-Jambs-Trim section, not from the
		' unit. It only matters in the inswing fixed-light case below.
		strJambDepth = CommonConstants.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True, "")

		Dim sngJambDepth As Single = 0
		sngJambDepth = CommonConstants.Frac2Num(strJambDepth)

		' VistaLuxe units are tested first, so VistaLuxe doors and transoms never reach the
		' general door, transom or sash branches further down.
		If WinSeriesName = "VistaLuxe Collection" And Not WinIsComplementaryProducts Then
			' And binds tighter than Or, so the Direct Set exclusion applies only to swinging door
			' transoms. An exterior door enters this branch whatever its frame type.
			If WinIsExteriorDoor = True Or WinIsSwingingDoorTransom = True And (WinDrFrameType <> "Direct Set") Then

				' Outswing doors and fixed direct-set sidelites get 0.619; every other door or
				' transom reaching here gets 0.659.
				If strOperation = "Outswing" Or SDrSLTFrameType = "Fixed - Direct Set" Then
					sngJambThickness = 0.619
				Else
					sngJambThickness = 0.659
				End If
			ElseIf WinIsVistaLuxeDirectSet Or WinIsVistaLuxeCasementAwningDirectSet Then 'this is assuming that mulled vistaluxe exterior won't reach jamb constraint
				sngJambThickness = 0.609375
			Else
				sngJambThickness = 0.875                                                    'Should be the Maximum possible thickness. Any exeptions should be handled (probably have to be made manually)
			End If
		ElseIf WinIsSlidingDoor Or ((WinIsSlidingDoorTransom Or WinIsSwingingDoorTransom) And (strFrameModel = "Match Sliding Door Profile" Or strFrameModel = "Match Outswing Door Profile" Or strFrameModel = "Match Crank Out Profile" Or strFrameModel = "Match Push Out Profile")) Then
			sngJambThickness = 1.0625
		ElseIf WinIsDoubleHung Or WinIsSingleHung Or WinIsDoubleSlider Or WinIsTripleSlider Or WinIsDoubleSingleHungStudio Then
			sngJambThickness = 0.75
			' Only the bottom side differs, for example a single hung measured on "Bottom" returns
			' 1.25 instead of 0.75.
			If strWhichSide = "Bottom" Then
				sngJambThickness = 1.25
			End If
		ElseIf WinIsDoubleSingleHungTransom Or (WinIsSwingingDoorTransom And strFrameModel = "Match Traditional Profile") Then
			'added Swinging Transoms on 4/7/2014 for CKTrac228902
			sngJambThickness = 0.6875

		ElseIf WinIsCasementAwningTransom = True Then
			' The EP crank-out sash-set case is checked before the series test, so it wins even
			' for Ultra Series.
			If strFrameModel = "Match EP Crank Out Profile" And WinDrFrameType = "Sash Set" Then
				sngJambThickness = 1.4375
			ElseIf WinSeriesName = "Ultra Series" Then
				sngJambThickness = 1.125
			Else
				sngJambThickness = 1.0625
			End If

		ElseIf WinIsCasement = True Or WinIsAwning = True Or WinIsCasementAwningPicture = True Then
			If WinSeriesName = "Ultra Series" Then
				sngJambThickness = 1.125    '1 1/8" thick
				' For Ultra Series, top and bottom sides always get 1.4375. Left and right get it
				' only with the "EP Crank Out" model and otherwise stay at 1.125.
				If strFrameModel = "EP Crank Out" Or (strWhichSide = "Top" Or strWhichSide = "Bottom") Then
					sngJambThickness = 1.4375    '1 7/16" thick
				End If
			Else
				sngJambThickness = 1.0625          'no longer HalfJamDepth
				' Non-Ultra casements and awnings use 1.4375 only on the bottom side.
				If strWhichSide = "Bottom" Then
					sngJambThickness = 1.4375
				End If
			End If
		ElseIf WinIsExteriorDoor Or (WinIsSwingingDoorTransom And strFrameModel = "Match Inswing Door Profile") Then
			' Outswing doors take a flat value. Inswing doors start at 0.75 and may be reduced or
			' increased by what sits on the requested side of the mull.
			If strOperation = "Outswing" Then
				sngJambThickness = 0.8125
			ElseIf strOperation = "Inswing" Then
				sngJambThickness = 0.75
				Dim oWinList As New WindowList
				' Any side string other than these four leaves the list empty, so no fixed light
				' is found and 0.75 is kept.
				Select Case strWhichSide
					Case "Top"
						Call oWinList.AddRange(oMull.TopWindows)
					Case "Bottom"
						Call oWinList.AddRange(oMull.BottomWindows)
					Case "Left"
						Call oWinList.AddRange(oMull.LeftWindows)
					Case "Right"
						Call oWinList.AddRange(oMull.RightWindows)
				End Select
				Dim blWinSetContainsFixedLight As Boolean = False
				' Any neighbour that is not an exterior door counts as a fixed light, and the scan
				' stops at the first one.
				For Each oWinListItem As AWindow In oWinList
					If Not CC_IsExteriorDoor(oWinListItem) Then
						blWinSetContainsFixedLight = True : Exit For
					End If
				Next
				If blWinSetContainsFixedLight Then
					If WinSeriesName = "Heritage Series" Then
						sngJambThickness = 0.9375
					Else
						' The comparison is strict, so a jamb depth of exactly 6.5625 keeps 0.75
						' and only deeper jambs drop to 0.71875.
						If sngJambDepth > 6.5625 Then
							sngJambThickness = 0.71875
						End If
					End If
				End If
			End If
		End If

		Return sngJambThickness
	End Function


	''' <summary>
	''' Intersects the two lists with a nested loop, so the cost grows with the product of their
	''' sizes.
	''' </summary>
	Private Function WoodMullComponentGeoBom_CreateSteelMullParts_ReturnConnectedSteelMulls(ByVal oMullList1 As MullList, ByVal oMullList2 As MullList) As MullList

		#If CONFIG = "Debug" Then
			Call DebugThis()
		#End If

		Dim oFilteredMulls As New MullList

		For Each oMull1 As Mull In oMullList1
			For Each oMull2 As Mull In oMullList2

				' Is compares references, so equal but distinct Mull objects do not match. A mull
				' listed twice in either list is added once per matching pair, giving duplicates
				' in the result.
				If oMull1 Is oMull2 AndAlso oMull1.MullType <> MullTypes.Undefined Then
					' AndAlso short-circuits, so BackendName is read only when a mull option is
					' selected.
					If oMull1.SelectedMullOption IsNot Nothing AndAlso oMull1.SelectedMullOption.BackendName = "Steel Stiffener" Then
						oFilteredMulls.Add(oMull1)
					End If
				End If
			Next
		Next

		Return oFilteredMulls

	End Function


#End Region

#End Region

End Class
