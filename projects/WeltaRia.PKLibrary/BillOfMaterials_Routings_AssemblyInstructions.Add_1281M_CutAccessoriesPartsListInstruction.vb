' Assigns one cut part of a wrapping assembly to a cut-accessories parts-list category, then
' attaches that category and related part and assembly instructions. It first decides whether the
' part is a special order, using the sub mull group of the first window and answers stored on the
' wrapping assembly. It then reads configurator answers from the first window and from its parent
' wrapping. A Select Case on the wrapping assembly name picks the category text, Part Type and
' Part Group. Only after that are the list, label and sort instructions added, followed by the
' assembly-level Mull, Field Mull and Product Identifier instructions and the setup length.
Imports WeltaRia
Imports TormeVex

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
  Inherits WeltaRia.VSAPKLibrary

#Region "Add Instruction Methods - _1250"

  ''' <summary>
  ''' Every path reads Common.Windows(0), so at least one window must be present. The part's
  ''' instruction collection is changed in place. Shipping protector parts in one particular series
  ''' return at once, before anything is added to them.
  ''' </summary>
  Private Sub Add_1281M_CutAccessoriesPartsListInstruction(ByVal Common As VSACommon, ByVal oWrappingAssembly As MultilevelBom, ByVal oPart As MultilevelBomPart)

    ' Get Product Name
    If (oPart.Description.Contains("Shipping Protector")) And (Common.Windows(0).SeriesName = "Forgent Series") Then
      'Cut Sills don't get shipping protector
      Exit Sub
    End If
    '03/08/11 Case 535
    Dim ProductName As String = GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Unit Type", True)

    ' The sub mull group feeds both the special-order checks just below and the reinforced-mull
    ' scan later on.
    Dim sm As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(Common.Windows(0))

    Dim Is_3_1_2_mull_jamb As Boolean 'BT-521
    Is_3_1_2_mull_jamb = oPart.Description.Contains("3 1/2")

    'BT-535: 7 - Additional programming - "Specials" designation for the NWAssembly.
    Dim NeedToSpecialOrder_RadiusWrapping As Boolean = CheckIfRadiusWrapping(sm)
    Dim NeedToSpecialOrder_GeometricWrapping As Boolean = CheckIfGeometricWrapping(sm)
    ' Either kind of wrapping starts the part as a special order; the assembly answers checked
    ' below can only switch it back off, never on.
    Dim NeedToSpecialOrder As Boolean = NeedToSpecialOrder_RadiusWrapping Or NeedToSpecialOrder_GeometricWrapping

    ' The set of exceptions depends on whether the part has a Radius instruction. Non-radius parts
    ' can be cleared by four different assembly answers, while radius parts are cleared only by
    ' the Jambs Applied rule.
    If oPart.Instructions("Radius") Is Nothing Then
      'BT-216: 5 - 384M - Specials Wrapping Assemblies: Don't "Special Order" all of the Exterior Casing/Accessories and Interior frame wrapping assemblies.
      If oWrappingAssembly.Name = "Exterior Casing/Accessories" AndAlso oWrappingAssembly.Instructions("Apply Exterior Casing/Accessories") Is Nothing = False AndAlso _
         oWrappingAssembly.Instructions("Apply Exterior Casing/Accessories").Value = "No" Then
        ' "Is Nothing = False" means the instruction exists, and AndAlso stops before .Value is
        ' read on a missing instruction.
        NeedToSpecialOrder = False
      End If

      If oWrappingAssembly.Name = "Interior Casing/Accessories" AndAlso oWrappingAssembly.Instructions("Apply Interior Casing/Accessories") Is Nothing = False AndAlso _
         oWrappingAssembly.Instructions("Apply Interior Casing/Accessories").Value = "No" Then
        NeedToSpecialOrder = False
      End If

      '3.0 addition: BT-119: 5 - 384M - Specials Wrapping Assemblies: Don't "Special Order" all of the Interior frame wrapping assemblies.
      If oWrappingAssembly.Name = "Interior Casing/Accessories" AndAlso oWrappingAssembly.Instructions("Jambs Applied") Is Nothing = False AndAlso _
         (oWrappingAssembly.Instructions("Jambs Applied").Value = "No" Or oWrappingAssembly.Instructions("Jambs Applied").Value = "Component Back-Order") Then
        ' Both "No" and "Component Back-Order" count as jambs not applied here.
        NeedToSpecialOrder = False
      End If
      If oWrappingAssembly.Name = "Interior Casing/Accessories" AndAlso oWrappingAssembly.Instructions("Purchased From Bradedor") Is Nothing = False AndAlso _
         oWrappingAssembly.Instructions("Purchased From Bradedor").Value.Length > 0 Then
        ' Any non-empty value clears the special order, whatever its text.
        NeedToSpecialOrder = False
      End If
    ElseIf oPart.Instructions("Radius") IsNot Nothing Then
      ' Radius parts skip the casing and purchased-from exceptions. Only the interior jambs rule
      ' can lift their special order.
      If oWrappingAssembly.Name = "Interior Casing/Accessories" AndAlso oWrappingAssembly.Instructions("Jambs Applied") Is Nothing = False AndAlso _
         (oWrappingAssembly.Instructions("Jambs Applied").Value = "No" Or oWrappingAssembly.Instructions("Jambs Applied").Value = "Component Back-Order") Then
        NeedToSpecialOrder = False
      End If
    End If

    ' Both mull values come from the wrapping assembly's own instructions. They are used for the
    ' shipped-loose decision and again in the Mull case at the end of the Select Case.
    Dim sMullType = GetInstructionValueFromAssemblyInstruction("Mull Type", oWrappingAssembly)
    Dim sMullConnectionType = GetInstructionValueFromAssemblyInstruction("Mull Connection Type", oWrappingAssembly)
    ' These instructions are built here but attached only near the end, after the Select Case has
    ' settled the list value. If no branch sets the value, it keeps whatever the constructor gave
    ' it.
    Dim oCutAccessoriesPartsListInstruction As New MultilevelBomInstruction("1281M - Cut Accessories Parts List")
    Dim oCutAccessoriesPartsLabelInstruction As New MultilevelBomInstruction("1258M - Cut Accessories Parts Label", "Manawa Final Assembly")
    Dim bCreate1074Instruction As Boolean = False
    ' The shipped-loose list applies only to mull covers, aluminum reinforcements and casing
    ' stops.
    If (oPart.Description.Contains("Mull Cover")) Or (oPart.Description.Contains("Flush Mull Cover")) Or (oPart.Description.Contains("Aluminum Reinforcement")) Or (oPart.Description.Contains("Casing Stop")) Then
      'Determine whether or not to add the Shipped Loose Cut Parts List instruction to these parts.
      If (Not (sMullConnectionType Is Nothing Or sMullConnectionType = "")) AndAlso (Not (sMullType Is Nothing) Or (sMullType = "")) _
            AndAlso (((sMullType = "FieldMull") AndAlso ((sMullConnectionType = "Flush Mull") Or sMullConnectionType.Contains("Impact") Or sMullConnectionType.Contains("V707"))) And Not (oPart.Instructions("Ship Loose") Is Nothing)) Then
        ' Example: mull type "FieldMull", connection type containing "Impact", and a Ship Loose
        ' instruction on the part give True. A "StandardMull" type gives False, whatever the
        ' connection type.
        bCreate1074Instruction = True
      End If
      If bCreate1074Instruction = True Then
        ' This copies the part's current Part Type value, which is read before the Exterior case
        ' below may overwrite Part Type.
        Dim o1074MInstruction As New MultilevelBomInstruction("1074M - Shipped Loose Cut Parts List", oPart.Instructions("Part Type").Value)
        oPart.Instructions.Add(o1074MInstruction)
      End If
    End If

    ' Every part gets the same sort value, "100".
    Dim oSortPartsInstruction As New MultilevelBomInstruction("Sort Parts", "100")

    ' Get Exterior Color & coating
    Dim sExteriorColor As String = GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Color", True)
    Dim sExteriorCoating As String = GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Coating", True)

    ' The jamb and casing answers are read from the parent wrapping, not from the window itself.
    Dim sJambsApplied As String = GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Jambs Applied", True)
    Dim sJambDepth As String = GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True)
    Dim sJambDepth_Other As String = GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Other Jamb Depth", True)
    Dim dJambDepthNumeric As Single
    ' When the answer is "Other", the free-entry depth replaces it before Frac2Num runs. The
    ' numeric result is only compared with 7 in the reinforced-mull rule.
    If sJambDepth = "Other" Then sJambDepth = sJambDepth_Other
    dJambDepthNumeric = Frac2Num(sJambDepth)
    Dim sAccessoriesApplied As String = GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Interior Casing/Accessories", True)
    Dim sApplyInteriorCasingAccessories As String = GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Apply Interior Casing/Accessories", True)

    Dim sExtensionJambsFinish As String = GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Extension Jamb Finish", True)
    Dim sFrameFinish As String = GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Interior Frame Finish", True)

    'BT-521: Reinforced 1/2" Mull is different:
    'Ask the user if the component has a 7 or 8 foot jamb. If it does, ask them for it to be shipped loose:
    Dim bReinforcedMull As Boolean = False
    If sm.Mulls.Count > 0 Then
      For Each M As Mull In sm.Mulls
        ' The doubled quote in the literal is a single inch mark, so the backend name matched is
        ' Reinforced 1/2" Mull.
        If M.SelectedMullOption IsNot Nothing AndAlso M.SelectedMullOption.BackendName = "Reinforced 1/2"" Mull" Then
          bReinforcedMull = True
        End If
      Next

      ' Applied jambs with depth 7 or more next to a reinforced mull may have to ship loose. When
      ' CC_AreJambsShippingLoose says so, only this local answer becomes "No". Every case below
      ' then treats the jambs as loose, while the stored question answer is left unchanged.
      If sJambsApplied = "Yes" AndAlso dJambDepthNumeric >= 7 AndAlso bReinforcedMull Then
        Dim bHaveToShipJambsLoose = CC_AreJambsShippingLoose(Common.Windows(0))
        If bHaveToShipJambsLoose Then
          sJambsApplied = "No"
        End If
      End If
    End If

    ' Names other than the three listed fall to Case Else, which acts only on assembly names
    ' starting with "Mull". Any other name leaves the list value unset.
    Select Case oWrappingAssembly.Name
      Case "Exterior Casing/Accessories"
        Dim sCasingMaterialType As String = GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True)
        Dim sApplyExteriorCasingAccessories As String = GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Apply Exterior Casing/Accessories", True)
        ' The branches are tried in order. Example: coating "Yes" with apply "No" gives "Painted
        ' Loose", while coating "No" with apply "Yes" gives "Applied". Specials wins over every
        ' other outcome.
        If NeedToSpecialOrder Then
          oCutAccessoriesPartsListInstruction.Value = "Specials"
        ElseIf sExteriorCoating = "Yes" And sApplyExteriorCasingAccessories = "Yes" Then
          oCutAccessoriesPartsListInstruction.Value = "Painted Applied"
        ElseIf sExteriorCoating = "Yes" Then
          oCutAccessoriesPartsListInstruction.Value = "Painted Loose"
        ElseIf sApplyExteriorCasingAccessories = "Yes" Then
          oCutAccessoriesPartsListInstruction.Value = "Applied"
        Else
          oCutAccessoriesPartsListInstruction.Value = "Loose"
        End If
        If oPart.Instructions("Part Type") IsNot Nothing Then
          If sCasingMaterialType.Contains("Brickmould") Or sCasingMaterialType.Contains("Flat Casing") Or sCasingMaterialType.Contains("Channel") _
              Or sCasingMaterialType.Contains("Stucco") Or sCasingMaterialType.Contains("Expander") Then
            ' Part Type becomes the casing answer only for the listed material families. A Sill
            ' Nosing description then overrides that with "Sill Nosing".
            oPart.Instructions("Part Type").Value = sCasingMaterialType
          End If

          If oPart.Description.Contains("Sill Nosing") Then
            oPart.Instructions("Part Type").Value = "Sill Nosing"
          End If
        End If

        ' BT-1750: Add the visibility part instruction to all of the parts:
        AddNewPartInstruction(oPart, "Visibility", "Exterior")

        ' For these materials the value chosen above, including "Specials", is replaced by "40 -
        ' Exterior Accessories". The list here includes Nosing but not Stucco, unlike the Part
        ' Type list above.
        If sCasingMaterialType.Contains("Brickmould") Or sCasingMaterialType.Contains("Flat Casing") Or sCasingMaterialType.Contains("Channel") Or sCasingMaterialType.Contains("Expander") Or sCasingMaterialType.Contains("Nosing") Then
          Dim bAreInH_SLengthsEqual As Boolean = False
          oCutAccessoriesPartsListInstruction.Value = "40 - Exterior Accessories"
          Dim sCasingAllFourSides As String = GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Casing All 4 Sides", True)
          ' Only casing on all four sides can merge head and sill into one group. Otherwise they
          ' always get separate groups.
          If sCasingAllFourSides = "Yes" Then
            If oPart.Description.Contains("Head") Or oPart.Description.Contains("Sill") Then
              If oPart.Description.Contains("Head") Or oPart.Description.Contains("Sill") Then
                ' Looks in the same assembly for the opposite member, a sill for a head or a head
                ' for a sill, with the same part ID and the same Cut Length text. Example: a head
                ' and a sill, both with ID 512 and cut length "36 1/2", become "Exterior
                ' Accessories Head/Sill". If the lengths differ, the head becomes "Exterior
                ' Accessories Head".
                For Each p As MultilevelBomPart In oWrappingAssembly.Parts
                  If p IsNot oPart AndAlso p.Description.Contains("Brickmould") Or p.Description.Contains("Flat Casing") Or p.Description.Contains("Channel") Or p.Description.Contains("Expander") Then
                    If (oPart.Description.Contains("Head") And p.Description.Contains("Sill")) Or (oPart.Description.Contains("Sill") And p.Description.Contains("Head")) Then
                      Dim sHPartID As String = oPart.ID : Dim sSPartID As String = p.ID
                      If sHPartID = sSPartID Then
                        Dim sHCutLength As String = GetInstructionValues(oPart.Instructions("Cut Length"))
                        Dim sSCutLength As String = GetInstructionValues(p.Instructions("Cut Length"))
                        ' Cut lengths are compared as the strings from GetInstructionValues, not
                        ' as numbers.
                        If sHCutLength = sSCutLength Then
                          bAreInH_SLengthsEqual = True
                          Exit For
                        End If
                      End If
                    End If
                  End If
                Next
              End If
              If bAreInH_SLengthsEqual Then
                If oPart.Description.Contains("Head") Or oPart.Description.Contains("Sill") Then
                  AddNewPartInstruction(oPart, "Part Group", "Exterior Accessories Head/Sill")
                End If
              Else
                If oPart.Description.Contains("Head") Then
                  AddNewPartInstruction(oPart, "Part Group", "Exterior Accessories Head")
                ElseIf oPart.Description.Contains("Sill") Then
                  AddNewPartInstruction(oPart, "Part Group", "Exterior Accessories Sill")
                End If
              End If
            ElseIf oPart.Description.Contains("Side") Then
              ' Side parts are grouped the same way whether or not head and sill were merged.
              AddNewPartInstruction(oPart, "Part Group", "Exterior Accessories Side")
            End If
          Else
            ' Without all-four-sides casing, head and sill are grouped separately, even when their
            ' lengths match.
            If oPart.Description.Contains("Head") Or oPart.Description.Contains("Sill") Then
              If oPart.Description.Contains("Head") Then
                AddNewPartInstruction(oPart, "Part Group", "Exterior Accessories Head")
              ElseIf oPart.Description.Contains("Sill") Then
                AddNewPartInstruction(oPart, "Part Group", "Exterior Accessories Sill")
              End If
            ElseIf oPart.Description.Contains("Side") Then
              AddNewPartInstruction(oPart, "Part Group", "Exterior Accessories Side")
            End If
          End If
        End If

      Case "Interior Casing/Accessories"
        ' A component part kit treats its jambs as not applied for the rest of this case.
        If ProductName = "Component Part Kit" Then
          sJambsApplied = "No"
        End If

        ' A blank interior-apply answer skips this block, so the value is decided only by the
        ' stop-protector, jamb and groove-filler steps that follow.
        If sApplyInteriorCasingAccessories <> "" Then
          If NeedToSpecialOrder Then
            oCutAccessoriesPartsListInstruction.Value = "Specials"
          ElseIf sApplyInteriorCasingAccessories = "Yes" Then
            oCutAccessoriesPartsListInstruction.Value = "Applied"
          Else
            oCutAccessoriesPartsListInstruction.Value = "Loose"
          End If
          ' Part Type takes the interior accessories answer unless that answer is "None" or blank.
          If oPart.Instructions("Part Type") IsNot Nothing AndAlso sAccessoriesApplied <> "None" And sAccessoriesApplied <> "" Then
            oPart.Instructions("Part Type").Value = sAccessoriesApplied
          End If
        End If

        If oPart.Description.Contains("Stop Protector") Then
          ' If the jamb block below runs, it overwrites this stop-protector value.
          oCutAccessoriesPartsListInstruction.Value = "11 - Interior Stop Protector"
        End If

        ' Parts 4430 and 4431 enter this block even when the jambs answer is blank. The trailing
        ' space in "Painted " lets the suffix appended below form "Painted Applied" or "Painted Loose".
        If sJambsApplied <> "" Or oPart.ID = "4431" Or oPart.ID = "4430" Then
          If NeedToSpecialOrder Then
            oCutAccessoriesPartsListInstruction.Value = "Specials"
          ElseIf sExtensionJambsFinish <> "Unfinished" And sExtensionJambsFinish <> "" And sExtensionJambsFinish <> "Primed" And oPart.SpecialOrder = False Then
            oCutAccessoriesPartsListInstruction.Value = "Painted "
          Else
            oCutAccessoriesPartsListInstruction.Value = ""
          End If
          ' Specials is never given an "Applied" or "Loose" suffix.
          If Not NeedToSpecialOrder AndAlso sJambsApplied = "Yes" Then
            oCutAccessoriesPartsListInstruction.Value &= "Applied"
          ElseIf Not NeedToSpecialOrder Then
            oCutAccessoriesPartsListInstruction.Value &= "Loose"
          End If
          If oPart.Instructions("Part Type") IsNot Nothing AndAlso oPart.Instructions("Part Width (Fractional Inches)") IsNot Nothing Then
            ' Example: a width of "4 9/16" gives the Part Type "4 9/16 Extension Jamb".
            oPart.Instructions("Part Type").Value = oPart.Instructions("Part Width (Fractional Inches)").Value & " Extension Jamb"
          End If
        End If

        ' The groove-filler checks run last in this case, so their values replace anything set
        ' earlier, including "Specials".
        If oPart.Description.Contains("Accessory Groove Filler") Then
          oCutAccessoriesPartsListInstruction.Value = "10 - Groove Filler"
          AddNewPartInstruction(oPart, "Part Group", "Accessory Groove Filler")
        ElseIf oPart.Description.Contains("Flush Frame Groove Filler") Then
          oCutAccessoriesPartsListInstruction.Value = "10 - Flush Frame Groove Filler"
          AddNewPartInstruction(oPart, "Part Group", "Flush Frame Groove Filler")
        ElseIf oPart.Description.Contains("Stepped Frame Groove Filler") Then
          oCutAccessoriesPartsListInstruction.Value = "10 - Stepped Frame Groove Filler"
          AddNewPartInstruction(oPart, "Part Group", "Stepped Frame Groove Filler")
        End If

      Case "Extension Jambs"
        ' The block also runs with a blank jambs answer for the two listed part IDs and for stop
        ' protector or casing stop parts. Any other part then gets no list value in this case.
        If sJambsApplied <> "" Or oPart.ID = "4431" Or oPart.ID = "4430" Or oPart.Description.Contains("Stop Protector") Or oPart.Description.Contains("Casing Stop") Then
          Dim bAreInH_SLengthsEqual As Boolean = False
          If oPart.Description.Contains("Stop Protector") Then
            oCutAccessoriesPartsListInstruction.Value = "11 - Interior Stop Protector"
          ElseIf oPart.Description.Contains("Casing Stop") Then
            oCutAccessoriesPartsListInstruction.Value = "15 - Casing Stop"
          Else
            ' Only "No" gives the plain extension-jamb category. "Yes" or any other non-blank
            ' answer gives the combined category with its trailing space.
            If sJambsApplied = "No" Then
              oCutAccessoriesPartsListInstruction.Value = "10 - Extension Jambs"
            Else
              oCutAccessoriesPartsListInstruction.Value = "10 - Extension Jambs and Interior Mull Covers "
            End If
          End If

          If oPart.Description.Contains("Head") Or oPart.Description.Contains("Sill") Then

            If oPart.Description.Contains("Head") Or oPart.Description.Contains("Sill") Then
              ' This is the same head/sill pairing as in the exterior case, but without the
              ' all-four-sides condition. It searches for extension jamb or casing stop parts with
              ' the same ID and cut length.
              For Each p As MultilevelBomPart In oWrappingAssembly.Parts
                If p IsNot oPart AndAlso p.Description.Contains("Extension Jamb") Or p.Description.Contains("Casing Stop") Then
                  If (oPart.Description.Contains("Head") And p.Description.Contains("Sill")) Or (oPart.Description.Contains("Sill") And p.Description.Contains("Head")) Then
                    Dim sHPartID As String = oPart.ID : Dim sSPartID As String = p.ID
                    If sHPartID = sSPartID Then
                      Dim sHCutLength As String = GetInstructionValues(oPart.Instructions("Cut Length"))
                      Dim sSCutLength As String = GetInstructionValues(p.Instructions("Cut Length"))
                      If sHCutLength = sSCutLength Then
                        bAreInH_SLengthsEqual = True
                        Exit For
                      End If
                    End If
                  End If
                End If
              Next
            End If
            If bAreInH_SLengthsEqual Then
              If oPart.Description.Contains("Head") Or oPart.Description.Contains("Sill") Then
                ' Whether the group is named Casing Stop or Extension Jamb depends on this part's
                ' own description, not on the part it was matched with.
                If oPart.Description.Contains("Casing Stop") Then
                  AddNewPartInstruction(oPart, "Part Group", "Casing Stop Head/Sill")
                Else
                  AddNewPartInstruction(oPart, "Part Group", "Extension Jamb Head/Sill")
                End If
              End If
            Else
              If oPart.Description.Contains("Head") Then
                If oPart.Description.Contains("Casing Stop") Then
                  AddNewPartInstruction(oPart, "Part Group", "Casing Stop Head")
                Else
                  AddNewPartInstruction(oPart, "Part Group", "Extension Jamb Head")
                End If
              ElseIf oPart.Description.Contains("Sill") Then
                If oPart.Description.Contains("Casing Stop") Then
                  AddNewPartInstruction(oPart, "Part Group", "Casing Stop Sill")
                Else
                  AddNewPartInstruction(oPart, "Part Group", "Extension Jamb Sill")
                End If
              End If
            End If
          ElseIf oPart.Description.Contains("Side") Then
            If oPart.Description.Contains("Casing Stop") Then
              AddNewPartInstruction(oPart, "Part Group", "Casing Stop Side")
            Else
              AddNewPartInstruction(oPart, "Part Group", "Extension Jamb Side")
            End If
          End If

          ' KIGY 428 - Assign part groups to jamb stop part for shipping
          If oPart.Description.Contains("Casing Stop") Then
          Else
            ' Casing stops keep their Part Type. Other parts get the width-based extension jamb
            ' type.
            If oPart.Instructions("Part Type") IsNot Nothing AndAlso oPart.Instructions("Part Width (Fractional Inches)") IsNot Nothing Then
              oPart.Instructions("Part Type").Value = oPart.Instructions("Part Width (Fractional Inches)").Value & " Extension Jamb"
            End If
          End If
        End If
      Case Else
        ' The loop scans every part of the mull assembly, not just this one. For each part whose
        ' Part Type is a mull cladding or cover type, it sets this part's list value and calls
        ' AddNewPartInstruction on this part. The value depends only on answers fixed before the
        ' loop, so every match writes the same text.
        If oWrappingAssembly.Name.StartsWith("Mull") Then
          For Each oAssemblyCutPart As MultilevelBomPart In oWrappingAssembly.Parts
            'Determine quantities first:
            If oAssemblyCutPart.Instructions("Part Type") IsNot Nothing Then
              If oAssemblyCutPart.Instructions("Part Type").Value = "Mull Cladding" Or oAssemblyCutPart.Instructions("Part Type").Value = "Mull Post Cladding" Or oAssemblyCutPart.Instructions("Part Type").Value = "Mull Cover" Or oAssemblyCutPart.Instructions("Part Type").Value = "Flush Mull Cover" Then

                ' A field mull, or jambs that are not applied or blank, gives the mull-cover-only
                ' category. Otherwise the cover is listed with the extension jambs.
                If sMullType = "FieldMull" Or ((sJambsApplied = "No") Or (sJambsApplied = "")) Then
                  oCutAccessoriesPartsListInstruction.Value = "20 - Interior Mull Covers "
                Else
                  oCutAccessoriesPartsListInstruction.Value = "10 - Extension Jambs and Interior Mull Covers "
                End If
                ' The group name ends with the assembly's Mull Orientation Indicator, read through
                ' GetInstructionValues.
                AddNewPartInstruction(oPart, "Part Group", "Interior Mull Cover " & GetInstructionValues(oWrappingAssembly.Instructions("Mull Orientation Indicator")))
              End If
            End If
          Next
        End If
    End Select

    ' The instruction is added only after the Select Case, so it carries the final value picked
    ' above.
    oPart.Instructions.Add(oCutAccessoriesPartsListInstruction)

    ' Parts whose description starts with "Profile" or contains "Colonial" or "Ranch" get no label
    ' instruction.
    If Not oPart.Description.StartsWith("Profile") And Not oPart.Description.Contains("Colonial") And Not oPart.Description.Contains("Ranch") Then
      oPart.Instructions.Add(oCutAccessoriesPartsLabelInstruction)
    End If

    ' Same for all
    oPart.Instructions.Add(oSortPartsInstruction)

    ' The Specials flag follows NeedToSpecialOrder even where the list value was replaced, for
    ' example by "40 - Exterior Accessories" or a groove-filler category.
    If NeedToSpecialOrder Then
      AddNewPartInstruction(oPart, "Specials", "Yes")
    End If

    'BT-107: 2 - BOM - MULL INSTRUCTION: Add the mull instruction on the nwassembly if the window contains any mull components AND add the Field Mull instruction if there is a mull component that is set to Field mull.
    If oWrappingAssembly.Instructions("Mull") Is Nothing Then
      Dim oMullInstruction As MultilevelBomInstruction = New MultilevelBomInstruction("Mull", "No")
      ' The instruction is added only inside this branch. An assembly without mull components
      ' therefore gets no Mull instruction, and the check repeats for each later part of that
      ' assembly.
      If Common.MultiLevelBOM("Mull Components") IsNot Nothing Then
        oMullInstruction.Value = "Yes"
        oWrappingAssembly.Instructions.Add(oMullInstruction)

        ' Field Mull is added at most once. It is skipped when already present, and Exit For stops
        ' after the first field-mull component.
        If oWrappingAssembly.Instructions("Field Mull") Is Nothing Then
          Dim bAddFieldMullInstruction As Boolean = False
          For Each oMullComponent As CommonLibrary.MultilevelBom In Common.MultiLevelBOM("Mull Components")
            If oMullComponent.Instructions("Mull Type") IsNot Nothing Then
              If oMullComponent.Instructions("Mull Type").Value = "FieldMull" Then
                AddNewAssemblyInstruction(oWrappingAssembly, "Field Mull", "Yes")
                Exit For
              End If
            End If
          Next
        End If

      End If
    End If
    ' The identifier is set once per assembly, and only when the first BOM entry of the first
    ' window is "Unit" with a Product Sequence longer than four characters. Example: "AB12-007"
    ' gives "AB12". A sequence of exactly four characters adds nothing.
    If oWrappingAssembly.Instructions("Product Identifier") Is Nothing AndAlso Common.Windows(0) IsNot Nothing AndAlso Common.Windows(0).MultiLevelBOM.Count > 0 AndAlso Common.Windows(0).MultiLevelBOM(0).Name = "Unit" AndAlso Common.Windows(0).MultiLevelBOM(0).Instructions("Product Sequence") IsNot Nothing AndAlso _
    Common.Windows(0).MultiLevelBOM(0).Instructions("Product Sequence").Value.Length > 4 Then
      AddNewAssemblyInstruction(oWrappingAssembly, "Product Identifier", Common.Windows(0).MultiLevelBOM(0).Instructions("Product Sequence").Value.Substring(0, 4))
    End If
    ' Setup length is added last, after every other instruction on the part is in place.
    AddSetupLengthInstruction(Common, oPart)
  End Sub

#End Region

End Class
