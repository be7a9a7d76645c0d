' Recursively walks a window's multilevel bill of materials and tags each assembly that should not
' be billed with an "Is Subunit Included" instruction set to "False". Each call reads the billing
' answers from the window's "Unit" questions: unit type, sub-unit option, component part type,
' model and reverse option. It then picks a rule by the assembly's exact name, adds or removes the
' tag on that node, and recurses into its children. The astragal rule reads tags that this same
' method puts on other assemblies, so its outcome depends on which of them have already been
' visited.
Imports System.Runtime.InteropServices
Imports ZALDETIA.DataAccessInterface
Imports ZALDETIA.DataCommonInterface
Imports TormeVex
Imports WeltaRia
Imports ZALDETIA.ClassLibrary

Partial Public Class BillOfMaterials
  Inherits GeneratedScript_BillOfMaterials

  ''' <summary>
  ''' Processes one assembly and then, through the loop at the end, every descendant depth first,
  ''' re-reading the same window answers at each level. An assembly whose name matches no case gets
  ''' no tag, but its children are still visited.
  ''' </summary>
  Public Sub AddIsSubUnitIncludedAssemblyInstruction(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)
    Dim strUnitsTobeBilled As String = ""
    Dim strParentName As String
    Dim strComponentPartType As String
    Dim strThisModel As String
    Dim strReverseOption As String
    Dim oSlabWindow As AWindow
    Dim oGlassWindow As AWindow
    Dim bIsStringCheck As Boolean
    Dim iCount As Integer
    Dim oThisAssembly As MultilevelBom
    Dim iCount1 As Integer
    Dim oThisAssembly1 As MultilevelBom
    Dim iCount2 As Integer
    Dim oThisAssembly2 As MultilevelBom
    Dim bFoundScreenParent As Boolean
    Dim bFoundSashParent As Boolean
    Dim oThisAssembly3 As MultilevelBom
    Dim oThismultilevelAssembly As MultilevelBom
    Dim oSubAssembly As MultilevelBom

    Dim strSubUnitOption As String

    ' Field-service windows take the billed unit from the "Replacement Item" answer instead of
    ' "Unit Type"; both feed the same string checks below.
    If CC_IsFieldService(oWindow) Then
      strUnitsTobeBilled = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Replacement Item", True, "")
    Else
      strUnitsTobeBilled = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True, "")
    End If


    If CC_IsStandAloneComponentPartsGlass(oWindow) = True Then
      'Here the Unit Type gets overriden if the current window is glass window in Component part Drawing.
      'This is done bacause the unit billing for these window is done based on the width and height only
      strUnitsTobeBilled = "Glass Only"
    End If
    ' A complete unit bills everything, so nothing is tagged. Because the unit type comes only
    ' from oWindow, every recursive call exits here too, and the whole tree is skipped.
    If strUnitsTobeBilled = "Complete Unit" Then
      Exit Sub
    End If

    strSubUnitOption = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sub Unit Type", True, "")
    ' An empty "Sub Unit Type" answer falls back to "For Which Sub Unit". The combination, glass
    ' and screen cases below compare against whichever answer is found.
    If strSubUnitOption = "" Then
      strSubUnitOption = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "For Which Sub Unit", True, "")
    End If

    strParentName = oAssembly.Name

    strComponentPartType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Component Part Type", True, "")
    ' An empty "Component Part Type" answer falls back to the replacement variant; only the casing
    ' and extension-jamb case reads this value.
    If strComponentPartType = "" Then
      strComponentPartType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Replacement Component Part Type", True, "")
    End If

    strThisModel = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
    strReverseOption = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Reverse Operation", True, "")

    ' The parent is fetched once so the screen cases can number this assembly among its sibling
    ' screens.
    oThisAssembly3 = BOM_GetParentAssembly(oWindow.ParentCommon, oAssembly)
    Select Case strParentName

      Case "Frame", "Core"
        If CC_IsSubUnitIncludedFrame(oWindow) = False Then
          AddNewAssembyInstruction(oAssembly, "Is Subunit Included", "False")
        End If

      Case "Sash", "Sash - Center/Left", _
        "Sash - Center", "Sash - Center/Right", _
        "Sash - Bottom", "Sash - Top", _
        "Sash - Left", "Sash - Right", _
        "Sash 1", "Sash 2", _
        "Sash 3", "Sash 4"
        ' A sash is judged by its matching slab window when one exists, and otherwise by its
        ' matching glass window. If neither matches, the sash is left untagged.
        oSlabWindow = Me.GetMatchingSlabforSashAssembly(oWindow, oAssembly)
        If Not oSlabWindow Is Nothing Then
          If CC_IsSubUnitIncludedSash(oSlabWindow) = False Then
            AddNewAssembyInstruction(oAssembly, "Is Subunit Included", "False")
          End If
        Else 'added for CQ8189
          oGlassWindow = GetMatchingGlassforGlassAssembly(oWindow, oAssembly)
          If Not oGlassWindow Is Nothing Then
            If CC_IsSubUnitIncludedSash(oGlassWindow) = False Then
              AddNewAssembyInstruction(oAssembly, "Is Subunit Included", "False")
            End If
          End If
        End If

      Case "Panel 1", "Panel 2", _
          "Panel 3", "Panel 4", _
          "Panel 5", "Panel 6", _
          "Panel 7", "Panel 8", _
          "Panel 9", "Panel 10", _
          "Panel 11", "Panel 12", _
          "Panel 13", "Panel 14", _
          "Panel 15", "Panel 16", _
          "Panel 17", "Panel 18", _
          "Panel 19", "Panel 20"
        ' Panels follow the sash rule, with one more fallback when neither a slab nor a glass
        ' window matches.
        oSlabWindow = Me.GetMatchingSlabforSashAssembly(oWindow, oAssembly)
        If Not oSlabWindow Is Nothing Then
          If CC_IsSubUnitIncludedSash(oSlabWindow) = False Then
            AddNewAssembyInstruction(oAssembly, "Is Subunit Included", "False")
          End If
        Else 'added for CQ10290
          oGlassWindow = GetMatchingGlassforGlassAssembly(oWindow, oAssembly)
          If Not oGlassWindow Is Nothing Then
            If CC_IsSubUnitIncludedSash(oGlassWindow) = False Then
              AddNewAssembyInstruction(oAssembly, "Is Subunit Included", "False")
            End If
          ElseIf oWindow.SubUnits.GetByType(SubUnitTypes.UnattachedGlass).Count = 0 Then
            If Not strUnitsTobeBilled = "Complete Unit" And Not strUnitsTobeBilled = "Sash Only" Then
              AddNewAssembyInstruction(oAssembly, "Is Subunit Included", "False")
            End If
          End If
        End If

      Case "Glass"
        ' Descriptions starting with "Combination Glass" belong to combination units and are
        ' judged by the sub-unit option and reverse answer. Any other glass is judged by its
        ' matching glass window.
        bIsStringCheck = GetInstructionValues(oAssembly.Instructions("Assembly Description")).StartsWith("Combination Glass")
        If bIsStringCheck = False Then
          oGlassWindow = GetMatchingGlassforGlassAssembly(oWindow, oAssembly)
          If Not oGlassWindow Is Nothing Then
            If CC_IsSubUnitIncludedGlass(oGlassWindow) = False Then
              AddNewAssembyInstruction(oAssembly, "Is Subunit Included", "False")
            End If
          End If
        ElseIf (GetInstructionValues(oAssembly.Instructions("Assembly Description"))).EndsWith("Active") Then
          ' An active combination glass is excluded for frame-only and top-insert orders, for any
          ' option ending in "Screen Insert", and for the side insert it does not occupy. In VB
          ' "And" binds tighter than "Or", so the test reads (No And Right) Or (Yes And Left). For
          ' example, Reverse "No" with "Right Glass Insert" tags the active glass.
          Select Case strSubUnitOption
            Case "Combination Frame Only", "Top Glass Insert"
              AddNewAssembyInstruction(oAssembly, "Is Subunit Included", "False")
            Case Else
              If strSubUnitOption.EndsWith("Screen Insert") Then
                AddNewAssembyInstruction(oAssembly, "Is Subunit Included", "False")
              ElseIf strReverseOption = "No" And strSubUnitOption = "Right Glass Insert" Or _
                 strReverseOption = "Yes" And strSubUnitOption = "Left Glass Insert" Then 'added for CQ13087
                AddNewAssembyInstruction(oAssembly, "Is Subunit Included", "False")
              End If  'added for CQ13087
          End Select
        ElseIf (GetInstructionValues(oAssembly.Instructions("Assembly Description"))).EndsWith("Stationary") Then
          ' This mirrors the active rule with the sides swapped. For example, Reverse "No" with
          ' "Left Glass Insert" tags the stationary glass, which matches the "Active Insert" case
          ' keeping the active insert for that choice.
          Select Case strSubUnitOption
            Case "Combination Frame Only", "Bottom Glass Insert"
              AddNewAssembyInstruction(oAssembly, "Is Subunit Included", "False")
            Case Else
              If strSubUnitOption.EndsWith("Screen Insert") Then
                AddNewAssembyInstruction(oAssembly, "Is Subunit Included", "False")
              ElseIf strReverseOption = "No" And strSubUnitOption = "Left Glass Insert" Or _
                  strReverseOption = "Yes" And strSubUnitOption = "Right Glass Insert" Then 'added for CQ13087
                AddNewAssembyInstruction(oAssembly, "Is Subunit Included", "False")
              End If
          End Select
        End If

      Case "Screen", "Screen - w/Astragal"
        If CC_IsSubUnitIncludedScreen(oWindow) = False Then
          AddNewAssembyInstruction(oAssembly, "Is Subunit Included", "False")
        ElseIf strSubUnitOption = "Left" Or strSubUnitOption = "Right" Then 'added for CQ13083
          iCount = 0
          For Each oThisAssembly In oThisAssembly3
            If oThisAssembly.Name.StartsWith("Screen") Then
              iCount = iCount + 1
              If oThisAssembly Is oAssembly Then
                If iCount = 1 And strSubUnitOption = "Right" Or _
                  iCount = 2 And strSubUnitOption = "Left" Then
                  AddNewAssembyInstruction(oAssembly, "Is Subunit Included", "False")
                  Exit For
                End If
              End If
            End If
          Next
        End If

      Case "2nd Screen"
        If CC_IsSubUnitIncludedScreen(oWindow) = False Then
          AddNewAssembyInstruction(oAssembly, "Is Subunit Included", "False")
        End If
      Case "Screen - Left", "Screen - Right"
        If CC_IsSubUnitIncludedScreen(oWindow) = False Then
          AddNewAssembyInstruction(oAssembly, "Is Subunit Included", "False")
        ElseIf strSubUnitOption = "Left" Or strSubUnitOption = "Right" Then
            iCount1 = 0 'added for CQ11335
            For Each oThisAssembly1 In oThisAssembly3
              If oThisAssembly1.Name.StartsWith("Screen") Then
                iCount1 = iCount1 + 1
                If oThisAssembly1 Is oAssembly Then
                  If iCount1 = 1 And strSubUnitOption = "Right" Or _
                      iCount1 = 2 And strSubUnitOption = "Left" Then
                    AddNewAssembyInstruction(oAssembly, "Is Subunit Included", "False")
                    Exit For
                  End If
                End If
              End If
            Next
        End If

      Case "Screen - Flanker Left", "Screen - Flanker Right"
        If CC_IsSubUnitIncludedScreen(oWindow) = False Then
          AddNewAssembyInstruction(oAssembly, "Is Subunit Included", "False")
        ElseIf strSubUnitOption = "Left" Or strSubUnitOption = "Right" Then 'added for CQ13083
          iCount2 = 0
          For Each oThisAssembly2 In oThisAssembly3
            If oThisAssembly2.Name.StartsWith("Screen") Then
              iCount2 = iCount2 + 1
              If oThisAssembly2 Is oAssembly Then
                If iCount2 = 1 And strSubUnitOption = "Right" Or _
                  iCount2 = 2 And strSubUnitOption = "Left" Then
                  AddNewAssembyInstruction(oAssembly, "Is Subunit Included", "False")
                  Exit For
                End If
              End If
            End If
          Next
        End If

      Case "Storm Window Combination"
        If CC_IsSubUnitIncludedCombo(oWindow) = False Then
          AddNewAssembyInstruction(oAssembly, "Is Subunit Included", "False")
        End If

      Case "Combination Frame"
        If CC_IsSubUnitIncludedCombo(oWindow) = False Then
          AddNewAssembyInstruction(oAssembly, "Is Subunit Included", "False")
        Else
          ' When the combination sub-unit is included, the frame is still excluded unless the
          ' order is the complete combination or the frame alone.
          If Not (strSubUnitOption = "Complete Combination" Or _
          strSubUnitOption = "Combination Frame Only") Then
            AddNewAssembyInstruction(oAssembly, "Is Subunit Included", "False")
          End If
        End If

      Case "Active Insert"
        If CC_IsSubUnitIncludedCombo(oWindow) = False Then
          AddNewAssembyInstruction(oAssembly, "Is Subunit Included", "False")
        Else
          ' The active insert is kept for the whole combination, all inserts, the bottom insert,
          ' both side inserts, or the side insert that the reverse answer assigns to it. Every
          ' other option tags it.
          If Not (strSubUnitOption = "Complete Combination" Or _
         strSubUnitOption = "All Glass Inserts" Or _
         strSubUnitOption = "Bottom Glass Insert" Or _
         strReverseOption = "No" And strSubUnitOption = "Left Glass Insert" Or _
         strReverseOption = "Yes" And strSubUnitOption = "Right Glass Insert" Or _
         strSubUnitOption = "Left & Right Glass Inserts") Then 'added for CQ13087
            AddNewAssembyInstruction(oAssembly, "Is Subunit Included", "False")
          End If
        End If

      Case "Stationary Insert"
        If CC_IsSubUnitIncludedCombo(oWindow) = False Then
          AddNewAssembyInstruction(oAssembly, "Is Subunit Included", "False")
        Else
          ' The stationary insert keeps the mirror-image list: the top insert, the opposite side
          ' mapping and "Center Glass Insert" replace the active insert's bottom-insert and
          ' both-sides entries.
          If Not (strSubUnitOption = "Complete Combination" Or _
                   strSubUnitOption = "All Glass Inserts" Or _
                   strSubUnitOption = "Top Glass Insert" Or _
                   strReverseOption = "No" And strSubUnitOption = "Right Glass Insert" Or _
                   strReverseOption = "Yes" And strSubUnitOption = "Left Glass Insert" Or _
                   strSubUnitOption = "Center Glass Insert") Then
          AddNewAssembyInstruction(oAssembly, "Is Subunit Included", "False")
        End If
        End If

      Case "Combination Screen"
        If CC_IsSubUnitIncludedCombo(oWindow) = False Then
          AddNewAssembyInstruction(oAssembly, "Is Subunit Included", "False")
        Else
          ' The combination screen is kept only for the complete combination or any option
          ' containing "Screen Insert".
          If Not (strSubUnitOption = "Complete Combination" Or _
          strSubUnitOption.Contains("Screen Insert")) Then
            AddNewAssembyInstruction(oAssembly, "Is Subunit Included", "False")
          End If
        End If

      Case "Jambliner"
        If CC_IsSubUnitIncludedJambliner(oWindow) = False Then
          AddNewAssembyInstruction(oAssembly, "Is Subunit Included", "False")
        End If

      'Added for issue 849
      Case "Head / Sill Track Only", "Slider Window Tracks"
        If CC_IsSubUnitIncludedHeadSillTrack(oWindow) = False Then
          AddNewAssembyInstruction(oAssembly, "Is Subunit Included", "False")
        End If

      Case "Astragal", "Astragal 1",
        "Astragal 2", "Astragal 3"
        ' For a "Sash Only" order, this scans every top-level assembly of the window's bill and
        ' its direct children. If any Panel or Sash child has no tag yet, the astragal is kept.
        ' Tags on sashes come from this method, so the result depends on whether those sashes were
        ' processed before this astragal.
        bFoundSashParent = False
        If strUnitsTobeBilled = "Sash Only" Then
          For Each oThisAssembly3 In oWindow.MultiLevelBOM
            For Each oThismultilevelAssembly In oThisAssembly3
              If oThismultilevelAssembly.Name.Contains("Panel") = True Or oThismultilevelAssembly.Name.Contains("Sash") = True Then
                If oThismultilevelAssembly.Instructions("Is Subunit Included") Is Nothing Then
                  bFoundSashParent = True
                End If
              End If
            Next
          Next
        End If

        bFoundScreenParent = False
        ' For a "Frame Only" order, any untagged "Frame" at those two levels keeps the astragal,
        ' following the same visit-order dependency as the sash scan.
        If strUnitsTobeBilled = "Frame Only" Then
          For Each oThisAssembly3 In oWindow.MultiLevelBOM
            For Each oThismultilevelAssembly In oThisAssembly3
              If oThismultilevelAssembly.Name = "Frame" Then
                If oThismultilevelAssembly.Instructions("Is Subunit Included") Is Nothing Then
                  bFoundScreenParent = True
                End If
              End If
            Next
          Next
        End If

        ' The astragal is tagged only when its own check fails, no untagged sash or frame was
        ' found, and the order is not "Stationary Astragal Only".
        If CC_IsSubUnitIncludedAstragal(oWindow) = False And bFoundSashParent = False And bFoundScreenParent = False And strUnitsTobeBilled <> "Stationary Astragal Only" Then
          AddNewAssembyInstruction(oAssembly, "Is Subunit Included", "False")
        End If

      Case "Exterior Casing/Accessories", "Extension Jambs",
        "Interior Casing/Accessories", "Exterior Packaging",
        "Extension Jambs 1", "Extension Jambs 2",
        "Extension Jambs 3", "Extension Jambs 4"

        Select Case strComponentPartType
          Case "Exterior Casing/Accessories", "Interior Casing/Accessories", "Extension Jambs"
            ' Casing and jamb parts are excluded when their name differs exactly from the ordered
            ' part type, with one exception: extension jambs ordered keep the interior casing. For
            ' example, part type "Extension Jambs" tags "Exterior Casing/Accessories" and
            ' "Extension Jambs 1", but keeps "Interior Casing/Accessories". The tag is also pushed
            ' to every subassembly.
            If strComponentPartType <> strParentName And Not (strParentName = "Interior Casing/Accessories" And strComponentPartType = "Extension Jambs") Then
              AddNewAssembyInstruction(oAssembly, "Is Subunit Included", "False")
              AddAssembyInstructionToAllSubassemblies(oAssembly, New MultilevelBomInstruction("Is Subunit Included", "False"))

            End If
          Case Else
            ' Any other part type, including an empty one, falls back to the frame check, and
            ' again tags the whole subtree.
            If Not CC_IsSubUnitIncludedFrame(oWindow) Then
              AddNewAssembyInstruction(oAssembly, "Is Subunit Included", "False")
              AddAssembyInstructionToAllSubassemblies(oAssembly, New MultilevelBomInstruction("Is Subunit Included", "False"))
            End If

        End Select

      Case "Mull Components"
        If CC_IsSubUnitIncludedMullKit(oWindow) = False Then
          AddNewAssembyInstruction(oAssembly, "Is Subunit Included", "False")
        End If

      Case "Accessory Pack"
        If CC_IsSubUnitIncludedFrame(oWindow) = False Then
          AddNewAssembyInstruction(oAssembly, "Is Subunit Included", "False")
        End If

      Case "Automation Kit"
        If CC_IsSubUnitIncludedFrame(oWindow) = False Then
          AddNewAssembyInstruction(oAssembly, "Is Subunit Included", "False")
        End If

      Case "Sill", "Sill 1", _
        "Sill 2", "Sill 3", _
        "Sill 4"
        If CC_IsSubUnitIncludedFrame(oWindow) = False Then
          ' When the frame is excluded but the order is "Sill Only", the sill must stay billable.
          ' Any tag it already carries is removed rather than a new one added.
          If strUnitsTobeBilled <> "Sill Only" Then
            AddNewAssembyInstruction(oAssembly, "Is Subunit Included", "False")
          Else
            'Added for issue 1073
            If oAssembly.Instructions("Is Subunit Included") IsNot Nothing Then
              DeleteInstructionFromAssembly(oAssembly, oAssembly.Instructions("Is Subunit Included"))
            End If
          End If
        End If
    End Select
    ' Recursion covers the full depth of the tree. Children already tagged by the casing case are
    ' visited again and evaluated by their own names.
    For Each oSubAssembly In oAssembly
      AddIsSubUnitIncludedAssemblyInstruction(oWindow, oSubAssembly)
    Next
  End Sub

End Class
