' Adds hardware parts to the bill of materials once the common BOM has been calculated. The
' after-calculation handler reads the vinyl status, series name and sliding-patio flag from the
' first window only. It then walks every window and each of that window's multi-level BOM nodes,
' passing each node to a series-specific hardware routine. A separate routine builds a fixed
' table-top parts subassembly and attaches it to the unit assembly it is given.
Option Strict Off
Option Explicit On

Imports WeltaRia
Imports TormeVex
Partial Public Class BillOfMaterials_Hardware_Misc
	Inherits WeltaRia.VSAPKLibrary
	'EXAMPLE
	Function CustomBOMValue_Hardware_Misc(ByVal oWindow As Window, ByVal FunctionName As String, ByVal PartID As Integer, ByVal AssemblyID As Integer) As String
		' Returns "0" whatever function name, part or assembly is passed.
		CustomBOMValue_Hardware_Misc = "0"
	End Function
	Public Sub CSAfterCommonBOMCalculated_Hardware_Misc(ByVal common As WeltaRia.AVSACommon)


		Dim RunWindowBOM As Boolean
		Dim Slab As Object
		Dim bIsVinyl, IsFSCDL_PKFAMILY As Boolean
		Dim sSeries As String
		Dim IsRehauSlidingPatio As Boolean


		' These values come from window 0 and apply to every window in the loop, so an empty
		' Windows collection fails here.
		bIsVinyl = CC_IsVinyl(common.Windows(0))
		Slab = CC_IsUserOnDevServer(common.Windows(0))
		sSeries = common.Windows(0).SeriesName.ToString
		IsRehauSlidingPatio = CC_IsRehauSlidingPatio(common.Windows(0))

		For i = 0 To common.Windows.Count - 1
			RunWindowBOM = CC_RunBOM(common.Windows(i))
			RunWindowBOM = True
			' Windows with another shape get no hardware.
			If CC_IsOtherShape(common.Windows(i)) Then RunWindowBOM = False
			If RunWindowBOM = True Then
				' The chosen routine runs once per BOM node, so a window with three nodes gets
				' three calls.
				For j = 0 To common.Windows(i).MultiLevelBOM.Count - 1
					' Vinyl only steers two series; vinyl units of other series fall through to
					' the later branches.
					If bIsVinyl = True And (sSeries = "Latitude Series" Or sSeries = "Windquest Series") Then
						AddHardwareParts_Vinyl(common.Windows(i), common.Windows(i).MultiLevelBOM(j))
					ElseIf sSeries = "Teutonic Series" Then
						' Either the first window's patio flag or this window's own sliding-door
						' check selects patio door hardware.
						If (CC_IsFSCSlidingDoor(common.Windows(i)) Or IsRehauSlidingPatio) Then
							Hardware_TeutonicForgent_SlidingPatioDoor(common.Windows(i), common.Windows(i).MultiLevelBOM(j))
						Else
							AddHardwareParts_Vinyl_4500Series(common.Windows(i), common.Windows(i).MultiLevelBOM(j))
						End If

					ElseIf sSeries = "Forgent Series" Or (sSeries = "Teutonic Series" AndAlso CC_IsFSCSlidingDoor(common.Windows(i))) Then
						Hardware_Forgent_CasementAwning(common.Windows(i), common.Windows(i).MultiLevelBOM(j))
						Hardware_Forgent_DoubleHungSlidingWindow(common.Windows(i), common.Windows(i).MultiLevelBOM(j))
						Hardware_Forgent_DoubleHungBalances(common.Windows(i), common.Windows(i).MultiLevelBOM(j))
						' This branch also adds patio door hardware when the first window is a
						' sliding patio.
						If (IsRehauSlidingPatio) Then Hardware_TeutonicForgent_SlidingPatioDoor(common.Windows(i), common.Windows(i).MultiLevelBOM(j))
					Else
						' Any series not matched above gets wood product hardware.
						AddHardwareParts_WoodProduct(common.Windows(i), common.Windows(i).MultiLevelBOM(j))
					End If
				Next
			End If

		Next

	End Sub
	Public Sub AddTableTopParts(ByVal SourceWindow As WeltaRia.Window, ByVal oUnitAssembly As MultilevelBom)
		Dim tmpBOM As MultilevelBom
		Dim sequencecode As String
		Dim Instructions As MultilevelBomInstructionList

		tmpBOM = New MultilevelBom("Table Top Parts", 1)
		' The sequence code is computed once and shared by all four parts.
		sequencecode = CustomString("ReturnProductSequenceCodeFrame", SourceWindow.ParentCommon, SourceWindow)
		Instructions = New MultilevelBomInstructionList
		' Only the legs part depends on casement; the fixed quantities are 2 legs, 4 glides, 12
		' screws and 8 T-nuts.
		If (CC_IsCasement(SourceWindow) = True) Then
			Instructions.Add(New MultilevelBomInstruction("Component Part Name", "Legs/Feet"))
			Call CreatePartByLookup(tmpBOM, "Hardware", "BMDIS", "5163930", "Tabletop Legs/Feet CSMT", 2, "", "Legs/Feet", sequencecode, Instructions, Nothing)
		Else
			Instructions.Add(New MultilevelBomInstruction("Component Part Name", "Legs/Feet"))
			Call CreatePartByLookup(tmpBOM, "Hardware", "BMDIS", "5163600", "Tabletop Legs/Feet Others", 2, "", "Legs/Feet", sequencecode, Instructions, Nothing)
		End If

		Instructions.Add(New MultilevelBomInstruction("Component Part Name", "Feet Glides"))
		Call CreatePartByLookup(tmpBOM, "Hardware", "BPK", "5118010", "Tabletop Feet Glides", 4, "", "Feet Glides", sequencecode, Instructions, Nothing)
		Instructions.Add(New MultilevelBomInstruction("Component Part Name", "Leg Screws"))
		Call CreatePartByLookup(tmpBOM, "Hardware", "BFS", "5023990", "Tabletop Leg Screws", 12, "", "Leg Screws", sequencecode, Instructions, Nothing)
		Instructions.Add(New MultilevelBomInstruction("Component Part Name", "T-Nuts"))
		Call CreatePartByLookup(tmpBOM, "Hardware", "BFS", "5009410", "Tabletop T-Nuts", 8, "", "T-Nuts", sequencecode, Instructions, Nothing)

		' The parts are attached as one child node, after all of them have been created.
		Call oUnitAssembly.Add(tmpBOM)
	End Sub

End Class
