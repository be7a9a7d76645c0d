' Routes extruded aluminum and fiberglass assemblies of a window bill of materials to production
' workstations, adds their lead-time and schedule instructions, and prefixes wood species values
' with an FSC label. AddExtrudedAssemblyToSchedules picks a workstation from the unit's series,
' model, frame type, assembly name and the profile of the first extrusion part, then copies the
' parent assembly's remaining routings and lead times into the child.
' AddExtrudedAssemblyToSchedules_ByDefaultCuttingMachine reads one part's Default Cutting Machine,
' looks up its workcenter and adds part-level schedule instructions for it.
' FSC_ChangeAllSpeciesInstructionValues reads the FSC answer once and walks the quote-level and
' window-level BOM trees, passing each assembly to a helper that rewrites Species instructions on
' the assembly and its parts. Both routing methods return at once for vinyl units unless the
' series is Forgent Series.
Imports VB = Microsoft.VisualBasic
Imports TormeVex
Imports System.Data
Imports System.Data.SqlClient
Imports WeltaRia
Imports WeltaRia.UFS.PKLibrary
Imports TormeVex.Scheduling


Partial Public Class BillOfMaterials
       Inherits GeneratedScript_BillOfMaterials


#Region "Vinyl"

#Region "Aluminum changes"
       Private Sub AddExtrudedAssemblyToSchedules(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal oParentAssembly As MultilevelBom)

           ' oRange is the assembly's own Routing list, so every BOM_AddRouteCodes call below that
           ' receives oRange adds its route to oAssembly directly.
           Dim oRange As ArrayList = oAssembly.Routing

           ' Vinyl units get no extrusion routing here. Forgent Series is the one vinyl series let
           ' through, and it is handled only by the Manawa branch further down.
           If CSSharedFunctions.CC_IsVinyl(oWindow) And Not (oWindow.SeriesName = "Forgent Series") Then Exit Sub
           Dim strProfile As String = ""
           Dim strLength As String = ""

           Dim strProfileGlass As String = ""
           Dim bHasRadius As Boolean = False
           ' Only the first part whose Part Class is Aluminum Extrusion or Fiberglass supplies the
           ' profile, and bHasRadius reflects that part alone. If no part matches, strProfile
           ' stays empty and bHasRadius stays False.
           For Each oPart As MultilevelBomPart In oAssembly.Parts
               If GetInstructionValues(oPart.Instructions("Part Class")) = "Aluminum Extrusion" Or GetInstructionValues(oPart.Instructions("Part Class")) = "Fiberglass" Then
                   strProfile = GetInstructionValues(oPart.Instructions("Profile"))
                   strLength = GetInstructionValues(oPart.Instructions("Cut Length"))
                   strProfileGlass = GetInstructionValues(oPart.Instructions("Part Type"))
                   If oPart.Instructions("Radius") IsNot Nothing Then bHasRadius = True
                   Exit For
               End If
           Next

           ' Model and Frame Type answers of the Unit question feed the Majesta, Direct Set and
           ' transom tests below.
           Dim strUnit As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
           Dim strFrame As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Type", True, "")

           ' The returned production line name is only compared against "Sliding Window Assembly"
           ' in the skip test below.
           Dim strAssembly As String = LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "GetProductionLine_Units_Wood", New Object() {oWindow, "Unit"})
           Dim strWndowProduct As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)
           ' The main branch runs only when the assembly has no Bradedor Extrusions route yet and
           ' the series is not Forgent. Forgent units fall through to the ElseIf, which handles
           ' only PDL, K-Bar, Grille Bar and Aluminum Stiffener assemblies.
           If CSSharedFunctions.BOM_CheckRouteCodeExist(oAssembly, "Bradedor Extrusions") = False And Not (oWindow.SeriesName = "Forgent Series") Then
               ' Skips the Bradedor routing for three cases: a non-radius part whose profile has
               ' attribute 390 or is one of the listed profiles, a non-PDL sliding window
               ' assembly outside the listed profiles, and a Majesta assembly that is not PDL,
               ' JBLNR or PVC. The B1300 to B1311 test compares strings, not numbers, so a
               ' profile such as "B1305X" also falls inside the range.
               If Not ((bHasRadius = False And (Not (CommonConstants.PK_LookupAttribute(oWindow, "390", strProfile, "-", "-") = "") Or strProfile = "BU346" Or strProfile = "BU364" Or strProfile = "BU365" Or (strProfile >= "B1300" And strProfile <= "B1311"))) Or (strAssembly = "Sliding Window Assembly" And Not (strProfile = "B1073") And Not (strProfile = "B1076") And Not (strProfile = "B1077") And Not (strProfile = "M1773") And Not (strProfile = "M1873") And Not (strProfile = "B0218") And oAssembly.Name.Contains("PDL") = False) Or (strUnit = "Majesta" And oAssembly.Name.Contains("PDL") = False And oAssembly.Name.Contains("JBLNR") = False And oAssembly.Name.Contains("PVC") = False)) Then

                   ' For Ultra Series, an assembly named exactly "Frame" enters this branch but
                   ' receives no route. Only an exterior door's Exterior Nosing gets one, and only
                   ' when the head is not a radius.
                   If (oAssembly.Name = "Frame" Or (CSSharedFunctions.CC_IsExteriorDoor(oWindow) And oAssembly.Name.Contains("Exterior Nosing"))) And oWindow.SeriesName = "Ultra Series" Then 'excludes lots of extrusions
                       If CSSharedFunctions.CC_IsExteriorDoor(oWindow) And oAssembly.Name.Contains("Exterior Nosing") Then
                           If (Not CSSharedFunctions.CC_IsRadiusHead(oWindow)) Then
                               ' Checking for an existing route before adding it keeps the route
                               ' and its lead time from being added twice when this method runs
                               ' again on the same assembly.
                               If CSSharedFunctions.BOM_CheckRouteCodeExist(oAssembly, "Bradedor Swing Door Frame Fabbing") = False Then
                                   CSSharedFunctions.BOM_AddRouteCodes(oRange, "Bradedor Swing Door Frame Fabbing", 157, 0, 0)
                                   If oAssembly.Instructions("Leadtime Bradedor Swing Door Frame Fabbing") Is Nothing Then AddNewAssembyInstruction(oAssembly, "Leadtime Bradedor Swing Door Frame Fabbing", 1)

                               End If
                           End If
                       End If
                   ElseIf oWindow.Shape.ToString.Contains("Rectangle") And oAssembly.Name = "Frame Extrusion" And (strFrame.Contains("Direct Set") Or ((CSSharedFunctions.CC_IsSwingingDoorTransom(oWindow) Or CSSharedFunctions.CC_IsSlidingDoorTransom(oWindow)) And (strUnit <> "Match Crank Out Profile" And strUnit <> "Match Push Out Profile")) And CommonConstants.PK_LookupAttribute(oWindow, "413", strProfile, "-", "-") <> "Transom Frame Metal Cutting") Then
                       'PVC Transom
                       If CSSharedFunctions.BOM_CheckRouteCodeExist(oAssembly, "Bradedor Direct Set Cutting") = False Then
                           ' Direct Set Cutting applies to rectangular frame extrusions that are
                           ' either Direct Set frames or swinging or sliding door transoms. The
                           ' Unit Model must not be a Match Crank Out or Match Push Out profile,
                           ' and the profile's attribute 413 must not be "Transom Frame Metal
                           ' Cutting".
                           CSSharedFunctions.BOM_AddRouteCodes(oRange, "Bradedor Direct Set Cutting", 173, 0, 0)
                           If oAssembly.Instructions("Leadtime Bradedor Direct Set Cutting") Is Nothing Then AddNewAssembyInstruction(oAssembly, "Leadtime Bradedor Direct Set Cutting", 1)
                       End If
                   ElseIf (oAssembly.Name.Contains("Sash") Or oAssembly.Name.Contains("Panel") Or oAssembly.Name.Contains("Astragal") Or oAssembly.Name.Contains("Stile") Or oAssembly.Name.Contains("Rail")) And oAssembly.Name.Contains("PDL") = False Then
                       ' The inner branches are tested in order, so a name containing Stile, Rail,
                       ' Panel Extrusion or Sash Extrusion never reaches the astragal or
                       ' panel-pressing tests.
                       If oAssembly.Name.Contains("Stile") Or oAssembly.Name.Contains("Rail") Or oAssembly.Name.Contains("Panel Extrusion") Or oAssembly.Name.Contains("Sash Extrusion") Then
                           Dim bUsesDoorSash As Boolean = False
                           For Each oPart As MultilevelBomPart In oAssembly.Parts
                               ' One part carrying the 1144W instruction is enough to route the
                               ' whole assembly to Door Sash Metal. That instruction is added to
                               ' parts by the Door Sash Metal case of the cutting-machine method.
                               If oPart.Instructions("1144W - Door Sash Metal Parts List") IsNot Nothing Then bUsesDoorSash = True
                           Next
                           If bUsesDoorSash Then
                               CSSharedFunctions.BOM_AddRouteCodes(oRange, "Bradedor Door Sash Metal", 100, 0, 0)
                               If oAssembly.Instructions("Leadtime Bradedor Door Sash Metal") Is Nothing Then AddNewAssembyInstruction(oAssembly, "Leadtime Bradedor Door Sash Metal", 2)
                           End If
                       ElseIf (oAssembly.Name = "Astragal Margin Cover" Or oAssembly.Name.Contains("Astragal Weatherstrip")) And CSSharedFunctions.CC_IsRadiusHead(oWindow) Then
                           ' Only radius-head units route astragal margin covers and weatherstrips
                           ' here. The Releasing View instruction is added unconditionally.
                           CSSharedFunctions.BOM_AddRouteCodes(oRange, "Bradedor Swing Door Astragals", 156, 0, 0)
                           AddNewAssembyInstruction(oAssembly, "Releasing View", "2061W - Bradedor Swing Door Astragals")
                           ' Each part without a 1177W instruction gets one. The value is "10
                           ' Metal" for a margin cover and "30 Other" for a weatherstrip, so these
                           ' parts sort in that order on the astragal schedule.
                           For Each oPart As MultilevelBomPart In oAssembly.Parts
                               If oPart.Instructions("1177W - Swing Door Astragal Assembly") Is Nothing Then
                                   If oAssembly.Name = "Astragal Margin Cover" Then AddNewPartInstruction(oPart, "1177W - Swing Door Astragal Assembly", "10 Metal")
                                   If oAssembly.Name.Contains("Astragal Weatherstrip") Then AddNewPartInstruction(oPart, "1177W - Swing Door Astragal Assembly", "30 Other")
                               End If
                           Next
                       ElseIf oAssembly.Name.Contains("Raised Panel") Or oAssembly.Name.Contains("Flat Panel") Then
                           CSSharedFunctions.BOM_AddRouteCodes(oRange, "Bradedor Panel Pressing", 158, 0, 0)
                           ' The lead time is computed only when none is set yet, so an existing
                           ' Panel Pressing lead time is kept.
                           If oAssembly.Instructions("Leadtime Bradedor Panel Pressing") Is Nothing Then
                               ' iDays is reassigned for every part, so the last part in the list
                               ' decides the lead time. With no parts it stays 1.
                               Dim iDays As Integer = 1
                               For Each oPart As MultilevelBomPart In oAssembly.Parts
                                   Dim strFinish As String = GetInstructionValues(oPart.Instructions("Finish Type"))
                                   Dim strColor As String = GetInstructionValues(oPart.Instructions("Color"))
                                   ' bDefault marks the colors listed by name here; any other
                                   ' color, including a custom one, is treated as non-default.
                                   Dim bDefault As Boolean = (strColor = "ANTIQUE RED" Or strColor = "BAY LEAF" Or strColor = "BUTTERSCOTCH" Or strColor = "CAPE COD" Or strColor = "FROSTED JADE" Or strColor = "KIWI" Or strColor = "MANCHESTER" Or strColor = "MERLOT" Or strColor = "PATRIOTIC BLUE" Or strColor = "PUMPKIN SPICE" Or strColor = "SAND" Or strColor = "WATERFORD")
                                   ' Worked cases: finish "Powder" with color "WHITE" gives 8
                                   ' days, finish "Mica 70% Fluoropolymer" with "WHITE" gives 11,
                                   ' and any Anodized finish, custom color or listed color such as
                                   ' "SAND" gives 12.
                                   If (Not (strFinish = "Mica 70% Fluoropolymer")) And (Not (strFinish = "Anodized")) And (Not (strColor.Contains("Custom"))) And (Not (bDefault)) Then
                                       iDays = 8
                                   ElseIf ((strFinish = "Mica 70% Fluoropolymer")) And (Not (strColor.Contains("Custom"))) And (Not (bDefault)) Then
                                       iDays = 11
                                   Else
                                       iDays = 12
                                   End If

                               Next
                               AddNewAssembyInstruction(oAssembly, "Leadtime Bradedor Panel Pressing", iDays)
                           End If

                       End If
                   ElseIf oAssembly.Name.Contains("PDL") Or oAssembly.Name.Contains("K-Bar") Or oAssembly.Name.Contains("Grille Bar") Then
                       '10/19/08 added condition change aluminum routing on PDL instructions if the part code is not aluminum
                       If oAssembly.Parts.Count > 0 And Not oWindow.SeriesName = "Vivante Windows and Doors" Then
                           ' PDL, K-Bar and Grille Bar assemblies with at least one part get the
                           ' Bradedor PDL route, except in the Vivante Windows and Doors series.
                           If CSSharedFunctions.BOM_CheckRouteCodeExist(oAssembly, "Bradedor PDL") = False Then
                               CSSharedFunctions.BOM_AddRouteCodes(oRange, "Bradedor PDL", 117, 0, 0)
                               If oAssembly.Instructions("Leadtime Bradedor PDL") Is Nothing Then AddNewAssembyInstruction(oAssembly, "Leadtime Bradedor PDL", 2)
                           End If
                           ' Bar Tape Color is added whenever it is missing, even when the PDL
                           ' route was already present.
                           If oAssembly.Instructions("Bar Tape Color") Is Nothing Then AddNewAssembyInstruction(oAssembly, "Bar Tape Color", CSSharedFunctions.CustomString("ReturnPDLBarTapeColor", Nothing, oWindow))
                       End If
                   End If
               End If
           ElseIf oWindow.SeriesName = "Forgent Series" AndAlso ((oAssembly.Name.Contains("PDL") Or oAssembly.Name.Contains("K-Bar") Or oAssembly.Name.Contains("Grille Bar") Or oAssembly.Name.Contains("Aluminum Stiffener"))) Then
               ' Forgent Series routes these grille and stiffener assemblies to Manawa Cut Parts
               ' instead of any Bradedor workstation, and only when the assembly has parts.
               If oAssembly.Parts.Count > 0 Then
                   If Not CSSharedFunctions.BOM_CheckRouteCodeExist(oAssembly, "Manawa Cut Parts") Then
                       CSSharedFunctions.BOM_AddRouteCodes(oRange, "Manawa Cut Parts", 164, 0, 0)
                       If oAssembly.Instructions("Leadtime Manawa Cut Parts") Is Nothing Then
                           AddNewAssembyInstruction(oAssembly, "Leadtime Manawa Cut Parts", 2)
                       End If
                   End If
               End If
           End If

           'add every shared routing from the original
           For Each oItem As Scheduling.Workstation In oParentAssembly.Routing
               ' Parent routings are copied except Bradedor PDL, capacity and master workstations.
               ' The matching parent lead time is looked up by the workstation's Description, not
               ' its Name.
               If CSSharedFunctions.BOM_CheckRouteCodeExist(oAssembly, oItem.Name) = False AndAlso (oItem.Name <> "Bradedor PDL" And
                       Not oItem.Name.Contains("Capacity") And Not oItem.Name.EndsWith("Master")) Then

                   ' The parent's Workstation object itself is added to the child's Routing list.
                   oAssembly.Routing.Add(oItem)

                   ' The lead time is copied only when the child lacks it and the parent has it.
                   ' For example, a workstation whose Description is "Glazing" copies the parent's
                   ' "Leadtime Glazing" instruction.
                   If oAssembly.Instructions("Leadtime " & oItem.Description) Is Nothing AndAlso
                      oParentAssembly.Instructions("Leadtime " & oItem.Description) IsNot Nothing Then
                       oAssembly.Instructions.Add(oParentAssembly.Instructions("Leadtime " & oItem.Description))
                   End If
               End If
           Next
       End Sub
       ''' <summary>
       ''' Routes one aluminum extrusion part by its Default Cutting Machine. Radius parts go to
       ''' metal bending instead, and the other parts get the list and label instructions of the
       ''' chosen workcenter.
       ''' </summary>
       Private Sub AddExtrudedAssemblyToSchedules_ByDefaultCuttingMachine(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal oPart As MultilevelBomPart)



           If CSSharedFunctions.CC_IsVinyl(oWindow) And Not (oWindow.SeriesName = "Forgent Series") Then Exit Sub

           ' Only Aluminum Extrusion parts are routed here, so fiberglass parts are skipped,
           ' unlike in AddExtrudedAssemblyToSchedules.
           If GetInstructionValues(oPart.Instructions("Part Class")) <> "Aluminum Extrusion" Then Exit Sub

           Dim iWorkcenterID As Integer = 0
           Dim strWorkcenterName As String = ""
           Dim strDefaultCuttingMachine As String = GetInstructionValues(oPart.Instructions("Default Cutting Machine"))

           ' The lookup returns a table of machine rows keyed by the machine name. A Nothing
           ' result leaves the workcenter name empty, and the method then adds nothing.
           Dim oMachine As DataTable = CSSharedFunctions.BOM_GetMetalCuttingMachineInfo(LibraryObject, strDefaultCuttingMachine)

           If oMachine IsNot Nothing Then
               ' Each row overwrites the ID and name, so with several rows the last row that has
               ' values wins. A non-numeric WorkcenterID leaves the ID at 0 while the name can
               ' still be set.
               For Each oRow As DataRow In oMachine.Rows
                   If oRow IsNot Nothing Then
                       If oMachine.Columns("WorkcenterID") IsNot Nothing AndAlso Not (IsDBNull(oRow.Item("WorkcenterID"))) Then
                           ' An assignment from Object to Integer relies on VB conversion, and
                           ' IsNumeric guards it so a text ID cannot throw here.
                           If IsNumeric(oRow.Item("WorkcenterID")) Then iWorkcenterID = oRow.Item("WorkcenterID")
                       End If
                       If oMachine.Columns("WorkcenterName") IsNot Nothing AndAlso Not (IsDBNull(oRow.Item("WorkcenterName"))) Then strWorkcenterName = oRow.Item("WorkcenterName")
                   End If
               Next
           End If
           If strWorkcenterName <> "" Then
               Dim oRange As ArrayList = oAssembly.Routing

               ' A part with a Radius instruction never reaches the Select Case below. It gets
               ' only the Radius Metal Bending route with a one-day lead time and then returns.
               If oPart.Instructions("Radius") Is Nothing Then
                   ' The lead-time instruction is added without first checking whether one exists,
                   ' so repeated calls for parts sharing a workcenter each add one.
                   CSSharedFunctions.BOM_AddRouteCodes(oRange, strWorkcenterName, iWorkcenterID, 0, 0)
                   AddNewAssembyInstruction(oAssembly, "Leadtime " & strWorkcenterName, 2)
               Else
                   CSSharedFunctions.BOM_AddRouteCodes(oRange, "Bradedor Radius Metal Bending", 128, 0, 0)
                   AddNewAssembyInstruction(oAssembly, "Leadtime Bradedor Radius Metal Bending", 1)
                   strWorkcenterName = "Bradedor Radius Metal Bending"
                   Exit Sub
               End If
               ' The cases match the workcenter name returned by the lookup, so a machine mapped
               ' to any other workcenter gets only the route and lead time added above.
               Select Case strWorkcenterName

                   Case "Bradedor Accessories"
                       AddNewPartInstruction(oPart, "1157W - Accessories Move Label", "Bradedor Bundling")
                       Dim isAngled As Boolean = False
                       'get the cut angles and bevels for this part
                       Dim dCutAngle1 As Single = GetInstructionValues_Numeric(oPart.Instructions("Cut Angle 1"))
                       Dim dCutAngle2 As Single = GetInstructionValues_Numeric(oPart.Instructions("Cut Angle 2"))
                       Dim dBevel1 As Single = GetInstructionValues_Numeric(oPart.Instructions("Bevel 1"))
                       Dim dBevel2 As Single = GetInstructionValues_Numeric(oPart.Instructions("Bevel 2"))

                       'check bevel and cut fields checks
                       If (dCutAngle1 = 45 And dBevel1 = 0) Or (dCutAngle1 = 90 And (dBevel1 = 0 Or dBevel1 = 5)) Then
                           If (dCutAngle2 = 45 And dBevel2 = 0) Or (dCutAngle2 = 90 And (dBevel2 = 0 Or dBevel2 = 5)) Then
                               ' Two plain 90/0 ends count as straight. For example, 45/0 and 90/5
                               ' gives an angled part, 90/0 on both ends gives a straight one, and
                               ' a 30 degree cut gives a straight one.
                               If Not (dCutAngle1 = 90 And dBevel1 = 0 And dCutAngle2 = 90 And dBevel2 = 0) Then
                                   isAngled = True
                               End If
                           End If
                       End If
                       If isAngled Then
                           AddNewPartInstruction(oPart, "1140W - Angled Cut Accessory Parts List", "Bradedor Bundling")
                       Else
                           AddNewPartInstruction(oPart, "1141W - Straight Cut Accessory Parts List", "Bradedor Bundling")
                       End If

                   Case "Bradedor PDL"
                       AddNewPartInstruction(oPart, "1088W - Pull Exterior Lineal PDL Bars", "Loose Aluminum Extrusion")
                       Dim strProfile2 As String = GetInstructionValues(oPart.Instructions("Profile"))
                       Select Case strProfile2
                           ' These three profiles go to the Systematix cut list, and every other
                           ' PDL profile goes to the general PDL cut list. Both also receive the
                           ' 1088W pull instruction above.
                           Case "B8807", "B8803", "B8804"
                               AddNewPartInstruction(oPart, "1092W - Exterior PDL Systematix Cut Parts List", "Loose Aluminum Extrusion")
                           Case Else
                               AddNewPartInstruction(oPart, "1168W - PDL Cut Parts List", "Loose Aluminum Extrusion")
                       End Select
                   Case "Bradedor Door Sash Metal"
                       AddNewAssembyInstruction(oAssembly, "Releasing View", "2054W - Door Sash Metal")
                       ' This 1144W instruction is what AddExtrudedAssemblyToSchedules looks for
                       ' when it decides to route a stile, rail, panel or sash extrusion to Door
                       ' Sash Metal.
                       AddNewPartInstruction(oPart, "1144W - Door Sash Metal Parts List", "10-Manual Cut")

                       ' The cart label is built and added directly rather than through
                       ' AddNewPartInstruction.
                       Dim oMetalInstr As New MultilevelBomInstruction("1143W - Door Sash Metal Cart Label", "Bundling")
                       oPart.Instructions.Add(oMetalInstr)

                   Case "Bradedor MultiSlide Door"
                       AddNewPartInstruction(oPart, "1129W - Multi Slide Door Frame Assembly Schedule", "Aluminum Extrusion")
                       AddNewAssembyInstruction(oAssembly, "1129W - Multi Slide Door Frame Assembly Schedule", "Aluminum Extrusion")

                   Case "Bradedor C-Cell"
                       ' C-Cell parts record the cutting machine name itself as the value of both
                       ' casement lists.
                       AddNewPartInstruction(oPart, "1316W - Casement Metal Cutting Parts List", strDefaultCuttingMachine)
                       AddNewPartInstruction(oPart, "1317W - Casement Metal Cutting Cart Parts List", strDefaultCuttingMachine)
               End Select
           End If
       End Sub

       ' Change all Exotic Wood instructions value to FSC
       Private Sub FSC_ChangeAllSpeciesInstructionValues(ByVal Common As VSACommon)

           ' The FSC answer comes only from the first window, so Common.Windows must hold at least
           ' one window, and that answer applies to every window in the quote.
           Dim FSCUnit As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "FSC Unit", True, "")
           ' An empty answer or "No" leaves all species values untouched.
           If (FSCUnit.Length > 0) Then
               If (FSCUnit <> "No") Then
                   Dim strFSC As String = ""
                   ' The label ends in a hyphen so it joins the species value, as in "FSC
                   ' 100%-Cherry". Any answer other than these two leaves strFSC empty, and
                   ' prefixing an empty label leaves each value unchanged.
                   Select Case FSCUnit
                       Case "FSC MIX CREDIT"
                           strFSC = "FSC Mix Credit-"
                       Case "FSC 100%"
                           strFSC = "FSC 100%-"
                   End Select
                   Dim strFSCSeparate As String = "-"

                   ' Change Exotic Wood to FSC Mix Credit
                   ' Change all Species instruction values on Assembly levels
                   For Each bomAssembly As MultilevelBom In Common.MultiLevelBOM
                       ' The quote-level BOM is walked two levels deep, the assembly and its
                       ' direct sub-assemblies. Deeper levels here are not visited.
                       FSC_ChangeAllSpeciesInstructionValuesOnAssemblyAndParts(bomAssembly, strFSCSeparate, strFSC)
                       For Each bomSubAssembly As MultilevelBom In bomAssembly
                           FSC_ChangeAllSpeciesInstructionValuesOnAssemblyAndParts(bomSubAssembly, strFSCSeparate, strFSC)
                       Next
                   Next

                   ' Change all Species instruction values on Window/Units
                   For Each oWindow As AWindow In Common.Windows
                       ' Window BOMs are walked four levels deep, from each top assembly down to
                       ' its sub-sub-sub-assemblies.
                       For Each bomAssembly As MultilevelBom In oWindow.MultiLevelBOM
                           FSC_ChangeAllSpeciesInstructionValuesOnAssemblyAndParts(bomAssembly, strFSCSeparate, strFSC)
                           For Each bomSubAssembly As MultilevelBom In bomAssembly
                               FSC_ChangeAllSpeciesInstructionValuesOnAssemblyAndParts(bomSubAssembly, strFSCSeparate, strFSC)
                               For Each bomSubSubAssembly As MultilevelBom In bomSubAssembly
                                   FSC_ChangeAllSpeciesInstructionValuesOnAssemblyAndParts(bomSubSubAssembly, strFSCSeparate, strFSC)
                                   For Each bomSubSubSubAssembly As MultilevelBom In bomSubSubAssembly
                                       FSC_ChangeAllSpeciesInstructionValuesOnAssemblyAndParts(bomSubSubSubAssembly, strFSCSeparate, strFSC)
                                   Next
                               Next
                           Next
                       Next
                   Next
               End If
           End If
       End Sub
       ''' <summary>
       ''' Adds strFSCDescription in front of every Species instruction value on the assembly and on
       ''' each of its parts. strQuoteNumber is not read.
       ''' </summary>
       Private Sub FSC_ChangeAllSpeciesInstructionValuesOnAssemblyAndParts(ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal strQuoteNumber As String, ByVal strFSCDescription As String)
           For Each oAssemblyInstr As MultilevelBomInstruction In oAssembly.Instructions
               ' Values of two characters or fewer, and values already containing "FSC", are
               ' skipped. This keeps a second run from adding the prefix twice. For example, "Oak"
               ' becomes "FSC Mix Credit-Oak", while "FSC 100%-Oak" stays as it is.
               If oAssemblyInstr.Name.Contains("Species") And oAssemblyInstr.Value.Length > 2 And Not oAssemblyInstr.Value.Contains("FSC") Then
                   Select Case (oAssemblyInstr.Name)
                       ' Instructions named exactly "Change Species" or "-" keep their value even
                       ' when they pass the test above.
                       Case "Change Species"
                       Case "-"
                       Case Else
                           oAssemblyInstr.Value = strFSCDescription & oAssemblyInstr.Value
                   End Select
               End If
           Next

           For Each oPart As MultilevelBomPart In oAssembly.Parts
               For Each oPartInstr As MultilevelBomInstruction In oPart.Instructions
                   ' Part instructions follow the same rule as the assembly instructions above, so
                   ' each part of the assembly is prefixed once per call.
                   If oPartInstr.Name.Contains("Species") And oPartInstr.Value.Length > 2 And Not oPartInstr.Value.Contains("FSC") Then
                       Select Case (oPartInstr.Name)
                           Case "Change Species"
                           Case "-"
                           Case Else
                               oPartInstr.Value = strFSCDescription & oPartInstr.Value
                       End Select
                   End If
               Next
           Next
       End Sub
#End Region
#End Region

   End Class
