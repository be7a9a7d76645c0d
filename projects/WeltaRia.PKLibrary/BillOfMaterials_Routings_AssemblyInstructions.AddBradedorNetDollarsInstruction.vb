' Adds bill-of-materials instructions and routing codes for finishing and paint-shop processing.
' The paint-shop entry points run one per-assembly routine over the shared multilevel BOM using
' the first window, then over each window's own BOM. The Fort Collins routine recurses through
' child assemblies. A helper builds a comma-separated vendor color code list from a color-code
' table lookup.
Imports Microsoft.Win32
Imports TormeVex.BillOfMaterials
Imports System.Xml.XPath
Imports System.Data.OleDb
Imports TormeVex
Imports TormeVex.SharedFunctions
Imports ZALDETIA.DataAccessInterface.SharedFunctions
Imports WeltaRia.WindowClassLibrary
Imports TormeVex.Debugging
Imports TormeVex.ASDebug
Imports ZALDETIA.DataAccessInterface.ParadigmPlusOleDb.SharedFunctions
Imports VB = Microsoft.VisualBasic

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits VSAPKLibrary

	''' <summary>
	''' Stops at the first assembly named "Unit" in any window, so at most one net dollars
	''' instruction is added, carrying the current dealer price.
	''' </summary>
	Private Sub AddBradedorNetDollarsInstruction(ByVal Common As VSACommon, ByVal oSMG As MullHelpers.SubMullGroup)
		For i As Integer = 0 To Common.Windows.Count - 1
			For Each Mull As MultilevelBom In Common.Windows(i).MultiLevelBOM
				If Mull.Name = "Unit" Then
					Dim InsValue As Single = Common.CurrentCPDealerPrice
					Dim Instruction As New MultilevelBomInstruction("Bradedor Net Dollars", InsValue)
					Mull.Instructions.Add(Instruction)
					Exit Sub
				End If
			Next
		Next
	End Sub

#Region "Routings and Instructions"

	''' <summary>
	''' Common is untyped, so its members are resolved late at run time. The shared BOM is processed
	''' before each window's BOM.
	''' </summary>
	Public Sub AddBradedorPaintShopRoutingsAndInstructions(ByVal Common)
        Dim Link As MultilevelBom
        ' Returns without any labels when the first window's series matches this name or the Vista
        ' Luxe check passes.
        If Common.windows(0).seriesname = "Vivante Windows and Doors" Or _
        CSSharedFunctions.CC_IsVistaLuxeAL(Common.Windows(0)) Then
			'do nothing
			Exit Sub
		End If

		For Each Link In Common.MultiLevelBOM
			With Link
				Add_1125W_PaintRequestLabel(Common, Common.Windows(0), Link)
			End With
		Next

		For Each oWin As AWindow In Common.Windows
			For Each Link In oWin.MultiLevelBOM
				Add_1125W_PaintRequestLabel(Common, oWin, Link)
			Next
		Next
	End Sub

	Public Sub AddFortCollinsPaintShopRoutingsAndInstructions(ByVal Common)
        Dim Link As MultilevelBom

		For Each Link In Common.MultiLevelBOM
			With Link
				Add_FortCollinsFinish(Common, Common.Windows(0), Link)
			End With
		Next

		For Each oWin As AWindow In Common.Windows
			For Each Link In oWin.MultiLevelBOM
				Add_FortCollinsFinish(Common, oWin, Link)
			Next
		Next
	End Sub

#Region "Past Dated Stuff"

	''' <summary>
	''' Walks this assembly's parts, then recurses into each child assembly, so the whole tree below
	''' the given assembly is processed.
	''' </summary>
	Private Sub Add_FortCollinsFinish(ByVal Common As VSACommon, ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)
		'Fort Collins - add routing code if any wood parts have color set
		For Each oPart As MultilevelBomPart In oAssembly.Parts
			If GetInstructionValues(oPart.Instructions("Part Class")) = "Wood Part" Then
				Dim sColor As String = GetInstructionValues(oPart.Instructions("Color"))
				If Not sColor = "" Then
					AddNewPartInstruction(oPart, "1216F - Finishing Schedule", "TBD")

					' The existence check keeps the routing from gaining duplicate finishing route
					' codes when several wood parts in one assembly have a color.
					If CSSharedFunctions.BOM_CheckRouteCodeExist(oAssembly, "Fort Collins Finishing") = False Then
						CSSharedFunctions.BOM_AddRouteCodes(oAssembly.Routing, "Fort Collins Finishing", 141, 0, 0)
					End If
				End If
			End If
		Next
		For Each mChildAssembly As MultilevelBom In oAssembly
			Add_FortCollinsFinish(Common, oWindow, mChildAssembly)
		Next
	End Sub

	Private Function Add_1125W_PaintRequestLabel_GetVendorColorCode( _
	ByVal oWindow As AWindow, _
	ByVal strFinish As String, _
	ByVal strColor As String, _
	ByVal strColorCode As String) As String
		' Stays "Vendor Code N/A" when both inputs are empty or the lookup returns no table or no
		' rows.
		Add_1125W_PaintRequestLabel_GetVendorColorCode = "Vendor Code N/A"
		Dim oMilenixColorCodes As DataTable = Nothing

		' A color code takes priority over a color name. The last argument is True for a code
		' lookup and False for a name lookup.
		If Not strColorCode = "" Then
			oMilenixColorCodes = CSSharedFunctions.BOM_GetMilenixColorCodeInfo( _
				oWindow.LibraryObject, _
				strFinish, _
				strColorCode, _
				True)
		ElseIf Not strColor = "" Then
			oMilenixColorCodes = CSSharedFunctions.BOM_GetMilenixColorCodeInfo( _
				oWindow.LibraryObject, _
				strFinish, _
				strColor, _
				False)
		End If

		'just add them all
		If Not oMilenixColorCodes Is Nothing AndAlso oMilenixColorCodes.Rows.Count > 0 Then
			For i As Integer = 0 To oMilenixColorCodes.Rows.Count - 1
				Dim oRow As DataRow = oMilenixColorCodes.Rows(i)

				Dim strThisCode As String = ""

				For Each oColumn As DataColumn In oMilenixColorCodes.Columns
					If Not IsDBNull(oRow.Item(oColumn)) Then
						Select Case oColumn.ColumnName
							Case "VendorColorCode"
								strThisCode = oRow.Item(oColumn).ToString
						End Select
					End If
				Next

				' Joins the code from every row, so rows "A1" and "B2" give "A1, B2". A row whose
				' VendorColorCode is null adds an empty entry.
				If i = 0 Then
					Add_1125W_PaintRequestLabel_GetVendorColorCode = strThisCode
				Else
					Add_1125W_PaintRequestLabel_GetVendorColorCode &= ", " & strThisCode
				End If
			Next
		End If
	End Function

#End Region

#End Region

End Class
