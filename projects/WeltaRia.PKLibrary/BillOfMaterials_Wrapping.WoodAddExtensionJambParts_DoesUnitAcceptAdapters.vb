Imports ZALDETIA.Data
Imports ZALDETIA.DataServices
Imports ZALDETIA.FrameDataServices
Imports ZALDETIA.Services
Imports WeltaRia
Imports WeltaRia.Handing
Imports WeltaRia.PKLibrary.CommonConstants
Imports System.Math
Imports System.Object

Partial Public Class BillOfMaterials_Wrapping
    Inherits WeltaRia.VSAPKLibrary

	'-----------------------------------------------------------------------------------------------------------------------
	Private Function WoodAddExtensionJambParts_DoesUnitAcceptAdapters(ByVal oW As WeltaRia.AWindow) As Boolean
		Dim bDoesUnitAcceptAdapters As Boolean = False
		Dim bIsCC As Boolean
		bIsCC = CC_IsComplementaryProducts(oW)
		' Non-complementary VistaLuxe units accept adapters only as casement, awning or direct
		' set. Their transoms fall through to False.
		If (oW.SeriesName = "VistaLuxe Collection") And (bIsCC = False) Then
			If (CC_IsCasement(oW) Or CC_IsAwning(oW) Or CC_IsVistaLuxeDirectSet(oW)) Then bDoesUnitAcceptAdapters = True
		ElseIf (oW.SeriesName = "Ultra Series") Or (oW.SeriesName = "Heritage Series") Or _
			(oW.SeriesName = "Classic Series") Or ((oW.SeriesName = "VistaLuxe Collection") And (bIsCC = True)) Then
			If (CC_IsCasement(oW) Or CC_IsAwning(oW) Or CC_IsCasementAwningPicture(oW) Or CC_IsCasementAwningTransom(oW) Or _
				CC_IsCasementBow(oW) Or CC_IsCasementBay(oW)) Then
				bDoesUnitAcceptAdapters = True
			ElseIf (CC_IsSwingingDoorTransom(oW) Or CC_IsSlidingDoorTransom(oW)) Then
				Dim sUnitModel As String = ""
				Dim sProfile As String = WoodAddExtensionJambParts_GetUnitProfileWithPrefix(oW)
				sUnitModel = GetQuestionCurrentBackEndValue(oW, "Unit", "Model")	'only accepts adapters if it's Crank or Push Out transoms in SH/DSH/SS units
				If (sUnitModel.Contains("Crank Out") = True) Or (sUnitModel.Contains("Push Out") = True) Then bDoesUnitAcceptAdapters = True
				' "MD" and "SPSS" are substring tests on the prefixed profile, so any profile
				' holding those letters accepts adapters, whatever the model.
				If (sProfile.Contains("MD") = True) Then bDoesUnitAcceptAdapters = True		'when we add MDSS & MDHDS to Paradigm, they will accept adapters, too
				If (sProfile.Contains("SPSS") = True) Then bDoesUnitAcceptAdapters = True	'need the sashes when PD connects to process the drops
			End If
		End If
		Return bDoesUnitAcceptAdapters
	End Function
	Private Function WoodAddExtensionJambParts_IsTwoPieceFrame(ByVal oW As WeltaRia.AWindow, ByRef bTwoPieceFrame_ForceIfMull As Boolean) As Boolean
		'Determines whether or not to create two separate XJB & XJS lists out of the single extension jamb list, whenever applicable
		Dim bIsTwoPieceFrame As Boolean = False
		Dim sProfileWithPrefix As String

		' The ByRef flag is reset first so it never keeps a value the caller passed in.
		bTwoPieceFrame_ForceIfMull = False
		If ((oW.SeriesName = "Ultra Series") Or (oW.SeriesName = "Heritage Series") Or (oW.SeriesName = "Classic Series") Or ((oW.SeriesName = "VistaLuxe Collection") And _
			(CC_IsComplementaryProducts(oW) = True))) AndAlso (CC_IsDoubleSingleHungTransom(oW) Or CC_IsSwingingDoorTransom(oW)) Then
			sProfileWithPrefix = WoodAddExtensionJambParts_GetUnitProfileWithPrefix(oW)
			' URDHSS qualifies only when the shape is not RightRadius, and CDHDS only when it has
			' a radius head.
			If (sProfileWithPrefix = "WDHDS") Or _
				(sProfileWithPrefix = "W134SS") Or _
				(sProfileWithPrefix = "UDHDS") Or _
				((sProfileWithPrefix = "URDHSS") And (oW.Shape <> WindowTypes.RightRadius)) Or _
				(sProfileWithPrefix = "C134SS-107") Or _
				((sProfileWithPrefix = "CDHDS") And CC_IsRadiusHead(oW)) Then
				' Only W134SS forces the two-piece frame when mulled, and the other listed
				' profiles still give a two-piece frame without it.
				If (sProfileWithPrefix = "W134SS") Then bTwoPieceFrame_ForceIfMull = True
				bIsTwoPieceFrame = True
			End If
		End If
		Return bIsTwoPieceFrame
	End Function
	Private Function WoodAddExtensionJambParts_ShouldWindowBePartOfXJBList(ByVal oSMG As MullHelpers.SubMullGroup, ByVal oWList As WeltaRia.WindowList, ByVal oW As WeltaRia.Window, ByVal dInteriorMullCasingInfo As Dictionary(Of WeltaRia.Mull, MilenixInteriorMullCasingInfo)) As Boolean
		Dim bShouldWindowBePartOfXJBList As Boolean
		' Individually boxed units never join the XJB list, whatever their neighbours are.
		If WoodAddExtensionJambParts_IsUnitBoxedIndividually(oW) Then Return False
		Dim bGroupContainsVistaLuxeComplementaryProduct As Boolean = False
		' With no sub-mull group the flag stays False, so the full compatibility checks always
		' run.
		If Not (oSMG Is Nothing) Then
			For Each oAW As AWindow In oSMG.WIDs
				If (oAW.SeriesName = "VistaLuxe Collection") And (CC_IsComplementaryProducts(oAW)) Then bGroupContainsVistaLuxeComplementaryProduct = True
			Next
		End If

		'First, determine whether or not oW is a Sliding Door or Sliding Transom:
		Dim bClickedWindowIsSD As Boolean = CC_IsSlidingDoor(oW)
		Dim bClickedWindowIsST As Boolean = CC_IsSlidingDoorTransom(oW)
		Dim bClickedWindowIsED As Boolean = CC_IsExteriorDoor(oW)
		Dim bClickedWindowIsST_Swinging As Boolean = CC_IsSwingingDoorTransom(oW)

		Dim bClickedWindowIsWoodCasementAwning As Boolean = CC_IsAwning(oW)				 '				Boolean	
		Dim bClickedWindowIsWoodCasement As Boolean = CC_IsCasement(oW)					 '				Boolean	
		Dim bClickedWindowIsWoodPicture As Boolean = CC_IsCasementAwningPicture(oW)		 '				Boolean	
		Dim bClickedWindowIsWoodTransom As Boolean = CC_IsCasementAwningTransom(oW)		 '				Boolean	

		'Gathering stuff for oW, here, since it is "constant" for every Right & Top window in the WindowList.
		Dim sClickedUnitModel As String = GetQuestionCurrentBackEndValue(oW, "Unit", "Model")
		Dim sClickedUnitProfile As String = GetQuestionCurrentStringValue(oW, "Unit", "Profile")
		Dim bClickedWindowIsFromVistaLuxeCCSet As Boolean = False
		bClickedWindowIsFromVistaLuxeCCSet = CC_IsComplementaryProducts(oW)

		Dim bCurrentWindowIsFromUltraSeries As Boolean
		Dim bCurrentWindowIsFromVistaLuxeSeries As Boolean
		Dim bCurrentWindowIsFromVivanteSeries As Boolean
		Dim bCurrentWindowIsFromVistaLuxeCCSet As Boolean
		Dim bCurrentWindowIsSD As Boolean
		Dim bCurrentWindowIsST As Boolean
		Dim bCurrentWindowIsED As Boolean
		Dim bCurrentWindowIsST_Swinging As Boolean
		Dim bCurrentWindowIsWoodCasementAwning As Boolean				 '				Boolean	
		Dim bCurrentWindowIsWoodCasement As Boolean						 '				Boolean	
		Dim bCurrentWindowIsWoodPicture As Boolean						 '				Boolean	
		Dim bCurrentWindowIsWoodTransom As Boolean						 '				Boolean	
		Dim sCurrentUnitModel As String
		Dim sCurrentUnitProfile As String
		Dim oMulls As WeltaRia.MullList					 'make sure this windows's Right or Top mulls don't include oW's Left or Bottom mulls:
		Dim oWinToCheck As WeltaRia.Window
		Dim oMullToCheck As WeltaRia.Mull
		Dim sModelType As String

		For Each oWinToCheck In oWList
			bCurrentWindowIsFromUltraSeries = (oWinToCheck.SeriesName = "Ultra Series")
			bCurrentWindowIsFromVistaLuxeSeries = (oWinToCheck.SeriesName = "VistaLuxe Collection")
			bCurrentWindowIsFromVivanteSeries = (oWinToCheck.SeriesName = "Vivante Windows and Doors")
			bCurrentWindowIsFromVistaLuxeCCSet = CC_IsComplementaryProducts(oWinToCheck)

			bCurrentWindowIsSD = CC_IsSlidingDoor(oWinToCheck)
			bCurrentWindowIsST = CC_IsSlidingDoorTransom(oWinToCheck)
			bCurrentWindowIsED = CC_IsExteriorDoor(oWinToCheck)
			bCurrentWindowIsST_Swinging = CC_IsSwingingDoorTransom(oWinToCheck)

			bCurrentWindowIsWoodCasementAwning = CC_IsAwning(oWinToCheck)
			bCurrentWindowIsWoodCasement = CC_IsCasement(oWinToCheck)
			bCurrentWindowIsWoodPicture = CC_IsCasementAwningPicture(oWinToCheck)
			bCurrentWindowIsWoodTransom = CC_IsCasementAwningTransom(oWinToCheck)

			sCurrentUnitModel = GetQuestionCurrentBackEndValue(oWinToCheck, "Unit", "Model")
			sCurrentUnitProfile = GetQuestionCurrentStringValue(oWinToCheck, "Unit", "Profile")

			oMulls = New WeltaRia.MullList
			oMulls.AddRange(ReturnConnectedMulls(oWinToCheck.LeftMulls, oW.RightMulls))
			oMulls.AddRange(ReturnConnectedMulls(oWinToCheck.RightMulls, oW.LeftMulls))
			oMulls.AddRange(ReturnConnectedMulls(oWinToCheck.TopMulls, oW.BottomMulls))
			oMulls.AddRange(ReturnConnectedMulls(oWinToCheck.BottomMulls, oW.TopMulls))
			' The first window that shares a qualifying mull decides the answer, and later windows
			' in oWList are never looked at.
			If oMulls.Count > 0 Then
				'if there is any connecting mulls, then let's make sure we're not adding this window if it shares an interior mull casing, unless it's an NF mull connecting two CC windows or 2 Mainstreet/VLE Ultra windows together:

				For Each oMullToCheck In oMulls
					'check to see that if the oMullToCheck is in the dictionary, and see if it's "Full".  if it is "Full" you have to ignore this window before performing any other check:
					If dInteriorMullCasingInfo.ContainsKey(oMullToCheck) Then
						' A "Full" interior mull casing on any shared mull rules the window out
						' before any series or product check.
						If (dInteriorMullCasingInfo(oMullToCheck).ToString.StartsWith("Full")) Then
							Return False
						End If
					End If
				Next oMullToCheck

				' When the group holds a VistaLuxe complementary product, or the neighbour is
				' Vivante, every compatibility check is skipped and any connected window is
				' accepted.
				If bGroupContainsVistaLuxeComplementaryProduct = False And bCurrentWindowIsFromVivanteSeries = False Then
					'first, make sure the connecting window is from the same "product line" or a CC window if the oWinToCheck is not a CC window (if the oWinToCheck is a CC window, don't
					If bCurrentWindowIsFromVistaLuxeSeries Then
						If (bCurrentWindowIsFromVistaLuxeCCSet = True) And (bClickedWindowIsFromVistaLuxeCCSet = False) Then Return False
					End If

					'double check SD/ST:
					If (bClickedWindowIsSD = True And bCurrentWindowIsSD = False) Or (bClickedWindowIsSD = False And bCurrentWindowIsSD = True) Then Return False
					' Each of these checks needs both windows to agree: one sliding transom joined
					' to a window that is not one gives False either way round.
					If (bClickedWindowIsST = True And bCurrentWindowIsST = False) Or (bClickedWindowIsST = False And bCurrentWindowIsST = True) Then Return False
					If (bClickedWindowIsST = True And bCurrentWindowIsST = True) Then
						' Two sliding transoms must both have, or both lack, "706" in the profile.
						If (sClickedUnitProfile.Contains("706") = True And sCurrentUnitProfile.Contains("706") = False) Or (sClickedUnitProfile.Contains("706") = False And sCurrentUnitProfile.Contains("706") = True) Then Return False
					End If
					'double check ED:
					If (bClickedWindowIsED = True And bCurrentWindowIsED = False) Or (bClickedWindowIsED = False And bCurrentWindowIsED = True) Then Return False
					'		'double check Swinging Doors:
					If (bClickedWindowIsST_Swinging = True And bCurrentWindowIsST_Swinging = False) Or (bClickedWindowIsST_Swinging = False And bCurrentWindowIsST_Swinging = True) Then Return False
					If (bClickedWindowIsST_Swinging = True And bCurrentWindowIsST_Swinging = True) Then
						If (sClickedUnitProfile.Contains("706") = True And sCurrentUnitProfile.Contains("706") = False) Or (sClickedUnitProfile.Contains("706") = False And sCurrentUnitProfile.Contains("706") = True) Then Return False
						If (sClickedUnitProfile.Contains("MD") = True And sCurrentUnitProfile.Contains("MD") = False) Or (sClickedUnitProfile.Contains("MD") = False And sCurrentUnitProfile.Contains("MD") = True) Then Return False
						' Swinging transoms must also agree on the "MD" profile text and on the
						' "Match Traditional Profile" model.
						If (sClickedUnitModel = "Match Traditional Profile" And sCurrentUnitModel <> "Match Traditional Profile") Or (sClickedUnitModel <> "Match Traditional Profile" And sCurrentUnitModel = "Match Traditional Profile") Then Return False
					End If


					'NOTE:  ONLY WORRY ABOUT SHARING A PARTITION WITH COMPATABLE PRODUCTS, AND NOT SHARING A PARTITION WITH ANYTHING ELSE:
					If (bClickedWindowIsWoodCasementAwning Or bClickedWindowIsWoodCasement Or bClickedWindowIsWoodPicture Or bClickedWindowIsWoodTransom) And Not (bCurrentWindowIsWoodCasementAwning Or bCurrentWindowIsWoodCasement Or bCurrentWindowIsWoodPicture Or bCurrentWindowIsWoodTransom) Then Return False
					' A casement-family window shares only with another casement-family window,
					' and a non-casement only with a non-casement.
					If Not (bClickedWindowIsWoodCasementAwning Or bClickedWindowIsWoodCasement Or bClickedWindowIsWoodPicture Or bClickedWindowIsWoodTransom) And (bCurrentWindowIsWoodCasementAwning Or bCurrentWindowIsWoodCasement Or bCurrentWindowIsWoodPicture Or bCurrentWindowIsWoodTransom) Then Return False

					' Transoms are left out of this check, so a casement transom never fails on EP
					' or XL.
					If (bClickedWindowIsWoodCasementAwning Or bClickedWindowIsWoodCasement Or bClickedWindowIsWoodPicture) And (bCurrentWindowIsWoodCasementAwning Or bCurrentWindowIsWoodCasement Or bCurrentWindowIsWoodPicture) Then
						' Contains is a case-sensitive substring test, so any model holding "EP"
						' counts, wherever the letters fall.
						If sClickedUnitModel.Contains("EP") = True And sCurrentUnitModel.Contains("EP") = False Then
							Return False
						ElseIf sClickedUnitModel.Contains("EP") = False And sCurrentUnitModel.Contains("EP") = True Then
							Return False
						End If
						If sClickedUnitModel.Contains("XL") = True And sCurrentUnitModel.Contains("XL") = False Then
							Return False
						ElseIf sClickedUnitModel.Contains("XL") = False And sCurrentUnitModel.Contains("XL") = True Then
							Return False
						End If
					End If

				End If

				'IF GOT THIS FAR, IS OK:
				Return True
			End If

		Next oWinToCheck

		'IF GOT HERE, RETURN FALSE:
		Return False
	End Function

	'-----------------------------------------------------------------------------------------------------------------------
	Private Function GetVistaLuxeConnectionBarbQuantity(ByVal sLength As Single) As Integer
		Dim iQty As Integer = 0
		' Each band includes its upper bound: 16 gives 2, 16.5 gives 3, 40 gives 4, 96 gives 6 and
		' 96.1 gives 7. Zero or a negative length still gives 2.
		Select Case sLength
			Case Is <= 16
				iQty = iQty + 2
			Case Is <= 30
				iQty = iQty + 3
			Case Is <= 54
				iQty = iQty + 4
			Case Is <= 78
				iQty = iQty + 5
			Case Is <= 96
				iQty = iQty + 6
			Case Else
				iQty = iQty + 7
		End Select
		Return iQty

	End Function
	Private Function ReturnConnectedMulls(ByVal oMullList1 As WeltaRia.MullList, ByVal oMullList2 As WeltaRia.MullList) As WeltaRia.MullList
		Dim oConnectedMullList As New WeltaRia.MullList
		Dim oMull1 As WeltaRia.Mull
		Dim oMull2 As WeltaRia.Mull
		For Each oMull1 In oMullList1
			For Each oMull2 In oMullList2
				' Mulls are matched by reference, so a copy of the same mull never counts as
				' shared. A mull listed twice on both sides is added more than once.
				If oMull1 Is oMull2 Then
					If oMull1.MullType = MullTypes.FS_Solid_Mull Or oMull1.MullType = MullTypes.FS_NonSolid_Mull Then oConnectedMullList.Add(oMull1)
				End If
			Next oMull2
		Next oMull1

		'return the list of connected mulls:
		Return oConnectedMullList
	End Function
	Private Shared Function CreateFactoryWindowList(ByVal oW As WeltaRia.AWindow, ByVal oSMG As MullHelpers.SubMullGroup, ByVal oListOfWindowsToCheck As WeltaRia.WindowList) As WeltaRia.WindowList
		Dim oReturnWinList As New WeltaRia.WindowList
		Dim oBuildWinList As New WeltaRia.WindowList

		'Add the original window:
		oBuildWinList.Add(oW)
		If (Not oW Is Nothing) AndAlso (Not oSMG Is Nothing) AndAlso (oSMG.WIDs.Count > 0) Then


			'for performance improvement, going after oListOfWindowsToCheck multiple times instead of everytime going into the original SubMullGroup.  Also, note there could be STILL SOME bad results in the oBuildWinList, but as long as you use oSMG.WIDs to create your oReturnWinList, and return that, you'll be fine, 'cause everytime you enter the "For Each oAW" loop, you'll get closer:
			For iLoopX As Integer = 0 To oListOfWindowsToCheck.Count - 1
				' Each outer pass can only add windows that touch one already in the list, so a
				' chain of N windows needs up to N passes; running Count passes is enough for any
				' chain inside the list.
				For Each oAW As AWindow In oListOfWindowsToCheck
					'it's not in our oBuildWinList yet, otherwise,
					'comparing references of WeltaRia.AWindow objects with " Is ", NOT by value
					Dim bFound As Boolean = False
					For iX As Integer = 0 To oBuildWinList.Count - 1
						If oAW Is CType(oBuildWinList.Item(iX), WeltaRia.AWindow) Then
							bFound = True
							Exit For
						End If
					Next iX
					'if we didn't already have it in our list, check that it's connected mulls on one or more sides are present in our oBuildWinList:
					If bFound = False Then
						For Each oSiblingWindow As WeltaRia.AWindow In oBuildWinList
							'	Sibling would be the window you're checking for and its appropriate side (left/right/top/bottom)

							If Not (VerifyFactoryMull(oAW.LeftMulls, oSiblingWindow.RightMulls)) _
								AndAlso Not (VerifyFactoryMull(oAW.RightMulls, oSiblingWindow.LeftMulls)) _
								AndAlso Not (VerifyFactoryMull(oAW.TopMulls, oSiblingWindow.BottomMulls)) _
								AndAlso Not (VerifyFactoryMull(oAW.BottomMulls, oSiblingWindow.TopMulls)) Then
								Continue For
							End If

							' Leaving right after the Add keeps this loop from carrying on over a
							' list it has just changed.
							oBuildWinList.Add(oAW)
							Exit For 'If we've gotten here, we've found a sibling window, so we can exit the For Each loop
						Next
					End If
				Next
			Next iLoopX

			'Build the return windowlist:
			For Each oAW As AWindow In oSMG.WIDs
				For Each oWin As AWindow In oBuildWinList
					If oAW Is oWin Then oReturnWinList.Add(oWin)
				Next
			Next

		End If
		Return oReturnWinList
	End Function
	Private Shared Function VerifyFactoryMull(ByVal oMullList1 As WeltaRia.MullList, ByVal oMullList2 As WeltaRia.MullList) As Boolean
		'This function checks to see if the mull between the two window is the "Factory" mull.  If it is, this returns
		'True.  If not, it returns false
		For Each oMull1 As WeltaRia.Mull In oMullList1
			For Each oMull2 As WeltaRia.Mull In oMullList2
				If oMull1 Is oMull2 Then
					' Only a solid factory mull counts here, unlike ReturnConnectedMulls, which
					' also accepts FS_NonSolid_Mull.
					If oMull1.MullType = MullTypes.FS_Solid_Mull Then
						Return True
					End If
				End If
			Next
		Next

		Return False

	End Function

End Class
