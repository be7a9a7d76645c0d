' Adds labeling and assembly instructions to a window's multilevel bill of materials, based on the
' window's current back-end question answers. Each method reads answers through
' GetQuestionCurrentBackEndValue, builds MultilevelBomInstruction objects and appends them to
' oAssembly.Instructions in the order shown. Both NFRC methods use the same complete-unit test and
' search the glass assemblies from GetAllGlassAssembliesInBOM for a "Glass-Cardinal" part to
' decide whether a 1004K gold-label instruction is added. Add_1002K_NFRCLabels also reads existing
' "Hallmark No.", "Model" and "FSC Unit" instructions, so its output depends on which of those
' oAssembly already holds when it runs.
Imports TormeVex

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions : Inherits VSAPKLibrary

#Region "Attributes/Properties"

  Private Sub Add_1002M_NFRCLabels(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)


    Dim bIsisDWill As Boolean
    ' True only for the "Teutonic Series" and "Forgent Series" windows; only these get the DP,
    ' FSC, performance and gold-label steps.
    bIsisDWill = (oWindow.SeriesName = "Teutonic Series") Or (oWindow.SeriesName = "Forgent Series")

    Dim oInstructionDPInfo As MultilevelBomInstruction
    Dim oInstructionFSC As MultilevelBomInstruction

    Dim sUnitType As String
    sUnitType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True, "")

    Dim sUnitType2 As String
    sUnitType2 = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Replacement Item", True, "")

    Dim oInstructionUnitType As MultilevelBomInstruction
    Dim oInstructionNFRC As MultilevelBomInstruction
    ' All four instructions use the assembly name as their value and are built up front, though
    ' each is added only on the matching branch below.
    oInstructionUnitType = New MultilevelBomInstruction("1002M - NFRC Labels", oAssembly.Name)
    oInstructionNFRC = New MultilevelBomInstruction("1358K - Performance Labels", oAssembly.Name)
    oInstructionDPInfo = New MultilevelBomInstruction("1006M - DP Rating Information", oAssembly.Name)
    oInstructionFSC = New MultilevelBomInstruction("1007M - FSC, Marketing, Miscellaneous Information", oAssembly.Name)

    ' A complete unit has Unit Type "Complete Unit" and a blank or "Complete Unit" Replacement
    ' Item; for example, Unit Type "Complete Unit" with Replacement Item "Sash Only" adds nothing
    ' here.
    If sUnitType = "Complete Unit" And (sUnitType2 = "" Or sUnitType2 = "Complete Unit") Then
      If bIsisDWill = False Then
        oAssembly.Instructions.Add(oInstructionUnitType)
        oAssembly.Instructions.Add(oInstructionNFRC)

      Else
        oAssembly.Instructions.Add(oInstructionUnitType)
        oAssembly.Instructions.Add(oInstructionNFRC)
        oAssembly.Instructions.Add(oInstructionDPInfo)
        oAssembly.Instructions.Add(oInstructionFSC)

        ' The Performance group is looked up by name and skipped when Item returns Nothing.
        If Not oWindow.QuestionGroups.Item("Performance") Is Nothing Then
          AddPerformanceAssemblyInstructions(oWindow, oAssembly, oWindow.QuestionGroups.Item("Performance"))
        End If


        Dim bContinue As Boolean = True

        If Not (sUnitType = "Complete Unit" And (sUnitType2 = "" Or sUnitType2 = "Complete Unit")) Then
          bContinue = False
        End If

        Dim oAssemblyList As MultilevelBomList
        Dim oAssemblyTemp As MultilevelBom
        ' Collects the glass assemblies found under oAssembly, starting from a new empty list.
        oAssemblyList = GetAllGlassAssembliesInBOM(oAssembly, New MultilevelBomList)

        For Each oAssemblyTemp In oAssemblyList

          Dim oPartTemp As MultilevelBomPart
          For Each oPartTemp In oAssemblyTemp.Parts
            ' A Cardinal part in any glass assembly suppresses the gold label. The loop keeps
            ' scanning after a match, which leaves the result unchanged.
            If oPartTemp.ID = "Glass-Cardinal" Then
              bContinue = False
            End If
          Next
        Next

        If bContinue Then
          Dim sFixedOrOper As String
          sFixedOrOper = "For Printing: Gold Labels"

          Dim oInstructionGolds As MultilevelBomInstruction
          oInstructionGolds = New MultilevelBomInstruction("1004K - NFRC Golds", sFixedOrOper)
          oAssembly.Instructions.Add(oInstructionGolds)
        End If
      End If
    End If


  End Sub

  Private Sub Add_1002K_NFRCLabels(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)


    Dim sUnitType As String
    sUnitType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True, "")

    Dim sUnitType2 As String
    sUnitType2 = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Replacement Item", True, "")

    Dim oInstructionUnitType As MultilevelBomInstruction
    Dim oInstructionNFRC As MultilevelBomInstruction
    oInstructionUnitType = New MultilevelBomInstruction("1002K - NFRC Labels", oAssembly.Name)
    oInstructionNFRC = New MultilevelBomInstruction("1358K - Performance Labels", oAssembly.Name)

    ' The vinyl check is used only at the end, where it cancels the FSC instruction.
    Dim bVinyldoor As Boolean = CC_IsVinyl(oWindow)

    Dim sProduct As String = CustomString("ReturnWindowProductName", Nothing, oWindow)
    Dim sHinging As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")

    ' Only complete units receive the 1002K and 1358K labels; the stocked-glass values below are
    ' still assigned to both objects either way.
    If sUnitType = "Complete Unit" And (sUnitType2 = "" Or sUnitType2 = "Complete Unit") Then
      oAssembly.Instructions.Add(oInstructionUnitType)
      oAssembly.Instructions.Add(oInstructionNFRC)
    End If
    ' Add a technique for item 1004K, normally we print the 1002K on cardinal glass
    Dim bUseCardinalTechniqueDoor As Boolean = False
    ' Looks for special-order Cardinal glass in a direct child named "Glass" or in a "Glass"
    ' grandchild. Only the first "Glass" grandchild of each child is examined, because of the Exit
    ' For after its part loop.
    For Each assembly As MultilevelBom In oAssembly
      If assembly.Name = "Glass" Then
        For Each oPart As MultilevelBomPart In assembly.Parts
          If oPart.SpecialOrder = True And oPart.ID = "Glass-Cardinal" Then
            bUseCardinalTechniqueDoor = True
            Exit For
          End If
        Next
      Else
        For Each oSubAssembly As MultilevelBom In assembly
          If oSubAssembly.Name = "Glass" Then
            For Each oPart As MultilevelBomPart In oSubAssembly.Parts
              If oPart.SpecialOrder = True And oPart.ID = "Glass-Cardinal" Then
                bUseCardinalTechniqueDoor = True
                Exit For
              End If
            Next
            Exit For
          End If
        Next
      End If
      If bUseCardinalTechniqueDoor = True Then
        Exit For
      End If
    Next
    'else stock glass
    If bUseCardinalTechniqueDoor = False Then
      ' With no special-order Cardinal glass, both label values change from the assembly name to
      ' "Stocked Glass".
      oInstructionUnitType.Value = "Stocked Glass"
      oInstructionNFRC.Value = "Stocked Glass"
    End If

    Dim bAddNFRCGolds As Boolean = True
    Dim bAddDPRating As Boolean = False
    Dim bAddFSCInfo As Boolean = False

    If Not (sUnitType = "Complete Unit" And (sUnitType2 = "" Or sUnitType2 = "Complete Unit")) Then
      bAddNFRCGolds = False
    End If

    Dim oAssemblyList As MultilevelBomList
    Dim oAssemblyTemp As MultilevelBom
    oAssemblyList = GetAllGlassAssembliesInBOM(oAssembly, New MultilevelBomList)

    ' Unlike the search above, this test ignores SpecialOrder. A Cardinal part with SpecialOrder
    ' False therefore yields "Stocked Glass" labels and also no gold labels.
    For Each oAssemblyTemp In oAssemblyList
      For Each oPartTemp As MultilevelBomPart In oAssemblyTemp.Parts
        If oPartTemp.ID = "Glass-Cardinal" Then
          bAddNFRCGolds = False
        End If
      Next
    Next

    If bAddNFRCGolds Then
      Dim sFixedOrOper As String = "For Printing: Gold Labels"

      ' Only these two series replace the printing text with "Fixed" or "Operating". A Hinging
      ' answer of "S" counts as fixed, as do product names containing Transom, Studio or Picture
      ' (a case-sensitive match).
      If (oWindow.SeriesName = "Latitude Series") Or (oWindow.SeriesName = "Windquest Series") Then
        If sProduct.Contains("Transom") Or sProduct.Contains("Studio") Or sProduct.Contains("Picture") Or sHinging = "S" Then
          'fixed if is transom or studio or picture or sliding door
          sFixedOrOper = "Fixed"
        Else
          sFixedOrOper = "Operating"
        End If
      End If

      Dim oInstructionGolds As MultilevelBomInstruction
      oInstructionGolds = New MultilevelBomInstruction("1004K - NFRC Golds", sFixedOrOper)
      oAssembly.Instructions.Add(oInstructionGolds)
    End If

    ' A Hallmark number that is neither empty nor "N/A" turns on the DP rating instruction.
    If Not oAssembly.Instructions.Item("Hallmark No.") Is Nothing Then
      If oAssembly.Instructions.Item("Hallmark No.").Value.Length > 0 And Not oAssembly.Instructions.Item("Hallmark No.").Value = "N/A" Then
        bAddDPRating = True
      End If
    End If

    Dim sDPPerformance As String = GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True, "")

    ' Impact plus Missile without "Not Rated", or any "Hurricane Zone" answer, forces the DP
    ' rating on. "Not Rated" otherwise forces it off, overriding the Hallmark result: a Hallmark
    ' of "H123" with "Not Rated" ends with no DP instruction. Other answers keep the earlier
    ' result.
    If ((sDPPerformance.Contains("Impact") And sDPPerformance.Contains("Missile")) And Not (sDPPerformance.Contains("Not Rated"))) Or sDPPerformance.Contains("Hurricane Zone") Then
      bAddDPRating = True
    ElseIf sDPPerformance.Contains("Not Rated") Or sDPPerformance.Contains("Hurricane Zone") Then
      bAddDPRating = False

    End If

    Dim sModelForInstruction = ""
    ' These three cases force the DP rating on whatever was decided above, and the first one that
    ' matches sets the model name.
    If Not oAssembly.Instructions.Item("Model") Is Nothing AndAlso oAssembly.Instructions.Item("Model").Value = "Majesta" Then
      bAddDPRating = True
      sModelForInstruction = "Majesta"
    ElseIf CustomString("ReturnWindowProductName", Nothing, oWindow) = "Lift & Slide Door" Then
      bAddDPRating = True
      sModelForInstruction = "TerraSpan"
    ElseIf oWindow.SeriesName = "VistaLuxe Collection" Then
      bAddDPRating = True
      sModelForInstruction = "VistaLuxe"
    End If

    If bAddDPRating Then
      Dim oInstruction As New MultilevelBomInstruction("1006K - DP Rating Information", "For Printing: Hallmark Label")
      oAssembly.Instructions.Add(oInstruction)

      ' The extra "NFRC Model" instruction is added only when one of the three model cases above
      ' matched.
      If sModelForInstruction.Length > 0 Then
        AddNewAssemblyInstruction(oAssembly, "NFRC Model", sModelForInstruction)
      End If


    End If

    ' Text parts are joined with a leading ", " that is stripped before printing, so FSC alone
    ' becomes "For Printing: FSC".
    Dim tmpString As String = ""
    If Not oAssembly.Instructions.Item("FSC Unit") Is Nothing AndAlso oAssembly.Instructions.Item("FSC Unit").Value = "Yes" Then
      tmpString = tmpString & ", FSC"
      bAddFSCInfo = True
    End If

    ' Vinyl units never get the FSC instruction, even when "FSC Unit" is "Yes".
    If bVinyldoor = True Then
      bAddFSCInfo = False
    End If

    If bAddFSCInfo Then
      If tmpString.StartsWith(", ") Then
        tmpString = tmpString.Remove(0, 2)
      End If
      Dim oInstruction As New MultilevelBomInstruction("1007K - FSC, Marketing, Miscellaneous Information", "For Printing: " & tmpString)
      oAssembly.Instructions.Add(oInstruction)

    End If

  End Sub

  ''' <summary>
  ''' Any Custom Unit Product answer except "Other" becomes the value of a 1099W instruction,
  ''' including a blank answer.
  ''' </summary>
  Private Sub Add_1099W_CustomUnitAssembly(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)
    Dim sProductType As String
    sProductType = GetQuestionCurrentBackEndValue(oWindow, "Custom Unit", "Product", True, "")
    If sProductType <> "Other" Then
      Dim oInstruction As MultilevelBomInstruction
      oInstruction = New MultilevelBomInstruction("1099W - Custom Unit Assembly", sProductType)
      oAssembly.Instructions.Add(oInstruction)
    End If
  End Sub

#End Region

End Class
