' Shared Boolean predicates that classify a configured window or door for pricing and option
' rules, and each returns False when given a null window. Each predicate reads one or more of
' these: the window's SeriesName, the name of its parent windowset, the selected options on its
' left or right mulls, a question's current back-end value via GetQuestionCurrentBackEndValue, or
' the IntegrationID codes of the client's groupings. Several first resolve the parent window with
' GetParentWindow, so a child unit is judged by its parent's settings. Higher-level checks build
' on lower ones: the mitered and boxed corner side checks feed CC_IsMiteredCorner and
' CC_IsBoxedCorner, which in turn gate the corner connection type and loose glass checks. No state
' is kept between calls.
Imports System.Data.Odbc
Imports ZALDETIA.Languages.VisualBasic
Imports ZALDETIA.DataLayer

Imports TormeVex
Imports WeltaRia

Imports ZALDETIA.Services

Partial Public Class CSSharedFunctions
	Inherits VSAPKLibrary

	''' <summary>
	''' True only when the parent window is VistaLuxe, is not a complementary product, is not an
	''' exterior door, and passes the dev or test server check. It then also needs the floor sill
	''' answer on the parent's wrapping to name an inswing or outswing sill, and the parent's
	''' vintage to be none of the ten excluded values.
	''' </summary>
	Public Shared Function CC_IsVistaLuxeFloorSillToMatchComplementary(ByVal oWindow As Window) As Boolean
		If IsNothing(oWindow) Then Return False

		'WindowTypeCheck
		Dim oParentWindow As AWindow = GetParentWindow(oWindow)
		' All five flags are computed from the parent window before any is tested, so every check
		' runs even when an earlier one already rules the window out.
		Dim bVistaLuxe As Boolean = CC_IsVistaLuxe(oParentWindow)
		Dim bComplementaryProduct As Boolean = CC_IsComplementaryProducts(oParentWindow)
		Dim bVistaLuxeExteriorDoor As Boolean = CC_IsExteriorDoor(oParentWindow)
		Dim bDevServer As Boolean = CC_IsUserOnDevServer(oParentWindow)
		Dim bTestServer As Boolean = CC_IsUserOnTestServer(oParentWindow)

		' Example: VistaLuxe, not complementary, not an exterior door, with the test server flag
		' True and the dev server flag False, passes this gate. With both server flags False, the
		' method returns False without reading any questions.
		If bVistaLuxe = True And bComplementaryProduct = False And bVistaLuxeExteriorDoor = False And (bDevServer = True Or bTestServer = True) Then

			Dim sOperation As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation")
			Dim sFloorSill As String = GetQuestionCurrentBackEndValue(oParentWindow.ParentWrapping, "Casing-Jambs-Trim", "Floor Sill on Bottommost Window(s)")
			Dim sUnitVintage As String = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Vintage")

			' Contains lets any sill answer holding the word Inswing or Outswing qualify. The
			' vintage must differ from every listed string exactly, so an unlisted or empty
			' vintage passes.
			If (sFloorSill.Contains("Inswing") Or sFloorSill.Contains("Outswing")) And sUnitVintage <> "Pre-#614" And sUnitVintage <> "Pre-#315" And sUnitVintage <> "#315" And sUnitVintage <> "Pre-#1116" And sUnitVintage <> "#1116" And sUnitVintage <> "Pre-#217" And sUnitVintage <> "#217" And sUnitVintage <> "Pre-#618" And sUnitVintage <> "#618" And sUnitVintage <> "#719" Then
				Return True
			End If
		End If
		Return False
	End Function

	''' <summary>
	''' True when the window is both VistaLuxe and complementary, its wrapping's Nailing Fin answer
	''' is anything other than the exact Ultra nail fin value, and it is one of the sliding, door or
	''' transom types tested below.
	''' </summary>
	Public Shared Function CC_IsVistaLuxeComplementaryWithMatchedNailFin(ByVal oWindow As Window) As Boolean
		If IsNothing(oWindow) Then Return False

		Dim bVistaLuxe As Boolean = CC_IsVistaLuxe(oWindow)
		Dim bComplementary As Boolean = CC_IsComplementaryProducts(oWindow)

		If bVistaLuxe = True And bComplementary = True Then
			Dim sNailFin As String = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Nailing Fin")

			If sNailFin <> "Yes, Use Ultra Nail Fin" Then
				' Or does not short-circuit, so all eight type checks run on every call that
				' reaches here; a single True is enough.
				If CC_IsSlidingDoor(oWindow) = True Or CC_IsSlidingDoorTransom(oWindow) = True Or CC_IsExteriorDoor(oWindow) = True Or CC_IsSwingingDoorTransom(oWindow) = True Or _
					CC_IsSingleSliding(oWindow) = True Or CC_IsDoubleSliding(oWindow) = True Or CC_IsTripleSliding(oWindow) = True Or CC_IsQuadSliding(oWindow) = True Then
					Return True
				End If
			End If
		End If
		Return False
	End Function

	''' <summary>
	''' True only for a Vivante series window whose parent windowset name contains Direct Set; a
	''' window with no windowset returns False.
	''' </summary>
	Public Shared Function CC_IsVivanteDirectSet(ByVal oWindow As Window) As Boolean
		If IsNothing(oWindow) Then Return False

		Dim bVivante As Boolean = CC_IsVivante(oWindow)
		If Not IsNothing(oWindow.ParentWindowset) Then
			If bVivante = True And oWindow.ParentWindowset.Name.Contains("Direct Set") Then Return True
		End If

		Return False
	End Function

	''' <summary>
	''' Scans the left mulls of a corner-configuration window and returns True at the first mull
	''' whose selected option's back-end name contains Corner. That substring matches both Mitered
	''' Corner and Boxed Corner. Mulls with no selected option are skipped, and other configurations
	''' return False.
	''' </summary>
	Public Shared Function CC_IsCornerOnLeftSide(ByVal oWindow As Window) As Boolean
		If Not IsNothing(oWindow) Then
			Dim oParentWindow As AWindow = GetParentWindow(oWindow)

			If oWindow.ProductConfiguration = ProductConfigurations.Corner AndAlso oWindow.LeftMulls.Count > 0 Then
				For Each oMull As Mull In oWindow.LeftMulls
					If Not IsNothing(oMull.SelectedMullOption) Then
						If oMull.SelectedMullOption.BackendName.Contains("Corner") Then Return True
					End If
				Next
			End If
		End If
		Return False
	End Function

	''' <summary>
	''' Right-side mirror of CC_IsCornerOnLeftSide, reading RightMulls with the same substring test.
	''' </summary>
	Public Shared Function CC_IsCornerOnRightSide(ByVal oWindow As Window) As Boolean
		If Not IsNothing(oWindow) Then
			Dim oParentWindow As AWindow = GetParentWindow(oWindow)

			If oWindow.ProductConfiguration = ProductConfigurations.Corner AndAlso oWindow.RightMulls.Count > 0 Then
				For Each oMull As Mull In oWindow.RightMulls
					If Not IsNothing(oMull.SelectedMullOption) Then
						If oMull.SelectedMullOption.BackendName.Contains("Corner") Then Return True
					End If
				Next
			End If
		End If
		Return False
	End Function

	''' <summary>
	''' Same left-side scan as CC_IsCornerOnLeftSide, but the matching mull must also be of type
	''' Field, so a corner option on a mull of any other type does not count.
	''' </summary>
	Public Shared Function CC_IsCornerOnLeftSide_FieldMull(ByVal oWindow As Window) As Boolean
		If Not IsNothing(oWindow) Then
			Dim oParentWindow As AWindow = GetParentWindow(oWindow)

			If oWindow.ProductConfiguration = ProductConfigurations.Corner AndAlso oWindow.LeftMulls.Count > 0 Then
				For Each oMull As Mull In oWindow.LeftMulls
					If Not IsNothing(oMull.SelectedMullOption) Then
						If oMull.SelectedMullOption.BackendName.Contains("Corner") AndAlso oMull.MullType = MullTypes.Field Then Return True
					End If
				Next
			End If
		End If
		Return False
	End Function

	''' <summary>
	''' Right-side mirror of CC_IsCornerOnLeftSide_FieldMull.
	''' </summary>
	Public Shared Function CC_IsCornerOnRightSide_FieldMull(ByVal oWindow As Window) As Boolean
		If Not IsNothing(oWindow) Then
			Dim oParentWindow As AWindow = GetParentWindow(oWindow)

			If oWindow.ProductConfiguration = ProductConfigurations.Corner AndAlso oWindow.RightMulls.Count > 0 Then
				For Each oMull As Mull In oWindow.RightMulls
					If Not IsNothing(oMull.SelectedMullOption) Then
						If oMull.SelectedMullOption.BackendName.Contains("Corner") AndAlso oMull.MullType = MullTypes.Field Then Return True
					End If
				Next
			End If
		End If
		Return False
	End Function

	''' <summary>
	''' Unlike the substring test in CC_IsCornerOnLeftSide, this needs the selected option's
	''' back-end name to equal Mitered Corner exactly, so Boxed Corner or any longer name does not
	''' match.
	''' </summary>
	Public Shared Function CC_IsMiteredCornerOnLeftSide(ByVal oWindow As Window) As Boolean
		If Not IsNothing(oWindow) Then
			Dim oParentWindow As AWindow = GetParentWindow(oWindow)
			If oWindow.ProductConfiguration = ProductConfigurations.Corner AndAlso oWindow.LeftMulls.Count > 0 Then
				For Each oMull As Mull In oWindow.LeftMulls
					If Not IsNothing(oMull.SelectedMullOption) Then
						If oMull.SelectedMullOption.BackendName = "Mitered Corner" Then Return True
					End If
				Next
			End If
		End If
		Return False
	End Function

	''' <summary>
	''' Right-side mirror of CC_IsMiteredCornerOnLeftSide.
	''' </summary>
	Public Shared Function CC_IsMiteredCornerOnRightSide(ByVal oWindow As Window) As Boolean
		If Not IsNothing(oWindow) Then
			Dim oParentWindow As AWindow = GetParentWindow(oWindow)
			If oWindow.ProductConfiguration = ProductConfigurations.Corner AndAlso oWindow.RightMulls.Count > 0 Then
				For Each oMull As Mull In oWindow.RightMulls
					If Not IsNothing(oMull.SelectedMullOption) Then
						If oMull.SelectedMullOption.BackendName = "Mitered Corner" Then Return True
					End If
				Next
			End If
		End If
		Return False
	End Function

	Public Shared Function CC_IsMiteredCorner(ByVal oWindow As Window) As Boolean
		If Not IsNothing(oWindow) Then
			Dim oParentWindow As AWindow = GetParentWindow(oWindow)

			' Both sides are tested on the parent window, so a child unit is classified by its
			' parent's mulls; Or evaluates both side checks even when the left one is already
			' True.
			If CC_IsMiteredCornerOnLeftSide(oParentWindow) = True Or CC_IsMiteredCornerOnRightSide(oParentWindow) = True Then Return True
		End If
		Return False
	End Function

	''' <summary>
	''' Exact-match left-side test for the Boxed Corner option, parallel to
	''' CC_IsMiteredCornerOnLeftSide.
	''' </summary>
	Public Shared Function CC_IsBoxedCornerOnLeftSide(ByVal oWindow As Window) As Boolean
		If Not IsNothing(oWindow) Then
			Dim oParentWindow As AWindow = GetParentWindow(oWindow)

			If oWindow.ProductConfiguration = ProductConfigurations.Corner AndAlso oWindow.LeftMulls.Count > 0 Then
				For Each oMull As Mull In oWindow.LeftMulls
					If Not IsNothing(oMull.SelectedMullOption) Then
						If oMull.SelectedMullOption.BackendName = "Boxed Corner" Then Return True
					End If
				Next
			End If
		End If
		Return False
	End Function

	''' <summary>
	''' Right-side mirror of CC_IsBoxedCornerOnLeftSide.
	''' </summary>
	Public Shared Function CC_IsBoxedCornerOnRightSide(ByVal oWindow As Window) As Boolean
		If Not IsNothing(oWindow) Then
			Dim oParentWindow As AWindow = GetParentWindow(oWindow)

			If oWindow.ProductConfiguration = ProductConfigurations.Corner AndAlso oWindow.RightMulls.Count > 0 Then
				For Each oMull As Mull In oWindow.RightMulls
					If Not IsNothing(oMull.SelectedMullOption) Then
						If oMull.SelectedMullOption.BackendName = "Boxed Corner" Then Return True
					End If
				Next
			End If
		End If
		Return False
	End Function

	Public Shared Function CC_IsBoxedCorner(ByVal oWindow As Window) As Boolean
		If Not IsNothing(oWindow) Then
			Dim oParentWindow As AWindow = GetParentWindow(oWindow)

			' Same parent-window resolution as CC_IsMiteredCorner, applied to the boxed corner
			' side checks.
			If CC_IsBoxedCornerOnLeftSide(oParentWindow) = True Or CC_IsBoxedCornerOnRightSide(oParentWindow) = True Then Return True
		End If
		Return False
	End Function

	Public Shared Function CC_IsBoxedCornerMull(ByVal oWindow As Window) As Boolean
		If Not IsNothing(oWindow) Then
			Dim oParentWindow As AWindow = GetParentWindow(oWindow)

			If CC_IsBoxedCorner(oParentWindow) = True Then
				' The connection type is read from the parent's windowset, not from the window
				' itself. It only counts when the dimension exists, has an answer and is visible,
				' so an answer on a hidden dimension gives False.
				Dim oDimension As Dimension = oParentWindow.ParentWindowset.Dimensions("Corner Connection Type")
				If Not IsNothing(oDimension) AndAlso Not IsNothing(oDimension.CurrentAnswer) AndAlso oDimension.Visible Then
					If oDimension.CurrentAnswer.BackendName = "Boxed Corner Mull" Then Return True
				End If
			End If
		End If
		Return False
	End Function

	''' <summary>
	''' Same path as CC_IsBoxedCornerMull, but the connection type answer must be Boxed Corner Post.
	''' </summary>
	Public Shared Function CC_IsBoxedCornerPost(ByVal oWindow As Window) As Boolean
		If Not IsNothing(oWindow) Then
			Dim oParentWindow As AWindow = GetParentWindow(oWindow)

			If CC_IsBoxedCorner(oParentWindow) = True Then
				Dim oDimension As Dimension = oParentWindow.ParentWindowset.Dimensions("Corner Connection Type")
				If Not IsNothing(oDimension) AndAlso Not IsNothing(oDimension.CurrentAnswer) AndAlso oDimension.Visible Then
					If oDimension.CurrentAnswer.BackendName = "Boxed Corner Post" Then Return True
				End If
			End If
		End If
		Return False
	End Function

	''' <summary>
	''' Requires a mitered corner on the parent and a visible Corner Connection Type answer of
	''' Mitered Corner w/ Post. CC_IsMiteredCornerWithoutPost differs only in the expected answer.
	''' </summary>
	Public Shared Function CC_IsMiteredCornerWithPost(ByVal oWindow As Window) As Boolean
		If Not IsNothing(oWindow) Then
			Dim oParentWindow As AWindow = GetParentWindow(oWindow)

			If CC_IsMiteredCorner(oParentWindow) = True Then
				Dim oDimension As Dimension = oParentWindow.ParentWindowset.Dimensions("Corner Connection Type")
				If Not IsNothing(oDimension) AndAlso Not IsNothing(oDimension.CurrentAnswer) AndAlso oDimension.Visible Then
					If oDimension.CurrentAnswer.BackendName = "Mitered Corner w/ Post" Then Return True
				End If
			End If
		End If
		Return False
	End Function

	Public Shared Function CC_IsMiteredCornerWithoutPost(ByVal oWindow As Window) As Boolean
		If Not IsNothing(oWindow) Then
			Dim oParentWindow As AWindow = GetParentWindow(oWindow)

			If CC_IsMiteredCorner(oParentWindow) = True Then
				Dim oDimension As Dimension = oParentWindow.ParentWindowset.Dimensions("Corner Connection Type")
				If Not IsNothing(oDimension) AndAlso Not IsNothing(oDimension.CurrentAnswer) AndAlso oDimension.Visible Then
					If oDimension.CurrentAnswer.BackendName = "Mitered Corner w/o Post" Then Return True
				End If
			End If
		End If
		Return False
	End Function

	''' <summary>
	''' Loose glass needs three things: a mitered corner or a boxed corner post, a corner option on
	''' a field mull on either side, and a glass answer that is non-empty and does not contain No
	''' Glass.
	''' </summary>
	Public Shared Function CC_IsCornerUnitWithLooseGlass(ByVal oWindow As Window) As Boolean
		If Not IsNothing(oWindow) Then
			Dim oParentWindow As AWindow = GetParentWindow(oWindow)
			Dim sGlass As String = GetQuestionCurrentBackEndValue(oParentWindow, "Glass", "Glass")

			If (CC_IsMiteredCorner(oParentWindow) = True OrElse CC_IsBoxedCornerPost(oParentWindow) = True) AndAlso (CC_IsCornerOnLeftSide_FieldMull(oParentWindow) = True OrElse CC_IsCornerOnRightSide_FieldMull(oParentWindow) = True) Then
				' Example: a mitered corner with a field corner mull on the left and any non-empty
				' glass answer lacking No Glass returns True. An empty answer, or one containing
				' No Glass, returns False.
				If sGlass.Contains("No Glass") = False And sGlass <> "" Then Return True
			End If
		End If
		Return False
	End Function

	Public Shared Function CC_IsTransom(ByVal oWindow As Window) As Boolean
		' AndAlso stops before reading Name when the windowset is missing. The test is a substring
		' match, so any windowset name containing Transom qualifies; CC_IsPicture and CC_IsStudio
		' follow the same pattern.
		If Not (IsNothing(oWindow)) AndAlso Not (IsNothing(oWindow.ParentWindowset)) AndAlso oWindow.ParentWindowset.Name.Contains("Transom") Then Return True
		Return False
	End Function

	Public Shared Function CC_IsPicture(ByVal oWindow As Window) As Boolean
		If Not (IsNothing(oWindow)) AndAlso Not (IsNothing(oWindow.ParentWindowset)) AndAlso oWindow.ParentWindowset.Name.Contains("Picture") Then Return True
		Return False
	End Function

	Public Shared Function CC_IsStudio(ByVal oWindow As Window) As Boolean
		If Not (IsNothing(oWindow)) AndAlso Not (IsNothing(oWindow.ParentWindowset)) AndAlso oWindow.ParentWindowset.Name.Contains("Studio") Then Return True
		Return False
	End Function

	''' <summary>
	''' Series checks compare SeriesName to one exact string; anything else, including an empty
	''' name, returns False.
	''' </summary>
	Public Shared Function CC_IsClassic(ByVal oWindow As Window) As Boolean
		If Not IsNothing(oWindow) Then
			Select Case oWindow.SeriesName
				Case "Classic Series"
					Return True
			End Select
		End If
		Return False
	End Function

	Public Shared Function CC_IsHeritage(ByVal oWindow As Window) As Boolean
		If Not IsNothing(oWindow) Then
			Select Case oWindow.SeriesName
				Case "Heritage Series"
					Return True
			End Select
		End If
		Return False
	End Function

	Public Shared Function CC_IsVivante(ByVal oWindow As Window) As Boolean
		If Not IsNothing(oWindow) Then
			Select Case oWindow.SeriesName
				Case "Vivante Windows and Doors"
					Return True
			End Select
		End If
		Return False
	End Function

	''' <summary>
	''' True only when the Unit Model answer equals the replacement sash value exactly; the doubled
	''' quote inside the literal is the VB escape for one quote character.
	''' </summary>
	Public Shared Function CC_IsBarnSash(ByVal oWindow As Window) As Boolean
		If Not IsNothing(oWindow) AndAlso GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model") = "Replacement : 1 7/16"" Sash" Then Return True
		Return False
	End Function

	''' <summary>
	''' Returns True at the first client grouping whose IntegrationID equals the code exactly. A
	''' window without client info or groupings, or with an empty grouping list, returns False. The
	''' next three functions work the same way with their own codes.
	''' </summary>
	Public Shared Function CC_NoChargeMillPDLSpacers(ByVal oWindow As Window) As Boolean
		If Not IsNothing(oWindow) AndAlso Not IsNothing(oWindow.clientInfo) AndAlso Not IsNothing(oWindow.clientInfo.Groupings) Then
			For Each oGrouping As CommonLibrary.ClientGrouping In oWindow.clientInfo.Groupings
				If oGrouping.IntegrationID = "MFIS" Then Return True
			Next
		End If
		Return False
	End Function

	Public Shared Function CC_NoPartsPickingCharge(ByVal oWindow As Window) As Boolean
		If Not IsNothing(oWindow) AndAlso Not IsNothing(oWindow.clientInfo) AndAlso Not IsNothing(oWindow.clientInfo.Groupings) Then
			For Each oGrouping As CommonLibrary.ClientGrouping In oWindow.clientInfo.Groupings
				If oGrouping.IntegrationID = "PNPC" Then Return True
			Next
		End If
		Return False
	End Function

	Public Shared Function CC_VistaLuxeReducedLeadTime(ByVal oWindow As Window) As Boolean
		If Not IsNothing(oWindow) AndAlso Not IsNothing(oWindow.clientInfo) AndAlso Not IsNothing(oWindow.clientInfo.Groupings) Then
			For Each oGrouping As CommonLibrary.ClientGrouping In oWindow.clientInfo.Groupings
				If oGrouping.IntegrationID = "VLLT" Then Return True
			Next
		End If
		Return False
	End Function

	Public Shared Function CC_Is54Internal(ByVal oWindow As Window) As Boolean
		If Not IsNothing(oWindow) AndAlso Not IsNothing(oWindow.clientInfo) AndAlso Not IsNothing(oWindow.clientInfo.Groupings) Then
			For Each oGrouping As CommonLibrary.ClientGrouping In oWindow.clientInfo.Groupings
				If oGrouping.IntegrationID = "54INT" Then Return True
			Next
		End If
		Return False
	End Function

	''' <summary>
	''' Applies only for a client with a PCSE grouping, and only to a window without a parent
	''' window. The first PCSE grouping decides the result: True via PrintOnlyService when a rule
	''' below matches, False otherwise.
	''' </summary>
	Public Shared Function CC_PrimedCSSashEdges(ByVal oWindow As Window) As Boolean
		If Not IsNothing(oWindow) AndAlso Not IsNothing(oWindow.clientInfo) AndAlso Not IsNothing(oWindow.clientInfo.Groupings) Then
			For Each oGrouping As CommonLibrary.ClientGrouping In oWindow.clientInfo.Groupings
				If oGrouping.IntegrationID = "PCSE" Then
					' Exit Function returns the Boolean default False, so a window that has a
					' parent window never qualifies.
					If Not IsNothing(oWindow.ParentWindow) Then Exit Function

					Dim sSeries As String = oWindow.SeriesName
					Dim bIsCasement As Boolean = CC_IsCasement(oWindow)
					Dim bIsAwning As Boolean = CC_IsAwning(oWindow)
					Dim bIsCasementAwningPicture As Boolean = CC_IsCasementAwningPicture(oWindow)
					Dim bIsCasementAwningTransom As Boolean = CC_IsCasementAwningTransom(oWindow)
					Dim bIsSwingingDoorTransom As Boolean = CC_IsSwingingDoorTransom(oWindow)
					Dim bIsSlidingDoorTransom As Boolean = CC_IsSlidingDoorTransom(oWindow)
					Dim sHing As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging")
					Dim sUnitType As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type")
					Dim sFrameType As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Type")
					Dim sExtModel As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model")
					Dim sExtSashFinish As String = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Sash Finish")

					' Every route to True needs one of these three series, a unit type of Complete
					' Unit or Sash Only, and an Interior Sash Finish answer of Unfinished.
					If sSeries = "Heritage Series" Or sSeries = "Classic Series" Or sSeries = "Ultra Series" Then
						If sUnitType = "Complete Unit" Or sUnitType = "Sash Only" Then
							If sExtSashFinish = "Unfinished" Then
								' Example: a Heritage Series casement that is a Complete Unit,
								' Unfinished, with hinging S jumps to True here. The same unit
								' with another hinging value falls through to the next two rules.
								If (bIsCasement Or bIsAwning) And sHing = "S" Then GoTo PrintOnlyService
								If bIsCasementAwningPicture Then GoTo PrintOnlyService
								' Not binds tighter than And, so the frame type must lack Direct
								' Set. In addition, the unit must be either a casement-awning
								' transom, or a swinging or sliding door transom whose model
								' contains Push Out or Crank Out.
								If Not sFrameType.Contains("Direct Set") And (bIsCasementAwningTransom Or ((bIsSwingingDoorTransom Or bIsSlidingDoorTransom) And (sExtModel.Contains("Push Out") Or sExtModel.Contains("Crank Out")))) Then GoTo PrintOnlyService
							End If
						End If
					End If

					' Reached when the first PCSE grouping fails every rule; later groupings are
					' not examined.
					Return False
				End If
			Next
		End If
		Return False

' Shared target of the three GoTo jumps above. Only they reach it, since every other path returns
' earlier.
PrintOnlyService:
		Return True
	End Function
End Class
