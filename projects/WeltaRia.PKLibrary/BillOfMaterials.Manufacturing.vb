' Turns one wood part of a bill of materials into its own manufacturing-bill subassembly and fills
' in the instructions, routing and destination that production needs for it. The function first
' merges a looked-up template instruction list into the part and resolves a stock or make-to-order
' part ID. It then sets inventory method, species and tenon type, builds a new child assembly
' under the given assembly, and places a copy of the part in it. It next decides cut-down and
' no-tenon flags, picks a routing key and destination, and adds schedule, label, drawing and
' rounded-length instructions. Finally it copies the parent assembly's routing, clears parent
' routes once every part is flagged for removal, and returns the new assembly; the template list
' comes back to the caller through ByRef.
Imports TormeVex
Imports WeltaRia
Imports ZALDETIA.WindowClassLibrary
Imports System.Math
Imports TormeVex.Scheduling

Partial Public Class BillOfMaterials
  Inherits GeneratedScript_BillOfMaterials

#Region "Add Parts"
  ''' <summary>
  ''' oPart is changed in place: its ID, description and instructions, plus a removal-flag
  ''' instruction. oAssembly gains the new child assembly and may lose routing.
  ''' oTemplateInstructionList is replaced by the template lookup result and then keeps growing, so
  ''' the caller ends up with everything appended here, including entries added after the list was
  ''' copied onto the new assembly.
  ''' </summary>
  Private Function AddFinishedWoodPartAssemblyWithPartsAndInstructions(ByVal Common As VSACommon, ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, _
                                                                      ByVal oPart As MultilevelBomPart, ByRef oTemplateInstructionList As MultilevelBomInstructionList) As MultilevelBom
    ' Tests Common.Windows(0), the first window of the common object, not oWindow. It chooses
    ' between the two schedule-instruction branches near the end of the function.
    Dim bIsVivante As Boolean = CC_IsVivante(Common.Windows(0))
    ' Serves only as a scratch flag inside the PDL routing block. It is reset to False before and
    ' after each use, so it never carries a value out of that block.
    Dim bIsForgent As Boolean
    Dim bIsHingedDoor As Boolean
    Dim bIsRadiusHead As Boolean
    Dim bIsRadiusInSquareOutTop As Boolean
    ' A single instance is created here and added to oPart once the new subassembly is built. Only
    ' its Name is used afterwards, to count the parent's parts that carry it when deciding whether
    ' to clear the parent's routing.
    Dim oRemoveAssemblyInstruction As New MultilevelBomInstruction("RemoveAssembly", "#$%&%")
    Dim oNewTemplatePart As MultilevelBomPart
    Dim oNewTemplateAssembly As MultilevelBom
    ' True when the stock part is found by the purchased-part check. This steers the -MTS, -PTO
    ' and -PTS suffix choice.
    Dim bSubAssemblyAlreadyExists As Boolean
    ' Despite its name, True marks the part as a cut-down part with "No Tenon" set to "False".
    ' False sets "No Tenon" to "True".
    Dim bAllPartsNoTenon As Boolean
    Dim oInstruction As MultilevelBomInstruction
    ' The product name is compared with fixed names later: the exterior swinging door species
    ' rule, the direct-set corner unit router code and the PDL routing exclusions.
    Dim strWindowProductName As String = CustomString("ReturnWindowProductName", Nothing, oWindow)

#Region "Find lookup values"

    ' Both back-end values are kept as Object, so the string comparisons in the exterior door
    ' species rule are late-bound.
    Dim objChangeSpecies As Object = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Change Species", True)
    Dim SashMaterial As Object = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material", True)
    Dim strPartNumber As String
    ' The two radius flags are used later to stop top-sash parts from being classed as cut-down,
    ' and to skip moulding labels for radius-in-square-out units.
    bIsRadiusInSquareOutTop = CC_IsRadiusInSquareOut(oWindow)
    bIsRadiusHead = CC_IsRadiusHead(oWindow)
#End Region

#Region "Add new instructions to oPart, copy some original instructions"

    ' Captured before the template is merged, because the merge can rewrite "Part Type". The
    ' original value feeds the tenon type, the jamb check, the parts-list category and the
    ' cut-down parts list.
    Dim strOldPartType As String = ""
    If IsNothing(oPart.Instructions("Part Type")) = False Then strOldPartType = oPart.Instructions("Part Type").Value

    Dim strOldProfile As String

    If oPart.Instructions("Profile").Value = "1305" Then bIsHingedDoor = True

    ' create these instructions to make it easier to find the tenoning tables in the BOM export
    If IsNothing(oPart.Instructions("Species")) And _
      IsNothing(oPart.Instructions("Interior Species")) And _
      IsNothing(oPart.Instructions("Exterior Species")) And _
      IsNothing(oPart.Instructions("Frame Species")) = False Then
      ' "= False" binds to the last IsNothing only. This runs when Species, Interior Species and
      ' Exterior Species are all missing and Frame Species is present, and it copies the frame
      ' species into a plain Species instruction.
      AddNewPartInstruction(oPart, "Species", oPart.Instructions("Frame Species").Value)
    End If

    ' The lookup result replaces the caller's list through the ByRef parameter. Every template
    ' instruction found is then pushed onto the part by the loop below.
    oTemplateInstructionList = LookupSharepointValue_FinishedPartTemplate(Common, oWindow, oAssembly, oPart)

    Dim strTemplatePartType As String = ""
    ' Every template instruction is written to the part. Part-type entries get extra handling so
    ' that the part's prior type is kept as "BOM_Part Type" and strTemplatePartType ends up
    ' holding the last part-type value in the list.
    For Each oInstruction In oTemplateInstructionList
      Select Case oInstruction.Name
        Case "Part Type", "BOM_Template Part Type"
          ' Records the part's existing part type before the template value is written over it.
          ' The read happens before the AddNewPartInstruction calls below.
          AddNewPartInstruction(oPart, "BOM_Part Type", GetInstructionValues(oPart.Instructions("Part Type")))
          ' A part that had no "Part Type" takes the template value both under the template's own
          ' name and as "Part Type". This keeps later "Part Type" reads from finding nothing.
          If IsNothing(oPart.Instructions("Part Type")) = True Then
            AddNewPartInstruction(oPart, oInstruction.Name, oInstruction.Value)
            AddNewPartInstruction(oPart, "Part Type", oInstruction.Value)
          End If
          AddNewPartInstruction(oPart, oInstruction.Name, oInstruction.Value)
          strTemplatePartType = oInstruction.Value
        Case Else
          AddNewPartInstruction(oPart, oInstruction.Name, oInstruction.Value)
      End Select
    Next

    ' When the template only has "BOM_Template Part Type", strTemplatePartType is still reset to
    ' the part's original type. A template part type therefore only wins when the template carries
    ' a plain "Part Type" entry.
    If IsNothing(oTemplateInstructionList("Part Type")) Then strTemplatePartType = strOldPartType

    ' Runs after the template merge so that "Profile Width from Drawing", read next, reflects any
    ' width or thickness instructions just added.
    AddProfileWidthThicknessInstructions(oWindow, oPart, oTemplateInstructionList)

    ' The exact text "VARIES" selects the second part-number lookup below. Any other value,
    ' including empty, takes the first lookup.
    Dim strFinishedWoodPartWidthFrac As String = GetInstructionValues(oPart.Instructions("Profile Width from Drawing"))

    ' Two exterior species overrides. Impact parts built by the mixed-species maple process get a
    ' fixed "Hard Maple" exterior. Exterior swinging door rails with a visible-interior species
    ' change on extruded or clad sash copy the interior species to the exterior.
    If Not IsNothing(oPart.Instructions("Exterior Species")) _
        AndAlso GetInstructionValues(oPart.Instructions("Manufacturing Process")) = "T - Mixed Species Glued Maple Exterior (Impact)" Then

      AddNewPartInstruction(oPart, "Exterior Species", "Hard Maple")

    ElseIf strWindowProductName = "Exterior Swinging Door" And strOldPartType = "Rail" And objChangeSpecies = "Visible Interior" _
      And (SashMaterial = "Extruded" Or SashMaterial = "Clad") Then

      AddNewPartInstruction(oPart, "Exterior Species", GetInstructionValues(oPart.Instructions("Interior Species")))

    End If

#End Region

#Region "Find and set up finished wood parts"

    ' A part whose ID is "MadeToOrderDoubleSpade" keeps its ID and description. It skips both
    ' part-number lookups and the width prefixing.
    If oPart.ID <> "MadeToOrderDoubleSpade" Then

      If strFinishedWoodPartWidthFrac <> "VARIES" Then
        ' look up part number 
        oPart.ID = LookupTrackpointValue_StockFinishedPartID(Common, oWindow, oAssembly, oPart)
        ' look up again with the alternate species
        If (oPart.ID = "MakeToOrderWoodPart" Or oPart.ID = "MakeToOrderRadiusWoodPart") And Not IsNothing(oPart.Instructions("Alternate Species for Lookup")) Then
          ' Repeated with the same arguments only when the first call returned a make-to-order
          ' placeholder and the part carries "Alternate Species for Lookup". Any other result is
          ' kept as is.
          oPart.ID = LookupTrackpointValue_StockFinishedPartID(Common, oWindow, oAssembly, oPart)
        End If
      Else
        ' part width varies
        oPart.ID = LookupTrackpointValue_StockFinishedPartID_2(Common, oWindow, oAssembly, oPart)
        If (oPart.ID = "MakeToOrderWoodPart" Or oPart.ID = "MakeToOrderRadiusWoodPart") And Not IsNothing(oPart.Instructions("Alternate Species for Lookup")) Then
          oPart.ID = LookupTrackpointValue_StockFinishedPartID_2(Common, oWindow, oAssembly, oPart)
        End If

        ' find part width fraction in oPart.Description
        Dim strPartWidth As String
        Dim bWordPartsWidthHasProfileWidth As Boolean
        Dim strInch2 As String
        Dim strDescriptionWidth As String
        Dim strProfileThickness As String

        strPartWidth = GetInstructionValues(oPart.Instructions("Part Width (Fractional Inches)"))
        bWordPartsWidthHasProfileWidth = False
        ' Splits the description on inch marks and checks whether any piece appears in the part
        ' width. For example, a description of 2-1/4" Stile splits into "2-1/4" and " Stile". A
        ' part width of 2-1/4" contains "2-1/4", so the flag becomes True.
        For Each strInch2 In Split(oPart.Description, """")
          If strPartWidth.Contains(strInch2) Then
            bWordPartsWidthHasProfileWidth = True
            Exit For
          End If
        Next

        ' check if oPart.Description has partwidth value and if profile thickness is VARIES
        strDescriptionWidth = strPartWidth
        strProfileThickness = GetInstructionValues(oPart.Instructions("Profile Thickness (Fractional Inches)"))

        ' When thickness also varies, the thickness is added to the width text. For example,
        ' 2-1/4" and 1-3/4" give 2-1/4" X 1-3/4".
        If GetInstructionValues(oPart.Instructions("Profile Thickness from Drawing")).ToUpper = "VARIES" Then strDescriptionWidth = strDescriptionWidth & " X " & strProfileThickness
        ' output oPart.Description
        If Not oPart.Description.Contains("""") Then
          If Not bWordPartsWidthHasProfileWidth Then
            oPart.Description = strDescriptionWidth & " " & oPart.Description
          End If
        End If

      End If
    End If

    ' Only make-to-order parts (radius or not) that have a non-empty "Blank Profile" get
    ' mould-as-blank parts added to the assembly.
    If (oPart.ID = "MakeToOrderWoodPart" Or oPart.ID = "MakeToOrderRadiusWoodPart") AndAlso GetInstructionValues(oPart.Instructions("Blank Profile")).Length > 0 Then AddMouldAsBlankPartsToFinishedPartAssembly(Common, oWindow, oAssembly, oPart)

#End Region

#Region "Add new instructions to finished part"

    ' Sets the inventory method on every part of oAssembly first. This part's value is then read
    ' and may be overridden.
    AddInventoryMethodInstructionToParts(oAssembly)
    Dim strInventoryMethod As String = GetInstructionValues(oPart.Instructions("Inventory Method"))
    ' Make-to-order placeholder IDs always become "MTO". Other parts keep their looked-up method,
    ' and an empty method falls back to "MTS". The result is written back to the part.
    If oPart.ID = "MakeToOrderWoodPart" Or oPart.ID = "MakeToOrderRadiusWoodPart" Then
      strInventoryMethod = "MTO"
    ElseIf strInventoryMethod = "" Then
      strInventoryMethod = "MTS"
    End If
    AddNewPartInstruction(oPart, "Inventory Method", strInventoryMethod)

    ' Missing or non-numeric values leave the defaults: cut length 0, part length 0, quantity 1.
    ' The cut-length and part-length pair is compared later to detect cut-down parts.
    Dim sngCutLength As Single = 0
    If Not IsNothing(oPart.Instructions("Cut Length (Rounded)")) Then
      If IsNumeric(oPart.Instructions("Cut Length (Rounded)").Value) Then
        sngCutLength = oPart.Instructions("Cut Length (Rounded)").Value
      End If
    End If

    Dim sngPartLength As Single = 0
    If Not IsNothing(oPart.Instructions("Part Length")) Then
      If IsNumeric(oPart.Instructions("Part Length").Value) Then
        sngPartLength = oPart.Instructions("Part Length").Value
      End If
    End If

    Dim sngQuantity As Single = 1
    If Not IsNothing(oPart.Instructions("Quantity")) Then
      If IsNumeric(oPart.Instructions("Quantity").Value) Then
        sngQuantity = oPart.Instructions("Quantity").Value
      End If
    End If

    ' Added only to the template list, not to the part. The template list is copied onto the new
    ' assembly as its instructions a little further on.
    oTemplateInstructionList.Add(New MultilevelBomInstruction("Part Length", CType(sngPartLength, String)))

    ' Rounds to the nearest 1/64 inch and appends an inch mark. For example, 30.51 rounds to 30
    ' 33/64.
    Dim strPartLengthRoundedFrac As String = GeneralMath.ConvertDecimalToFraction(sngPartLength, 0.015625F, GeneralMath.RoundDirection.Nearest) & """"
    oTemplateInstructionList.Add(New MultilevelBomInstruction("Part Length (Fractional Inches)", strPartLengthRoundedFrac))

    ' Priority for the description: an explicit "Part Description" instruction, otherwise the
    ' template part type when the part has a "Part Type", otherwise the part's own description. It
    ' becomes both the new assembly's name and its description.
    Dim strPartDescription As String = oPart.Description
    If Not IsNothing(oPart.Instructions("Part Description")) Then
      strPartDescription = oPart.Instructions("Part Description").Value
    ElseIf Not IsNothing(oPart.Instructions("Part Type")) Then
      strPartDescription = strTemplatePartType
      ' Outside the "Unit" assembly, PDL and grille bars are named after their assembly plus any
      ' orientation. For example, an assembly named "PDL" with orientation "Vertical" gives "PDL
      ' Vertical".
      If (strPartDescription.Contains("PDL Bar") Or strPartDescription.Contains("Grille Bar")) And Not oAssembly.Name = "Unit" Then
        strPartDescription = oAssembly.Name
        If Not IsNothing(oPart.Instructions("Part Orientation")) Then strPartDescription = strPartDescription & " " & oPart.Instructions("Part Orientation").Value
      End If
    End If
    ' check parts species
    If IsNothing(oPart.Instructions("Species")) Then
      Dim strOldInteriorSpecies As String = ""
      Dim strInteriorSpecies As String = ""
      Dim strExteriorSpecies As String = ""
      Dim strSpeciesOrientation As String
      If Not IsNothing(oPart.Instructions("Interior Species")) Then strInteriorSpecies = oPart.Instructions("Interior Species").Value
      If Not IsNothing(oPart.Instructions("Exterior Species")) Then strExteriorSpecies = oPart.Instructions("Exterior Species").Value

      strSpeciesOrientation = GetInstructionValues(oPart.Instructions("Species Orientation"))
      ' An orientation of "Interior" or "Exterior" picks that side alone. Otherwise both sides are
      ' combined. For example, Oak and Oak give "Oak", and Oak and Pine give "Oak/Pine".
      Select Case strSpeciesOrientation
        Case "Interior"
          strOldInteriorSpecies = strInteriorSpecies
        Case "Exterior"
          strOldInteriorSpecies = strExteriorSpecies
        Case Else
          ' Values of one character or fewer, such as "-", count as absent. If both sides are that
          ' short, Species is written as an empty string.
          If strInteriorSpecies.Length > 1 And strExteriorSpecies.Length > 1 Then
            If strInteriorSpecies = strExteriorSpecies Then
              strOldInteriorSpecies = strInteriorSpecies
            Else
              strOldInteriorSpecies = strInteriorSpecies & "/" & strExteriorSpecies
            End If
          ElseIf strInteriorSpecies.Length > 1 And strExteriorSpecies.Length <= 1 Then
            strOldInteriorSpecies = strInteriorSpecies
          ElseIf strExteriorSpecies.Length > 1 And strInteriorSpecies.Length <= 1 Then
            strOldInteriorSpecies = strExteriorSpecies
          End If
      End Select

      AddNewPartInstruction(oPart, "Species", strOldInteriorSpecies)
      oTemplateInstructionList.Add(New MultilevelBomInstruction("Species", strOldInteriorSpecies))
    Else
      oTemplateInstructionList.Add(New MultilevelBomInstruction("Species", oPart.Instructions("Species").Value))
    End If

    ' A tenon type is built only when the template does not supply one. Any template value is left
    ' untouched.
    If IsNothing(oTemplateInstructionList("Tenon Type")) = True Then
      Dim strTenonType As String = GetInstructionValues(oPart.Instructions("Tenon Type"))
      If strTenonType.Length = 0 Then
        ' Falls back to orientation plus part type. For example, "Top" and "Rail" give "Top Rail",
        ' while a part type of "Top Rail" already contains "Top" and stays as it is. An empty
        ' orientation is always contained, so the part type is used alone.
        Dim strPartOrientation As String = GetInstructionValues(oPart.Instructions("Part Orientation"))
        strTenonType = strOldPartType
        If Not strTenonType.Contains(strPartOrientation) Then strTenonType = strPartOrientation & " " & strOldPartType
      End If

      ' Sash parts of hung, sash-kit and pocket products get "Top" or "Bottom" added to stiles by
      ' sash. For example, "Stile" in "Sash - Top" becomes "Stile Top". Every "Side" substring is
      ' then deleted.
      If (CC_IsDoubleHung(oWindow) Or CC_IsSingleHung(oWindow) Or CC_IsSashKit(oWindow) Or CC_IsPocketWindow(oWindow)) And oAssembly.Name.Contains("Sash") Then
        If oAssembly.Name.Contains("Top") And strOldPartType = "Stile" Then
          strTenonType = strTenonType & " Top"
        ElseIf oAssembly.Name.Contains("Bottom") And strOldPartType = "Stile" Then
          strTenonType = strTenonType & " Bottom"
        End If
        strTenonType = Replace(strTenonType, "Side", "")
        ' In each product branch, the adjusted value is written back only when the part already
        ' has a "Tenon Type" instruction. No new part instruction is created.
        If Not IsNothing(oPart.Instructions("Tenon Type")) Then oPart.Instructions("Tenon Type").Value = strTenonType
      ElseIf (CC_IsDoubleSlider(oWindow) Or CC_IsTripleSlider(oWindow)) And oAssembly.Name.Contains("Sash") And (oPart.Description.Contains("Stile") Or oPart.Description.Contains("Rail")) Then
        Dim strSashHinging As String = GetInstructionValues(oAssembly.Instructions("Sash Hinging"))
        If strSashHinging.Contains("Operating") And strSashHinging.Contains("Primary") Then strTenonType = strTenonType & " Operating Sash"
        If strSashHinging.Contains("Stationary") Or Not strSashHinging.Contains("Primary") Then strTenonType = strTenonType & " Stationary Sash"
        If Not IsNothing(oPart.Instructions("Tenon Type")) Then oPart.Instructions("Tenon Type").Value = strTenonType
      ElseIf CC_IsFrenchCasement(oWindow) Then
        ' Short codes are expanded to full French casement names. Any value not listed passes
        ' through unchanged.
        Select Case strTenonType
          Case "CTR"
            strTenonType = "Top Rail-Secondary Sash - French Casement"
          Case "CBR"
            strTenonType = "Bottom Rail-Secondary Sash - French Casement"
          Case "PTR"
            strTenonType = "Top Rail-Primary Sash - French Casement"
          Case "PBR"
            strTenonType = "Bottom Rail-Primary Sash - French Casement"
          Case "ST"
            strTenonType = "Stile - French Casement"
          Case "RL"
            strTenonType = "Rail - French Casement"
        End Select
        If Not IsNothing(oPart.Instructions("Tenon Type")) Then oPart.Instructions("Tenon Type").Value = strTenonType
      ElseIf GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True) = "Push Out" Then
        Select Case strTenonType
          Case "TLBR"
            strTenonType = "Top Left-Hinged/Bottom Right-Hinged"
          Case "TRBL"
            strTenonType = "Top Right-Hinged/Bottom Left-Hinged"
          Case "ST"
            strTenonType = "Stile"
          Case "RL"
            strTenonType = "Rail"
        End Select
        If Not IsNothing(oPart.Instructions("Tenon Type")) Then oPart.Instructions("Tenon Type").Value = strTenonType
      End If

      ' The computed tenon type goes to the template list whatever product branch ran, even when
      ' no branch changed it.
      oTemplateInstructionList.Add(New MultilevelBomInstruction("Tenon Type", strTenonType))

      ' When the part is not paired on the tenoner, its own trackpoint tenon value is kept, with
      ' an empty value becoming "None". A part whose "Pair On Tenoner" is the text "True" takes
      ' the computed tenon type instead, and this is also written back to the part.
      If IsNothing(oTemplateInstructionList("Tenon Type (Trackpoint)")) = True Then
        If GetInstructionValues(oPart.Instructions("Pair On Tenoner")) <> "True" Then
          Dim strTenon As String = GetInstructionValues(oPart.Instructions("Tenon Type (Trackpoint)"))
          If strTenon.Length = 0 Then
            strTenon = "None"
          End If
          oTemplateInstructionList.Add(New MultilevelBomInstruction("Tenon Type (Trackpoint)", strTenon))
        Else
          oTemplateInstructionList.Add(New MultilevelBomInstruction("Tenon Type (Trackpoint)", strTenonType))
          If Not IsNothing(oPart.Instructions("Tenon Type (Trackpoint)")) Then oPart.Instructions("Tenon Type (Trackpoint)").Value = strTenonType
        End If
      End If
    End If

#End Region

#Region "Add new sub assembly to oAssembly "

    ' add new assembly for finished wood part
    strOldProfile = oPart.Instructions("Profile").Value
    ' The assembly name starts as the part description, with "Radius " in front for radius parts.
    ' For example, "Head Jamb" becomes "Radius Head Jamb".
    strPartNumber = strPartDescription
    If Not IsNothing(oPart.Instructions("Radius")) Then strPartNumber = "Radius " & strPartNumber

    oNewTemplateAssembly = New MultilevelBom(strPartNumber, 1)
    oNewTemplateAssembly.Description = strPartDescription
    oNewTemplateAssembly.BomAssemblyType = BomAssemblyTypes.ManufacturingBill

    ' PDL assembly names get the bar location appended unless the name already contains it. An
    ' empty bar location is always contained, so nothing is appended.
    If oNewTemplateAssembly.Name.Contains("PDL") AndAlso Not oNewTemplateAssembly.Name.Contains(GetInstructionValues(oPart.Instructions("Bar Location"))) Then
      oNewTemplateAssembly.Name &= " " & GetInstructionValues(oPart.Instructions("Bar Location"))
    End If
    ' The child is attached before its instructions are filled in. Only template entries present
    ' at this moment are copied here; entries appended to the template list later reach only the
    ' caller.
    oAssembly.Add(oNewTemplateAssembly)
    For Each oInstruction In oTemplateInstructionList
      AddNewAssembyInstruction(oNewTemplateAssembly, oInstruction.Name, oInstruction.Value)
    Next

    'Copy instructions to wood parts and extrusions part subassemblies 
    CopyAssemblyInstructionsToWoodAndExtrusionPartSubAssemblies(oNewTemplateAssembly, oAssembly)

    ' add assembly description, add bom part as subassembly to manufacturing bill assembly
    AddNewAssembyInstruction(oNewTemplateAssembly, "Assembly Description", strOldProfile)

    ' add manufacturing process to subassemblies
    If Not IsNothing(oPart.Instructions("Manufacturing Process")) Then
      ' Carries the part's manufacturing process onto the new assembly under the same instruction
      ' name.
      AddNewAssembyInstruction(oNewTemplateAssembly, oPart.Instructions("Manufacturing Process").Name, oPart.Instructions("Manufacturing Process").Value)
    End If
    ' All later part-level edits go to this copy inside the new assembly. The original oPart only
    ' receives the removal flag.
    oNewTemplatePart = New MultilevelBomPart()
    oNewTemplatePart = CopyBOMParts(oNewTemplatePart, oPart)
    oNewTemplateAssembly.Parts.Add(oNewTemplatePart)
    ' "Profile" and "Assembly Description" both take the part's profile value. The -MTO, -MTS,
    ' -PTO and -PTS suffixes are later appended to "Assembly Description" only.
    AddNewAssembyInstruction(oNewTemplateAssembly, "Profile", strOldProfile)

    ' copy spliceID 
    Dim oSpliceID As MultilevelBomInstruction
    ' Read from the copied part, so a splice ID on the original part carries through CopyBOMParts
    ' to the assembly.
    oSpliceID = oNewTemplatePart.Instructions("BOM_SpliceID")
    If Not IsNothing(oSpliceID) Then AddNewAssembyInstruction(oNewTemplateAssembly, oSpliceID.Name, oSpliceID.Value)

    ' add fingerjoint instruction to assembly if part type is moulder
    If strInventoryMethod = "MTS" And Not IsNothing(oNewTemplatePart.Instructions("BOM_Manufacturing Process (Trackpoint)")) Then
      ' Only make-to-stock parts with a trackpoint manufacturing process get a "Fingerjoints"
      ' instruction. The three listed codes mean "Yes" and any other code means "No".
      Select Case oNewTemplatePart.Instructions("BOM_Manufacturing Process (Trackpoint)").Value
        Case "(F)", "(G)", "(M)"
          AddNewAssembyInstruction(oNewTemplateAssembly, "Fingerjoints", "Yes")
        Case Else
          AddNewAssembyInstruction(oNewTemplateAssembly, "Fingerjoints", "No")
      End Select
    End If

    ' this instruction will be converted to a purchased sub assembly if the part is in the purchased part table.
    oPart.Instructions.Add(oRemoveAssemblyInstruction)

#End Region

#Region "Lookup if mill purchased parts - make to order assembly"

    ' The purchased-part check runs only for parts that kept a stock part ID. Make-to-order
    ' placeholders stay False.
    bSubAssemblyAlreadyExists = False
    If Not (oNewTemplatePart.ID = "MakeToOrderWoodPart" Or oNewTemplatePart.ID = "MakeToOrderRadiusWoodPart") Then _
      bSubAssemblyAlreadyExists = LookupTrackpointValue_CheckIfPurchasedPart(Common, oNewTemplatePart)

    Dim strMTSAssemblyName As String = ""
    ' The suffix is chosen in order. A make-to-order ID gives -MTO. A part not found as purchased
    ' gives -MTS. A purchased part gives -PTO or -PTS by inventory method. A purchased part with
    ' any other method gets no suffix, leaving strMTSAssemblyName empty. For example, a profile
    ' value of 1234 becomes "1234-MTS".
    If Not IsNothing(oNewTemplateAssembly.Instructions("Assembly Description")) Then
      If oNewTemplatePart.ID = "MakeToOrderWoodPart" Or oNewTemplatePart.ID = "MakeToOrderRadiusWoodPart" Then
        oNewTemplateAssembly.Instructions("Assembly Description").Value &= "-MTO"
        strMTSAssemblyName = oNewTemplateAssembly.Instructions("Assembly Description").Value
        AddNewAssembyInstruction(oNewTemplateAssembly, "Inventory Method", "MTO")
      ElseIf bSubAssemblyAlreadyExists = False Then
        oNewTemplateAssembly.Instructions("Assembly Description").Value &= "-MTS"
        strMTSAssemblyName = oNewTemplateAssembly.Instructions("Assembly Description").Value
        AddNewAssembyInstruction(oNewTemplateAssembly, "Inventory Method", "MTS")
      ElseIf bSubAssemblyAlreadyExists = True And strInventoryMethod = "PTO" Then
        oNewTemplateAssembly.Instructions("Assembly Description").Value &= "-PTO"
        strMTSAssemblyName = oNewTemplateAssembly.Instructions("Assembly Description").Value
        AddNewAssembyInstruction(oNewTemplateAssembly, "Inventory Method", "PTO")
      ElseIf strInventoryMethod = "PTS" Then
        oNewTemplateAssembly.Instructions("Assembly Description").Value &= "-PTS"
        strMTSAssemblyName = oNewTemplateAssembly.Instructions("Assembly Description").Value
        AddNewAssembyInstruction(oNewTemplateAssembly, "Inventory Method", "PTS")
      End If
    End If

#End Region

#Region " Check bom template for radius parts - create tenoning schedule"

    ' add work centers for subassemblies
    If Not strMTSAssemblyName.Contains("-MTS") And strInventoryMethod <> "PTS" Then
      ' Work centers come from instructions for every part that is neither -MTS nor PTS, which
      ' includes -MTO, -PTO and unsuffixed assemblies.
      AddAssembiesToWorkCentersFromInstructions(oWindow, oNewTemplateAssembly, oNewTemplatePart)
    ElseIf strMTSAssemblyName.Contains("-MTS") Or strInventoryMethod = "PTS" Then

      bAllPartsNoTenon = False
      ' A blank length that differs from the moulded length makes the listed profiles candidates
      ' for cut-down handling. On sliding doors this applies only when some glass unit in a slab
      ' has a rail width under 4; other products always qualify.
      If Not CommonConstants.SinglesAreEqual(sngCutLength, sngPartLength) Then ' compare blank and moulded sizes
        Select Case strOldProfile
          Case "1700", "1704", "1608", "1765", "1795", "1712", "1797", "1714", "1801", "1798"
            If CC_IsSlidingDoor(oWindow) Then
              Dim sngPanelWidth As Single = 0
              Dim oSlabUnit As AWindow
              Dim oGlassUnit As AWindow
              For Each oSlabUnit In oWindow.SubUnits.GetByType(SubUnitTypes.SlabUnit)
                For Each oGlassUnit In GetAllSubUnitsInSlabByType(oSlabUnit, SubUnitTypes.GlassUnit)
                  If Not IsNothing(oGlassUnit.Dimensions("Rail Width")) AndAlso oGlassUnit.Dimensions("Rail Width").Value < 4 Then
                    bAllPartsNoTenon = True
                  End If
                Next
              Next
            Else
              bAllPartsNoTenon = True
            End If
        End Select

        ' Marks the copied part and the template list as a cut-down part, with the original part
        ' type as its parts-list value. The "No Tenon" instructions are updated only where they
        ' already exist on the part or assembly.
        If bAllPartsNoTenon Then
          AddNewPartInstruction(oNewTemplatePart, "Cut Down Part", "Yes")
          oTemplateInstructionList.Add(New MultilevelBomInstruction("Cut Down Part", "Yes"))
          AddNewPartInstruction(oNewTemplatePart, "1193W - MJ Parts List", strOldPartType)
          oTemplateInstructionList.Add(New MultilevelBomInstruction("1193W - MJ Parts List", strOldPartType))

          If Not IsNothing(oNewTemplatePart.Instructions("No Tenon")) Then oNewTemplatePart.Instructions("No Tenon").Value = "False"
          If Not IsNothing(oNewTemplateAssembly.Instructions("No Tenon")) Then oNewTemplateAssembly.Instructions("No Tenon").Value = "False"
        Else
          If Not IsNothing(oNewTemplatePart.Instructions("No Tenon")) Then oNewTemplatePart.Instructions("No Tenon").Value = "True"
          If Not IsNothing(oNewTemplateAssembly.Instructions("No Tenon")) Then oNewTemplateAssembly.Instructions("No Tenon").Value = "True"
        End If
      Else
        ' When cut and part lengths match, the listed profiles are set to no tenon on the part,
        ' the assembly and the template list.
        Select Case strOldProfile
          Case "1700", "1704", "1608", "1765", "1795", "1712", "1797", "1714", "1801", "1798"
            If Not IsNothing(oNewTemplatePart.Instructions("No Tenon")) Then oNewTemplatePart.Instructions("No Tenon").Value = "True"
            If Not IsNothing(oNewTemplateAssembly.Instructions("No Tenon")) Then oNewTemplateAssembly.Instructions("No Tenon").Value = "True"

            ' make all tenons "No Tenon"
            If Not IsNothing(oTemplateInstructionList("No Tenon")) Then oTemplateInstructionList("No Tenon").Value = "True"
        End Select
      End If

    End If

#End Region

    ' exterior door jambs without a sill
    If CC_IsExteriorDoor(Common.Windows(0)) AndAlso (strOldPartType = "Jamb" And (strPartDescription.Contains("Left") Or strPartDescription.Contains("Right") Or strPartDescription.Contains("Side"))) Then
      ' The sill question is read from the parent wrapping, not the unit. Only "No Sill" turns off
      ' tenoning for side, left and right exterior door jambs.
      Dim strDoorSill As String = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill", True)
      If strDoorSill = "No Sill" Then
        If Not IsNothing(oNewTemplatePart.Instructions("No Tenon")) Then oNewTemplatePart.Instructions("No Tenon").Value = "True"
        If Not IsNothing(oNewTemplateAssembly.Instructions("No Tenon")) Then oNewTemplateAssembly.Instructions("No Tenon").Value = "True"

        ' make all tenons "No Tenon"
        If Not IsNothing(oTemplateInstructionList("No Tenon")) Then oTemplateInstructionList("No Tenon").Value = "True"
      End If
    End If

#Region "Add production line instruction to assemblies and parts (unit)"

    ' The argument array is reused for the second call. Only element 1 changes from "Unit" to
    ' "Bottom Sash".
    Dim oArgs(1) As Object
    oArgs(0) = oWindow
    oArgs(1) = "Unit"
    ' add unit production lines 
    Dim strProductionLine As String = CType(LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", _
      "GetProductionLine_Units_Wood", oArgs), String)

    ' The radius and direct-set line is queried again as a bottom sash when the assembly, its
    ' parent or its grandparent is named "Sash - Bottom". The parent checks test for Nothing
    ' before reading Name.
    If strProductionLine = "Radius and Direct Set Assembly" Then
      Dim oGrandParent As MultilevelBom
      Dim oParent As MultilevelBom

      oParent = BOM_GetParentAssembly(oWindow.ParentCommon, oAssembly)
      oGrandParent = BOM_GetParentAssembly(oWindow.ParentCommon, oParent)
      If (IsNothing(oParent) = False AndAlso oParent.Name = "Sash - Bottom") Or oAssembly.Name = "Sash - Bottom" Or (IsNothing(oGrandParent) = False AndAlso oGrandParent.Name = "Sash - Bottom") Then
        oArgs(1) = "Bottom Sash"
        strProductionLine = CType(LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", _
        "GetProductionLine_Units_Wood", oArgs), String)
      End If
    End If

    ' The finished wood part length goes on both the part and the new assembly. It is also used
    ' for make-to-order parts in the cut-down length test below.
    Dim sngWoodPartLength As Single = GetFinishedWoodPartLength(oWindow, oAssembly, oPart)
    AddNewPartInstruction(oNewTemplatePart, "Finished Wood Part Length", sngWoodPartLength)
    AddNewAssembyInstruction(oNewTemplateAssembly, "Finished Wood Part Length", sngWoodPartLength)

    ' Applies only to non-radius parts on hung, sliding and casement products, or on the matching
    ' production lines, and then only for the profiles listed below.
    If IsNothing(oNewTemplatePart.Instructions("Radius")) AndAlso (CC_IsDoubleHung(oWindow) Or CC_IsSingleHung(oWindow) Or CC_IsDoubleSingleHungStudio(oWindow) Or CC_IsDoubleSingleHungTransom(oWindow) Or _
      CC_IsSingleSliding(oWindow) Or CC_IsDoubleSliding(oWindow) Or CC_IsTripleSliding(oWindow) Or CC_IsQuadSliding(oWindow) Or _
      strProductionLine = "Double Hung Assembly" Or strProductionLine = "Sliding Window Assembly" Or CC_IsCasementProduct(oWindow) Or strProductionLine = "Casement Assembly") Then
      Select Case strOldProfile
        Case "1304", "1306", "1336", "1308", "1302", "1320", "1322", "1343", "1328", "1330", "1305", "1391", "1392", _
        "1393", "1394", "1395", "1396", "1408", "1409", "1412", "1410", "1411", "6303", "6302", "6300", "6305", "6301", _
        "1371", "1372", "1323", "1329", "1356", "1325", "1300", "1339", "1317", "1319", "1398", "1399", "1358", "1642", "6502", "1332", "1334", _
        "1000", "1070", "1071", "1217", "1219", "1232", "1233", "1234", "1235", "1236", "1007", "1011", "1068", "1069", "1084", "1875"

          Dim bCutDownPartNoTenon As Boolean = False

          ' Stock parts compare part length with cut length, and "MakeToOrderWoodPart" compares
          ' finished length with cut length. A gap over 0.009 makes the part cut down; for
          ' example, 30.5 against 30.25 differs by 0.25. Pine parts in six of the listed profiles
          ' are always cut down. "MakeToOrderRadiusWoodPart" takes the stock-part test.
          If oPart.ID <> "MakeToOrderWoodPart" Then
            If (Abs(sngPartLength - sngCutLength) > 0.009 Or (Not IsNothing(oPart.Instructions("Species")) AndAlso oPart.Instructions("Species").Value = "Pine" AndAlso (strOldProfile = "1317" Or strOldProfile = "1319" Or strOldProfile = "1398" Or strOldProfile = "1399" Or strOldProfile = "1358" Or strOldProfile = "1642"))) Then
              bCutDownPartNoTenon = True
            End If
          ElseIf oPart.ID = "MakeToOrderWoodPart" Then
            If (Abs(sngWoodPartLength - sngCutLength) > 0.009 Or (Not IsNothing(oPart.Instructions("Species")) AndAlso oPart.Instructions("Species").Value = "Pine" AndAlso (strOldProfile = "1317" Or strOldProfile = "1319" Or strOldProfile = "1398" Or strOldProfile = "1399" Or strOldProfile = "1358" Or strOldProfile = "1642"))) Then
              bCutDownPartNoTenon = True
            End If
          End If

          ' The top sash of radius-head and radius-in-square-out units never counts as cut down,
          ' whatever the length test gave.
          If (bIsRadiusHead = True Or bIsRadiusInSquareOutTop = True) And oAssembly.Name = "Sash - Top" Then bCutDownPartNoTenon = False

          If bCutDownPartNoTenon = True Then
            Dim strLookupTemp As String = ""
            Dim strColumn1 As String = "-"
            Dim strColumn2 As String = "-"
            ' Looks up a profile-keyed attribute, passing "-" for both column arguments. The
            ' result becomes the label and parts-list value added below.
            strLookupTemp = CommonConstants.PK_LookupAttribute(oWindow, "427", strOldProfile, strColumn1, strColumn2)
            AddNewPartInstruction(oNewTemplatePart, "Cut Down Part", "Yes")
            oTemplateInstructionList.Add(New MultilevelBomInstruction("Cut Down Part", "Yes"))
            ' add or remove part labels
            Dim oRouteCodes As ArrayList = oNewTemplateAssembly.Routing ' add or remove route code
            ' Moulding profiles get moulding cut-list and label instructions, a moulding route
            ' code and a 2-unit lead time, except on radius-in-square-out units. All other
            ' profiles get double-hung tenoning list and label instructions and a tenoning route
            ' code.
            Select Case strOldProfile
              Case "1317", "1319", "1398", "1399", "1358", "1642", "1000", "1070", "1071", "1217", "1219", "1232", "1233", "1234", "1235", "1236", "1007", "1011", "1068", "1069", "1084", "1875"
                If bIsRadiusInSquareOutTop = True Then
                  ' no labels for radius in square out parts
                Else
                  AddNewPartInstruction(oNewTemplatePart, "1303W - Moulding MJ Cut List", strLookupTemp)
                  AddNewPartInstruction(oNewTemplatePart, "1304W - Moulding MJ Label", strLookupTemp)
                  BOM_AddRouteCodes(oRouteCodes, "Bradedor Moulding MJ", 205, 0, 0)
                  AddNewAssembyInstruction(oNewTemplateAssembly, "Leadtime Bradedor Moulding MJ", CType(2, String))
                End If
              Case Else
                AddNewPartInstruction(oNewTemplatePart, "1268W - Double Hung Tenoning Parts List", strLookupTemp)
                ' The two machine-specific names share one label value, while the parts-list
                ' instruction above keeps the machine name.
                If strLookupTemp = "Double Hung T-6 Machine #1" Or strLookupTemp = "Double Hung T-6 Machine #2" Then strLookupTemp = "Double Hung T-6"
                AddNewPartInstruction(oNewTemplatePart, "1269W - Tenoning Part Label", strLookupTemp)
                BOM_AddRouteCodes(oRouteCodes, "Bradedor Double Hung Tenoning", 196, 0, 0)
                AddNewAssembyInstruction(oNewTemplateAssembly, "Leadtime Bradedor Double Hung Tenoning", CType(2, String))
            End Select

            If Not IsNothing(oNewTemplatePart.Instructions("No Tenon")) Then oNewTemplatePart.Instructions("No Tenon").Value = "False"
            If Not IsNothing(oNewTemplateAssembly.Instructions("No Tenon")) Then oNewTemplateAssembly.Instructions("No Tenon").Value = "False"

          ElseIf oNewTemplatePart.ID <> "MakeToOrderWoodPart" Then

            ' all parts that are purchased need to be no tenon (assembly and part)
            If Not IsNothing(oNewTemplatePart.Instructions("No Tenon")) Then oNewTemplatePart.Instructions("No Tenon").Value = "True"
            If Not IsNothing(oNewTemplateAssembly.Instructions("No Tenon")) Then oNewTemplateAssembly.Instructions("No Tenon").Value = "True"
            ' make all tenons "No Tenon"
            If Not IsNothing(oTemplateInstructionList("No Tenon")) Then oTemplateInstructionList("No Tenon").Value = "True"
          End If

      End Select
    End If

    ' direct set corner units - CNC router
    If strWindowProductName = "Direct Set Corner Units" Then
      Dim strOrientation As String
      strOrientation = GetInstructionValues(oNewTemplatePart.Instructions("Part Orientation"))
      ' And binds tighter than Or. The router code is added either for a perimeter jamb at head or
      ' sill, or for any part whose ID is "MadeToOrderDoubleSpade".
      If strOldPartType = "Perimeter Jamb" And (strOrientation = "Head" Or strOrientation = "Sill") _
        Or oPart.ID = "MadeToOrderDoubleSpade" Then BOM_AddRouteCodes(oNewTemplateAssembly.Routing, "CNC Router", 83, 0, 0)
    End If

#End Region

    Dim bIsRadiusInSquareOutProfile As Boolean
    If strOldProfile = "2029" Then bIsRadiusInSquareOutProfile = True

#Region "Radius parts warning messages"

    Dim strTenonDrawingPartWarningMessage As String = ""
    ' Seeds the tenon drawing value from the part. When empty, it is filled later from the
    ' assembly or the "No Tenon" state.
    If Not IsNothing(oNewTemplatePart.Instructions("Tenon Drawing")) Then strTenonDrawingPartWarningMessage = oNewTemplatePart.Instructions("Tenon Drawing").Value

    Dim bIsForgentUnit As Boolean = CC_IsForgent(oWindow)
    Dim strRoutingKey As String = ""
    ' Common-level assemblies take the wrapping production line, and all other assemblies take the
    ' unit line. When CC_IsForgent is True, the fixed key replaces either lookup.
    If BOM_CheckIfCommonLevelAssembly(oWindow.ParentCommon, oAssembly) Then
      Dim oArguments(1) As Object
      oArguments(0) = oWindow.ParentCommon
      oArguments(1) = oAssembly
      ' add wrapping production lines
      If bIsForgentUnit = False Then
        strRoutingKey = CType(LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "GetProductionLine_Wrapping_Wood", oArguments), String)
      Else
        strRoutingKey = "Manawa" ' overrides design application
      End If
    Else
      Dim oArguments(1) As Object
      oArguments(0) = oWindow
      oArguments(1) = "Unit"
      ' add unit production lines 
      If oAssembly.Name.Contains("Sash") And oAssembly.Name <> "Sash - Bottom" Or oAssembly.Name.Contains("Panel") Or oAssembly.Name.Contains("PDL") Then
        oArguments(1) = "Sash"
      ElseIf oAssembly.Name = "Sash - Bottom" Then
        oArguments(1) = "Bottom Sash"
      End If

      If bIsForgentUnit = False Then
        strRoutingKey = CType(LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "GetProductionLine_Units_Wood", oArguments), String)
      Else
        strRoutingKey = "Manawa" ' overrides design application
      End If
    End If

    Dim bIsRadiusDirectSetRouting As Boolean = False
    Dim bIsRadiusDoorAssemblyRouting As Boolean = False
    ' Only extension jamb, exterior casing and mull assemblies are checked. A matching route code
    ' or releasing view on the parent marks them as radius direct-set or radius door routing,
    ' which later blocks the packaging and bundling overrides.
    If oAssembly.Name.Contains("Extension Jamb") Or oAssembly.Name.Contains("Exterior Casing") Or oAssembly.Name.Contains("Mull") Then
      If BOM_CheckRouteCodeExist(oAssembly, "Bradedor Radius and Direct Set Assembly") = True Or _
        GetInstructionValues(oAssembly.Instructions("Releasing View")) = "2066W - Radius and Direct Sets" Then
        bIsRadiusDirectSetRouting = True
      End If
      If BOM_CheckRouteCodeExist(oAssembly, "Bradedor Radius Door Assembly") = True Or BOM_CheckRouteCodeExist(oAssembly, "Bradedor Radius Door Master") = True Or _
        GetInstructionValues(oAssembly.Instructions("Releasing View")) = "2103W - Bradedor Radius Doors" Then
        bIsRadiusDoorAssemblyRouting = True
      End If
    End If

    bIsForgent = False
    ' The routing key overrides are tested in order and only the first match applies. Grille parts
    ' come first, then PDL and K-bar parts outside the named series, then ship-loose parts,
    ' stand-alone component parts, unapplied screens and floor-sill sills.
    If oNewTemplatePart.Description.Contains("Grille Bar") Or oNewTemplatePart.Description.Contains("Removable Bar") Or _
        oNewTemplatePart.Description.Contains("Grille Surround") Then
      strRoutingKey = "Wood Grille Assembly"
    ElseIf (oNewTemplatePart.Description.Contains("PDL Bar") Or oAssembly.Name.Contains("K-Bar")) And Not oWindow.SeriesName = "Vivante Windows and Doors" Then
      ' A special-pattern interior PDL bar on the fixed key gets a cut-parts route code on the new
      ' assembly and a 2-unit lead time on the parent. This happens only when the parent lacks
      ' that route code.
      If strRoutingKey = "Manawa" AndAlso oNewTemplatePart.Description.Contains("Interior PDL Bar Special Pattern") Then
        If BOM_CheckRouteCodeExist(oAssembly, "Manawa Cut Parts") = False Then
          Dim oRoute As ArrayList = oNewTemplateAssembly.Routing
          BOM_AddRouteCodes(oRoute, "Manawa Cut Parts", 164, 0, 0)
          If IsNothing(oAssembly.Instructions("Leadtime Manawa Cut Parts")) Then AddNewAssembyInstruction(oAssembly, "Leadtime Manawa Cut Parts", CType(2, String))
        End If
      ElseIf oNewTemplateAssembly.Parts.Count > 0 And Not (oWindow.SeriesName = "VistaLuxe Collection" And CC_IsComplementaryProducts(oWindow) = False And CC_IsComponentPartsPDLKit(oWindow) = False And _
        CC_IsVistaLuxeWoodCore(oWindow) = False And strWindowProductName <> "Direct Set Corner Units" And strProductionLine <> "VistaLuxe Window Assembly" And strProductionLine <> "VistaLuxe Door Assembly" And strProductionLine <> "Bradedor VistaLuxe Oversized") Then

        strRoutingKey = "PDL Cutting"
        ' The tape color is added only when the template did not already supply one.
        If IsNothing(oNewTemplateAssembly.Instructions("Bar Tape Color")) Then AddNewAssembyInstruction(oNewTemplateAssembly, "Bar Tape Color", CustomString("ReturnPDLBarTapeColor", Nothing, oWindow))

        Select Case strProductionLine
          Case "Double Hung Assembly", "Sliding Window Assembly"

            Dim strRecordsUnitUnitType As String = ""
            If CC_IsFieldService(oWindow) Then
              strRecordsUnitUnitType = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Replacement Item", True)
            Else
              strRecordsUnitUnitType = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True)
            End If

            ' On hung and sliding lines, non-pine species and the listed profiles go to the kit
            ' lane. Sash-only units and sash kits never do. Casement lines always take the
            ' casement key.
            If Not GetInstructionValues(oNewTemplatePart.Instructions("Species")) = "Pine" Then bIsForgent = True

            Select Case strOldProfile
              Case "5850", "5851", "5852", "5854", "5856", "5847"
                bIsForgent = True
            End Select

            ' sash only and sash kits do not go to the DH kit lane
            If strRecordsUnitUnitType = "Sash Only" Or strWindowProductName = "Sash Kits" Then bIsForgent = False

            If bIsForgent = True Then strRoutingKey = "DH Kit Lane"
            bIsForgent = False

          Case "Casement Assembly"
            bIsForgent = True

            If bIsForgent = True Then strRoutingKey = "Casement Assembly"
            bIsForgent = False
        End Select

        Dim bIsRadiusDoor As Boolean = False
        Dim strComponentParts As String
        ' A component profile starting with "FORGENT" suppresses the PDL route code. bIsForgent is
        ' False at this point in every path, so only this test and the existing-route check
        ' decide.
        strComponentParts = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Component Profile", True)
        If strComponentParts.StartsWith("FORGENT") Then bIsRadiusDoor = True

        If bIsForgent = False And bIsRadiusDoor = False Then
          If Not BOM_CheckRouteCodeExist(oNewTemplateAssembly, "Bradedor PDL") Then
            Dim oRouteCodes As ArrayList = oNewTemplateAssembly.Routing ' add or remove route code
            BOM_AddRouteCodes(oRouteCodes, "Bradedor PDL", 117, 0, 0)
            If IsNothing(oNewTemplateAssembly.Instructions("Leadtime Bradedor PDL")) Then AddNewAssembyInstruction(oNewTemplateAssembly, "Leadtime Bradedor PDL", CType(2, String))
          End If
        End If

      End If
    ElseIf GetInstructionValues(oPart.Instructions("Ship Loose")) = "Yes" And Not CC_IsMultiSlide(oWindow) And bIsRadiusDirectSetRouting = False And bIsRadiusDoorAssemblyRouting = False Then
      ' Ship-loose parts go to packaging unless the unit is a multi-slide or the parent carries
      ' either radius routing.
      strRoutingKey = "Packaging"
    ElseIf CC_IsStandAloneComponentPartsWoodPart(oWindow) Then
      strRoutingKey = "Packaging"
    ElseIf oAssembly.Name = "Screen" AndAlso GetInstructionValues(oAssembly.Instructions("Screen(s) Applied")) = "No" Then
      strRoutingKey = "Bundling"
    ElseIf BOM_CheckRouteCodeExist(oAssembly.Routing, "Bradedor VistaLuxe Door Sills") And oAssembly.Name = "Sill" And CC_IsWindowWithFloorSill(oWindow) Then
      strRoutingKey = "Bradedor VistaLuxe Door Sills"
    End If

    ' The destination starts as the upper-cased routing key. The oversized line maps to the window
    ' assembly destination, and stand-alone component wood parts get their own destination.
    Dim strDestination As String = strRoutingKey.ToUpper

    If strDestination = "BRADEDOR VISTALUXE OVERSIZED" Then
      strDestination = "BRADEDOR VISTALUXE WINDOW ASSEMBLY"
    ElseIf CC_IsStandAloneComponentPartsWoodPart(oWindow) Then
      strDestination = "COMPONENT PARTS WOOD PART"
    End If

    ' Make-to-stock and PTS parts go back to the plain upper-cased routing key, undoing the
    ' mapping just above. For them, everything inside the -MTO branch below is skipped, including
    ' drawings and schedules.
    If strMTSAssemblyName.Contains("-MTS") Or strInventoryMethod = "PTS" Then
      strDestination = strRoutingKey.ToUpper
    ElseIf strMTSAssemblyName.Contains("-MTO") Then
      ' Make-to-order parts go to kitting. Radius parts and the grille, PDL, radius direct-set and
      ' radius door keys keep their own routing key instead.
      strDestination = "MTO KITTING"
      If Not IsNothing(oNewTemplatePart.Instructions("Radius")) Or strRoutingKey = "Wood Grille Assembly" Or strRoutingKey = "PDL Cutting" Or strRoutingKey = "Radius and Direct Set Assembly" Or strRoutingKey = "Radius Door Assembly" Then
        strDestination = strRoutingKey.ToUpper
      End If

      If strDestination = "MTO KITTING" Then
        Dim strMTOKittingDesDesc As String
        ' Kitting destinations get a category suffix. For example, a category of "DH SASH" gives
        ' "MTO KITTING-DH SASH".
        strMTOKittingDesDesc = GetMTOKittingDestinationDescriptionCategory(oWindow, oAssembly, strRoutingKey)
        strDestination = strDestination & "-" & strMTOKittingDesDesc
      End If

      ' Only the first five characters are compared. For example, "2077W - ..." becomes "2077W".
      ' Shorter values stay whole and match no case.
      Dim strReleasingView As String = GetInstructionValues(oAssembly.Instructions("Releasing View"))
      If strReleasingView.Length > 5 Then
        strReleasingView = strReleasingView.Substring(0, 5)
      End If

      Dim strModel As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True)
      Select Case strReleasingView
        Case "2077W", "2120W"
          ' Under "2120W", PDL assemblies go to PDL cutting and all others to the loose-sash
          ' kitting. Under "2077W", stiles and rails go to DH sash kitting, and other parts go by
          ' model to sliding window or kit lane kitting.
          If Not strReleasingView = "2077W" And oNewTemplateAssembly.Name.Contains("PDL") Then
            strDestination = "PDL Cutting"
          ElseIf strReleasingView = "2077W" And oNewTemplateAssembly.Name.Contains("Stile") Then
            strDestination = "MTO KITTING-DH SASH"
          ElseIf strReleasingView = "2077W" And oNewTemplateAssembly.Name.Contains("Rail") Then
            strDestination = "MTO KITTING-DH SASH"
          ElseIf strReleasingView = "2120W" Then
            strDestination = "MTO KITTING-DH LOOSE SASH"
          ElseIf strModel.Contains("#916") Then
            strDestination = "MTO KITTING-SLIDING WINDOW"
          Else
            strDestination = "MTO KITTING-DH KIT LANE"
          End If
      End Select

      ' Sills bound for the radius door destination whose parent has the swing door sill route
      ' code are redirected to swing door sill assembly, in mixed case.
      If oAssembly.Name.StartsWith("Sill") AndAlso (strDestination = "RADIUS DOOR ASSEMBLY" And BOM_CheckRouteCodeExist(oAssembly, "Bradedor Swing Door Sills")) Then
        strDestination = "Swing Door Sill Assembly"
      End If

      ' The moulder drawing comes from the assembly, else the part, else a default path built from
      ' the profile. For example, a profile value of 1234 gives "Profile/1234.dxf". It is added to
      ' the part and the template list only when the part lacks one.
      Dim strMoulderDrawing As String = ""
      If Not IsNothing(oNewTemplateAssembly.Instructions("Moulder Drawing")) Then
        strMoulderDrawing = oNewTemplateAssembly.Instructions("Moulder Drawing").Value
      ElseIf Not IsNothing(oNewTemplatePart.Instructions("Moulder Drawing")) Then
        strMoulderDrawing = oNewTemplatePart.Instructions("Moulder Drawing").Value
      Else
        strMoulderDrawing = "Profile/" & strOldProfile & ".dxf"
      End If

      If IsNothing(oNewTemplatePart.Instructions("Moulder Drawing")) Then
        AddNewPartInstruction(oNewTemplatePart, "Moulder Drawing", strMoulderDrawing)
        oTemplateInstructionList.Add(New MultilevelBomInstruction("Moulder Drawing", strMoulderDrawing))
      End If

      ' An empty tenon drawing is filled from the assembly. Failing that, "No Tenon" of "True"
      ' gives "No Tenon" and any other value gives a tenoner path built from the profile. With no
      ' "No Tenon" instruction it stays empty.
      If strTenonDrawingPartWarningMessage = "" Then
        If Not IsNothing(oNewTemplateAssembly.Instructions("Tenon Drawing")) Then
          strTenonDrawingPartWarningMessage = oNewTemplateAssembly.Instructions("Tenon Drawing").Value
        ElseIf Not IsNothing(oNewTemplatePart.Instructions("No Tenon")) Then
          If Not oNewTemplatePart.Instructions("No Tenon").Value = "True" Then
            strTenonDrawingPartWarningMessage = "Tenoner/" & strOldProfile & ".dxf"
          ElseIf oNewTemplatePart.Instructions("No Tenon").Value = "True" Then
            strTenonDrawingPartWarningMessage = "No Tenon"
          End If
        End If
      End If

      ' A tenon drawing instruction is added only for parts that have a "No Tenon" instruction not
      ' equal to "True" and no drawing yet.
      If IsNothing(oNewTemplatePart.Instructions("Tenon Drawing")) AndAlso Not IsNothing(oNewTemplatePart.Instructions("No Tenon")) Then
        If Not oNewTemplatePart.Instructions("No Tenon").Value = "True" Then
          AddNewPartInstruction(oNewTemplatePart, "Tenon Drawing", strTenonDrawingPartWarningMessage)
          oTemplateInstructionList.Add(New MultilevelBomInstruction("Tenon Drawing", strTenonDrawingPartWarningMessage))
        End If
      End If

      ' drip cap part
      Dim bDripCapPart As Boolean
      If strOldProfile = "4520" Then bDripCapPart = True

      ' When bIsVivante is False, either the wood panel parts list or the moulding and tenoning
      ' schedule with the finished-parts label is added. When True, the alternate schedule, cart
      ' list and milling route code are added.
      If Not bIsVivante Then
        ' The panel category branch needs the named primary moulder and no S2S schedule
        ' instruction. Its category goes to both the parts list and the label, and the panel width
        ' and height are copied to the assembly.
        If (Not IsNothing(oNewTemplatePart.Instructions("Primary Moulder")) AndAlso oNewTemplatePart.Instructions("Primary Moulder").Value = "KK Sash Specials (84)") And IsNothing(oNewTemplatePart.Instructions("1166W - S2S Schedule")) Then

          Dim strStile_RailEdgeProfile As String
          Dim strCatLoc7Value As String = "60 - Misc"

          ' The category comes from the original part type. Stiles split into lock and hinge by an
          ' MPT or SPT edge; for example, "Stile" with an "MPT" edge gives "10 - Lock Stile".
          ' "Intermediate Rail" gives "40 - Intermediate Rail/Stile". Unmatched types keep "60 -
          ' Misc".
          If strOldPartType.Contains("Stile") And strOldPartType.Contains("Intermediate") = False Then
            strStile_RailEdgeProfile = GetInstructionValues(oPart.Instructions("Stile/Rail Edge"))
            If strStile_RailEdgeProfile.Contains("MPT") Or strStile_RailEdgeProfile.Contains("SPT") Then
              strCatLoc7Value = "10 - Lock Stile"
            Else
              strCatLoc7Value = "20 - Hinge Stile"
            End If
          ElseIf (strOldPartType.Contains("Rail") Or strOldPartType.Contains("Checkrail")) And strOldPartType.Contains("Intermediate") = False Then
            strCatLoc7Value = "30 - Top/Bottom Rail"
          ElseIf strOldPartType.Contains("Intermediate") Then
            strCatLoc7Value = "40 - Intermediate Rail/Stile"
          ElseIf strOldPartType = "Wood Panel" Then
            strCatLoc7Value = "50 - Wood Panel"
          ElseIf strOldPartType = "Flat Panel" Then
            strCatLoc7Value = "50 - Flat Panel"
          ElseIf strOldPartType = "Raised Panel" Then
            strCatLoc7Value = "50 - Raised Panel"
          End If

          ' add panel width and height to routing
          AddNewPartInstruction(oNewTemplatePart, "1205W - Wood Panel Parts List", strCatLoc7Value)
          oTemplateInstructionList.Add(New MultilevelBomInstruction("1205W - Wood Panel Parts List", strCatLoc7Value))
          AddNewPartInstruction(oNewTemplatePart, "1230W - Wood Panel Label", strCatLoc7Value)
          oTemplateInstructionList.Add(New MultilevelBomInstruction("1230W - Wood Panel Label", strCatLoc7Value))
          AddNewAssembyInstruction(oNewTemplateAssembly, "Panel Width", GetInstructionValues(oPart.Instructions("Panel Width")))
          AddNewAssembyInstruction(oNewTemplateAssembly, "Panel Height", GetInstructionValues(oPart.Instructions("Panel Height")))

        ElseIf IsNothing(oNewTemplatePart.Instructions("1166W - S2S Schedule")) And IsNothing(oNewTemplatePart.Instructions("Radius")) Then
          ' An empty tenon drawing is written as "-", so the schedule instruction always has a
          ' value.
          Dim strTenonDrawingCheck As String = strTenonDrawingPartWarningMessage
          If strTenonDrawingCheck = "" Then strTenonDrawingCheck = "-"
          AddNewPartInstruction(oNewTemplatePart, "1096W - Moulding/Tenoning Schedule", strTenonDrawingCheck)
          oTemplateInstructionList.Add(New MultilevelBomInstruction("1096W - Moulding/Tenoning Schedule", strTenonDrawingCheck))
          ' Exterior door astragals override both the routing key and the destination.
          If CC_IsExteriorDoor(oWindow) And oNewTemplatePart.Description.Contains("Astragal") Then
            strRoutingKey = "Swing Door Astragals"
            strDestination = strRoutingKey.ToUpper
          End If
          ' The label normally shows the routing key in its original case. It shows the
          ' destination only for swing door sills or the door-sill override.
          Dim strDestinationPrint As String = strRoutingKey
          If strDestination = "Swing Door Sill Assembly" Then strDestinationPrint = strDestination

          If strProductionLine = "VistaLuxe Window Assembly" And oAssembly.Name = "Sill" And BOM_CheckRouteCodeExist(oAssembly.Routing, "Bradedor VistaLuxe Door Sills") Then
            strDestination = "MTO KITTING-VISTALUXE DOOR SILL ASSEMBLY"
            strDestinationPrint = "Vistaluxe Door Sill Assembly"
          End If

          Dim bIsSlidingDoorUnit As Boolean = False
          Dim bIsFieldService As Boolean = CC_IsFieldService(oWindow)
          Dim strRecordsUnitUnitType As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True)
          Dim strRecordsUnitReplaceItem As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Replacement Item", True)
          Dim bIsGlazingBead As Boolean = False
          ' Field-service units with a replacement item use that item in place of the unit type.
          ' Stand-alone component wood parts are always treated as a component part kit.
          If bIsFieldService = True And Not strRecordsUnitReplaceItem = "" Then strRecordsUnitUnitType = strRecordsUnitReplaceItem
          If CC_IsStandAloneComponentPartsWoodPart(oWindow) Then strRecordsUnitUnitType = "Component Part Kit"

          Select Case strRecordsUnitUnitType
            Case "Component Part Kit"
              Dim strComponentPart As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Component Part Type", True)
              If strComponentPart = "" Then
                strComponentPart = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Replacement Component Part Type", True)
              End If

              If CC_IsStandAloneComponentPartsWoodPart(oWindow) And GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Part Category", True) = "Glazing Bead" Then
                strComponentPart = "Glazing Bead"
              End If

              ' The listed component part types set bIsSlidingDoorUnit. "Glazing Bead" also sets
              ' the glazing bead flag, and an empty component type falls back to the replacement
              ' component type first.
              Select Case strComponentPart
                Case "Extension Jambs", "Exterior Casing/Accessories", "Interior Casing/Accessories", "Glazing Bead", "Saddle Only", "Stops", "Operator Cover", "Stops/Operator Cover"
                  bIsSlidingDoorUnit = True
                  If strComponentPart = "Glazing Bead" Then bIsGlazingBead = True
              End Select
          End Select

          ' Component kits not on radius direct-set routing are labelled and routed to bundling,
          ' with glazing beads going to bead cutting instead.
          If bIsSlidingDoorUnit = True AndAlso Not bIsRadiusDirectSetRouting Then
            If bIsGlazingBead = False Then
              strDestinationPrint = "Bundling"
              strDestination = "MTO KITTING-BUNDLING"
            Else
              strDestinationPrint = "Bead Cutting-Bundling"
              strDestination = "BEAD CUTTING-BUNDLING"
            End If
          End If

          AddNewPartInstruction(oNewTemplatePart, "1097W - MTO Finished Parts Label", strDestinationPrint)
          oTemplateInstructionList.Add(New MultilevelBomInstruction("1097W - MTO Finished Parts Label", strDestinationPrint))
        End If
      Else
        Dim strTenonDrawingCheck As String = strTenonDrawingPartWarningMessage
        If strTenonDrawingCheck = "" Then strTenonDrawingCheck = "-"
        ' An empty tenon drawing is written as "-". The cart parts list always gets "TBD".
        AddNewPartInstruction(oNewTemplatePart, "1096F - Weinig Schedule", strTenonDrawingCheck)
        oTemplateInstructionList.Add(New MultilevelBomInstruction("1096F - Weinig Schedule", strTenonDrawingCheck))

        AddNewPartInstruction(oNewTemplatePart, "1202F - Assembly Cart Wood Parts List", "TBD")
        oTemplateInstructionList.Add(New MultilevelBomInstruction("1202F - Assembly Cart Wood Parts List", "TBD"))

        ' Added once per assembly. The parent's "Lead Time" instruction is renamed to the milling
        ' lead-time name, and its value, when numeric, replaces the default of 3.
        If Not BOM_CheckRouteCodeExist(oNewTemplateAssembly, "Fort Collins Milling and Processing") Then
          Dim strWeinigLeadtimeInstruction As String = "Leadtime Weinig"
          Dim iWeinigLeadtimeValue As Integer = 3

          If Not IsNothing(oAssembly.Instructions("Lead Time")) Then
            oAssembly.Instructions("Lead Time").Name = strWeinigLeadtimeInstruction
            If IsNumeric((oAssembly.Instructions(strWeinigLeadtimeInstruction).Value)) Then
              iWeinigLeadtimeValue = oAssembly.Instructions(strWeinigLeadtimeInstruction).Value
            End If
          End If

          Dim oRouteCodes As ArrayList = oNewTemplateAssembly.Routing
          BOM_AddRouteCodes(oRouteCodes, "Fort Collins Milling and Processing", 143, 0, 0)

          ' The lead-time value is written only when the new assembly already carries that
          ' lead-time instruction.
          If Not IsNothing(oNewTemplateAssembly.Instructions("Leadtime Fort Collins Milling and Processing")) Then AddNewAssembyInstruction(oNewTemplateAssembly, "Leadtime Fort Collins Milling and Processing", CType(iWeinigLeadtimeValue, String))
        End If
      End If
    End If

    ' Written for every part, including -MTS and PTS parts whose destination is just the
    ' upper-cased routing key.
    AddNewAssembyInstruction(oNewTemplateAssembly, "Destination", strDestination)

    If Not IsNothing(oNewTemplateAssembly.Instructions("Exterior Species")) _
      And Not IsNothing(oNewTemplateAssembly.Instructions("Interior Species")) Then

      ' An orientation blanks the other side's species on the assembly with "-". Both orientation
      ' instructions are applied in turn, so opposite values blank both sides.
      If Not IsNothing(oNewTemplateAssembly.Instructions("Species Orientation (Finished Part)")) Then
        Select Case CType(oNewTemplateAssembly.Instructions("Species Orientation (Finished Part)").Value, String)
          Case "Interior"
            oNewTemplateAssembly.Instructions("Exterior Species").Value = "-"
          Case "Exterior"
            oNewTemplateAssembly.Instructions("Interior Species").Value = "-"
        End Select
      End If

      Dim bIsRadiusHingeHead As Boolean
      If strOldProfile = "1801" Then bIsRadiusHingeHead = True

      If Not IsNothing(oNewTemplateAssembly.Instructions("Species Orientation")) Then
        Select Case CType(oNewTemplateAssembly.Instructions("Species Orientation").Value, String)
          Case "Interior"
            oNewTemplateAssembly.Instructions("Exterior Species").Value = "-"
          Case "Exterior"
            oNewTemplateAssembly.Instructions("Interior Species").Value = "-"
        End Select
      End If
    End If

#End Region

#Region "Cut length and part length (rounding)"

    ' The part's own "Cut Length (Rounded)" takes precedence over rounding "Cut Length". The
    ' result is added only to the template list, and to the part only when it was missing.
    If Not IsNothing(oNewTemplatePart.Instructions("Cut Length")) AndAlso IsNumeric(oNewTemplatePart.Instructions("Cut Length").Value) Then
      Dim sngCutLengthR As Single = Round(CSng(oNewTemplatePart.Instructions("Cut Length").Value), 0.001F, RoundingDirections.Nearest)

      If Not IsNothing(oNewTemplatePart.Instructions("Cut Length (Rounded)")) Then
        sngCutLengthR = Round(CSng(oNewTemplatePart.Instructions("Cut Length (Rounded)").Value), 0.001F, RoundingDirections.Nearest)
      Else
        AddNewPartInstruction(oNewTemplatePart, "Cut Length (Rounded)", sngCutLengthR)
      End If

      oTemplateInstructionList.Add(New MultilevelBomInstruction("Cut Length (Rounded)", sngCutLengthR))

      ' Tenon dimensions are added only for tenoned parts whose tenon drawing is neither empty nor
      ' "Moulder". "Interior Mull Casing" parts get none.
      If Not IsNothing(oNewTemplatePart.Instructions("No Tenon")) Then
        If oNewTemplatePart.Instructions("No Tenon").Value <> "True" Then
          If strTenonDrawingPartWarningMessage <> "Moulder" Then
            If Not strTenonDrawingPartWarningMessage = "" Then
              'add cut lengths to tenoning parts for conventional constructions
              Select Case strTemplatePartType
                Case "Interior Mull Casing"
                Case Else
                  ' Both dimensions come from the unrounded cut length. For example, 30.5 gives A
                  ' = 27.5 and B = 29.0 after rounding to 0.001.
                  Dim sngTenonDimA As Single = oNewTemplatePart.Instructions("Cut Length").Value - 3
                  sngTenonDimA = Round(sngTenonDimA, 0.001F, RoundingDirections.Nearest)
                  Dim sngTenonDimB As Single = oNewTemplatePart.Instructions("Cut Length").Value - 1.5
                  sngTenonDimB = Round(sngTenonDimB, 0.001F, RoundingDirections.Nearest)
                  AddNewPartInstruction(oNewTemplatePart, "Tenon Dimension A", sngTenonDimA)
                  AddNewPartInstruction(oNewTemplatePart, "Tenon Dimension B", sngTenonDimB)
                  oTemplateInstructionList.Add(New MultilevelBomInstruction("Tenon Dimension A", sngTenonDimA))
                  oTemplateInstructionList.Add(New MultilevelBomInstruction("Tenon Dimension B", sngTenonDimB))
              End Select
            End If
          End If
        End If
      End If
    End If

#End Region

    'Get Cut Down Parts
    If CC_IsSlidingDoor(oWindow) Then Call AddCutDownReportInstrucitonsforNonStandardLengthParts(Common, oNewTemplatePart, strRoutingKey, oTemplateInstructionList)

    ' add part count instruction to assembly
    AddAssemblyWoodPartsCountInstruction(oNewTemplateAssembly)

    'add run time instruction to wood parts 
    AddRunTimeInstructionToWoodPartsAndAssemblies(oNewTemplateAssembly)

#Region "Remove nonapplicable routing codes"

    Dim bIsForgentWellseam As Boolean
    If strOldProfile = "1006" Then bIsForgentWellseam = True

    ' copy applicable operations from the assembly
    For Each oItem As Workstation In oAssembly.Routing
      ' Copies the parent's workstations except the excluded descriptions, capacity entries and
      ' "Master" entries. Ship-loose parts also skip the named series workstations unless the
      ' original description contains "(Modified)".
      If oItem.Description <> "Bradedor Extrusions" And oItem.Description <> "Bradedor Hardware" And oItem.Description <> "Bradedor Metal Cutting" And oItem.Description <> "Bradedor PDL" And oItem.Description <> "Bradedor Purchasing" And (oItem.Description.Contains("Capacity") = False) _
        And Not (GetInstructionValues(oNewTemplatePart.Instructions("Ship Loose")) = "Yes" And oItem.Name.StartsWith("Bradedor VistaLuxe") And Not oPart.Description.Contains("(Modified)")) _
        And (Not oItem.Description.EndsWith("Master")) Then
        oNewTemplateAssembly.Routing.Add(oItem)

        ' A parent lead-time instruction is added only when the new assembly has none for that
        ' workstation.
        If IsNothing(oNewTemplateAssembly.Instructions("Leadtime " & oItem.Description)) Then
          If Not IsNothing(oAssembly.Instructions("Leadtime " & oItem.Description)) Then oNewTemplateAssembly.Instructions.Add(oAssembly.Instructions("Leadtime " & oItem.Description))
        End If

      End If
    Next

    ' remove route codes when all PDL parts are removed
    If oAssembly.Name.Contains("PDL") Then
      ' Clears the parent's routing when every part carries the removal flag. A parent with no
      ' parts also matches, since 0 equals 0.
      Dim icount As Integer = 0
      For Each oParts As MultilevelBomPart In oAssembly.Parts
        If Not IsNothing(oParts.Instructions(oRemoveAssemblyInstruction.Name)) Then
          icount += 1
        End If
      Next

      If icount = oAssembly.Parts.Count Then
        Dim oRoute As New ArrayList
        oAssembly.Routing = oRoute
      End If
    End If
    ' remove route codes for extension jambs
    If oAssembly.Name.Contains("Extension Jambs") And Not BOM_CheckRouteCodeExist(oAssembly, "Bradedor Radius and Direct Set Master") Then
      ' The extension jamb and glazing bead checks are skipped whenever the parent has the radius
      ' direct-set master route code.
      Dim icount As Integer = 0
      For Each oParts As MultilevelBomPart In oAssembly.Parts
        If Not IsNothing(oParts.Instructions(oRemoveAssemblyInstruction.Name)) Then
          icount += 1
        End If
      Next

      If icount = oAssembly.Parts.Count Then
        Dim oRoute As New ArrayList
        oAssembly.Routing = oRoute
      End If
    End If

    ' remove route codes for glazing beads
    If oAssembly.Name.Contains("Glazing Bead") And Not BOM_CheckRouteCodeExist(oAssembly, "Bradedor Radius and Direct Set Master") Then
      Dim icount As Integer = 0
      For Each oParts As MultilevelBomPart In oAssembly.Parts
        If Not IsNothing(oParts.Instructions(oRemoveAssemblyInstruction.Name)) Then
          icount += 1
        End If
      Next

      If icount = oAssembly.Parts.Count Then
        Dim oRoute As New ArrayList
        oAssembly.Routing = oRoute
      End If
    ElseIf BOM_CheckRouteCodeExist(oAssembly, "Bradedor Radius and Direct Set Master") And BOM_CheckRouteCodeExist(oAssembly, "Bradedor Radius and Direct Set Assembly") Then
      ' all parts removed, or labor and overhead parts only
      Dim icount As Integer = 0
      For Each oParts As MultilevelBomPart In oAssembly.Parts
        ' Labor and overhead parts count as removed. The radius direct-set assembly code is
        ' dropped once nothing else is left, while the master code is kept.
        If Not IsNothing(oParts.Instructions(oRemoveAssemblyInstruction.Name)) Or oParts.ID.StartsWith("Bradedor Labor") Or oParts.ID.StartsWith("Bradedor Overhead") Then
          icount += 1
        End If
      Next
      If icount = oAssembly.Parts.Count Then
        Call DeleteRoutingFromAssembly(oAssembly, "Bradedor Radius and Direct Set Assembly")
      End If
    End If

#End Region

    ' Returns the new subassembly, already attached to oAssembly. The grown template list reaches
    ' the caller through the ByRef parameter.
    Return oNewTemplateAssembly

  End Function

#End Region

End Class
