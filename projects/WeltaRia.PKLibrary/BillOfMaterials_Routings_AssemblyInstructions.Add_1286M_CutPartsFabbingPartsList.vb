' Adds routing and label instructions to multilevel bill-of-materials entries: per-part fabbing
' list and sliding-door saw instructions, and shipping schedule, shipping label and display label
' instructions on the job's parent assembly entries and window units. The 1286M routine works on
' one part at a time. It first drops parts excluded for the Forgent Series, then tags the part
' with the assembly's cart name, then adds a rail or stile marker for sliding-door rebar. The
' shipping label routines scan the job's "Parent Window Assembly Instructions" entries, label each
' one, then label every "Unit" entry of every window with a releasing view resolved against that
' parent.
Imports WeltaRia
Imports WindowClassLibrary
Imports [Interface]
Imports DataAccessInterface
Imports TormeVex
Imports ZALDETIA.Data

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
	Inherits VSAPKLibrary

#Region "1286M - Cut Parts Fabbing Parts List"

	Private Sub Add_1286M_CutPartsFabbingPartsList(ByVal oWindow As WeltaRia.AWindow, ByVal oAssembly As TormeVex.MultilevelBom, ByVal oPart As TormeVex.MultilevelBomPart, ByVal strProductionLine As String)
		Dim bIsFSC As Boolean = CSSharedFunctions.CC_IsFSCSlidingDoor(oWindow)
		Dim bIsTeutonic As Boolean = CSSharedFunctions.CC_IsSlidingDoor(oWindow)

		' The Forgent Series exclusions below return before any instruction is added, so these
		' parts never get a 1286M or 1308M instruction; Contains is case-sensitive, so "gasket" in
		' lower case would not match.
		If oPart.Description.Contains("Glass Shim") = True And oWindow.SeriesName = "Forgent Series" Then Exit Sub
		If oPart.Description.Contains("Wood Cover Receptor") = True And oWindow.SeriesName = "Forgent Series" Then Exit Sub
		If oPart.Description.Contains("Mull Receptor") = True And oWindow.SeriesName = "Forgent Series" Then Exit Sub
		If oPart.Description.Contains("Gasket") = True And oWindow.SeriesName = "Forgent Series" Then Exit Sub
		If oPart.Description.Contains("Screws") = True And oWindow.SeriesName = "Forgent Series" Then Exit Sub
		If oPart.Description.Contains("Mull Cap") = True And oWindow.SeriesName = "Forgent Series" Then Exit Sub
		' Short pieces are dropped by cut length: a Stop Cover cut at 3.5 returns here, one at 3.6
		' continues.
		If oPart.Description.Contains("Stop Cover") = True And oWindow.SeriesName = "Forgent Series" Then
			If CDbl(oPart.Instructions("Cut Length").Value) <= 3.5 Then Exit Sub
		End If
		If oPart.Description.Contains("Sash Support") = True And oWindow.SeriesName = "Forgent Series" Then
			' Same idea with a lower limit: a Sash Support at 3 returns, one at 3.25 is kept.
			If CDbl(oPart.Instructions("Cut Length").Value) <= 3 Then Exit Sub
		End If
		' Each level checks that the instruction exists before reading its Value, so a part
		' without Radius or Part Type just falls through; only curved (radius above zero) wood
		' stops on the Forgent Series are skipped.
		If Not oPart.Instructions("Radius") Is Nothing Then
			If CDbl(oPart.Instructions("Radius").Value) > 0 Then
				If Not oPart.Instructions("Part Type") Is Nothing Then
					If oPart.Instructions("Part Type").Value = "Wood Stops" Then
						If oWindow.SeriesName = "Forgent Series" Then Exit Sub
					End If
				End If
			End If
		End If
		' Unlike the checks above, this exclusion applies to every series.
		If oPart.Description.Contains("Fixed Sash Clip") = True Then Exit Sub

		' The cart name comes from the assembly, not the part, so every part of one assembly gets
		' the same 1286M value.
		Dim vCartName As String = GetInstructionValueFromAssemblyInstruction("Cart Name", oAssembly)
		If oAssembly.Name = "Rebar" Then
			' The instruction is only added when a cart name exists and is non-empty; otherwise
			' the part gets no 1286M instruction.
			If vCartName Is Nothing = False AndAlso vCartName <> "" Then
				Dim oMultilevelBomInstruction As New TormeVex.MultilevelBomInstruction("1286M - Cut Parts Fabbing Parts List", vCartName)
				oPart.Instructions.Add(oMultilevelBomInstruction)
			End If
		Else
			If vCartName Is Nothing = False AndAlso vCartName <> "" Then
				Dim oMultilevelBomInstruction As New TormeVex.MultilevelBomInstruction("1286M - Cut Parts Fabbing Parts List", vCartName)
				oPart.Instructions.Add(oMultilevelBomInstruction)
			End If
		End If

		'need to add rail and stile for sliding door routing because they are not listed on the sliding door saw fab label 
           If (oPart.Description.Contains("28mm Rebar") Or oPart.Description.Contains("27.5mm Rebar") Or oPart.Description.Contains("Tube Rebar")) Then
               ' Only rebar on an FSC sliding door, or on a sliding door of the Teutonic Series,
               ' gets the 1308M marker.
               If bIsFSC = True Or (oWindow.SeriesName = "Teutonic Series" And bIsTeutonic = True) Then
                   Dim vRailStile As String = ""
                   ' Side pieces are stiles and sill or head pieces are rails; Left/Right is
                   ' tested first, so a description naming both a side and "Head" becomes "Stile".
                   If oPart.Description.Contains("Left Side") Or oPart.Description.Contains("Right Side") Then
                       vRailStile = "Stile"
                   ElseIf oPart.Description.Contains("Sill") Or oPart.Description.Contains("Head") Then
                       vRailStile = "Rail"
                   End If
                   ' If no side, sill or head wording matched, the instruction is still added with
                   ' an empty value.
                   Dim oMultilevelBomInstruction As New TormeVex.MultilevelBomInstruction("1308M - Sliding Door Steel Saw Parts List", vRailStile)
                   oPart.Instructions.Add(oMultilevelBomInstruction)
               End If
           End If
	End Sub

#End Region

#Region "1025M - Shipping Schedule"

	Private Sub Add_1025M_ShipmentSchedule(ByVal Common As VSACommon)
           Dim strVinylProduction As String = "" ' given the structure of the 505 column it is possible that there are two production lines that produce for vinyl. The code here only takes the label from one. 
		Dim iWndw As Integer

           ' get the production line
           For iWndw = 0 To Common.MultiLevelBOM.Count - 1
               ' Every parent entry that already carries a Production Line instruction gets one
               ' 1025M instruction; entries without it are left unchanged.
               If Common.MultiLevelBOM(iWndw).Name = "Parent Window Assembly Instructions" Then
                   If Not Common.MultiLevelBOM(iWndw).Instructions("Production Line") Is Nothing Then
                       ' The vinyl production line is looked up from the whole job, so every
                       ' matching parent entry receives the same value.
                       strVinylProduction = GetProductionLine_Wrapping_Vinyl(Common)
                       Dim oMLBOMInstruction As New TormeVex.MultilevelBomInstruction("1025M - Shipping Schedule", strVinylProduction)
                       Common.MultiLevelBOM(iWndw).Instructions.Add(oMLBOMInstruction)
                   End If
               End If
           Next

	End Sub

#End Region

#Region "1016W - Shipping Label"

	''' <summary>
	''' Common has no declared type, so its members (including the lower-case instructions calls)
	''' are resolved at run time.
	''' </summary>
	Private Sub Add_1016W_ShippingLabel(ByVal Common)
		Dim strWoodProduction As String = ""
		Dim iMLBOM As Integer

           For iMLBOM = 0 To Common.MultiLevelBOM.Count - 1
               If Common.MultiLevelBOM(iMLBOM).Name = "Parent Window Assembly Instructions" Then
                   ' The wood production line is worked out per parent entry and becomes the
                   ' fallback label value when the parent has no releasing view.
                   strWoodProduction = GetProductionLine_Wrapping_Wood(Common, Common.MultiLevelBOM(iMLBOM))

                   ' found a parent set of assembly instructions. set the instructions for it now
                   Dim strPrimaryReleasingView As String = GetInstructionValues(Common.MultiLevelBOM(iMLBOM).instructions("Releasing View"))
                   ' Example: a parent with no releasing view on production line "L2" is labelled
                   ' "L2", and units are then compared against "L2".
                   If strPrimaryReleasingView = "" Then
                       strPrimaryReleasingView = strWoodProduction
                   End If

                   AddNewAssemblyInstruction(Common.MultiLevelBOM(iMLBOM), "1016W - Shipping Label", strPrimaryReleasingView)

                   ' Set the flag for the units in the elevation
                   Dim oWindow As WeltaRia.AWindow
                   Dim oMLBOM As TormeVex.MultilevelBom
                   ' Units are labelled across all windows in the job, not just those under this
                   ' parent, so this inner pass runs again for each parent entry found.
                   For Each oWindow In Common.Windows
                       For Each oMLBOM In oWindow.MultiLevelBOM
                           If oMLBOM.Name = "Unit" Then
                               Dim strReleasingView As String = ""
                               Dim strUnitReleasingView As String = GetInstructionValues(oMLBOM.instructions("Releasing View"))
                               ' if there is no releasing view on the parent window, there is not way this view is associated with it
                               If strUnitReleasingView = strPrimaryReleasingView Then
                                   strReleasingView = strPrimaryReleasingView
                               Else
                                   ' A unit whose view differs but whose window is produced on the
                                   ' same wood line as the parent still ships under the parent's
                                   ' view.
                                   Dim strWindowWoodProduction As String = GetProductionLine_Units_Wood(oWindow, "Unit")
                                   If strWindowWoodProduction = strWoodProduction Then
                                       strReleasingView = strPrimaryReleasingView
                                   Else

                                       ' This unit is on a different elevation. Let's see if it is on the same elevation viewe as the parent that we just determined it is produced on
                                       Dim oOtherWindow As WeltaRia.AWindow
                                       ' Search other windows on the parent's production line; the
                                       ' current window is skipped because its line already failed
                                       ' to match.
                                       For Each oOtherWindow In Common.windows
                                           If oOtherWindow Is oWindow Then
                                               ' do nothing, this is the window we are on now
                                           Else
                                               Dim strOtherWindowWoodProduction As String = GetProductionLine_Units_Wood(oOtherWindow, "Unit")
                                               If strOtherWindowWoodProduction = strWoodProduction Then

                                                   ' this is the other window that also has this production line
                                                   Dim oMLBOMFromOtherWindow As TormeVex.MultilevelBom
                                                   For Each oMLBOMFromOtherWindow In oOtherWindow.MultiLevelBOM
                                                       If oMLBOMFromOtherWindow.Name = "Unit" Then
                                                           ' The value is overwritten on each match, so the
                                                           ' last Unit entry of the last matching window wins,
                                                           ' and it may be an empty string.
                                                           strReleasingView = GetInstructionValues(oMLBOMFromOtherWindow.instructions("Releasing View"))
                                                       End If
                                                   Next
                                               End If
                                           End If
                                       Next

                                   End If
                               End If
                               ' When nothing better was found, the unit keeps its own releasing
                               ' view, which can itself be empty.
                               If strReleasingView = "" Then strReleasingView = strUnitReleasingView
                               AddNewAssemblyInstruction(oMLBOM, "1016W - Shipping Label", strReleasingView)
                           End If
                       Next
                   Next
               End If
           Next
	End Sub

#End Region

#Region "1016M - Shipping Label"

	''' <summary>
	''' Same resolution as the 1016W routine, but production lines come from the vinyl lookups.
	''' </summary>
	Private Sub Add_1016M_ShippingLabel(ByVal Common)
		Dim strVinylProduction As String = ""
           Dim iMLBOM As Integer
           For iMLBOM = 0 To Common.MultiLevelBOM.Count - 1
               If Common.MultiLevelBOM(iMLBOM).Name = "Parent Window Assembly Instructions" Then
                   ' Unlike the wood version, the vinyl line depends only on Common, so it is the
                   ' same for every parent entry.
                   strVinylProduction = GetProductionLine_Wrapping_Vinyl(Common)

                   ' found a parent set of assembly instructions. set the instructions for it now
                   Dim strPrimaryReleasingView As String = GetInstructionValues(Common.MultiLevelBOM(iMLBOM).instructions("Releasing View"))
                   If strPrimaryReleasingView = "" Then
                       strPrimaryReleasingView = strVinylProduction
                   End If

                   AddNewAssemblyInstruction(Common.MultiLevelBOM(iMLBOM), "1016M - Shipping Label", strPrimaryReleasingView)

                   ' Set the flag for the units in the elevation
                   Dim oWindow As WeltaRia.AWindow
                   Dim oMLBOM As TormeVex.MultilevelBom
                   For Each oWindow In Common.Windows
                       For Each oMLBOM In oWindow.MultiLevelBOM
                           If oMLBOM.Name = "Unit" Then
                               Dim strReleasingView As String = ""
                               Dim strUnitReleasingView As String = GetInstructionValues(oMLBOM.instructions("Releasing View"))
                               ' if there is no releasing view on the parent window, there is not way this view is associated with it
                               If strUnitReleasingView = strPrimaryReleasingView Then
                                   strReleasingView = strPrimaryReleasingView
                               Else
                                   ' The vinyl unit lookup takes only the window, with no "Unit"
                                   ' name argument like the wood lookup.
                                   Dim strWindowVinylProduction As String = GetProductionLine_Units_Vinyl(oWindow)
                                   If strWindowVinylProduction = strVinylProduction Then
                                       strReleasingView = strPrimaryReleasingView
                                   Else

                                       ' This unit is on a different elevation. Let's see if it is on the same elevation viewe as the parent that we just determined it is produced on
                                       Dim oOtherWindow As WeltaRia.AWindow
                                       For Each oOtherWindow In Common.windows
                                           If oOtherWindow Is oWindow Then
                                               ' do nothing, this is the window we are on now
                                           Else
                                               Dim strOtherWindowVinylProduction As String = GetProductionLine_Units_Vinyl(oOtherWindow)
                                               If strOtherWindowVinylProduction = strVinylProduction Then

                                                   ' this is the other window that also has this production line
                                                   Dim oMLBOMFromOtherWindow As TormeVex.MultilevelBom
                                                   For Each oMLBOMFromOtherWindow In oOtherWindow.MultiLevelBOM
                                                       If oMLBOMFromOtherWindow.Name = "Unit" Then
                                                           ' As in the wood version, the last matching Unit
                                                           ' entry across other windows decides the borrowed
                                                           ' view.
                                                           strReleasingView = GetInstructionValues(oMLBOMFromOtherWindow.instructions("Releasing View"))
                                                       End If
                                                   Next
                                               End If
                                           End If
                                       Next

                                   End If
                               End If
                               ' Falls back to the unit's own releasing view when no parent or
                               ' shared-line view applied.
                               If strReleasingView = "" Then strReleasingView = strUnitReleasingView
                               AddNewAssemblyInstruction(oMLBOM, "1016M - Shipping Label", strReleasingView)
                           End If
                       Next
                   Next

               End If
           Next
	End Sub

#End Region

#Region "1232K - Display Shipping Label"

	Private Sub Add_1232K_DisplayShippingLabel(ByVal Common)
           Dim iMLBOM As Integer
           For iMLBOM = 0 To Common.MultiLevelBOM.Count - 1
               If Common.MultiLevelBOM(iMLBOM).Name = "Parent Window Assembly Instructions" Then

                   ' found a parent set of assembly instructions. set the instructions for it now.
                   If Common.MultiLevelBOM(iMLBOM).instructions("1232K - Display Shipping Label") Is Nothing Then
                       ' The label value is the fixed text "Display Unit", regardless of
                       ' production line or releasing view.
                       AddNewAssemblyInstruction(Common.MultiLevelBOM(iMLBOM), "1232K - Display Shipping Label", "Display Unit")
                   End If

               End If
           Next
	End Sub

#End Region

End Class
