' Works out, for one window, bottom-sill conditions that the caller receives through ByRef flags:
' whether exterior casing is chosen, whether a side mull starts at or below the window's bottom,
' and whether a loose accessory groove filler applies on each side. Casing comes from the
' wrapping's back-end answer, mull positions come from the window's own side mulls, and the filler
' flags come from the horizontal mulls of its sub mull group. Each flag is reset to False before
' it is worked out.
Imports WeltaRia.PKLibrary.BillOfMaterialsHelpers
Imports WeltaRia.PKLibrary.CollectionAndManipulationRoutines

Partial Public Class BillOfMaterials_Frame_Sash
	Inherits WeltaRia.VSAPKLibrary

	Public Sub GetUltraDHBeveledSillHelpers(ByVal oWindow As WeltaRia.AWindow, ByRef bIsCasing As Boolean, _
											ByRef bIsMullAtBottom_Left As Boolean, ByRef bIsMullAtBottom_Right As Boolean, _
											ByRef bIsLooseAccessoryGrooveFiller_Left As Boolean, ByRef bIsLooseAccessoryGrooveFiller_Right As Boolean)
		Dim oSMG As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(oWindow)

		'10/15/2007 bug 5341, 5388
		Dim oWrapping As WeltaRia.VSAWrapping = oWindow.ParentWrapping

		Dim strSeriesType As String = "Casing-Jambs-Trim"
		Dim strKey As String = "Exterior Casing/Accessories"
		Dim bShowMessage As Boolean = True
		Dim strReturn As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWrapping, strSeriesType, strKey, bShowMessage, "")
		' Any answer other than "No Casing" or an empty string counts as casing.
		bIsCasing = False
		If strReturn <> "No Casing" _
			And strReturn <> "" Then bIsCasing = True

		bIsMullAtBottom_Left = False
		bIsMullAtBottom_Right = False

		Dim oMull As WeltaRia.Mull
		' A None-type mull ends the scan. A mull counts as at the bottom when its StartY equals
		' the window's within SinglesAreEqual or lies below it; for example, a mull StartY of 0
		' against a window StartY of 10 sets the flag.
		For Each oMull In oWindow.LeftMulls	   'bug#5804
			If oMull.MullType = MullTypes.None Then Exit For
			If SinglesAreEqual(oMull.StartY, oWindow.StartY) Or oMull.StartY < oWindow.StartY Then
				bIsMullAtBottom_Left = True
			End If
		Next

		For Each oMull In oWindow.RightMulls	  'bug#5804
			If oMull.MullType = MullTypes.None Then Exit For
			If SinglesAreEqual(oMull.StartY, oWindow.StartY) Or oMull.StartY < oWindow.StartY Then
				bIsMullAtBottom_Right = True
			End If
		Next

		'bug 5709
		bIsLooseAccessoryGrooveFiller_Left = False
		bIsLooseAccessoryGrooveFiller_Right = False

		' Filler flags are worked out only for an Ultra Series window whose answer is exactly "No
		' Casing"; an empty answer leaves them False.
		If Not oSMG Is Nothing Then  ' bug 5737
			If oWindow.SeriesName = "Ultra Series" _
				And strReturn = "No Casing" Then

				For Each oMull In oSMG.Mulls
					If oMull.MullType = MullTypes.None Then Exit For
					Dim oWindows As New WeltaRia.WindowList
					If oMull.MullOrientation = MullOrientations.Horizontal Then
						If oMull.Height > 0 Then
							oWindows.AddRange(oMull.TopWindows)
							oWindows.AddRange(oMull.BottomWindows)
							Dim oAwindow As WeltaRia.AWindow
							For Each oAwindow In oWindows
								Dim bIsMullLeft As Boolean = False
								Dim oMullLeft As WeltaRia.Mull
								' Any top or bottom window of a horizontal mull with height that
								' has no real mull on this side turns the filler flag on.
								For Each oMullLeft In oAwindow.LeftMulls
									If oMullLeft.MullType = MullTypes.None Then Exit For
									bIsMullLeft = True
								Next
								If Not bIsMullLeft Then
									bIsLooseAccessoryGrooveFiller_Left = True
								End If

								Dim bIsMullRight As Boolean = False
								Dim oMullRight As WeltaRia.Mull
								For Each oMullRight In oAwindow.RightMulls
									If oMullRight.MullType = MullTypes.None Then Exit For
									bIsMullRight = True
								Next
								If Not bIsMullRight Then
									bIsLooseAccessoryGrooveFiller_Right = True
								End If

							Next
						End If
					End If
				Next

				' Unless bIsDependent_Single is set, a real mull on this window's own side cancels
				' the filler.
				If bIsLooseAccessoryGrooveFiller_Left Then
					If Not bIsDependent_Single Then
						Dim oMullLeft As WeltaRia.Mull
						For Each oMullLeft In oWindow.LeftMulls
							If oMullLeft.MullType = MullTypes.None Then Exit For
							bIsLooseAccessoryGrooveFiller_Left = False
						Next
					End If
				End If

				If bIsLooseAccessoryGrooveFiller_Right Then
					If Not bIsDependent_Single Then
						Dim oMullRight As WeltaRia.Mull
						For Each oMullRight In oWindow.RightMulls
							If oMullRight.MullType = MullTypes.None Then Exit For
							bIsLooseAccessoryGrooveFiller_Right = False
						Next
					End If
				End If
			End If
		End If

	End Sub

End Class
