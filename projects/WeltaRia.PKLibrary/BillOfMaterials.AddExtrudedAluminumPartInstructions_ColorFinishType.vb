' Part of the BillOfMaterials partial class: one function that takes an aluminum extrusion part
' from a window's multilevel BOM and settles its color, finish, vendor color codes, routing,
' purchase path and lead times. Color and finish come from the part's own instructions first, then
' from the window's Species-Finish-Color questions. They feed a Milenix color lookup whose first
' matching code is written back onto the part. The extrusion template fetched mid-way supplies the
' preferred vendors and length rules used by every later branch. Depending on finish and vendors,
' the part stays single or is split into a Mill part plus a new painted or anodized part in the
' same assembly; every part in the assembly then gets smart part numbers and vendor cost, and the
' list is filtered.
Imports WeltaRia
Imports WeltaRia.PKLibrary.CommonConstants

Partial Public Class BillOfMaterials

  Inherits GeneratedScript_BillOfMaterials

  ''' <summary>
  ''' Takes the window by reference, the assembly holding the part, the part itself, and a part list
  ''' that is handed back. Instructions are read and written by name through oPart.Instructions, so
  ''' each step sees what earlier steps wrote, and reordering steps changes the results. The part's
  ''' ID, SpecialOrder, Value and Description are changed in place, and oAssembly.Parts can grow by
  ''' one part.
  ''' </summary>
  Function AddExtrudedAluminumPartInstructions_ColorFinishType(ByRef oWindow As Window, _
                                                               ByVal oAssembly As TormeVex.MultilevelBom, _
                                                               ByVal oPart As TormeVex.MultilevelBomPart, _
                                                               ByVal oAnodizedPartsList As TormeVex.MultilevelBomPartList) As TormeVex.MultilevelBomPartList


    ' Early exits. With no Profile instruction nothing is done. A missing Part Class lets the part
    ' through, but a Part Class with any value other than Aluminum Extrusion stops here. A part
    ' that already carries PurchaseDescription is also left untouched. In each case the list comes
    ' back unchanged and the part is not modified.
    If oPart.Instructions.Item("Profile") Is Nothing Then Return oAnodizedPartsList
    If oPart.Instructions.Item("Part Class") IsNot Nothing AndAlso _
      oPart.Instructions.Item("Part Class").Value <> "Aluminum Extrusion" Then
      Return oAnodizedPartsList
    End If
    If oPart.Instructions.Item("PurchaseDescription") IsNot Nothing Then Return oAnodizedPartsList

    ' sProfile drives the profile special cases later: BHDAD, BU613, BU705, BU370, BUAPP, B1064
    ' and any profile containing MW. bIsVinyl is read once here and is used only to pick the
    ' routing function.
    Dim sProfile As String = Me.GetInstructionValues(oPart.Instructions.Item("Profile"))
    Dim bIsVinyl As Boolean = CSSharedFunctions.CC_IsVinyl(oWindow)

    If sProfile = "BHDAD" Then Return oAnodizedPartsList  'BHDAD is the screen diverter part that's ordered and shipped 1 for every screen but mounted to the window, so don't want to track the color of this part.

    If sProfile = "BU344" Then
      Dim obreak As Boolean = True
    End If

    'Color related code. Wanted to consolidate this since place where this could arise in the design
    Dim sCustomColor As String = ""
    Dim sCustomColorFinish As String = ""
    ' Any color containing PRIME in any letter case, such as Primed White, becomes EPOXY PRIMER in
    ' both the local value and the Color instruction, and Finish Type is set or added with the
    ' same text. This runs before sCustomColorFinish is read, so primer parts carry EPOXY PRIMER
    ' as their finish.
    If oPart.Instructions.Item("Color") IsNot Nothing Then
      sCustomColor = oPart.Instructions.Item("Color").Value
      If sCustomColor.ToUpper.Contains("PRIME") Then
        sCustomColor = "EPOXY PRIMER"
        oPart.Instructions.Item("Color").Value = "EPOXY PRIMER"
        If oPart.Instructions.Item("Finish Type") IsNot Nothing Then
          oPart.Instructions.Item("Finish Type").Value = "EPOXY PRIMER"
        Else
          AddNewPartInstruction(oPart, "Finish Type", "EPOXY PRIMER")
        End If
      End If
    End If

    ' Empty here means the finish is decided later, either by the BU705 head-track logic or by the
    ' frame-finish fallback that follows the Milenix inputs.
    If oPart.Instructions.Item("Finish Type") IsNot Nothing Then
        sCustomColorFinish = oPart.Instructions.Item("Finish Type").Value
    End If

    ' Both cut angles default to 90 when absent; existing values are kept.
    If oPart.Instructions.Item("Cut Angle 1") Is Nothing Then
      AddNewPartInstruction(oPart, "Cut Angle 1", "90")
    End If
    If oPart.Instructions.Item("Cut Angle 2") Is Nothing Then
      AddNewPartInstruction(oPart, "Cut Angle 2", "90")
    End If

    Dim sMilenixBackendValue As String
    Dim bIncludeVendorColorOptions As Boolean
    Dim bProfileBU613 As Boolean
    Dim sCustomMilenixValue As String
    Dim sCustomMilenixValueDesc As String
    Dim sCustomMilenixValueAbbr As String
    Dim iFirstRowMilenixNumber As String
    Dim oDR As DataRow
    Dim sMilenixCode As String
    Dim sMilenixText As String
    Dim sMilenixAbb As String
    Dim sMilenixProductLineLookup As String
    Dim bProduct As Boolean
    Dim sVendorName As String
    Dim sVendorNumber As String
    Dim sVendorColorCode As String
    Dim oDC As DataColumn
    Dim dtMilenixInfo As DataTable
    Dim sCustomMilenixValueDescription As String

    Dim sCustomColorCode As String
    ' Without a Color instruction, the color comes from the window's exterior color questions by
    ' assembly name. Frame uses Exterior Frame Color, while names containing Sash, Panel or
    ' Astragal use Exterior Sash Color. The checks are separate Ifs, so a name matching several of
    ' them takes the last match, and any other assembly name leaves the color empty.
    If sCustomColor = "" Then
      If oAssembly.Name = "Frame" Then
        sCustomColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Frame Color", True)
      End If
      If oAssembly.Name.Contains("Sash") Or oAssembly.Name.Contains("Panel") Then
        sCustomColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Sash Color", True)
      End If
      If oAssembly.Name.Contains("Astragal") Then
        sCustomColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Sash Color", True)
      End If
      If sCustomColor = "" Then
        ' If the color is still empty, a BU705 part with no finish takes the head track finish. An
        ' empty head track finish sets the finish to 70% Fluoropolymer and the color to EPOXY
        ' PRIMER. Primed also gives EPOXY PRIMER, and any other finish takes the Exterior Head
        ' Track Color answer as the color. Other profiles keep an empty color at this point.
        If oPart.Instructions("Profile").Value = "BU705" And sCustomColorFinish = "" Then 'Added in to support logic when pulling in Painted part
          Dim sHeadTrackFinish As String
          sHeadTrackFinish = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Head Track Finish", True)
          sCustomColorFinish = sHeadTrackFinish
          If sHeadTrackFinish = "" Then sCustomColorFinish = "70% Fluoropolymer"
          If sHeadTrackFinish = "Primed" Then
            sCustomColor = "EPOXY PRIMER"
          ElseIf sHeadTrackFinish <> "" Then
            Dim sVinylCustomColor As String
            sVinylCustomColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Head Track Color", True)
            sCustomColor = sVinylCustomColor
          ElseIf sHeadTrackFinish = "" Then
            Dim sFrameProfileFinish As String
            sFrameProfileFinish = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Frame Finish", True)
            If sFrameProfileFinish.Contains("Primed") Then
              sCustomColor = "EPOXY PRIMER"
            Else
              sCustomColor = "EPOXY PRIMER"
            End If
          Else : sCustomColor = "EPOXY PRIMER"
          End If
        End If
      End If
    Else
      'Added in to support logic when pulling in Painted part
      If sCustomColor.Contains("Custom") AndAlso oPart.Instructions("Profile").Value = "BU705" And sCustomColorFinish = "" Then
        ' A BU705 part whose Color instruction contains Custom and that has no finish gets the
        ' head track finish, falling back to 70% Fluoropolymer when that answer is empty. Its
        ' color is left as given.
        Dim sHeadTrackFinish As String
        sHeadTrackFinish = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Head Track Finish", True)
        sCustomColorFinish = sHeadTrackFinish
        If sHeadTrackFinish = "" Then sCustomColorFinish = "70% Fluoropolymer"
      End If
    End If

    sCustomMilenixValue = GetInstructionValues(oPart.Instructions.Item("Color Abbreviation"))
    ' The Milenix Color Code instruction, as it stands now, is kept in this variable. It picks the
    ' lookup key below and, for custom colors, becomes the supplier color code, even though the
    ' vendor lookup later rewrites the instruction itself.
    sCustomMilenixValueDescription = GetInstructionValues(oPart.Instructions.Item("Milenix Color Code"))
    ' The resolved color, possibly empty, is written back as the Color instruction, which the
    ' Milenix lookup key, the lead-time color and the abbreviation step read next.
    AddNewPartInstruction(oPart, "Color", sCustomColor)
    ' The color is appended unless the description already contains it, ignoring case, or the
    ' profile contains MW. For example, Head Jamb with Bronze becomes Head Jamb Bronze.
    If oPart.Description.ToUpper.Contains(sCustomColor.ToUpper) = False And Not sProfile.Contains("MW") Then
      oPart.Description &= " " & sCustomColor
    End If

    ' For parts marked Part Not Visible, the color and finish words are taken back out. Each is
    ' removed together with the space before it, and the match is case-sensitive, so Head Jamb
    ' Bronze with color Bronze returns to Head Jamb.
    If GetInstructionValues(oPart.Instructions.Item("Part Not Visible")) = "True" Then
      If sCustomColor <> "" AndAlso oPart.Description.Contains(sCustomColor) Then
        oPart.Description = oPart.Description.Replace(" " & sCustomColor, "")
      End If
      If sCustomColorFinish <> "" AndAlso oPart.Description.Contains(sCustomColorFinish) Then
        oPart.Description = oPart.Description.Replace(" " & sCustomColorFinish, "")
      End If
    End If

    ' Finish fallback: the Exterior Frame Finish answer, then 70% Fluoropolymer when that is
    ' empty. BU705 parts are forced to 70% Fluoropolymer unless the answer is Anodized, so a BU705
    ' answered Polyester ends as 70% Fluoropolymer.
    If sCustomColorFinish = "" Then
      sCustomColorFinish = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Frame Finish", True)
      If sCustomColorFinish = "" Or (oPart.Instructions.Item("Profile").Value = "BU705" And sCustomColorFinish <> "Anodized") Then
        sCustomColorFinish = "70% Fluoropolymer"
      End If
    End If
    ' Finish Type is only added when missing, so an existing one, including one set in the primer
    ' step, is kept. A color of exactly Mill gets Finish Type Mill instead of the computed finish,
    ' but sCustomColorFinish itself stays unchanged.
    If oPart.Instructions.Item("Finish Type") Is Nothing And sCustomColor <> "Mill" Then
      AddNewPartInstruction(oPart, "Finish Type", sCustomColorFinish)
    ElseIf oPart.Instructions.Item("Finish Type") Is Nothing And sCustomColor = "Mill" Then
      AddNewPartInstruction(oPart, "Finish Type", "Mill")
    End If

    ' A color containing a space followed by its finish name loses that text, so White 70%
    ' Fluoropolymer with finish 70% Fluoropolymer becomes White. Only the local value changes, not
    ' the Color instruction.
    If sCustomColor.Contains(" " + sCustomColorFinish) Then
      sCustomColor = sCustomColor.Replace(" " + sCustomColorFinish, "")
    End If

    Dim sInstructionProductLineName As String
    ' The product line passed to the Milenix lookup is the Finish Type instruction, not
    ' sCustomColorFinish, so a Finish Type already on the part wins. EPOXY PRIMER is looked up
    ' under 70% Fluoropolymer, and Polyester with HARTFORD GREEN under Baked Enamel.
    sInstructionProductLineName = GetInstructionValues(oPart.Instructions.Item("Finish Type"))
    If sInstructionProductLineName = "EPOXY PRIMER" Then
        sInstructionProductLineName = "70% Fluoropolymer"
    End If
    If sInstructionProductLineName = "Polyester" And sCustomColor = "HARTFORD GREEN" Then sInstructionProductLineName = "Baked Enamel"
    ' The upper-cased Color instruction is used only as the color argument to the vendor lead time
    ' lookups further down.
    sMilenixProductLineLookup = GetInstructionValues(oPart.Instructions.Item("Color")).ToUpper
    sMilenixBackendValue = GetInstructionValues(oPart.Instructions.Item("Color"))
    bProduct = False
    bIncludeVendorColorOptions = False

    ' A Milenix Color Code instruction longer than two characters is used as given. Otherwise one
    ' is derived from sCustomColor through attribute table 276. Both branches set the flags, so
    ' the vendor lookup always runs.
    If sCustomMilenixValueDescription.Length > 2 Then
      sMilenixBackendValue = sCustomMilenixValueDescription
      bProduct = True
      bIncludeVendorColorOptions = True
    Else
      sMilenixBackendValue = PK_LookupAttribute(oWindow, "276", "MilenixColorCode", sCustomColor, "-")
      bProduct = True
      bIncludeVendorColorOptions = True
    End If

    ' The supplier code starts as the Milenix Color Code instruction; a non-empty vendor lookup
    ' replaces it with the first matched code.
    sCustomColorCode = GetInstructionValues(oPart.Instructions.Item("Milenix Color Code"))

    If sProfile = "BU613" Then
      bProfileBU613 = True
    End If

    If bIncludeVendorColorOptions Then
      ' Returns rows for the product line and color key. Columns are matched by name, and a DBNull
      ' cell leaves its value empty. Row 0 fixes the Milenix code, color text and abbreviation.
      ' Later rows are used only when their code equals row 0's; otherwise they are skipped. For
      ' rows with codes A, A and B, the first two add vendor instructions and the third is
      ' ignored.
      dtMilenixInfo = CSSharedFunctions.BOM_GetMilenixColorCodeInfo(oWindow.LibraryObject, sInstructionProductLineName, sMilenixBackendValue, bProduct)
      If dtMilenixInfo IsNot Nothing AndAlso dtMilenixInfo.Rows.Count > 0 Then
        iFirstRowMilenixNumber = ""
        sCustomMilenixValueDesc = ""
        sCustomMilenixValueAbbr = ""

        For iRow As Integer = 0 To dtMilenixInfo.Rows.Count - 1
          oDR = dtMilenixInfo.Rows(iRow)

          sMilenixCode = ""
          sMilenixText = ""
          sMilenixAbb = ""
          sVendorName = ""
          sVendorNumber = ""
          sVendorColorCode = ""

          For Each oDC In dtMilenixInfo.Columns
            If Not IsDBNull(oDR.Item(oDC)) Then
              Select Case oDC.ColumnName
                Case "MilenixColorCode"
                  sMilenixCode = oDR.Item(oDC).ToString
                Case "Color"
                  sMilenixText = oDR.Item(oDC).ToString
                Case "Abbreviation"
                  sMilenixAbb = oDR.Item(oDC).ToString
                Case "VendorName"
                  sVendorName = oDR.Item(oDC).ToString
                Case "VendorNumber"
                  sVendorNumber = oDR.Item(oDC).ToString
                Case "VendorColorCode"
                  sVendorColorCode = oDR.Item(oDC).ToString
              End Select
            End If
          Next

          If iRow = 0 Then
            iFirstRowMilenixNumber = sMilenixCode
            sCustomMilenixValueDesc = sMilenixText
            sCustomMilenixValueAbbr = sMilenixAbb
          ElseIf iFirstRowMilenixNumber <> sMilenixCode Then
            Continue For
          End If

          ' Each vendor number maps to a fixed instruction-name prefix, and several numbers can
          ' share one prefix. A number not listed adds nothing. Two matching rows for the same
          ' prefix call AddNewPartInstruction with the same names twice.
          Select Case sVendorNumber
            Case "10388", "97814"
              AddNewPartInstruction(oPart, "Akzo Kkron Vendor Name", sVendorName)
              AddNewPartInstruction(oPart, "Akzo Kkron Vendor Number", sVendorNumber)
              AddNewPartInstruction(oPart, "Akzo Kkron Color Code", sVendorColorCode)
            Case "11710"
              AddNewPartInstruction(oPart, "Crystal Vendor Name", sVendorName)
              AddNewPartInstruction(oPart, "Crystal Vendor Number", sVendorNumber)
              AddNewPartInstruction(oPart, "Crystal Color Code", sVendorColorCode)
            Case "11711"
              AddNewPartInstruction(oPart, "CrystalMosinee Vendor Name", sVendorName)
              AddNewPartInstruction(oPart, "CrystalMosinee Vendor Number", sVendorNumber)
              AddNewPartInstruction(oPart, "CrystalMosinee Color Code", sVendorColorCode)
            Case "14320"
              AddNewPartInstruction(oPart, "Linetec Vendor Name", sVendorName)
              AddNewPartInstruction(oPart, "Linetec Vendor Number", sVendorNumber)
              AddNewPartInstruction(oPart, "Linetec Color Code", sVendorColorCode)
            Case "98523", "17590", "17591"
              AddNewPartInstruction(oPart, "Sherwin Williams Vendor Name", sVendorName)
              AddNewPartInstruction(oPart, "Sherwin Williams Color Vendor Number", sVendorNumber)
              AddNewPartInstruction(oPart, "Sherwin Williams Color Code", sVendorColorCode)
          End Select
        Next
        ' After the loop, the local color becomes the first row's Color text, which the custom
        ' test and the Mill description replacement use from here on. The first row's code, text
        ' and abbreviation are written to the part.
        sCustomColorCode = iFirstRowMilenixNumber
        sCustomColor = sCustomMilenixValueDesc

        AddNewPartInstruction(oPart, "Milenix Color Code", iFirstRowMilenixNumber)
        AddNewPartInstruction(oPart, "Milenix Color Code Description", sCustomMilenixValueDesc)
        AddNewPartInstruction(oPart, "Milenix Color Code Abbreviation", sCustomMilenixValueAbbr)
        dtMilenixInfo.Dispose()
      ElseIf dtMilenixInfo IsNot Nothing AndAlso dtMilenixInfo.Rows.Count = 0 Then
        ' An empty table, as opposed to Nothing, leaves the Milenix instructions alone and puts a
        ' fixed placeholder text in Crystal Color Code. A Nothing result writes nothing at all.
        AddNewPartInstruction(oPart, "Crystal Color Code", "NOT AVAILABLE AT TIME OF CONFIG")
      End If
    End If

    'Adding in new process to determine colors. 
    Dim sSelectedCustomFinishColorCode As String = ""
    ' The window's custom exterior color code is used only when the group and the question both
    ' exist and the question is visible; otherwise it stays empty.
    If oWindow.QuestionGroups.Item("Species-Finish-Color") IsNot Nothing AndAlso oWindow.QuestionGroups.Item("Species-Finish-Color").Questions.Item("Custom Exterior Color Code - PDL/Extruded parts") IsNot Nothing AndAlso oWindow.QuestionGroups.Item("Species-Finish-Color").Questions.Item("Custom Exterior Color Code - PDL/Extruded parts").Visible Then
      sSelectedCustomFinishColorCode = oWindow.QuestionGroups.Item("Species-Finish-Color").Questions.Item("Custom Exterior Color Code - PDL/Extruded parts").CurrentStringValue
    End If

    ' Custom colors are detected by the word Custom in either the resolved color or the code. The
    ' Color instruction minus the finish text becomes Custom Exterior Color. For example, Custom
    ' 70% Fluoropolymer with finish 70% Fluoropolymer leaves Custom with a trailing space, since
    ' no space is removed here.
    If sCustomColor.Contains("Custom") Or sCustomColorCode.Contains("Custom") Then
      Dim sTempColor As String
      sTempColor = GetInstructionValues(oPart.Instructions.Item("Color"))
      If sTempColor.Contains(sCustomColorFinish) Then
        sTempColor = sTempColor.Replace(sCustomColorFinish, "")
      End If
      AddNewPartInstruction(oPart, "Custom Exterior Color", sTempColor)
      ' Here the supplier code is the Milenix Color Code instruction as read before the vendor
      ' lookup. A visible custom-code question on the window overrides it.
      sCustomColorCode = sCustomMilenixValueDescription
      If sSelectedCustomFinishColorCode <> "" Then
        sCustomColorCode = sSelectedCustomFinishColorCode
      End If
    Else
      ' Non-custom colors keep the code from the vendor lookup; only when it is still empty is the
      ' code read from attribute table 276 by color.
      If sCustomColorCode = "" Then
        sCustomColorCode = PK_LookupAttribute(oWindow, "276", "MilenixColorCode", sCustomColor, "-")
      End If
    End If
    ' Written for every part that reaches here. The Mill conversion later may replace it with
    ' MILL-CRYSTAL on the original part.
    AddNewPartInstruction(oPart, "Supplier Color Code", sCustomColorCode)

    ' An abbreviation is derived only when Color exists and no Color Abbreviation is set, and a
    ' table 276 hit is used directly. With no hit and Color exactly Custom, it is CSTM- plus the
    ' custom color plus an optional dash and code, so Sage and SW100 give CSTM-Sage-SW100. Without
    ' Custom Exterior Color it is added empty. Any other miss adds nothing.
    If oPart.Instructions.Item("Color") IsNot Nothing AndAlso oPart.Instructions.Item("Color Abbreviation") Is Nothing Then
      Dim sColorAbbreviation As String
      Dim sCustomColorAbbreviation As String
      sColorAbbreviation = ""
      sCustomColorAbbreviation = PK_LookupAttribute(oWindow, "276", "Char2&3", "Color", oPart.Instructions.Item("Color").Value)
      sCustomColorAbbreviation = PK_LookupAttribute(oWindow, "276", "Char2&3", "Color", oPart.Instructions.Item("Color").Value)

      If sCustomColorAbbreviation.Length > 0 Then
        AddNewPartInstruction(oPart, "Color Abbreviation", sCustomColorAbbreviation)
      ElseIf sCustomColorAbbreviation.Length = 0 And oPart.Instructions.Item("Color").Value = "Custom" Then
        If oPart.Instructions.Item("Custom Exterior Color") IsNot Nothing Then
          sCustomColorAbbreviation = "CSTM-" & oPart.Instructions.Item("Custom Exterior Color").Value
          If oPart.Instructions.Item("Custom Exterior Color Code") IsNot Nothing Then
            sCustomColorAbbreviation &= "-" & oPart.Instructions.Item("Custom Exterior Color Code").Value
          End If
        End If
        AddNewPartInstruction(oPart, "Color Abbreviation", sCustomColorAbbreviation)
      End If
    End If

    Dim sRoutingTimes As String
    sRoutingTimes = ""
    ' Routing times depend on whether the assembly sits at the common level and on bIsVinyl. This
    ' selects one of four PK140 functions, called by name through LibraryObject with different
    ' argument lists. The String result is passed to every AddPurchasedExtrusionViewInstructions
    ' call below.
    If CSSharedFunctions.BOM_CheckIfCommonLevelAssembly(oWindow.ParentCommon, oAssembly) = True Then
      If bIsVinyl = False Then
        sRoutingTimes = CType(LibraryObject.RunPKLibraryClassFunction(LibraryEnum.PK140, "BillOfMaterials_Routings_AssemblyInstructions", "GetProductionLine_Wrapping_Wood", New Object() {oWindow.ParentCommon, oAssembly}), String)
      Else
        sRoutingTimes = CType(LibraryObject.RunPKLibraryClassFunction(LibraryEnum.PK140, "BillOfMaterials_Routings_AssemblyInstructions", "GetProductionLine_Wrapping_Vinyl", New Object() {oWindow.ParentCommon}), String)
      End If
    Else
      If bIsVinyl = False Then
        sRoutingTimes = CType(LibraryObject.RunPKLibraryClassFunction(LibraryEnum.PK140, "BillOfMaterials_Routings_AssemblyInstructions", "GetProductionLine_Units_Wood", New Object() {oWindow, "Unit"}), String)
      Else
        sRoutingTimes = CType(LibraryObject.RunPKLibraryClassFunction(LibraryEnum.PK140, "BillOfMaterials_Routings_AssemblyInstructions", "GetProductionLine_Units_Vinyl", New Object() {oWindow}), String)
      End If
    End If

    'Changing the assignment of when the part instructions are pulled from the down PDL run, no longer need to allocate material against the pull
    Dim oExtrusionTemplate As CommonLibrary.MultilevelBomInstructionList = LookupSharepointValue_ExtrusionTemplates(oWindow.ParentCommon, oWindow, oPart, oPart.Instructions.Item("Profile").Value, oAssembly)
    ' Purchasing Group is added before it is read. Bend Before Paint, Retractable Screens and Heat
    ' Before Paint give fixed IDs and mark the part special order. Any other value sends the part,
    ' wrapped in a one-item list, to the painted extrusion trackpoint lookup.
    AddPurchasingGroupPartInstruction(oWindow.ParentCommon, oWindow, oAssembly, oPart)
    Select Case Me.GetInstructionValues(oPart.Instructions.Item("Purchasing Group"))
      Case "Bend Before Paint"
        oPart.ID = "AluminumExtrusionBendBeforePaint"
        oPart.SpecialOrder = True
      Case "Retractable Screens"
        oPart.ID = "AluminumExtrusionCutBeforePaint"
        oPart.SpecialOrder = True
      Case "Heat Before Paint"
        oPart.ID = "AluminumExtrusionHeatBeforePaint"
        oPart.SpecialOrder = True
      Case Else
        'Standard paint process
        Dim aluminumMultiLevelBOMPartList As New CommonLibrary.MultilevelBomPartList
        aluminumMultiLevelBOMPartList.Add(oPart)
        LookupTrackpointValue_PaintedExtrusionID(oWindow.ParentCommon, oWindow, aluminumMultiLevelBOMPartList, oAssembly)
    End Select

    ' Delivery sequence and part value are set after the ID is chosen. The value also becomes the
    ' quantity of any painted or anodized part split off below.
    AddDeliverySequencePartInstructionToAluminumExtrusionParts(oWindow.ParentCommon, oWindow, oPart, oExtrusionTemplate)
    oPart.Value = CalculatePartValue_AluminumExtrusions_DefaultAllocationMethod(oWindow, oAssembly, oPart, oExtrusionTemplate)

    Dim bDetermineIfPartIsSpecialOrder As Boolean
    bDetermineIfPartIsSpecialOrder = False

    '4/12/2018
    'Adding new check because of the part numbers issues when creating the paint and mill ICOM loads
    If CSSharedFunctions.CC_IsUserOnDevServer(oWindow) Or CSSharedFunctions.CC_IsUserOnTestServer(oWindow) Then
      If oPart.SpecialOrder = True And oPart.ID <> "AluminumExtrusion" Then
        bDetermineIfPartIsSpecialOrder = True
      End If
    Else
      If Me.GetInstructionValues(oPart.Instructions.Item("Linked Part")).Length > 0 And oPart.SpecialOrder = True And oPart.ID <> "AluminumExtrusion" Then
        bDetermineIfPartIsSpecialOrder = True
      End If
    End If

    If bDetermineIfPartIsSpecialOrder Then
      ' Special-order parts are purchased directly. Anodized and Mica 70% Fluoropolymer finishes
      ' get Linetec PO instructions and every other finish gets Crystal PO instructions, followed
      ' by the purchase description, both lead times and the purchased-view instructions.
      If sCustomColorFinish = "Anodized" Or sCustomColorFinish = "Mica 70% Fluoropolymer" Then
        AddEDIInstructions_LinetecPO(oWindow, oAssembly, oPart, oExtrusionTemplate)
      Else
        AddEDIInstructions_CrystalPO(oWindow, oAssembly, oPart, oExtrusionTemplate)
      End If
      ExtrusionPart_PurchaseDescription_InstructionForVendorPO(oWindow, oAssembly, oPart)

      Dim iPOLeadtime As Integer
      Dim iRushPOLeadtime As Integer

      iPOLeadtime = CSSharedFunctions.GetPaintedAluminumExtrusionVendorLeadtimeValue(oWindow, sMilenixProductLineLookup, sCustomColorFinish, "Purchased Leadtime")
      iRushPOLeadtime = CSSharedFunctions.GetPaintedAluminumExtrusionVendorLeadtimeValue(oWindow, sMilenixProductLineLookup, sCustomColorFinish, "Rush Purchased Leadtime")
      AddNewPartInstruction(oPart, "Purchased Leadtime", iPOLeadtime)
      AddNewPartInstruction(oPart, "Rush Purchased Leadtime", iRushPOLeadtime)
      AddPurchasedExtrusionViewInstructions(oWindow, oAssembly, oPart, oPart, sRoutingTimes, oExtrusionTemplate)

      ' Preferred Vendor comes from the template column matching the finish. Finishes not listed,
      ' such as Polyester or EPOXY PRIMER, add no Preferred Vendor here.
      Select Case sCustomColorFinish
        Case "70% Fluoropolymer", "Baked Enamel"
          AddNewPartInstruction(oPart, "Preferred Vendor", GetInstructionValues(oExtrusionTemplate.Item("Preferred Paint Vendor")))
        Case "Mica 70% Fluoropolymer"
          AddNewPartInstruction(oPart, "Preferred Vendor", GetInstructionValues(oExtrusionTemplate.Item("Preferred Mica Vendor")))
        Case "Anodized"
          AddNewPartInstruction(oPart, "Preferred Vendor", GetInstructionValues(oExtrusionTemplate.Item("Preferred Anodize Vendor")))
      End Select

      'Adding the location from where to pull the new smart number function
      AddAluminumExtrusionSmartPartNumbers(oWindow, oAssembly, oPart)
      '4/12/2018
      'Adding new check because of the part numbers issues when creating the paint and mill ICOM loads
      If CSSharedFunctions.CC_IsUserOnDevServer(oWindow) = False And CSSharedFunctions.CC_IsUserOnTestServer(oWindow) = False Then

        ' Outside dev and test, the method ends here after the vendor base cost lookup and returns
        ' Nothing rather than the list. On dev and test it carries on, and
        ' bDetermineIfPartIsSpecialOrder keeps the part out of the mill/paint branch below.
        LookupTrackpointValue_VendorBaseCost(oWindow.ParentCommon, oPart, oExtrusionTemplate)
        Return Nothing
      End If
    End If

    ' True when the Planner instruction is non-empty. It decides between the mill/paint branch and
    ' the direct-purchase branch below.
    Dim bPlannerValue As Boolean = False
    If GetInstructionValues(oPart.Instructions.Item("Planner")).Length > 0 Then
      bPlannerValue = True
    End If

    ' VB And binds tighter than Or, so the grouped test reads: plain AluminumExtrusion parts other
    ' than BU370, or any special-order part, or a PTO planner with bPlannerValue False. The rest
    ' excludes parts already handled as special order and the three before-paint IDs, which go to
    ' the ElseIf branch instead.
    If ((oPart.ID = "AluminumExtrusion" And sProfile <> "BU370") Or _
      oPart.SpecialOrder = True Or GetInstructionValues(oPart.Instructions.Item("Planner")).StartsWith("PTO") And bPlannerValue = False) And _
      bDetermineIfPartIsSpecialOrder = False And _
      oPart.ID <> "AluminumExtrusionBendBeforePaint" And _
      oPart.ID <> "AluminumExtrusionHeatBeforePaint" And _
      oPart.ID <> "AluminumExtrusionCutBeforePaint" Then

      ' The mill trackpoint lookup runs first. Preferred Mill Vendor is then set when the template
      ' has one, and the finish cases below may write Preferred Vendor again.
      LookupTrackpointValue_MillExtrusionID(oWindow.ParentCommon, oPart, oExtrusionTemplate)
      If oPart.ID = "AluminumExtrusion" Or oPart.SpecialOrder = True Then
        If Not oExtrusionTemplate.Item("Preferred Mill Vendor") Is Nothing Then
          AddNewPartInstruction(oPart, "Preferred Vendor", oExtrusionTemplate.Item("Preferred Mill Vendor").Value)
        End If
      End If

      ' Painted finishes share one path, Anodized builds the matching anodize split, and Custom
      ' only adds purchased-view instructions. Other finishes, for example Mill, skip straight to
      ' the shared special-order steps after this Select.
      Select Case sCustomColorFinish
        Case "70% Fluoropolymer", "Mica 70% Fluoropolymer", "Primed", "Polyester", "EPOXY PRIMER", "Baked Enamel"
          'Mill parts need to be linked to the painted parts, we don't know what the color will be so we need to link to the Mill parts for inventory tracking and ease of trackpoint assignment (paint color should be lined to paint color, mill to mill)
          'Mill part needs to be ordered and has designator of 99999 to indicate to the purchasing department to input the vendor based on what's being ordered.
          'Corresponding BOM parts are LKP-End Cap in 6323/217 folder, LKP-End Cap Window 6323/217

          Dim sMillVendor As String
          Dim sPaintVendor As String
          Dim sMicaVendor As String

          sMillVendor = Me.GetInstructionValues(oExtrusionTemplate.Item("Preferred Mill Vendor"))
          sPaintVendor = Me.GetInstructionValues(oExtrusionTemplate.Item("Preferred Paint Vendor"))
          sMicaVendor = Me.GetInstructionValues(oExtrusionTemplate.Item("Preferred Mica Vendor"))
          ' Mica finishes use the Mica vendor as the paint vendor, so every vendor comparison
          ' below is made against it.
          If sCustomColorFinish = "Mica 70% Fluoropolymer" Then sPaintVendor = sMicaVendor

          AddNewPartInstruction(oPart, "Preferred Paint Vendor", sPaintVendor)

          ' When the same vendor mills and paints, the part stays single and is bought painted,
          ' but only for plain AluminumExtrusion parts with no Radius instruction. Its description
          ' is rebuilt from Part Type without the word Extruded, the color, the orientation and
          ' Mica. For example, Extruded Sill Cover, Bronze and Left give Sill Cover Bronze Left.
          If sMillVendor = sPaintVendor And oPart.ID = "AluminumExtrusion" And oPart.Instructions.Item("Radius") Is Nothing Then
            Dim sTempPartType As String = GetInstructionValues(oPart.Instructions.Item("Part Type"))
            Dim sTempColor As String = GetInstructionValues(oPart.Instructions.Item("Color"))
            Dim sTempOrientation As String = GetInstructionValues(oPart.Instructions.Item("Part Orientation"))

            If sTempPartType.Contains("Extruded ") Then
              sTempPartType = sTempPartType.Replace("Extruded ", "")
            End If

            oPart.Description = sTempPartType & " " & sTempColor
            If sTempOrientation.Length > 0 Then
              oPart.Description &= " " & sTempOrientation
            End If
            If sCustomColorFinish = "Mica 70% Fluoropolymer" Then
              oPart.Description &= " Mica"
            End If
            AddNewPartInstruction(oPart, "Preferred Vendor", sPaintVendor)
            AddNewPartInstruction(oPart, "Inventory Method", "PTO")
            ' A special-order single part gets Linetec PO instructions only for a Mica finish
            ' whose Mica vendor text contains LINETEC in upper case; otherwise it gets Crystal PO
            ' instructions.
            If oPart.SpecialOrder = True Then
              If sCustomColorFinish.Contains("Mica") And sMicaVendor.Contains("LINETEC") Then
                AddEDIInstructions_LinetecPO(oWindow, oAssembly, oPart, oExtrusionTemplate)
              Else
                AddEDIInstructions_CrystalPO(oWindow, oAssembly, oPart, oExtrusionTemplate)
              End If
            End If
            AddPurchasedExtrusionViewInstructions(oWindow, oAssembly, oPart, oPart, sRoutingTimes, oExtrusionTemplate)
          Else

            ' Otherwise the purchase is split. A new part, starting as AluminumExtrusionPainting
            ' with oPart's value as quantity, carries the painted piece, and oPart is converted to
            ' Mill further down. BUAPP gives AluminumPanelPainting with value 1; otherwise a Cut
            ' To Length of True gives AluminumExtrusion.
            Dim oMillPart As New CommonLibrary.MultilevelBomPart("AluminumExtrusionPainting", oPart.Value)
            If sProfile = "BUAPP" Then
              oMillPart.ID = "AluminumPanelPainting"
              oMillPart.Value = 1
            Else
              If GetInstructionValues(oExtrusionTemplate.Item("Cut To Length")) = "True" Then
                oMillPart.ID = "AluminumExtrusion"
              End If
            End If
            Dim sPartType As String = GetInstructionValues(oPart.Instructions.Item("Part Type"))
            Dim sPartColor As String = GetInstructionValues(oPart.Instructions.Item("Color"))
            Dim sPartOrientation As String = GetInstructionValues(oPart.Instructions.Item("Part Orientation"))

            ' The painted part's description is Part Type, color, Mica and orientation, skipping a
            ' Wood Panel orientation. Exterior Casing copies oPart's description as it is.
            If sPartType <> "Exterior Casing" Then
              oMillPart.Description = sPartType & " " & sPartColor
              If sCustomColorFinish = "Mica 70% Fluoropolymer" Then
                oMillPart.Description &= " Mica"
              End If
              If sPartOrientation <> "Wood Panel" Then
                If sPartOrientation.Length > 0 Then
                  oMillPart.Description &= " " & sPartOrientation
                End If
              End If
            Else
              oMillPart.Description = oPart.Description
            End If

            ' BUAPP panels append width and height, so Panel Bronze with 24 1/2 and 36 becomes
            ' Panel Bronze 24 1/2 x 36. If only the height is present, the added text starts with
            ' x.
            If sProfile = "BUAPP" Then
              Dim sPanelWidth As String
              Dim sPanelHeight As String

              sPanelWidth = GetInstructionValues(oPart.Instructions.Item("Panel Width (Fractional Inches)"))
              sPanelHeight = GetInstructionValues(oPart.Instructions.Item("Panel Height (Fractional Inches)"))

              If sPanelWidth.Length > 0 Then
                oMillPart.Description &= " " & sPanelWidth
              End If
              If sPanelHeight.Length > 0 Then
                oMillPart.Description &= " x " & sPanelHeight
              End If
            End If

            ' The painted part is special order and is added to the same assembly, so the
            ' smart-number and base-cost loop at the end visits it too.
            oMillPart.SpecialOrder = True
            oAssembly.Parts.Add(oMillPart)

            'Allocate AluminumExtrusionNonAllocated form from down PDL to this part
            For Each oInstruction As CommonLibrary.MultilevelBomInstruction In oPart.Instructions
              If oInstruction.Name.StartsWith("Offset") = False And oInstruction.Name <> "Planner" Then
                AddNewPartInstruction(oMillPart, oInstruction.Name, oInstruction.Value)
              End If
            Next

            ' Vendors are set after the copy, which already carried oPart's Preferred Vendor.
            ' oPart keeps the mill vendor, and the painted part gets the paint vendor with PTO
            ' inventory.
            AddNewPartInstruction(oPart, "Preferred Vendor", sMillVendor)
            AddNewPartInstruction(oMillPart, "Preferred Vendor", sPaintVendor)
            AddNewPartInstruction(oMillPart, "Inventory Method", "PTO")

            ' The EDI length on the painted part is the rounded cut length for cut-to-length
            ' templates, and otherwise the Part Length. In the Part Length case, Part Length
            ' (Fractional Inches), if present, is rebuilt by ConvertDecimalToFraction with
            ' 0.015625, which equals 1/64. An inch mark is then appended and one leading space
            ' dropped.
            If (oExtrusionTemplate.Item("Cut To Length") IsNot Nothing AndAlso oExtrusionTemplate.Item("Cut To Length").Value = "True") Or oPart.ID = "AluminumExtrusionBendBeforePaint" Or oPart.ID = "AluminumExtrusionCutBeforePaint" Then
              If Not oMillPart.Instructions.Item("Cut Length (Rounded)") Is Nothing Then
                AddNewPartInstruction(oMillPart, "EDI Length (Rounded)", oMillPart.Instructions.Item("Cut Length (Rounded)").Value)
              End If
            Else
              If Not oMillPart.Instructions.Item("Part Length") Is Nothing Then
                AddNewPartInstruction(oMillPart, "EDI Length", oMillPart.Instructions.Item("Part Length").Value)
                If Not oMillPart.Instructions.Item("Part Length (Fractional Inches)") Is Nothing Then
                  Dim inchFraction As String = CommonLibrary.GeneralMath.ConvertDecimalToFraction(oMillPart.Instructions.Item("Part Length").Value, 0.015625)
                  inchFraction &= Chr(34) 'Add the inch mark
                  If inchFraction.StartsWith(" ") Then inchFraction = inchFraction.Remove(0, 1)
                  oMillPart.Instructions.Item("Part Length (Fractional Inches)").Value = inchFraction
                End If
              End If
            End If

            AddPurchasedExtrusionViewInstructions(oWindow, oAssembly, oMillPart, oPart, sRoutingTimes, oExtrusionTemplate)

            ' The PO vendor for the painted part follows the same Mica-and-LINETEC rule as the
            ' single-part path.
            If sCustomColorFinish.Contains("Mica") And sMicaVendor.Contains("LINETEC") Then
              AddEDIInstructions_LinetecPO(oWindow, oAssembly, oMillPart, oExtrusionTemplate)
            Else
              AddEDIInstructions_CrystalPO(oWindow, oAssembly, oMillPart, oExtrusionTemplate)
            End If

            ExtrusionPart_PurchaseDescription_InstructionForVendorPO(oWindow, oAssembly, oMillPart)

            Dim iLeadtimeAdd As Integer = 0
            ' Screen Channel parts in an assembly whose parent name starts with Screen get three
            ' extra days on the regular lead time only. A vendor value of 10 becomes 13, and the
            ' rush value is not changed.
            Dim oParentAssembly As CommonLibrary.MultilevelBom = CSSharedFunctions.BOM_GetParentAssembly(oWindow.ParentCommon, oAssembly)
            If oParentAssembly.Name.StartsWith("Screen") = True Then
              If sPartType = "Screen Channel" Then   'Added just for screen channel, when code shipped only had screen head and screen stiles sort center channel off of the down PDL run
                iLeadtimeAdd = 3     'Originally set this at 1 but moving to 3 because this is a Milenix part that needs to be notched so we start the notching process for all other screen parts
              End If
            End If

            Dim iPOLeadtime As Integer
            Dim iRushPOLeadtime As Integer

            iPOLeadtime = CSSharedFunctions.GetPaintedAluminumExtrusionVendorLeadtimeValue(oWindow, sMilenixProductLineLookup, sCustomColorFinish, "Purchased Leadtime")
            iRushPOLeadtime = CSSharedFunctions.GetPaintedAluminumExtrusionVendorLeadtimeValue(oWindow, sMilenixProductLineLookup, sCustomColorFinish, "Rush Purchased Leadtime")

            iPOLeadtime += iLeadtimeAdd

            ' Question overrides apply in order. A visible Component Profile Part Lead Time
            ' greater than zero replaces both lead times. Only when that question is absent or
            ' hidden do the Custom Casing or Custom Sill Nosing quote lead times apply, each for
            ' its own assembly name and only when visible and positive. CInt rounds halves to
            ' even, so 6.5 becomes 6 and 7.5 becomes 8. Any override also drops the three
            ' screen-channel days.
            If (oWindow.QuestionGroups.Item("Extrusion Component Parts") IsNot Nothing AndAlso oWindow.QuestionGroups.Item("Extrusion Component Parts").Questions.Item("Component Profile Part Lead Time (Days)") IsNot Nothing AndAlso oWindow.QuestionGroups.Item("Extrusion Component Parts").Questions.Item("Component Profile Part Lead Time (Days)").Visible) Then
              Dim sProfilePartLeadTime As Single
              sProfilePartLeadTime = oWindow.QuestionGroups.Item("Extrusion Component Parts").Questions.Item("Component Profile Part Lead Time (Days)").CurrentFloatValue
              If sProfilePartLeadTime > 0 Then
                iPOLeadtime = CInt(sProfilePartLeadTime)
                iRushPOLeadtime = CInt(sProfilePartLeadTime)
              End If
            Else
              'Add in new question and logic to pull information from the Casing-Jambs-Trim to provide the leadtime value per our new process that you should no longer query Milenix.
              'This logic can also be used to support that value when we need to give our customers a new ship date from the config
              If oAssembly.Name = "Exterior Casing" And CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True) = "Custom Casing" Then
                If oWindow.ParentWrapping.QuestionGroups.Item("Casing-Jambs-Trim").Questions.Item("Custom Ext Csg Milenix Vendor Quote Lead Time (Days)") IsNot Nothing Then
                  If oWindow.ParentWrapping.QuestionGroups.Item("Casing-Jambs-Trim").Questions.Item("Custom Ext Csg Milenix Vendor Quote Lead Time (Days)").Visible = True Then
                    Dim sCustomExtCsgMilenixVendorQuoteLeadTime As Single
                    sCustomExtCsgMilenixVendorQuoteLeadTime = oWindow.ParentWrapping.QuestionGroups.Item("Casing-Jambs-Trim").Questions.Item("Custom Ext Csg Milenix Vendor Quote Lead Time (Days)").CurrentFloatValue
                    If sCustomExtCsgMilenixVendorQuoteLeadTime > 0 Then
                      iPOLeadtime = CInt(sCustomExtCsgMilenixVendorQuoteLeadTime)
                      iRushPOLeadtime = CInt(sCustomExtCsgMilenixVendorQuoteLeadTime)
                    End If
                  End If
                End If
              ElseIf oAssembly.Name = "Sill Nosing" And CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Sill Nosing", True) = "Custom Sill Nosing" Then
                If oWindow.ParentWrapping.QuestionGroups.Item("Casing-Jambs-Trim").Questions.Item("Custom Sill Nsg Milenix Vendor Quote Lead Time(Days)") IsNot Nothing Then
                  If oWindow.ParentWrapping.QuestionGroups.Item("Casing-Jambs-Trim").Questions.Item("Custom Sill Nsg Milenix Vendor Quote Lead Time(Days)").Visible = True Then
                    Dim sCustomSillNsgMilenixVendorQuoteLeadTime As Single
                    sCustomSillNsgMilenixVendorQuoteLeadTime = oWindow.ParentWrapping.QuestionGroups.Item("Casing-Jambs-Trim").Questions.Item("Custom Sill Nsg Milenix Vendor Quote Lead Time(Days)").CurrentFloatValue
                    If sCustomSillNsgMilenixVendorQuoteLeadTime > 0 Then
                      iPOLeadtime = CInt(sCustomSillNsgMilenixVendorQuoteLeadTime)
                      iRushPOLeadtime = CInt(sCustomSillNsgMilenixVendorQuoteLeadTime)
                    End If
                  End If
                End If
              End If
            End If

            ' Lead times go on the painted part. oPart, now the Mill part, gets none here, though
            ' the shared step after the finish cases adds them when it is special order.
            AddNewPartInstruction(oMillPart, "Purchased Leadtime", iPOLeadtime)
            AddNewPartInstruction(oMillPart, "Rush Purchased Leadtime", iRushPOLeadtime)

            ' oPart becomes the Mill piece. Its Color is set to Mill, and the mill vendor is
            ' recorded in the 1156W mill list instruction unless it is the one vendor value
            ' excluded in the test. Every occurrence of the color in the description is replaced
            ' with Mill, so Sill Cover Bronze becomes Sill Cover Mill. Supplier Color Code, if
            ' present, becomes MILL-CRYSTAL.
            If Not oPart.Instructions.Item("Color") Is Nothing Then
              oPart.Instructions.Item("Color").Value = "Mill"
              If sMillVendor <> "SLIDEWORKS - (99954)" Then
                AddNewPartInstruction(oPart, "1156W - Mill Parts List", sMillVendor)
              End If
              If sCustomColor <> "" AndAlso oPart.Description.Contains(sCustomColor) Then
                oPart.Description = oPart.Description.Replace(sCustomColor, "Mill")
              End If
              If Not oPart.Instructions.Item("Supplier Color Code") Is Nothing Then
                oPart.Instructions.Item("Supplier Color Code").Value = "MILL-CRYSTAL"
              End If
            End If
            If Not oPart.Instructions.Item("Finish Type") Is Nothing Then
              oPart.Instructions.Item("Finish Type").Value = "Mill"
            End If

            'Need to remove the vendor and pricing instruction from the Mill part, the pricing is handled by the painted_extrusion lookup template, needs to be removed in 2 steps.

            Dim oVendorInstructionList As CommonLibrary.MultilevelBomInstructionList
            ' Vendor instructions are those whose name contains W - . The 1156W, 2046W, 2067W and
            ' 2086W ones stay on oPart, so the 1156W mill list entry written above survives. The
            ' painted part already holds copies of the removed ones.
            oVendorInstructionList = New CommonLibrary.MultilevelBomInstructionList
            For Each oInstruction As CommonLibrary.MultilevelBomInstruction In oPart.Instructions
              If oInstruction.Name.Contains("W - ") And oInstruction.Name.StartsWith("1156W") = False And oInstruction.Name.StartsWith("2046W") = False And oInstruction.Name.StartsWith("2067W") = False And oInstruction.Name.StartsWith("2086W") = False Then
                oVendorInstructionList.Add(oInstruction)
              End If
            Next

            For Each oInstruction As CommonLibrary.MultilevelBomInstruction In oVendorInstructionList
              RemovePartInstruction(oPart.Instructions, oInstruction.Name)
            Next

          End If

        Case "Anodized"
          'Build Anodize process like the paint process
          Dim sMillVendor As String
          Dim sPaintVendor As String

          sMillVendor = Me.GetInstructionValues(oExtrusionTemplate.Item("Preferred Mill Vendor"))
          sPaintVendor = Me.GetInstructionValues(oExtrusionTemplate.Item("Preferred Anodize Vendor"))

          ' Anodize uses the same split as paint, comparing the mill vendor with Preferred Anodize
          ' Vendor. When they match, the part stays single and only gets an anodized price
          ' instruction.
          If sMillVendor = sPaintVendor Then
            AddPriceInstructionForAnodizedExtrusions(oWindow, oPart, oExtrusionTemplate)
          Else
            ' The new part starts as AluminumExtrusionAnodizing with oPart's value. When the
            ' template has a Part Number, oPart takes that number as its ID and stops being
            ' special order, which keeps it out of the special-order-only steps after this Select.
            Dim oAnodizedPart As New CommonLibrary.MultilevelBomPart("AluminumExtrusionAnodizing", oPart.Value)
            If Not oExtrusionTemplate.Item("Part Number") Is Nothing Then
              Dim sCurrentPartNumber As String = oPart.ID
              oPart.ID = GetInstructionValues(oExtrusionTemplate.Item("Part Number"))
              oPart.SpecialOrder = False
            End If
            If sProfile = "BUAPP" Then
              oAnodizedPart.ID = "AluminumPanelAnodizing"
              oAnodizedPart.Value = 1
            End If

            Dim sPartType As String = GetInstructionValues(oPart.Instructions.Item("Part Type"))
            Dim sPartColor As String = GetInstructionValues(oPart.Instructions.Item("Color"))
            Dim sPartOrientation As String = GetInstructionValues(oPart.Instructions.Item("Part Orientation"))

            ' The description is Part Type, Anodized, then color and orientation, skipping Wood
            ' Panel; Exterior Casing copies oPart's description. BUAPP panels get width x height
            ' appended as on the paint path.
            If sPartType <> "Exterior Casing" Then
              oAnodizedPart.Description = sPartType & " Anodized " & sPartColor
              If sPartOrientation <> "Wood Panel" Then
                If sPartOrientation.Length > 0 Then
                  oAnodizedPart.Description &= " " & sPartOrientation
                End If
              End If
            Else
              oAnodizedPart.Description = oPart.Description
            End If

            If sProfile = "BUAPP" Then
              Dim sPanelWidth = GetInstructionValues(oPart.Instructions.Item("Panel Width (Fractional Inches)"))
              Dim sPanelHeight = GetInstructionValues(oPart.Instructions.Item("Panel Height (Fractional Inches)"))
              If sPanelWidth.Length > 0 Then
                oAnodizedPart.Description &= " " & sPanelWidth
              End If
              If sPanelHeight.Length > 0 Then
                oAnodizedPart.Description &= " x " & sPanelHeight
              End If
            End If

            AddNewPartInstruction(oPart, "Preferred Vendor", sMillVendor)

            AddNewPartInstruction(oAnodizedPart, "Preferred Vendor", sPaintVendor)
            AddNewPartInstruction(oAnodizedPart, "Inventory Method", "PTO")

            ' Special order and added to the same assembly, so the closing loop also gives it
            ' smart part numbers and base cost.
            oAnodizedPart.SpecialOrder = True
            oAssembly.Parts.Add(oAnodizedPart)

            'This process needs to go through each instruction of the painted part and assign the same instructions to the 
            For Each oInstruction As CommonLibrary.MultilevelBomInstruction In oPart.Instructions
              'Allocate everything except AluminumExtrusionNonAllocated form from down PDL to this part
              If oInstruction.Name.StartsWith("Offset") = False And oInstruction.Name <> "Planner" Then
                ' Unlike the paint path, the copy skips names already on the anodized part, so the
                ' Preferred Vendor and PTO values set just above stay. Offset instructions and
                ' Planner are not copied.
                If oAnodizedPart.Instructions.Item(oInstruction.Name) Is Nothing Then
                  AddNewPartInstruction(oAnodizedPart, oInstruction.Name, oInstruction.Value)
                End If
              End If
            Next
            'End Mill part instruction adjust process

            AddPurchasedExtrusionViewInstructions(oWindow, oAssembly, oAnodizedPart, oPart, sRoutingTimes, oExtrusionTemplate)

            ' EDI Length takes the rounded cut length for cut-to-length templates and otherwise
            ' Part Length, stored under the single name EDI Length in both cases.
            If Not oExtrusionTemplate.Item("Cut To Length") Is Nothing AndAlso oExtrusionTemplate.Item("Cut To Length").Value = "True" Then
              If Not oAnodizedPart.Instructions.Item("Cut Length (Rounded)") Is Nothing Then
                AddNewPartInstruction(oAnodizedPart, "EDI Length", oAnodizedPart.Instructions.Item("Cut Length (Rounded)").Value)
              End If
            Else
              If Not oAnodizedPart.Instructions.Item("Part Length") Is Nothing Then
                AddNewPartInstruction(oAnodizedPart, "EDI Length", oAnodizedPart.Instructions.Item("Part Length").Value)
              End If
            End If

            AddToCutLengtAnodizedExtrusionParts(oWindow.ParentCommon, oAnodizedPart)

            ' The PO vendor depends only on the anodize vendor text containing LINETEC.
            If sPaintVendor.Contains("LINETEC") Then
              AddEDIInstructions_LinetecPO(oWindow, oAssembly, oAnodizedPart, oExtrusionTemplate)
            Else
              AddEDIInstructions_CrystalPO(oWindow, oAssembly, oAnodizedPart, oExtrusionTemplate)
            End If

            ExtrusionPart_PurchaseDescription_InstructionForVendorPO(oWindow, oAssembly, oAnodizedPart)

            Dim iPOLeadtime As Integer
            Dim iRushPOLeadtime As Integer

            iPOLeadtime = CSSharedFunctions.GetPaintedAluminumExtrusionVendorLeadtimeValue(oWindow, sMilenixProductLineLookup, sCustomColorFinish, "Purchased Leadtime")
            iRushPOLeadtime = CSSharedFunctions.GetPaintedAluminumExtrusionVendorLeadtimeValue(oWindow, sMilenixProductLineLookup, sCustomColorFinish, "Rush Purchased Leadtime")

            ' Same override order as the paint path, but a positive override here replaces only
            ' the regular lead time; the rush value stays as looked up.
            If (oWindow.QuestionGroups.Item("Extrusion Component Parts") IsNot Nothing AndAlso oWindow.QuestionGroups.Item("Extrusion Component Parts").Questions.Item("Component Profile Part Lead Time (Days)") IsNot Nothing AndAlso oWindow.QuestionGroups.Item("Extrusion Component Parts").Questions.Item("Component Profile Part Lead Time (Days)").Visible) Then
              Dim sProfilePartLeadTime As Single
              sProfilePartLeadTime = oWindow.QuestionGroups.Item("Extrusion Component Parts").Questions.Item("Component Profile Part Lead Time (Days)").CurrentFloatValue
              If sProfilePartLeadTime > 0 Then
                iPOLeadtime = CInt(sProfilePartLeadTime)
              End If
            Else
              'Add in new question and logic to pull information from the Casing-Jambs-Trim to provide the leadtime value per our new process that you should no longer query Milenix.
              'This logic can also be used to support that value when we need to give our customers a new ship date from the config
              If oAssembly.Name = "Exterior Casing" And CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True) = "Custom Casing" Then
                If oWindow.ParentWrapping.QuestionGroups.Item("Casing-Jambs-Trim").Questions.Item("Custom Ext Csg Milenix Vendor Quote Lead Time (Days)") IsNot Nothing Then
                  If oWindow.ParentWrapping.QuestionGroups.Item("Casing-Jambs-Trim").Questions.Item("Custom Ext Csg Milenix Vendor Quote Lead Time (Days)").Visible = True Then
                    Dim sCustomExtCsgMilenixVendorQuoteLeadTime As Single
                    sCustomExtCsgMilenixVendorQuoteLeadTime = oWindow.ParentWrapping.QuestionGroups.Item("Casing-Jambs-Trim").Questions.Item("Custom Ext Csg Milenix Vendor Quote Lead Time (Days)").CurrentFloatValue
                    If sCustomExtCsgMilenixVendorQuoteLeadTime > 0 Then
                      iPOLeadtime = CInt(sCustomExtCsgMilenixVendorQuoteLeadTime)
                    End If
                  End If
                End If
              ElseIf oAssembly.Name = "Sill Nosing" And CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Sill Nosing", True) = "Custom Sill Nosing" Then
                If oWindow.ParentWrapping.QuestionGroups.Item("Casing-Jambs-Trim").Questions.Item("Custom Sill Nsg Milenix Vendor Quote Lead Time(Days)") IsNot Nothing Then
                  If oWindow.ParentWrapping.QuestionGroups.Item("Casing-Jambs-Trim").Questions.Item("Custom Sill Nsg Milenix Vendor Quote Lead Time(Days)").Visible = True Then
                    Dim sCustomSillNsgMilenixVendorQuoteLeadTime As Single
                    sCustomSillNsgMilenixVendorQuoteLeadTime = oWindow.ParentWrapping.QuestionGroups.Item("Casing-Jambs-Trim").Questions.Item("Custom Sill Nsg Milenix Vendor Quote Lead Time(Days)").CurrentFloatValue
                    If sCustomSillNsgMilenixVendorQuoteLeadTime > 0 Then
                      iPOLeadtime = CInt(sCustomSillNsgMilenixVendorQuoteLeadTime)
                    End If
                  End If
                End If
              End If
            End If

            ' Both lead times are written on oPart here, whose ID may already have been replaced
            ' by the template Part Number.
            AddNewPartInstruction(oPart, "Purchased Leadtime", iPOLeadtime)
            AddNewPartInstruction(oPart, "Rush Purchased Leadtime", iRushPOLeadtime)
            'Add in setting the paint part value to 1.
            If sProfile = "BUAPP" Then
              oAnodizedPart.Value = 1
            End If

            ' oPart is converted to Mill the same way as on the paint path: Color, the 1156W mill
            ' list entry, description and Supplier Color Code.
            If Not oPart.Instructions.Item("Color") Is Nothing Then
              oPart.Instructions.Item("Color").Value = "Mill"
              If sMillVendor <> "SLIDEWORKS - (99954)" Then
                AddNewPartInstruction(oPart, "1156W - Mill Parts List", sMillVendor)
              End If
              If sCustomColor <> "" AndAlso oPart.Description.Contains(sCustomColor) Then
                oPart.Description = oPart.Description.Replace(sCustomColor, "Mill")
              End If
              If Not oPart.Instructions.Item("Supplier Color Code") Is Nothing Then
                oPart.Instructions.Item("Supplier Color Code").Value = "MILL-CRYSTAL"
              End If
            End If

            Dim oVendorInstructionList As CommonLibrary.MultilevelBomInstructionList
            oVendorInstructionList = New CommonLibrary.MultilevelBomInstructionList
            For Each oInstruction As CommonLibrary.MultilevelBomInstruction In oPart.Instructions
              ' Here only the 1156W and 2023W vendor instructions stay on oPart. Every other name
              ' containing W - is collected first and then removed in a second loop, so the
              ' collection is not changed while it is enumerated.
              If oInstruction.Name.Contains("W - ") And oInstruction.Name.StartsWith("1156W") = False And oInstruction.Name.StartsWith("2023W") = False Then
                oVendorInstructionList.Add(oInstruction)
              End If
            Next

            For Each oInstruction As CommonLibrary.MultilevelBomInstruction In oVendorInstructionList
              RemovePartInstruction(oPart.Instructions, oInstruction.Name)
            Next

          End If
        Case "Custom"
          AddPurchasedExtrusionViewInstructions(oWindow, oAssembly, oPart, oPart, sRoutingTimes, oExtrusionTemplate)
      End Select

      ' Any part still special order after the finish cases gets Crystal PO instructions and a
      ' purchase description. The anodize split may have cleared SpecialOrder, which skips this.
      If oPart.SpecialOrder = True Then
        AddEDIInstructions_CrystalPO(oWindow, oAssembly, oPart, oExtrusionTemplate)
        ExtrusionPart_PurchaseDescription_InstructionForVendorPO(oWindow, oAssembly, oPart)
      End If

      ' Lead times are filled only when no earlier step wrote Purchased Leadtime, using the same
      ' lookup and override order, with a positive override replacing both values.
      If oPart.Instructions.Item("Purchased Leadtime") Is Nothing And oPart.SpecialOrder = True Then
        Dim iPOLeadtime As Integer
        Dim iRushPOLeadtime As Integer

        iPOLeadtime = CSSharedFunctions.GetPaintedAluminumExtrusionVendorLeadtimeValue(oWindow, sMilenixProductLineLookup, sCustomColorFinish, "Purchased Leadtime")
        iRushPOLeadtime = CSSharedFunctions.GetPaintedAluminumExtrusionVendorLeadtimeValue(oWindow, sMilenixProductLineLookup, sCustomColorFinish, "Rush Purchased Leadtime")
        If (oWindow.QuestionGroups.Item("Extrusion Component Parts") IsNot Nothing AndAlso oWindow.QuestionGroups.Item("Extrusion Component Parts").Questions.Item("Component Profile Part Lead Time (Days)") IsNot Nothing AndAlso oWindow.QuestionGroups.Item("Extrusion Component Parts").Questions.Item("Component Profile Part Lead Time (Days)").Visible) Then
          Dim sProfilePartLeadTime As Single
          sProfilePartLeadTime = oWindow.QuestionGroups.Item("Extrusion Component Parts").Questions.Item("Component Profile Part Lead Time (Days)").CurrentFloatValue
          If sProfilePartLeadTime > 0 Then
            iPOLeadtime = CInt(sProfilePartLeadTime)
            iRushPOLeadtime = CInt(sProfilePartLeadTime)
          End If
        Else
          If oAssembly.Name = "Exterior Casing" And CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True) = "Custom Casing" Then
            If oWindow.ParentWrapping.QuestionGroups.Item("Casing-Jambs-Trim").Questions.Item("Custom Ext Csg Milenix Vendor Quote Lead Time (Days)") IsNot Nothing Then
              If oWindow.ParentWrapping.QuestionGroups.Item("Casing-Jambs-Trim").Questions.Item("Custom Ext Csg Milenix Vendor Quote Lead Time (Days)").Visible = True Then
                Dim sCustomExtCsgMilenixVendorQuoteLeadTime As Single
                sCustomExtCsgMilenixVendorQuoteLeadTime = oWindow.ParentWrapping.QuestionGroups.Item("Casing-Jambs-Trim").Questions.Item("Custom Ext Csg Milenix Vendor Quote Lead Time (Days)").CurrentFloatValue
                If sCustomExtCsgMilenixVendorQuoteLeadTime > 0 Then
                  iPOLeadtime = CInt(sCustomExtCsgMilenixVendorQuoteLeadTime)
                  iRushPOLeadtime = CInt(sCustomExtCsgMilenixVendorQuoteLeadTime)
                End If
              End If
            End If
          ElseIf oAssembly.Name = "Sill Nosing" And CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Sill Nosing", True) = "Custom Sill Nosing" Then
            If oWindow.ParentWrapping.QuestionGroups.Item("Casing-Jambs-Trim").Questions.Item("Custom Sill Nsg Milenix Vendor Quote Lead Time(Days)") IsNot Nothing Then
              If oWindow.ParentWrapping.QuestionGroups.Item("Casing-Jambs-Trim").Questions.Item("Custom Sill Nsg Milenix Vendor Quote Lead Time(Days)").Visible = True Then
                Dim sCustomSillNsgMilenixVendorQuoteLeadTime As Single
                sCustomSillNsgMilenixVendorQuoteLeadTime = oWindow.ParentWrapping.QuestionGroups.Item("Casing-Jambs-Trim").Questions.Item("Custom Sill Nsg Milenix Vendor Quote Lead Time(Days)").CurrentFloatValue
                If sCustomSillNsgMilenixVendorQuoteLeadTime > 0 Then
                  iPOLeadtime = CInt(sCustomSillNsgMilenixVendorQuoteLeadTime)
                  iRushPOLeadtime = CInt(sCustomSillNsgMilenixVendorQuoteLeadTime)
                End If
              End If
            End If
          End If
        End If

        AddNewPartInstruction(oPart, "Purchased Leadtime", iPOLeadtime)
        AddNewPartInstruction(oPart, "Rush Purchased Leadtime", iRushPOLeadtime)
      End If
    ElseIf (bPlannerValue = True And (oPart.SpecialOrder = True Or GetInstructionValues(oPart.Instructions.Item("Planner")).StartsWith("PTO") Or GetInstructionValues(oPart.Instructions.Item("Planner")).StartsWith("M"))) Or (oPart.ID = "AluminumExtrusionBendBeforePaint" Or oPart.ID = "AluminumExtrusionCutBeforePaint" Or oPart.ID = "AluminumExtrusionHeatBeforePaint") Then
      ' Parts with a Planner that are special order or whose planner starts with PTO or M, and the
      ' three before-paint IDs, are bought directly: Crystal PO, purchase description, purchased
      ' view and both lead times with the usual overrides.
      AddEDIInstructions_CrystalPO(oWindow, oAssembly, oPart, oExtrusionTemplate)
      ExtrusionPart_PurchaseDescription_InstructionForVendorPO(oWindow, oAssembly, oPart)
      AddPurchasedExtrusionViewInstructions(oWindow, oAssembly, oPart, oPart, sRoutingTimes, oExtrusionTemplate)

      Dim iPOLeadtime As Integer
      Dim iRushPOLeadtime As Integer

      iPOLeadtime = CSSharedFunctions.GetPaintedAluminumExtrusionVendorLeadtimeValue(oWindow, sMilenixProductLineLookup, sCustomColorFinish, "Purchased Leadtime")
      iRushPOLeadtime = CSSharedFunctions.GetPaintedAluminumExtrusionVendorLeadtimeValue(oWindow, sMilenixProductLineLookup, sCustomColorFinish, "Rush Purchased Leadtime")
      If (oWindow.QuestionGroups.Item("Extrusion Component Parts") IsNot Nothing AndAlso oWindow.QuestionGroups.Item("Extrusion Component Parts").Questions.Item("Component Profile Part Lead Time (Days)") IsNot Nothing AndAlso oWindow.QuestionGroups.Item("Extrusion Component Parts").Questions.Item("Component Profile Part Lead Time (Days)").Visible) Then
        Dim sProfilePartLeadTime As Single
        sProfilePartLeadTime = oWindow.QuestionGroups.Item("Extrusion Component Parts").Questions.Item("Component Profile Part Lead Time (Days)").CurrentFloatValue
        If sProfilePartLeadTime > 0 Then
          iPOLeadtime = CInt(sProfilePartLeadTime)
          iRushPOLeadtime = CInt(sProfilePartLeadTime)
        End If
      Else
        'Add in new question and logic to pull information from the Casing-Jambs-Trim to provide the leadtime value per our new process that you should no longer query Milenix.
        'This logic can also be used to support that value when we need to give our customers a new ship date from the config
        If oAssembly.Name = "Exterior Casing" And CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True) = "Custom Casing" Then
          If oWindow.ParentWrapping.QuestionGroups.Item("Casing-Jambs-Trim").Questions.Item("Custom Ext Csg Milenix Vendor Quote Lead Time (Days)") IsNot Nothing Then
            If oWindow.ParentWrapping.QuestionGroups.Item("Casing-Jambs-Trim").Questions.Item("Custom Ext Csg Milenix Vendor Quote Lead Time (Days)").Visible = True Then
              Dim sCustomExtCsgMilenixVendorQuoteLeadTime As Single
              sCustomExtCsgMilenixVendorQuoteLeadTime = oWindow.ParentWrapping.QuestionGroups.Item("Casing-Jambs-Trim").Questions.Item("Custom Ext Csg Milenix Vendor Quote Lead Time (Days)").CurrentFloatValue
              If sCustomExtCsgMilenixVendorQuoteLeadTime > 0 Then
                iPOLeadtime = CInt(sCustomExtCsgMilenixVendorQuoteLeadTime)
                iRushPOLeadtime = CInt(sCustomExtCsgMilenixVendorQuoteLeadTime)
              End If
            End If
          End If
        ElseIf oAssembly.Name = "Sill Nosing" And CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Sill Nosing", True) = "Custom Sill Nosing" Then
          If oWindow.ParentWrapping.QuestionGroups.Item("Casing-Jambs-Trim").Questions.Item("Custom Sill Nsg Milenix Vendor Quote Lead Time(Days)") IsNot Nothing Then
            If oWindow.ParentWrapping.QuestionGroups.Item("Casing-Jambs-Trim").Questions.Item("Custom Sill Nsg Milenix Vendor Quote Lead Time(Days)").Visible = True Then
              Dim sCustomSillNsgMilenixVendorQuoteLeadTime As Single
              sCustomSillNsgMilenixVendorQuoteLeadTime = oWindow.ParentWrapping.QuestionGroups.Item("Casing-Jambs-Trim").Questions.Item("Custom Sill Nsg Milenix Vendor Quote Lead Time(Days)").CurrentFloatValue
              If sCustomSillNsgMilenixVendorQuoteLeadTime > 0 Then
                iPOLeadtime = CInt(sCustomSillNsgMilenixVendorQuoteLeadTime)
                iRushPOLeadtime = CInt(sCustomSillNsgMilenixVendorQuoteLeadTime)
              End If
            End If
          End If
        End If
      End If

      AddNewPartInstruction(oPart, "Purchased Leadtime", iPOLeadtime)
      AddNewPartInstruction(oPart, "Rush Purchased Leadtime", iRushPOLeadtime)
    End If

    'BOM_ProcessedSmartPartNumber

    For Each oPartInAssembly As CommonLibrary.MultilevelBomPart In oAssembly.Parts
      ' Every part now in the assembly, including a painted or anodized part just added and parts
      ' handled by earlier calls, gets smart part numbers once, guarded by
      ' BOM_ProcessedSmartPartNumber, and then vendor base cost from this part's template. A Mill
      ' part is flagged as BOM_MillPartForPaintedPart only when the assembly holds more than one
      ' part.
      If oPartInAssembly.Instructions.Item("BOM_ProcessedSmartPartNumber") Is Nothing Then
        AddAluminumExtrusionSmartPartNumbers(oWindow, oAssembly, oPartInAssembly)
      End If
      If (Me.GetInstructionValues(oPartInAssembly.Instructions.Item("Color")) = "Mill" And oAssembly.Parts.Count > 1) Then
        AddNewPartInstruction(oPartInAssembly, "BOM_MillPartForPaintedPart", "True")
      End If
      AddNewPartInstruction(oPartInAssembly, "BOM_ProcessedSmartPartNumber", "True")

      LookupTrackpointValue_VendorBaseCost(oWindow.ParentCommon, oPartInAssembly, oExtrusionTemplate)
    Next

    'Pull the filter level into its own function just like part class at the CommonScript level

    If CSSharedFunctions.CC_IsUserOnDevServer(oWindow) = True Or CSSharedFunctions.CC_IsUserOnTestServer(oWindow) = True Then
      ' This block runs on dev and test servers only. B1064 parts with Species and the three
      ' before-paint IDs do nothing here. Otherwise, each Mill part in an assembly of two or more
      ' parts gets a RemoveAssembly instruction with a fixed marker value. With Use Linked Parts
      ' True, the list is then filtered and a linked mill part is created from the template.
      If sProfile = "B1064" And Not (oPart.Instructions.Item("Species") Is Nothing) Then
      ElseIf oPart.ID = "AluminumExtrusionBendBeforePaint" Or oPart.ID = "AluminumExtrusionCutBeforePaint" Or oPart.ID = "AluminumExtrusionHeatBeforePaint" Then
      Else
        If Me.GetInstructionValues(oAssembly.Instructions.Item("Use Linked Parts")) = "True" Then
          For Each oPartInAssembly As CommonLibrary.MultilevelBomPart In oAssembly.Parts
            If oAssembly.Parts.Count >= 2 And (Me.GetInstructionValues(oPartInAssembly.Instructions.Item("Color")) = "Mill") Then
              Dim oInstruction As CommonLibrary.MultilevelBomInstruction
              oInstruction = New CommonLibrary.MultilevelBomInstruction("RemoveAssembly", "#$%&%")
              oPartInAssembly.Instructions.Add(oInstruction)
            End If
          Next

          Me.FilterMultiLevelBOMPartList(oAssembly.Parts)
          CreateLinkedMillPartForExtrusionAssembly(oWindow, oAssembly, oExtrusionTemplate)
        Else
          For Each oPartInAssembly As CommonLibrary.MultilevelBomPart In oAssembly.Parts
            If oAssembly.Parts.Count >= 2 And (Me.GetInstructionValues(oPartInAssembly.Instructions.Item("Color")) = "Mill") Then
              Dim oInstruction As CommonLibrary.MultilevelBomInstruction
              oInstruction = New CommonLibrary.MultilevelBomInstruction("RemoveAssembly", "#$%&%")
              oPartInAssembly.Instructions.Add(oInstruction)
            End If
          Next
        End If
      End If
    End If
    ' The assembly's part list is filtered on every path that reaches here, so on dev and test
    ' with linked parts the filter runs twice.
    Me.FilterMultiLevelBOMPartList(oAssembly.Parts)
    ' The list passed in is returned as received; nothing in this method adds to it.
    Return oAnodizedPartsList

  End Function

End Class
