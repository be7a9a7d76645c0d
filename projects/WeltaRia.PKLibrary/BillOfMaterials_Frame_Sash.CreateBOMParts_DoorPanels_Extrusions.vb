' Builds aluminium door-panel parts for a bill of materials: one extrusion part or one cladding
' part per call, each filled with description, colour, size, cut-length and profile instructions
' and then appended to oPanelAssembly.Parts. The extrusion builder picks its cut length from the
' sub unit name, whether the slab is a casing, and door flags such as direct set, exterior, multi
' slide, folding and pet portal. The cladding builder finds the matching slab sub unit by name and
' asks GetPartProfile_DoorPanelCladding for a profile chosen by width. Both read "Exterior Color",
' "Finish Type" and "<name> Overall Width" from the panel assembly's instructions, so those must
' already be set on oPanelAssembly for the copied values and profiles to appear. Both also rename
' Head to Top and Sill to Bottom in the description only after every other instruction has been
' added.
Option Strict Off
Option Explicit On

Imports System.Math
Imports TormeVex.GeneralMath
Imports System.Collections.ObjectModel
Imports TormeVex
Imports WeltaRia
Imports System.Text.RegularExpressions

Partial Public Class BillOfMaterials_Frame_Sash
	Inherits VSAPKLibrary

#Region "SECTION 9000: Door Panel BOM Parts"
       ''' <summary>
       ''' Adds one extrusion part for the named sub unit, unless the early exit below applies. When
       ''' oSubUnit is Nothing, the non-casing branch adds no width or cut length instructions, so
       ''' the part carries only description, colour, profile and type data.
       ''' </summary>
       Private Sub CreateBOMParts_DoorPanels_Extrusions(ByVal oWindow As AWindow, ByVal oSlab As AWindow, ByVal oPanelAssembly As MultilevelBom, ByVal oSubUnit As AWindow, ByVal strSubUnitName As String)
		'this is for creating different parts that go into different panel types
		Dim blOutSwingMulti As Boolean = CC_IsMultiSlide(oWindow)
		Dim blFoldingDoor As Boolean = CC_IsFoldingDoorOrWindow(oWindow)
		Dim blExteriorDoor As Boolean = CC_IsExteriorDoor(oWindow)
           Dim blSlidingDoor As Boolean = CC_IsSlidingDoor(oWindow)
           Dim blDirectSet As Boolean
           Dim blPetPortal As Boolean = CC_IsComplementaryProducts(oWindow)
           Dim strRailStile_Width As Single
           Dim strHeight As Single
           Dim strMaterial As String
           Dim strPanelStyle As String
           strMaterial = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Profile", True)
           strPanelStyle = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Style", True)
           ' Returns without adding any part for the wood panel of a "1 Lite Over Pet Portal"
           ' panel style.
           If strPanelStyle = "1 Lite Over Pet Portal" AndAlso oSubUnit IsNot Nothing AndAlso oSubUnit.SubUnitName = "Wood Panel" Then Exit Sub
		Dim strProfile As String = ""
           Dim oPartExtrusion As New MultilevelBomPart(strSubUnitName & " Extrusion")
           Dim strPartDescription As String = strSubUnitName
           If oSubUnit IsNot Nothing Then
               If oSubUnit.SubUnitName = "Wood Panel" Then
                   ' Finds this panel's 1-based position among the slab's wood panel sub units, in
                   ' GetAllSlabSubUnits order. If oSubUnit is the second wood panel, s is 2. If
                   ' oSubUnit is not found, s ends as the total count of wood panels.
                   Dim colSubUnits As WindowList = GetAllSlabSubUnits(oSlab)
                   Dim s As Integer = 0
                   For Each oSubUnitCheck As Window In colSubUnits
                       If oSubUnitCheck.SubUnitType = SubUnitTypes.WoodPanel Then
                           s += 1
                           If oSubUnitCheck Is oSubUnit Then Exit For
                       End If
                   Next
                   ' The number is appended only when the caller passed exactly "Wood Panel". For
                   ' example, the third panel becomes "Wood Panel 3".
                   If strPartDescription = "Wood Panel" Then
                       strPartDescription = strPartDescription & " " & s
                   End If
                   'final check for panel modifier
                   If strMaterial.Contains("Flat") Then
                       strPartDescription = Replace(strPartDescription, "Wood", "Flat")
                   ElseIf strMaterial.Contains("Raised") Then
                       strPartDescription = Replace(strPartDescription, "Wood", "Raised")
                   End If
               End If
           End If
		strPartDescription = "Extrusion " & strPartDescription
		oPartExtrusion.Description = strPartDescription
		AddNewPartInstruction(oPartExtrusion, "Part Description", strPartDescription)
		AddNewPartInstruction(oPartExtrusion, "Part Class", "Aluminum Extrusion")
           ' Colour code, abbreviation and QA text always come from the sash exterior species and
           ' finish, whatever the sub unit is.
           Dim oColorInfo As CSSharedFunctions.MilenixSpeciesFinishColorInfo = GetSpeciesFinishColorDescription(oWindow, "Sash", "Exterior")
           Dim strColorCode As String = oColorInfo.ColorCode
           Dim strColorAbbreviation As String = oColorInfo.ColorAbbreviation
           Dim strColorQA As String = oColorInfo.Color_QA
		AddNewPartInstruction(oPartExtrusion, "Milenix Color Code", strColorCode)
		AddNewPartInstruction(oPartExtrusion, "Color Abbreviation", strColorAbbreviation)
		AddNewPartInstruction(oPartExtrusion, "Color_QA", strColorQA)
		' Colour and finish type are copied from the panel assembly only when those instructions
		' exist there. Otherwise the part simply lacks them.
		If oPanelAssembly.Instructions("Exterior Color") IsNot Nothing Then AddNewPartInstruction(oPartExtrusion, "Color", oPanelAssembly.Instructions("Exterior Color").Value)
		' A Radius instruction is written only for a positive rail radius. Zero or negative values
		' add nothing.
		If GetSubunitDimensionFloatValue(oSubUnit, "Rail Radius") > 0 Then AddNewPartInstruction(oPartExtrusion, "Radius", GetSubunitDimensionFloatValue(oSubUnit, "Rail Radius"))
           If oPanelAssembly.Instructions("Finish Type") IsNot Nothing Then AddNewPartInstruction(oPartExtrusion, "Finish Type", oPanelAssembly.Instructions("Finish Type").Value)
		Dim oSlabOPQ As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation", True)
		Dim oSlabSidelite As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sidelite Operation", True)
           Dim strDoorSillMaterial As String = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill", True)
           ' Direct set is decided solely by the series name.
           blDirectSet = oWindow.SeriesName = "VistaLuxe Collection"

           ' An inswing exterior direct-set door with a fixed direct-set sidelite is treated as
           ' outswing from here on. Every later "Inswing" test, such as the pet-portal rail
           ' deduction and the aluminium-sill stile deductions, is therefore false for it.
           If blDirectSet AndAlso blExteriorDoor AndAlso oSlabOPQ = "Inswing" AndAlso oSlabSidelite = "Fixed - Direct Set" Then
               oSlabOPQ = "Outswing"
           End If
           Dim blRadiusDoor As Boolean = CC_IsRadiusHead(oWindow)

           Dim blDoorSetMitered As Boolean
           Dim CLMModifier As Double = 0.0
		' Non-casing slabs get their sizes from the sub unit dimensions. Casing slabs use slab and
		' first-sub-unit sizes further down.
		If oSlab.ProductType <> ProductTypes.Casing Then
               strHeight = oSlab.Height
               strRailStile_Width = oSlab.Width
               ' The width and height start as the slab's size. Each vent sub unit overwrites
               ' them, rounded up to the next 1/64. With several vents the last one wins; with
               ' none the slab size is kept unrounded. For example, a vent width of 35.51 becomes
               ' 35.515625.
               Dim colSlabSubUnits As WindowList = GetAllSubUnitsInSlabByType(oSlab, SubUnitTypes.Vent)
               For Each oSlabSubUnit As AWindow In colSlabSubUnits
                   strRailStile_Width = CSng(Round(oSlabSubUnit.Width, 0.015625, RoundDirection.Up))
                   strHeight = CSng(Round(oSlabSubUnit.Height, 0.015625, RoundDirection.Up))
               Next

               If oSubUnit IsNot Nothing Then
                   blDoorSetMitered = False
                   ' Mitering applies only to rail and stile sub units when the sidelite operation
                   ' is "Fixed - Direct Set". All other sub units keep False.
                   If oSlabSidelite = "Fixed - Direct Set" And (oSubUnit.SubUnitType = SubUnitTypes.Rail Or oSubUnit.SubUnitType = SubUnitTypes.Stile) Then
                       blDoorSetMitered = True
                   End If

                   Select Case strSubUnitName
                       Case "Head Rail", "Sill Rail", "Top Rail", "Bottom Rail"
                           AddNewPartInstruction(oPartExtrusion, "Overall Rail Width", GetSubunitDimensionFloatValue(oSubUnit, "Overall Rail Width"))
                           ' Mitered rails are cut to the full slab width with 45 degree ends. The
                           ' rounding group is added only for doors that are not direct set.
                           If blDoorSetMitered Then
                               AddNewPartInstruction(oPartExtrusion, "Cut Length", oSlab.Width)
                               AddNewPartInstruction(oPartExtrusion, "Cut Angle 1", "45")
                               AddNewPartInstruction(oPartExtrusion, "Cut Angle 2", "45")
                               If Not blDirectSet Then
                                   AddNewPartInstruction(oPartExtrusion, "Wood/Extrusion Length Rounding Group", "Door - Mitered Stiles/Rails Extrusion")
                               End If
                           ElseIf blDirectSet Then
                               ' Direct-set rail deductions, for a rail length of 36: multi slide
                               ' or folding gives 34.75, exterior inswing pet portal gives
                               ' 34.734375, and every other direct-set door gives 34.765625.
                               If blOutSwingMulti Or blFoldingDoor Then 'MultiSlide, which means it can go to 1.25
                                   AddNewPartInstruction(oPartExtrusion, "Cut Length", GetSubunitDimensionFloatValue(oSubUnit, "Rail Length") - 1.25)
                               ElseIf blExteriorDoor AndAlso blPetPortal AndAlso oSlabOPQ = "Inswing" Then
                                   AddNewPartInstruction(oPartExtrusion, "Cut Length", GetSubunitDimensionFloatValue(oSubUnit, "Rail Length") - 1.265625)
                               Else
                                   AddNewPartInstruction(oPartExtrusion, "Cut Length", GetSubunitDimensionFloatValue(oSubUnit, "Rail Length") - 1.234375)
                               End If

                           ElseIf blExteriorDoor Then
                               ' A non-direct-set exterior door deducts 0.75, so 36 becomes 35.25.
                               ' Other doors use the vent-derived width minus 0.5 rather than the
                               ' rail length.
                               AddNewPartInstruction(oPartExtrusion, "Cut Length", GetSubunitDimensionFloatValue(oSubUnit, "Rail Length") - 0.75)
                           Else
                               AddNewPartInstruction(oPartExtrusion, "Cut Length", strRailStile_Width - 0.5)
						End If
                           ' Only sill and bottom rails of a radius-head exterior door get this
                           ' rounding group, and only when the door is neither direct set nor
                           ' mitered. Head and top rails never do.
                           If blRadiusDoor AndAlso blExteriorDoor AndAlso Not blDirectSet AndAlso Not blDoorSetMitered AndAlso (strSubUnitName = "Sill Rail" OrElse strSubUnitName = "Bottom Rail") Then
                               AddNewPartInstruction(oPartExtrusion, "Wood/Extrusion Length Rounding Group", "Radius Door - Straight Rail Extrusion")
                           End If
                       ' The overall stile width prefers the panel assembly's "<sub unit name>
                       ' Overall Width" instruction. Its key comes from oSubUnit.SubUnitName, not
                       ' strSubUnitName. The sub unit's own Stile Width is the fallback.
                       Case "Left Stile", "Right Stile"
                           'returning 0 for Overall Stile Width for some reason, hard coding the formula here instead for now
                           If oPanelAssembly.Instructions.Item(oSubUnit.SubUnitName & " Overall Width") IsNot Nothing Then
                               AddNewPartInstruction(oPartExtrusion, "Overall Stile Width", oPanelAssembly.Instructions.Item(oSubUnit.SubUnitName & " Overall Width").Value)
                           Else
                               AddNewPartInstruction(oPartExtrusion, "Overall Stile Width", GetSubunitDimensionFloatValue(oSubUnit, "Stile Width"))
                           End If
                           ' Mitered stiles are cut to the full slab height. Because this branch
                           ' is tested first, a mitered stile never gets the aluminium-sill
                           ' deductions below.
                           If blDoorSetMitered Then
                               AddNewPartInstruction(oPartExtrusion, "Cut Length", oSlab.Height)
                               AddNewPartInstruction(oPartExtrusion, "Cut Angle 1", "45")
                               AddNewPartInstruction(oPartExtrusion, "Cut Angle 2", "45")
                               If Not blDirectSet Then
                                   AddNewPartInstruction(oPartExtrusion, "Wood/Extrusion Length Rounding Group", "Door - Mitered Stiles/Rails Extrusion")
                               End If
                               'TT# 10683 - Set Threshold Wrong Size
                           ElseIf blDirectSet AndAlso blExteriorDoor AndAlso oSlabOPQ = "Inswing" AndAlso blPetPortal AndAlso strDoorSillMaterial.StartsWith("Aluminum") Then
                               AddNewPartInstruction(oPartExtrusion, "Cut Length", oSlab.Height - (3 / 8))
                           ElseIf blDirectSet AndAlso blExteriorDoor AndAlso oSlabOPQ = "Inswing" AndAlso strDoorSillMaterial.StartsWith("Aluminum") Then
                               AddNewPartInstruction(oPartExtrusion, "Cut Length", oSlab.Height - (7 / 16))
                           Else
                               ' Every other stile uses the sub unit's Stile Length unchanged.
                               AddNewPartInstruction(oPartExtrusion, "Cut Length", GetSubunitDimensionFloatValue(oSubUnit, "Stile Length"))
						End If
                           If blRadiusDoor AndAlso blExteriorDoor AndAlso Not blDirectSet AndAlso Not blDoorSetMitered Then
                               AddNewPartInstruction(oPartExtrusion, "Wood/Extrusion Length Rounding Group", "Radius Door - Stile Extrusion")
                           End If
                       ' Intermediate rails use the direct-set deductions without the folding or
                       ' pet-portal cases. A folding or pet-portal direct-set door gets minus
                       ' 1.234375 here even though its outer rails differ.
                       Case "Intermediate Rail 1", "Intermediate Rail 2", "Intermediate Rail 3"
                           AddNewPartInstruction(oPartExtrusion, "Overall Intermediate Rail Width", GetSubunitDimensionFloatValue(oSubUnit, "Overall Intermediate Rail Width"))
                           If blDirectSet Then
                               If blOutSwingMulti Then
                                   AddNewPartInstruction(oPartExtrusion, "Cut Length", GetSubunitDimensionFloatValue(oSubUnit, "Intermediate Rail Length") - 1.25)
                               Else
                                   AddNewPartInstruction(oPartExtrusion, "Cut Length", GetSubunitDimensionFloatValue(oSubUnit, "Intermediate Rail Length") - 1.234375)
                               End If
                           ElseIf blExteriorDoor Then
                               AddNewPartInstruction(oPartExtrusion, "Cut Length", GetSubunitDimensionFloatValue(oSubUnit, "Intermediate Rail Length") - 0.75)
                           Else
                               AddNewPartInstruction(oPartExtrusion, "Cut Length", strRailStile_Width - 0.5)
                           End If

                           ' The location is written only when positive. It is turned into a
                           ' fraction rounded to 1/64 with an inch mark appended.
                           Dim strIntermediateRailLocationSize As Double = GetSubunitDimensionFloatValue(oSubUnit, "Intermediate Rail Location from Bottom of Slab")
                           If strIntermediateRailLocationSize > 0 Then
                               Dim strIntermediateRailLocation As String = GeneralMath.ConvertDecimalToFraction(strIntermediateRailLocationSize, 0.015625) & """"
                               AddNewPartInstruction(oPartExtrusion, "Locate at ", strIntermediateRailLocation)
                           End If
                           ' Unlike the outer rails, this rounding group does not check mitering.
                           ' It applies to every intermediate rail of a radius-head exterior door
                           ' that is not direct set.
                           If blRadiusDoor AndAlso blExteriorDoor AndAlso Not blDirectSet Then
                               AddNewPartInstruction(oPartExtrusion, "Wood/Extrusion Length Rounding Group", "Radius Door - Straight Rail Extrusion")
                           End If
                       Case "Intermediate Stile 1", "Intermediate Stile 2", "Intermediate Stile 3", "Intermediate Stile 4"
                           AddNewPartInstruction(oPartExtrusion, "Overall Intermediate Stile Width", GetSubunitDimensionFloatValue(oSubUnit, "Overall Intermediate Stile Width"))
                           ' Exterior doors have a net deduction of 0.6875 (0.75 minus 0.0625).
                           ' For example, a 60 inch intermediate stile is cut to 59.3125.
                           If blExteriorDoor Then
                               CLMModifier = 0.0625
                               AddNewPartInstruction(oPartExtrusion, "Cut Length", GetSubunitDimensionFloatValue(oSubUnit, "Intermediate Stile Length") - 0.75 + CLMModifier)
                           Else
                               AddNewPartInstruction(oPartExtrusion, "Cut Length", GetSubunitDimensionFloatValue(oSubUnit, "Intermediate Stile Length"))
                           End If
                           ' Builds the name of the highest-numbered intermediate stile from the
                           ' slab's count. With three intermediate stiles, only "Intermediate
                           ' Stile 3" gets the rounding group.
                           Dim strSlabSubUnit As String = "Intermediate Stile " & CommonConstants.FindSubUnits(oSlab, "Intermediate Stile").Count
                           If blRadiusDoor AndAlso blExteriorDoor AndAlso Not blDirectSet AndAlso strSlabSubUnit = strSubUnitName Then
                               AddNewPartInstruction(oPartExtrusion, "Wood/Extrusion Length Rounding Group", "Radius Door - Stile Extrusion")
                           End If
                       ' Wood panels get only width and height instructions here, and no cut
                       ' length.
                       Case "Wood Panel"
                           AddNewPartInstruction(oPartExtrusion, "Panel Width", GetSubunitDimensionFloatValue(oSubUnit, "Wood Panel Width"))
                           AddNewPartInstruction(oPartExtrusion, "Panel Height", GetSubunitDimensionFloatValue(oSubUnit, "Wood Panel Height"))
                   End Select
               End If
           ElseIf oSlab.ProductType = ProductTypes.Casing Then
               Select Case strSubUnitName
                   Case "Head Rail", "Sill Rail", "Top Rail", "Bottom Rail"
                       ' The overall rail width is written only when the assembly already holds
                       ' that instruction. There is no fallback on this branch.
                       If oPanelAssembly.Instructions(strSubUnitName & " Overall Width") IsNot Nothing Then
                           AddNewPartInstruction(oPartExtrusion, "Overall Rail Width", oPanelAssembly.Instructions(strSubUnitName & " Overall Width").Value)
                       End If
                       Dim dblRailLengthSize As Double = oSlab.Width
                       ' This expects the slab to have at least one sub unit. When the first one
                       ' is glass, the rail length becomes its width minus 0.5. For example, a
                       ' glass width of 30 gives 29.5.
                       If oSlab.SubUnits(0).SubUnitName.Contains("Glass") Then
                           dblRailLengthSize = oSlab.SubUnits(0).Width - 0.5
                       End If
                       AddNewPartInstruction(oPartExtrusion, "Cut Length", dblRailLengthSize)
                   Case "Left Stile", "Right Stile"
                       If oPanelAssembly.Instructions(strSubUnitName & " Overall Width") IsNot Nothing Then
                           AddNewPartInstruction(oPartExtrusion, "Overall Stile Width", oPanelAssembly.Instructions(strSubUnitName & " Overall Width").Value)
                       End If
                       AddNewPartInstruction(oPartExtrusion, "Cut Length", oSlab.Height)
               End Select
           End If
           ' Direct-set doors that are not multi slide, folding or sliding take their profile from
           ' the VistaLuxe swinging-door lookup. Every other door uses the generic door-panel
           ' extrusion lookup.
           If blDirectSet AndAlso Not blOutSwingMulti AndAlso Not blFoldingDoor AndAlso Not blSlidingDoor Then
               strProfile = GetPartProfile_Sash_VistaLuxeExteriorSwingingDoors(oWindow, oSlab, oSubUnit, "MetalPart")
           Else : strProfile = GetPartProfile_DoorPanelExtrusions(oWindow, strSubUnitName, oPanelAssembly)
           End If

           AddNewPartInstruction(oPartExtrusion, "Profile", strProfile)
           ' The part's ID becomes the profile only when a profile was found. An empty profile
           ' leaves the ID as it was.
           If strProfile <> "" Then
               oPartExtrusion.ID = strProfile
           End If

           AddNewPartInstruction(oPartExtrusion, "Part Type", "Door Panel Extrusion")

           'Quartering this - Leave Everything.
           If oPartExtrusion.Description.Contains("Head") Then oPartExtrusion.Description = oPartExtrusion.Description.Replace("Head", "Top")
           ' The rename runs after all instructions are built, so "Extrusion Head Rail" ends as
           ' "Extrusion Top Rail" in both the description and its instruction. Sill becomes Bottom
           ' the same way.
           If oPartExtrusion.Instructions("Part Description") IsNot Nothing AndAlso oPartExtrusion.Instructions("Part Description").Value.Contains("Head") Then oPartExtrusion.Instructions.Item("Part Description").Value = oPartExtrusion.Instructions("Part Description").Value.Replace("Head", "Top")
           If oPartExtrusion.Description.Contains("Sill") Then oPartExtrusion.Description = oPartExtrusion.Description.Replace("Sill", "Bottom")
           If oPartExtrusion.Instructions("Part Description") IsNot Nothing AndAlso oPartExtrusion.Instructions("Part Description").Value.Contains("Sill") Then oPartExtrusion.Instructions.Item("Part Description").Value = oPartExtrusion.Instructions("Part Description").Value.Replace("Sill", "Bottom")

		' Orientation keeps the caller's original name, such as "Head Rail" or "Sill Rail", even
		' after the description has been renamed.
		AddNewPartInstruction(oPartExtrusion, "Part Orientation", strSubUnitName)

           oPanelAssembly.Parts.Add(oPartExtrusion)
	End Sub
       ''' <summary>
       ''' Adds one cladding part, sized from the first slab sub unit whose name equals
       ''' strSubUnitName. If no sub unit matches, the part is still added, just without width or
       ''' cut length instructions.
       ''' </summary>
       Private Sub CreateBOMParts_DoorPanels_Cladding(ByVal oWindow As AWindow, ByVal oSlab As AWindow, ByVal oPanelAssembly As MultilevelBom, ByVal strSubUnitName As String)
		'this is for creating different parts that go into different panel types
           Dim blExteriorDoor As Boolean = CC_IsExteriorDoor(oWindow)
           Dim oPartCladding As New MultilevelBomPart(strSubUnitName & " Cladding")
           oPartCladding.Description = "Cladding " & strSubUnitName

           AddNewPartInstruction(oPartCladding, "Part Description", "Cladding " & strSubUnitName)
           AddNewPartInstruction(oPartCladding, "Part Class", "Aluminum Extrusion")
           If oPanelAssembly.Instructions("Exterior Color") IsNot Nothing Then AddNewPartInstruction(oPartCladding, "Color", oPanelAssembly.Instructions("Exterior Color").Value)
           If oPanelAssembly.Instructions("Finish Type") IsNot Nothing Then AddNewPartInstruction(oPartCladding, "Finish Type", oPanelAssembly.Instructions("Finish Type").Value)

           Dim oColorInfo As CSSharedFunctions.MilenixSpeciesFinishColorInfo = GetSpeciesFinishColorDescription(oWindow, "Sash", "Exterior")
           Dim strColorCode As String = oColorInfo.ColorCode
           Dim strColorAbbreviation As String = oColorInfo.ColorAbbreviation
           Dim strColorQA As String = oColorInfo.Color_QA
           AddNewPartInstruction(oPartCladding, "Milenix Color Code", strColorCode)
           AddNewPartInstruction(oPartCladding, "Color Abbreviation", strColorAbbreviation)
           AddNewPartInstruction(oPartCladding, "Color_QA", strColorQA)
           '--------------------------------------------------------------------------------------
           'get required values
           'loop through all the subunits in the slab until we find a panel of the same name
           Dim colSlabSubUnits As WindowList = GetAllSlabSubUnits(oSlab)
           ' Only rails and stiles get size instructions. Intermediate members and panels with a
           ' matching name leave the part unsized.
           For Each oSubUnit As AWindow In colSlabSubUnits
               If oSubUnit.SubUnitName = strSubUnitName Then
                   Select Case strSubUnitName
                       Case "Head Rail", "Sill Rail", "Top Rail", "Bottom Rail"
                           AddNewPartInstruction(oPartCladding, "Overall Rail Width", GetSubunitDimensionFloatValue(oSubUnit, "Overall Rail Width"))
                           ' Rail cladding deducts 0.9375, so a 36 inch rail gives 35.0625.
                           AddNewPartInstruction(oPartCladding, "Cut Length", GetSubunitDimensionFloatValue(oSubUnit, "Rail Length") - 0.9375)
                       Case "Left Stile", "Right Stile"
                           'returning 0 for Overall Stile Width for some reason, hard coding the formula here instead for now
                           If oPanelAssembly.Instructions.Item(oSubUnit.SubUnitName & " Overall Width") IsNot Nothing Then
                               AddNewPartInstruction(oPartCladding, "Overall Stile Width", oPanelAssembly.Instructions.Item(oSubUnit.SubUnitName & " Overall Width").Value)
                           Else
                               AddNewPartInstruction(oPartCladding, "Overall Stile Width", GetSubunitDimensionFloatValue(oSubUnit, "Stile Width"))
                           End If

                           ' Stile cladding deducts 0.1875, so an 80 inch stile gives 79.8125.
                           AddNewPartInstruction(oPartCladding, "Cut Length", GetSubunitDimensionFloatValue(oSubUnit, "Stile Length") - 0.1875)
                   End Select
                   ' The loop stops at the first match, so any later sub units with the same name
                   ' are ignored.
                   Exit For
               End If
           Next
           '--------------------------------------------------------------------------------------
           Dim strProfile As String
           ' The profile depends only on the assembly's overall width instruction, not on the sub
           ' unit found above.
           strProfile = GetPartProfile_DoorPanelCladding(oWindow, strSubUnitName, oPanelAssembly)
           AddNewPartInstruction(oPartCladding, "Profile", strProfile)
           If strProfile <> "" Then
               oPartCladding.ID = strProfile
           End If

           AddNewPartInstruction(oPartCladding, "Part Type", "Door Panel Cladding")

           'Quartering this - Leave Everything.
           If oPartCladding.Description.Contains("Head") Then oPartCladding.Description = oPartCladding.Description.Replace("Head", "Top")
           ' The rename happens after the Part Description instruction exists, so both names
           ' change together. Part Orientation below keeps the unrenamed name.
           If oPartCladding.Instructions("Part Description") IsNot Nothing AndAlso oPartCladding.Instructions("Part Description").Value.Contains("Head") Then oPartCladding.Instructions.Item("Part Description").Value = oPartCladding.Instructions("Part Description").Value.Replace("Head", "Top")
           If oPartCladding.Description.Contains("Sill") Then oPartCladding.Description = oPartCladding.Description.Replace("Sill", "Bottom")
           If oPartCladding.Instructions("Part Description") IsNot Nothing AndAlso oPartCladding.Instructions("Part Description").Value.Contains("Sill") Then oPartCladding.Instructions.Item("Part Description").Value = oPartCladding.Instructions("Part Description").Value.Replace("Sill", "Bottom")

		AddNewPartInstruction(oPartCladding, "Part Orientation", strSubUnitName)
           oPanelAssembly.Parts.Add(oPartCladding)
	End Sub

	''' <summary>
	''' Picks a cladding profile from the numeric "&lt;name&gt; Overall Width" instruction, and only
	''' for outer rails and stiles of exterior doors. Up to 4.59375 gives the 013 profile, and up to
	''' 7.5625 gives the 014 profile. The U variant is used whenever the exterior sash finish is not
	''' "Polyester". For example, a width of 5 with a painted finish gives BU014.
	''' </summary>
	Private Function GetPartProfile_DoorPanelCladding(ByVal oWindow As AWindow, ByVal strSubunitName As String, ByVal oPanelAssembly As MultilevelBom) As String

           Dim strPartProfile As String = ""
           Dim strCladdingLength As Single = 0
           Dim blExteriorDoor As Boolean = CC_IsExteriorDoor(oWindow)
           Dim strDoorSashMaterial As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material", True)
           Dim strExtFinish As String = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Sash Finish", True)
           ' IsNumeric guards the CSng conversion. A missing or non-numeric width skips selection
           ' entirely and falls through to the default.
           If oPanelAssembly.Instructions(strSubunitName & " Overall Width") IsNot Nothing _
           AndAlso IsNumeric(oPanelAssembly.Instructions(strSubunitName & " Overall Width").Value) Then
               strCladdingLength = CSng(oPanelAssembly.Instructions(strSubunitName & " Overall Width").Value)

               Select Case strSubunitName
                   Case "Sill Rail", "Head Rail", "Left Stile", "Right Stile", "Top Rail", "Bottom Rail"
                       If blExteriorDoor Then

                           'TT# 5719
                           If strCladdingLength <= 4.59375 Then
                               strPartProfile = "B0013"
                               If strExtFinish <> "Polyester" Then
                                   strPartProfile = "BU013"
                               End If
                           ElseIf strCladdingLength <= 7.5625 Then
                               strPartProfile = "B0014"
                               If strExtFinish <> "Polyester" Then
                                   strPartProfile = "BU014"
                               End If
                           End If
                       End If
               End Select
           End If
           ' Widths over 7.5625, non-exterior doors, intermediate members and missing widths all
           ' end here. The caller then sets the part ID to this default value.
           If strPartProfile = "" Then strPartProfile = "CustomSpecialOrderPart"
           Return strPartProfile
	End Function
#End Region

End Class
