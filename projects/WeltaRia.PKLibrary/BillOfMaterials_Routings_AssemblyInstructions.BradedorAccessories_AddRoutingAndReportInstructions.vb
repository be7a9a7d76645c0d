' Walks a multilevel bill-of-materials tree and adds routing codes and report instructions for
' Bradedor accessory, metal-cutting and panel-pressing work. Each of the three routines handles
' the parts of one assembly and then calls itself for every subassembly with the same arguments,
' so the whole tree below the starting assembly is visited. The accessories routine first collects
' flags from the windows in Common and from the sub mull group of the first window. It then
' decides per part whether to add the "Bradedor Accessories" route and its reports, and finally
' adds ship-loose endcap or clip messages. Each routine checks BOM_CheckRouteCodeExist before
' BOM_AddRouteCodes, so a route code lands on an assembly at most once.
Imports VB = Microsoft.VisualBasic
Imports ZALDETIA.Debug
Imports ZALDETIA.Tools
Imports ZALDETIA.Data
Imports ZALDETIA.Forms
Imports ZALDETIA.Windows
Imports ZALDETIA.Sales
Imports WeltaRia
Imports PhantomLibrary
Imports TormeVex


Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits WeltaRia.VSAPKLibrary


    'BRADEDOR CUSTOM
    Private Sub BradedorAccessories_AddRoutingAndReportInstructions(ByVal Common As VSACommon, ByVal oAssembly As MultilevelBom)

        ' Common.Windows(0) must exist; its sub mull group supplies the WIDs scanned below for the
        ' geometric, floor-sill, component-kit, extrusion and bow/bay flags.
        Dim oSMG As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(Common.Windows(0))

        ' These flags are rebuilt on every call, so each assembly in the recursion is judged from
        ' its own name, parts and parent rather than from its caller's values.
        Dim bPartHasAccessoryGrooveFiller As Boolean

        Dim bAssemblyHasAluminumExteriorCasing As Boolean
        Dim bAssemblyHasComponentPartKit As Boolean
        Dim bAssemblyHasStandAloneComponentPartAluminumExtrusion As Boolean
        Dim bAssemblyHasCasementBowBay As Boolean
        Dim bAssemblyHasStandAloneExteriorDoor As Boolean
        Dim bAssemblyHasStandAloneFoldingDoor As Boolean

        Dim bAssemblyHasStandAloneWindowWithFloorSill As Boolean
        Dim bAssemblyIsVistaLuxe As Boolean

        Dim sParentAssemblyName As String = oAssembly.Name
        ' Mull assemblies are folded into one "Mull Components" group unless the name contains
        ' "Post", e.g. "Mull Bar" becomes "Mull Components" while "Mull Post" keeps its name.
        If sParentAssemblyName.StartsWith("Mull") And Not sParentAssemblyName.Contains("Post") Then
            sParentAssemblyName = "Mull Components"
        End If
        ' A Mull assembly whose extruded profile is BU805 or BU943 is grouped as "Mull Components"
        ' even when its name contains "Post".
        If sParentAssemblyName.StartsWith("Mull") And (GetInstructionValues(oAssembly.Instructions("Extruded Profile")) = "BU805" Or GetInstructionValues(oAssembly.Instructions("Extruded Profile")) = "BU943") Then
            sParentAssemblyName = "Mull Components"
        End If

        Dim oParentAssembly As MultilevelBom
        ' The parent assembly is used in the Direct Set Corner check and as the place to look for
        ' end cap parts in the ship-loose section.
        oParentAssembly = CSSharedFunctions.BOM_GetParentAssembly(Common, oAssembly)

        Dim sReports As String

        ' The answer to "Apply Exterior Casing/Accessories" is compared below against "Yes" and
        ' "No" separately, so any other value satisfies neither test.
        sReports = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Apply Exterior Casing/Accessories", True)

        Dim sProductionLine As String = GetProductionLine_Wrapping_Wood(Common, oAssembly)
        ' Falls back to the unit production line of the first window when the wrapping lookup
        ' returns an empty string.
        If sProductionLine = "" Then sProductionLine = GetProductionLine_Units_Wood(Common.Windows(0), "Unit")

        bAssemblyHasAluminumExteriorCasing = False

        bAssemblyHasStandAloneExteriorDoor = False
        bAssemblyHasStandAloneFoldingDoor = False
        bAssemblyHasComponentPartKit = False

        '--- accessory groove filler
        bPartHasAccessoryGrooveFiller = False
        ' The groove filler flag is only looked for in assemblies whose name starts with "Exterior
        ' Casing", and only in their own parts and their direct subassemblies, not in deeper
        ' levels.
        If oAssembly.Name.StartsWith("Exterior Casing") Then
            'check parts in assembly
            For Each oPart As MultilevelBomPart In oAssembly.Parts
                If oPart.Description.StartsWith("Accessory Groove Filler") Then
                    bPartHasAccessoryGrooveFiller = True
                End If
            Next oPart

            'check parts in assembly's subs
            For Each oSub As MultilevelBom In oAssembly
                For Each oPart As MultilevelBomPart In oSub.Parts
                    If oPart.Description.StartsWith("Accessory Groove Filler") Then
                        bPartHasAccessoryGrooveFiller = True
                    End If
                Next oPart
            Next oSub
        End If
        '------------------------------

        For Each oWindow As AWindow In Common.Windows
            ' An exterior door only sets a flag; every other window type may end the routine
            ' early.
            If CSSharedFunctions.CC_IsExteriorDoor(oWindow) Then
                bAssemblyHasStandAloneExteriorDoor = True
            Else
                If CSSharedFunctions.CC_IsMultiSlide(oWindow) Then
                    ' Exit Sub also skips the recursion at the end, so no subassembly under this
                    ' assembly is processed when any window is a multi-slide.
                    Exit Sub
                ElseIf CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow) = "Direct Set Corner Units" Then
                    ' VB evaluates the equality comparisons left to right, so this reads as "not
                    ' Mull Components". Direct Set Corner Units stop processing unless the
                    ' assembly is Mull Components, has a groove filler, or is (or sits under)
                    ' "Exterior Casing/Accessories" with the reports answer "No".
                    If sParentAssemblyName = "Mull Components" = False And bPartHasAccessoryGrooveFiller = False And Not ((oAssembly.Name = "Exterior Casing/Accessories" Or oParentAssembly.Name = "Exterior Casing/Accessories") And sReports = "No") Then
                        Exit Sub
                    End If
                ElseIf CSSharedFunctions.CC_IsFoldingDoorOrWindow(oWindow) Then
                    bAssemblyHasStandAloneFoldingDoor = True
                End If
            End If
        Next

        bAssemblyHasStandAloneWindowWithFloorSill = False
        For Each oWindow As AWindow In oSMG.WIDs
            ' A geometric window is what marks the assembly as having aluminum exterior casing;
            ' that flag later narrows both the routing test and the 1185W report.
            If CSSharedFunctions.CC_IsGeometric(oWindow) = True Then bAssemblyHasAluminumExteriorCasing = True
            If CSSharedFunctions.CC_IsWindowWithFloorSill(oWindow) Then bAssemblyHasStandAloneWindowWithFloorSill = True
        Next

        bAssemblyHasStandAloneComponentPartAluminumExtrusion = False
        bAssemblyIsVistaLuxe = False
        bAssemblyHasCasementBowBay = False
        ' The ElseIf chain means a window counted as a component part kit is not also tested as a
        ' stand-alone extrusion or a casement bow/bay.
        For Each oWindow As AWindow In oSMG.WIDs
            If CSSharedFunctions.CC_IsComponentPartKit(oWindow) Then
                bAssemblyHasComponentPartKit = True
            ElseIf CSSharedFunctions.CC_IsStandAloneComponentPartsAluminumExtrusion(oWindow) Then
                bAssemblyHasStandAloneComponentPartAluminumExtrusion = True
                ' The VistaLuxe test runs only for assemblies not named "Unit" and looks only at
                ' this assembly's own parts, by the prefix of their default cutting machine.
                If oAssembly.Name <> "Unit" Then
                    For Each oPart As MultilevelBomPart In oAssembly.Parts
                        If GetInstructionValues(oPart.Instructions("Default Cutting Machine")).StartsWith("VistaLuxe") Then
                            bAssemblyIsVistaLuxe = True
                        End If
                    Next
                End If

            ElseIf CSSharedFunctions.CC_IsCasementBow(oWindow) Or CSSharedFunctions.CC_IsCasementBay(oWindow) Then
                bAssemblyHasCasementBowBay = True
            End If
        Next

        For Each oPart As MultilevelBomPart In oAssembly.Parts
            ' Part type and orientation are read once and reused by the routing branches and by
            ' the ship-loose section at the end of the loop.
            Dim sPartType As String = GetInstructionValues(oPart.Instructions("Part Type"))
            Dim sPartOrientation As String = GetInstructionValues(oPart.Instructions("Part Orientation"))

            'add Accessories routing code and instruction to the assembly
            If Not oPart.Instructions("1142W - End Cap Forecast Report") Is Nothing Or (sPartType.StartsWith("Casing Retaining Clip") And sReports <> "Yes") Then
                Dim sAssemblyList_Delivery As ArrayList = oAssembly.Routing
                ' A ship-loose part adds the route only in the retaining clip case. The route
                ' check keeps the code from being added twice when several parts qualify.
                If Not BOM_CheckRouteCodeExist(oAssembly, "Bradedor Accessories") And (GetInstructionValues(oPart.Instructions("Ship Loose")) <> "Yes" Or (sPartType.StartsWith("Casing Retaining Clip") And sReports <> "Yes")) Then
                    CSSharedFunctions.BOM_AddRouteCodes(sAssemblyList_Delivery, "Bradedor Accessories", 71, 0, 0)
                    AddLeadTimeRoutingInstructionsToAssemblies(Common, Common.Windows(0), oAssembly, "Bradedor Accessories")
                End If

            ElseIf Not oPart.Instructions("Radius") Is Nothing Or (GetInstructionValues(oPart.Instructions("Part Class")) = "Aluminum Extrusion" And sParentAssemblyName = "Mull Components" And bPartHasAccessoryGrooveFiller = True) Or (sParentAssemblyName.Contains("Sill Nosing") And bAssemblyHasStandAloneExteriorDoor = False And bAssemblyHasStandAloneFoldingDoor = False And bAssemblyHasStandAloneWindowWithFloorSill = False) Or ((sParentAssemblyName.Contains("Exterior Casing") Or sParentAssemblyName.Contains("Back Band")) And Not (bAssemblyHasAluminumExteriorCasing And Not sParentAssemblyName.Contains("Sill Nosing") And bPartHasAccessoryGrooveFiller = False And Not (sParentAssemblyName.Contains("Exterior Casing") And sReports = "No")) Or (bAssemblyHasStandAloneComponentPartAluminumExtrusion And bAssemblyIsVistaLuxe = True) Or (bAssemblyHasCasementBowBay = True And sParentAssemblyName = "Exterior Mull Cover")) Then
                ' Aluminum exterior casing with reports "Yes" and no groove filler is held back
                ' from the accessory route and all of its reports.
                If Not (bAssemblyHasAluminumExteriorCasing And sParentAssemblyName.Contains("Exterior Casing") And sReports = "Yes" And bPartHasAccessoryGrooveFiller = False) Then
                    ' Mill parts flagged as made for a painted part are left out here; the Else
                    ' below records where they are reported instead.
                    If Not (GetInstructionValues(oPart.Instructions("Color")) = "Mill" And GetInstructionValues(oPart.Instructions("BOM_MillPartForPaintedPart")) = "True") Then

                        Dim sAssemblyList_Delivery As ArrayList = oAssembly.Routing
                        ' The route and lead time are added only for the first qualifying part of
                        ' the assembly; the part-level reports that follow are added for every
                        ' qualifying part.
                        If Not BOM_CheckRouteCodeExist(oAssembly, "Bradedor Accessories") Then
                            CSSharedFunctions.BOM_AddRouteCodes(sAssemblyList_Delivery, "Bradedor Accessories", 71, 0, 0)
                            AddLeadTimeRoutingInstructionsToAssemblies(Common, Common.Windows(0), oAssembly, "Bradedor Accessories")
                        End If

                        '"1157W - Accessories Move Label"

                        AddNewPartInstruction(oPart, "1157W - Accessories Move Label", sProductionLine)

                        '"1140W - Angled Cut Accessory Parts List"
                        '"1141W - Straight Cut Accessory Parts List"
                        'aluminum extrusion part show in parts list if:
                        '1140W - Angled Cut Accessory Parts List report: header/sill casing/xjmb cut angle=45 or stand alone extrusion bevel1or2=0 cutangle1or2=45 or bevel1or2=5 cutangle1or2=90; cutangle1&2<>90
                        '1141W - Straight Cut Accessory Parts List report: bevel1&2=0 cut angle=90

                        Dim bReportAngledCut As Boolean = False
                        ' These values decide between the angled cut report (1140W) and the
                        ' straight cut report (1141W).
                        Dim sProfile As String = GetInstructionValues(oPart.Instructions("Profile"))
                        Dim sWoodLengthRoundingGroup As String = GetInstructionValues(oPart.Instructions("Wood/Extrusion Length Rounding Group"))
                        ' Missing angle or bevel instructions come back from
                        ' GetInstructionValues_Numeric and are compared as exact Single values, so
                        ' only exact 45, 90, 0 and 5 match.
                        Dim iCutAngle1 As Single = GetInstructionValues_Numeric(oPart.Instructions("Cut Angle 1"))
                        Dim iCutAngle2 As Single = GetInstructionValues_Numeric(oPart.Instructions("Cut Angle 2"))
                        Dim iBevel1 As Single = GetInstructionValues_Numeric(oPart.Instructions("Bevel 1"))
                        Dim iBevel2 As Single = GetInstructionValues_Numeric(oPart.Instructions("Bevel 2"))
                        ' For the Bow/Bay Head/Sill Casing/Xjmb rounding group only a 45 cut angle
                        ' counts; because of the ElseIf, such a part with other angles goes to the
                        ' straight list even if the later rules would have matched.
                        If sWoodLengthRoundingGroup = "Bow/Bay Head/Sill Casing/Xjmb" Then
                            If iCutAngle1 = 45 Or iCutAngle2 = 45 Then bReportAngledCut = True

                        ElseIf sPartType = "Exterior Casing" Or sPartType = "Back Band" Or (bAssemblyHasStandAloneComponentPartAluminumExtrusion = True And iCutAngle1 = 45 And iBevel1 = 0) Or (iCutAngle1 = 90 And (iBevel1 = 0 Or iBevel1 = 5) And iCutAngle2 = 45 And iBevel2 = 0) Or (iCutAngle2 = 90 And (iBevel2 = 0 Or iBevel2 = 5) And Not (iCutAngle1 = 90 And iBevel1 = 0 And iCutAngle2 = 90 And iBevel2 = 0)) Then
                            bReportAngledCut = True
                        End If

                        If bReportAngledCut = True Then
                            AddNewPartInstruction(oPart, "1140W - Angled Cut Accessory Parts List", sProductionLine)
                        Else
                            AddNewPartInstruction(oPart, "1141W - Straight Cut Accessory Parts List", sProductionLine)
                        End If

                        '"1328W - Accessories Metal Cutting Cart Parts List"
                        AddNewPartInstruction(oPart, "1328W - Accessories Metal Cutting Cart Parts List", sProductionLine)

                        '"1185W - Direct Set Exterior Parts List"
                        If BOM_CheckRouteCodeExist(oAssembly, "Bradedor Radius and Direct Set Assembly") Then
                            ' 1185W is only considered when the assembly already carries the
                            ' Radius and Direct Set Assembly route, and is kept only for aluminum
                            ' extrusion parts of an exterior casing assembly with the aluminum
                            ' casing flag set.
                            If (bAssemblyHasAluminumExteriorCasing = True And sParentAssemblyName.Contains("Exterior Casing")) And GetInstructionValues(oPart.Instructions("Part Class")) = "Aluminum Extrusion" Then
                                AddNewPartInstruction(oPart, "1185W - Direct Set Exterior Parts List", sProductionLine)
                                AddNewAssemblyInstruction(oAssembly, "1185W - Direct Set Exterior Parts List", sProductionLine)
                            Else
                                ' Otherwise any 1185W instruction is removed from both the
                                ' assembly and the part, so it does not stay behind on parts that
                                ' no longer qualify.
                                DeleteInstructionFromAssembly(oAssembly, oAssembly.Instructions("1185W - Direct Set Exterior Parts List"))
                                DeleteInstructionFromPart(oPart, oPart.Instructions("1185W - Direct Set Exterior Parts List"))
                            End If
                        End If

                        '"Accessory Instruction"
                        Dim sAccessoryInstruction As String = ""

                        ' Maps the part profile to the accessory instruction text; a profile not
                        ' listed leaves the text empty, and the empty value is still added as the
                        ' instruction.
                        Select Case sProfile
                            Case "B822"
                                sAccessoryInstruction = "Cover"
                            Case "B820"
                                sAccessoryInstruction = "DP #27 Head"
                            Case "B860"
                                sAccessoryInstruction = "DP #27 Head"
                            Case "B821"
                                sAccessoryInstruction = "DP #30 Head"
                            Case "BU894"
                                sAccessoryInstruction = "DP #41"
                            Case "BU904"
                                sAccessoryInstruction = "DP #41"
                            Case "BU865"
                                sAccessoryInstruction = "DP #56 Head"
                            Case "BU866"
                                sAccessoryInstruction = "DP #56 Head"
                            Case "B8329"
                                sAccessoryInstruction = "JIG"
                            Case "BU843"
                                sAccessoryInstruction = "JIG Head-JIG Side"
                            Case "BU864"
                                sAccessoryInstruction = "Manual"
                            Case "BU900"
                                sAccessoryInstruction = "Manual"
                        End Select
                        AddNewPartInstruction(oPart, "Accessory Instruction", sAccessoryInstruction)
                    Else
                        'bom_us_mfgofpart=mill and bom_us_millpartforpaintedpart="TRUE"
                        'then it will report at one bookmark along with painted part
                    End If
                End If
            End If
            ' The parts loop re-checks the route on every part, so its order matters. A part that
            ' comes before the first part adding "Bradedor Accessories" skips this block unless
            ' the route was already on the assembly.
            If BOM_CheckRouteCodeExist(oAssembly, "Bradedor Accessories") Then
                ' The Integer takes True as -1 and False as 0, and the later comparison with True
                ' converts the same way, so the test still works.
                Dim iContinue As Integer                'continue if part is a common casing part
                ' Only sill nosing parts and head exterior casing parts that ship loose, or that
                ' sit in an assembly already routed to Bradedor Bundling, count as common casing
                ' parts.
                If (sPartType = "Sill Nosing" Or (sPartType = "Exterior Casing" And sPartOrientation = "Head")) And (GetInstructionValues(oPart.Instructions("Ship Loose")) = "Yes" Or CSSharedFunctions.BOM_CheckRouteCodeExist(oAssembly, "Bradedor Bundling")) Then
                    iContinue = True
                Else
                    iContinue = False
                End If

                If iContinue = True Or bAssemblyHasStandAloneComponentPartAluminumExtrusion = True Then
                    Dim sMessage As String = ""
                    If bAssemblyHasStandAloneComponentPartAluminumExtrusion = True Then
                        ' For stand-alone extrusions the endcaps are searched in this assembly
                        ' instead of the parent. The variable stays reassigned for the remaining
                        ' parts of the loop.
                        oParentAssembly = oAssembly
                    End If
                    For Each oPart2 As MultilevelBomPart In oParentAssembly.Parts
                        ' End cap casing parts pair with exterior casing and end cap sill nosing
                        ' parts pair with sill nosing; stand-alone extrusions accept both kinds.
                        If (GetInstructionValues(oPart2.Instructions("Part Type")) = "End Cap Casing" And (sPartType = "Exterior Casing" Or bAssemblyHasStandAloneComponentPartAluminumExtrusion = True)) Or (GetInstructionValues(oPart2.Instructions("Part Type")) = "End Cap Sill Nosing" And (sPartType = "Sill Nosing" Or bAssemblyHasStandAloneComponentPartAluminumExtrusion = True)) Then
                            ' The first end cap opens the message and each later one is appended
                            ' with a closing parenthesis, e.g. caps A and B give "Send Loose
                            ' Endcaps with Extrusion (A / B)".
                            If sMessage.Length = 0 Then
                                sMessage = "Send Loose Endcaps with Extrusion (" & oPart2.Description & " / "
                            Else
                                sMessage &= oPart2.Description & ")"
                            End If
                        End If
                    Next
                    If sMessage.Length > 0 Then
                        AddNewPartInstruction(oPart, "Ship Loose Endcap Info", sMessage)
                    End If
                Else
                    Dim sMessage As String = ""
                    ' Only a part whose type is exactly "Casing Retaining Clip" gets a message
                    ' here; the StartsWith tests above match wider names.
                    If sPartType = "Casing Retaining Clip" Then
                        sMessage = "Send Loose Casing Retaining Clip & Screws with Extrusion"
                    End If
                    If sMessage <> "" Then
                        'find misc part (sub opening)
                        For Each oSubAssembly As MultilevelBom In oAssembly
                            If oSubAssembly.Parts.Count > 0 Then
                                If Not oSubAssembly.Parts(0) Is Nothing Then
                                    If Not oSubAssembly.Parts(0).Instructions("Cut Length") Is Nothing Then
                                        AddNewPartInstruction(oSubAssembly.Parts(0), "Ship Loose Misc Part Info", sMessage)
                                        GoTo next_part
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
            End If
' Jumping here ends the current part's work and continues with the next part of the assembly.
next_part:
        Next oPart

        ' Each subassembly is processed with its own name and parent, so all flags and names above
        ' are recomputed at every level.
        For Each oSub As MultilevelBom In oAssembly
            BradedorAccessories_AddRoutingAndReportInstructions(Common, oSub)
        Next oSub
    End Sub

    ''' <summary>
    ''' Routes non-radius aluminum extrusion parts to manual metal cutting, transom frame metal
    ''' cutting, or manual cutting on the Radius and Direct Set line, and adds the matching parts
    ''' list and move label; then recurses into subassemblies.
    ''' </summary>
    Private Sub BradedorManualMetalCutting_AddRoutingAndReportInstructions(ByVal Common As VSACommon, ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)
        Dim sProductionLine As String = GetProductionLine_Units_Wood(oWindow, "Unit")
        ' Majesta models and assemblies already routed to MultiSlide Door leave before the parts
        ' loop and before the recursion, so their subassemblies are not visited either.
        If GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True) = "Majesta" Then Exit Sub

        'if assembly has route code 0745 then exit'---------Bradedor MultiSlide Door Mfg Lead Time - Leadtime Bradedor Multislide Door
        If BOM_CheckRouteCodeExist(oAssembly, "Bradedor MultiSlide Door") = True Then Exit Sub

        Dim sProfile As String
        Dim sCutToLength As String
        Dim sCutLength_Rounded As String

        For Each oPart As MultilevelBomPart In oAssembly.Parts
            If oPart.Instructions("Radius") Is Nothing Then                 'ONLY THESE:
                If GetInstructionValues(oPart.Instructions("Part Class")) = "Aluminum Extrusion" Then                                                   ',monumull, kerf, misc, accessory,componentpartkit
                    ' With OrElse the part is skipped only when it is both Mill coloured and
                    ' marked as a mill part for a painted part, the same rule the accessories
                    ' routine applies.
                    If Not GetInstructionValues(oPart.Instructions("Color")) = "Mill" OrElse Not GetInstructionValues(oPart.Instructions("BOM_MillPartForPaintedPart")) = "True" Then
                        '-Need Route and Ship - Manual Metal Cutting Accessories Routes (Cutting) Route Codes
                        'Do Not Ship Frames to West Press Bypass Hebert or Report Route on Frame Parts. (1214 & 1528 Overall change to Do not ship frames)
                        'This is in ACR5 but instead of transom use "Transom Frame Metal Cutting Route Code" (See instructions 1244 - 1245)

                        sProfile = GetInstructionValues(oPart.Instructions("Profile"))
                        sCutToLength = GetInstructionValues(oPart.Instructions("Cut To Length"))
                        sCutLength_Rounded = GetInstructionValues(oPart.Instructions("Cut Length (Rounded)"))

                        ' Assigning CBool(False) to the String stores "False", so stand-alone
                        ' component extrusions are always treated as not cut to length and can
                        ' take the manual cutting branch.
                        If CSSharedFunctions.CC_IsStandAloneComponentPartsAluminumExtrusion(oWindow) Then sCutToLength = CBool(False)

                        ' The first branch needs a part that is not cut to length and whose
                        ' profile lookup gives "Manual Metal Cutting"; the same lookup is repeated
                        ' for the transom test when this fails.
                        If sCutToLength = "False" And CommonConstants.PK_LookupAttribute(oWindow, "413", sProfile, "-", "-") = "Manual Metal Cutting" Then
                            Dim sAssemblyList_Delivery As ArrayList = oAssembly.Routing
                            If Not BOM_CheckRouteCodeExist(oAssembly, "Bradedor Manual Metal Cutting") Then
                                CSSharedFunctions.BOM_AddRouteCodes(sAssemblyList_Delivery, "Bradedor Manual Metal Cutting", 154, 0, 0)
                                ' Lead time gets value 2 when the part carries the 1185W
                                ' instruction and 1 otherwise. In this branch it is added only
                                ' when the route is first added, while the other two branches add
                                ' it for every matching part.
                                If Not oPart.Instructions("1185W - Direct Set Exterior Parts List") Is Nothing Then
                                    AddNewAssemblyInstruction(oAssembly, "Leadtime Bradedor Manual Metal Cutting", 2)     'adds to 6th inst "2"
                                Else
                                    AddNewAssemblyInstruction(oAssembly, "Leadtime Bradedor Manual Metal Cutting", 1)     'adds to 6th inst "1"
                                End If
                            End If
                            ' Parts list and move label are added for each matching part even when
                            ' the route was already on the assembly.
                            AddNewPartInstruction(oPart, "1217W - Manual Metal Cutting Parts List", sProductionLine)      '1214 & 1528 change parts list to only include parts from ACR5
                            AddNewPartInstruction(oPart, "1223W - Manual Metal Cutting Move Label", sProductionLine)      '1214 & 1528 - Change instructions to only show parts from this ACR5
                        ElseIf CommonConstants.PK_LookupAttribute(oWindow, "413", sProfile, "-", "-") = "Transom Frame Metal Cutting" Then
                            Dim sAssemblyList_Delivery As ArrayList = oAssembly.Routing
                            If Not BOM_CheckRouteCodeExist(oAssembly, "Bradedor Transom Frame Metal Cutting") Then
                                CSSharedFunctions.BOM_AddRouteCodes(sAssemblyList_Delivery, "Bradedor Transom Frame Metal Cutting", 180, 0, 0)
                            End If

                            If Not oPart.Instructions("1185W - Direct Set Exterior Parts List") Is Nothing Then
                                AddNewAssemblyInstruction(oAssembly, "Leadtime Bradedor Transom Frame Metal Cutting", 2)
                            Else
                                AddNewAssemblyInstruction(oAssembly, "Leadtime Bradedor Transom Frame Metal Cutting", 1)
                            End If
                            ' Starting from the raw orientation lets the Case Else keep it, e.g.
                            ' "Mull" becomes "9-Mull" and an empty orientation becomes "9-".
                            Dim sPartNumber As String = GetInstructionValues(oPart.Instructions("Part Orientation"))
                            Select Case GetInstructionValues(oPart.Instructions("Part Orientation"))
                                Case "Head"
                                    sPartNumber = "1-Head"
                                Case "Sill"
                                    sPartNumber = "2-Sill"
                                Case "LeftSide"
                                    sPartNumber = "3-Left"
                                Case "RightSide"
                                    sPartNumber = "4-Right"
                                Case Else
                                    sPartNumber = "9-" & sPartNumber
                            End Select
                            '1244 - Part number report:  PartOrientation is "head" = 1-Head,     PartOrientation is "sill" = 2-Sill,  PartOrientation is "Left Side" = 3-Left,
                            AddNewPartInstruction(oPart, "1244W - Transom Frame Metal Cutting Parts List", sPartNumber)

                            '1245 - Work Instruction - 1245:  Move label detailing: part number part description part width & part length (cut length rounded to nearest 1/4")
                            AddNewPartInstruction(oPart, "1245W - Transom Frame Metal Cutting Move Label", sProductionLine)

                        ElseIf sProductionLine = "Radius and Direct Set Assembly" And (sProfile = "BU600" Or sProfile = "BU602" Or sProfile = "BU603" Or sProfile = "BU604" Or sProfile = "BU670" Or sProfile = "BU846") Then

                            'Add all exterior casing, jambs and trim parts, that meet care and attention restrictions, to an assemblylist to be used as the parameters for route codes and instructions.-------

                            Dim sAssemblyList_Delivery As ArrayList = oAssembly.Routing
                            ' Reached only when neither lookup matched and the production line is
                            ' Radius and Direct Set Assembly; the listed profiles reuse the manual
                            ' metal cutting route and reports without the cut-to-length test.
                            If Not BOM_CheckRouteCodeExist(oAssembly, "Bradedor Manual Metal Cutting") Then
                                CSSharedFunctions.BOM_AddRouteCodes(sAssemblyList_Delivery, "Bradedor Manual Metal Cutting", 154, 0, 0)
                            End If

                            If Not oPart.Instructions("1185W - Direct Set Exterior Parts List") Is Nothing Then
                                Call AddNewAssemblyInstruction(oAssembly, "Leadtime Bradedor Manual Metal Cutting", 2)
                            Else
                                Call AddNewAssemblyInstruction(oAssembly, "Leadtime Bradedor Manual Metal Cutting", 1)
                            End If

                            Call AddNewPartInstruction(oPart, "1217W - Manual Metal Cutting Parts List", sProductionLine)
                            Call AddNewPartInstruction(oPart, "1223W - Manual Metal Cutting Move Label", sProductionLine)

                        End If
                    End If
                End If
            End If
        Next oPart

        ' The same window is passed down, so the Majesta and multi-slide checks and the profile
        ' lookups use it at every level.
        For Each oSubAssembly As MultilevelBom In oAssembly
            BradedorManualMetalCutting_AddRoutingAndReportInstructions(Common, oWindow, oSubAssembly)
        Next oSubAssembly

    End Sub

    ''' <summary>
    ''' Adds panel reports to aluminum extrusion parts, real or placeholder, only in assemblies
    ''' already carrying the Bradedor Panel Pressing route: non-Mill parts go to the purchase order
    ''' list with their colour, and Mill parts go to the pressing list with their longest side.
    ''' </summary>
    Private Sub BradedorPanelStamping_AddReportInstructions(ByVal Common As VSACommon, ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)
        '1226 - Came from domedomvgmcrapttnurds.bom
        'savedesktop\bom_us_mfgsubofpart="Panel Stamping"
        'then this instruction is reported:
        'savedesktop\bom_oracle_orderstock" if this is not blank then
        '"1226" is reported one time for each unique value

        If CSSharedFunctions.BOM_CheckRouteCodeExist(oAssembly, "Bradedor Panel Pressing") Then
            For Each oPart As MultilevelBomPart In oAssembly.Parts
                If GetInstructionValues(oPart.Instructions("Part Class")) = "Aluminum Extrusion" Or GetInstructionValues(oPart.Instructions("Part Class")) = "Aluminum Extrusion (Place Holder)" Then
                    If GetInstructionValues(oPart.Instructions("Color")) <> "Mill" Then
                        'Add to "Panel Purchase Order Parts List"
                        AddNewPartInstruction(oPart, "1226W - Panel Purchase Order Parts List", GetInstructionValues(oPart.Instructions("Color")))
                    ElseIf GetInstructionValues(oPart.Instructions("Color")) = "Mill" Then
                        '1225 - Determine the longest side of the panel

                        'Add to "Panel Pressing Parts List"
                        Dim iPanelWidth As Single = GetInstructionValues_Numeric(oPart.Instructions("Panel Width"))
                        Dim iPanelHeight As Single = GetInstructionValues_Numeric(oPart.Instructions("Panel Height"))
                        Dim iPanelLongestSide As Single = iPanelWidth
                        ' Example: width 30 and height 48 give 48; equal sides keep the width.
                        If iPanelHeight > iPanelWidth Then iPanelLongestSide = iPanelHeight

                        AddNewPartInstruction(oPart, "1225W - Panel Pressing Parts List", iPanelLongestSide)
                    End If
                End If
            Next oPart

        End If
        ' The recursion runs even when this assembly lacks the route, so routed subassemblies
        ' deeper down are still reported.
        For Each oSubAssembly As MultilevelBom In oAssembly
            BradedorPanelStamping_AddReportInstructions(Common, oWindow, oSubAssembly)
        Next oSubAssembly

    End Sub

End Class
