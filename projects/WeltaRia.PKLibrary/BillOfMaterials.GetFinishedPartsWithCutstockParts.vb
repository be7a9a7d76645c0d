Imports System.Math
Imports System.Linq
Imports TormeVex
Imports WeltaRia
Imports System.Collections.Generic
Imports System.Text.RegularExpressions

Partial Public Class BillOfMaterials
    Inherits WeltaRia.PKLibrary.GeneratedScript_BillOfMaterials
    '--------------------------------------------------------------------------------------------------------

    '--------------------------------------------------------------------------------------------------------
    Private Sub GetFinishedPartsWithCutstockParts(ByVal Common As VSACommon)
        Dim i As Integer
        Dim oMultilevelBOM As CommonLibrary.MultilevelBom
        Dim oSubMultilevelBOM As CommonLibrary.MultilevelBom

        'variables to determine scripting runtime
        Dim lngStartTimeAF As Single
        Dim lngEndTimeAF As Single
        Dim lngStartTimeProd As Single
        Dim lngEndTimeProd As Single
        ' Always True here, so whether GroupWoodPartsInAssembliesWithSameProfile runs depends only
        ' on the two server checks at the end.
        Dim blnMeasureRunTime As Boolean = True

        ' Within each window BOM root, level-3 sub-assemblies are expanded before their level-2
        ' parent and each level-2 before its level-1 parent. AFilterBOMAssemblies runs on the root
        ' only after that, so filtering sees every expansion made below it. The root itself is
        ' never passed to AddFinishedCutstockLumberAssembliesAndParts in this loop.
        For i = 0 To Common.Windows.Count - 1
            For Each oMultilevelBOM In Common.Windows(i).MultiLevelBOM
                For Each oSubMultilevelBOM In oMultilevelBOM
                    ' A level-1 assembly carrying a RemoveAssembly instruction is skipped along
                    ' with everything beneath it; only the presence of the instruction is tested,
                    ' never its value.
                    If oSubMultilevelBOM.Instructions("RemoveAssembly") Is Nothing Then
                        For Each oSubMultilevelBOM2 As CommonLibrary.MultilevelBom In oSubMultilevelBOM
                            For Each oSubMultilevelBOM3 As CommonLibrary.MultilevelBom In oSubMultilevelBOM2
                                ' A level-3 child is handled only when neither it nor its level-2
                                ' parent is marked for removal; a marked parent blocks its
                                ' children here even though the loop still walks them.
                                If oSubMultilevelBOM2.Instructions("RemoveAssembly") Is Nothing AndAlso oSubMultilevelBOM3.Instructions("RemoveAssembly") Is Nothing Then
                                    AddFinishedCutstockLumberAssembliesAndParts(Common, Common.Windows(i), oSubMultilevelBOM3)
                                    FilterMultiLevelBOMPartList(oSubMultilevelBOM3.Parts)
                                End If
                            Next


                            If oSubMultilevelBOM2.Instructions("RemoveAssembly") Is Nothing Then
                                ' Timer gives seconds since midnight, so the difference taken
                                ' below is the time spent expanding and filtering this one level-2
                                ' assembly; its level-3 children ran before this start point and
                                ' are not counted.
                                lngStartTimeProd = CSng(Microsoft.VisualBasic.DateAndTime.Timer)
                                AddFinishedCutstockLumberAssembliesAndParts(Common, Common.Windows(i), oSubMultilevelBOM2)
                                FilterMultiLevelBOMPartList(oSubMultilevelBOM2.Parts)

                                ' The total is written once per assembly and only for names equal
                                ' to Frame or Sill or containing Panel. Because the instruction is
                                ' checked first, a later pass over the same assembly keeps the
                                ' first timing. Or evaluates all three name tests.
                                If oSubMultilevelBOM2.Instructions("Assembly Wood Part Processing Time Total") Is Nothing AndAlso (oSubMultilevelBOM2.Name = "Frame" Or oSubMultilevelBOM2.Name = "Sill" Or oSubMultilevelBOM2.Name.Contains("Panel")) Then
                                    ' Example: a start of 100.25 with Timer now at 101.00 gives
                                    ' 0.75 seconds; a run that crosses midnight yields a negative
                                    ' difference, and that value is what gets written.
                                    lngEndTimeProd = CSng(Microsoft.VisualBasic.DateAndTime.Timer - lngStartTimeProd)
                                    AddNewAssembyInstruction(oSubMultilevelBOM2, "Assembly Wood Part Processing Time Total", CStr(lngEndTimeProd))
                                    If lngEndTimeProd < 0 Then lngEndTimeProd = lngEndTimeProd
                                End If
                            End If


                        Next
                        ' The level-1 timer starts only after all its level-2 and level-3
                        ' descendants are done, so the level-1 figure covers just its own parts.
                        lngStartTimeAF = CSng(Microsoft.VisualBasic.DateAndTime.Timer)
                        AddFinishedCutstockLumberAssembliesAndParts(Common, Common.Windows(i), oSubMultilevelBOM)
                        FilterMultiLevelBOMPartList(oSubMultilevelBOM.Parts)

                        If oSubMultilevelBOM.Instructions("Assembly Wood Part Processing Time Total") Is Nothing AndAlso (oSubMultilevelBOM.Name = "Frame" Or oSubMultilevelBOM.Name = "Sill" Or oSubMultilevelBOM.Name.Contains("Panel")) Then
                            lngEndTimeAF = CSng(Microsoft.VisualBasic.DateAndTime.Timer - lngStartTimeAF)
                            AddNewAssembyInstruction(oSubMultilevelBOM, "Assembly Wood Part Processing Time Total", CStr(lngEndTimeAF))
                            If lngEndTimeAF < 0 Then lngEndTimeAF = lngEndTimeAF
                        End If
                    End If
                Next

                ' Runs after every level-1 child of this root has been visited, whether or not any
                ' was marked for removal.
                AFilterBOMAssemblies(oMultilevelBOM)
            Next
        Next

        ' A second pass over the BOM list held on Common expands the children first and then the
        ' root, both with the first window as context, so at least one window must exist. Unlike
        ' the window pass, it walks only two levels and records no timing.
        For Each oMultilevelBOM In Common.MultiLevelBOM
            For Each oSubMultilevelBOM In oMultilevelBOM
                If oSubMultilevelBOM.Instructions("RemoveAssembly") Is Nothing Then
                    AddFinishedCutstockLumberAssembliesAndParts(Common, Common.Windows(0), oSubMultilevelBOM)
                    FilterMultiLevelBOMPartList(oSubMultilevelBOM.Parts)
                End If
            Next
            ' The root is expanded even if it carries RemoveAssembly, since only its children are
            ' checked.
            AddFinishedCutstockLumberAssembliesAndParts(Common, Common.Windows(0), oMultilevelBOM)
            FilterMultiLevelBOMPartList(oMultilevelBOM.Parts)
        Next

        ' With And instead of AndAlso both server checks always run; grouping happens only for
        ' users on neither the dev nor the test server.
        If blnMeasureRunTime AndAlso (Not CC_IsUserOnDevServer(Common.Windows(0)) And Not CC_IsUserOnTestServer(Common.Windows(0))) Then
            'Group common wood parts with same profile and template together 
            GroupWoodPartsInAssembliesWithSameProfile(Common)
        End If
    End Sub
    '--------------------------------------------------------------------------------------------------------

    '--------------------------------------------------------------------------------------------------------
    Private Sub AddFinishedCutstockLumberAssembliesAndParts(ByVal Common As VSACommon, ByVal oWindow As AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom)
        ' Reads the Unit/Unit Type answer, while strPartProdType below reads Unit/Component Part
        ' Type; both come from the first window, not from oWindow.
        Dim strComponentPartType As String = CommonConstants.GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Unit Type", True, "")
        Dim oPart As CommonLibrary.MultilevelBomPart
        Dim blnShapeIDIssue As Boolean
        Dim oSubAssembly As CommonLibrary.MultilevelBom
        Dim oInstruction As MultilevelBomInstructionList
        Dim lngStartTimeProd As Single
        Dim oWoodPartWrapperAssembly As MultilevelBom
        Dim strPartProdType As String = CommonConstants.GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Component Part Type", True, "")
        Dim oWoodPartPartSubAssembly As MultilevelBomPart
        Dim lngEndTimeWP As Single

        'Fix wrong BOM Unit if the user creates own BOM units
        If CC_RunZenririxBOM(Common.Windows(0)) Then
            ' Only for this kit and glazing bead pair, an assembly with no child assemblies is
            ' swapped. oAssembly is reassigned to each entry of oWindow's BOM in turn until the
            ' current one has a child. Example: entries A (0 children), B (2) and C give A, then
            ' B, and C is skipped. Because the parameter is ByVal, the swap affects only this
            ' call.
            If (strComponentPartType = "Component Part Kit" And strPartProdType = "Glazing Bead") Then
                For Each oSubAssembly In oWindow.MultiLevelBOM
                    If (oAssembly.Count < 1) Then
                        oAssembly = oSubAssembly
                    End If
                Next
            End If
        End If

        ' Parts already flagged Wood Part Processing Complete or RemoveAssembly are skipped, which
        ' keeps repeated calls on the same assembly from expanding a part twice.
        For Each oPart In oAssembly.Parts
            If oPart.Instructions("Wood Part Processing Complete") Is Nothing And oPart.Instructions("RemoveAssembly") Is Nothing Then
                If Not oPart.Instructions("Profile") Is Nothing Then
                    ' Nothing happens to the part unless a Profile instruction exists with
                    ' non-empty text.
                    If oPart.Instructions("Profile").Value.Length > 0 Then
                        'determine if there is a shape ID issue with profiles
                        If (oPart.Instructions("Profile").Value) = "9842" Then
                            blnShapeIDIssue = True
                        End If

                        ' The part qualifies only if its ID equals its profile value, is empty, or
                        ' is one of the three make-to-order IDs; any other ID leaves it untouched.
                        If oPart.Instructions("Profile").Value = oPart.ID Or oPart.ID = "" Or oPart.ID = "MakeToOrderWoodPart" Or oPart.ID = "MakeToOrderRadiusWoodPart" Or oPart.ID = "MadeToOrderDoubleSpade" Then
                            ' Part Class must be exactly Wood Part. The start time taken next is
                            ' shared by every wrapper part handled below for this oPart.
                            If Not oPart.Instructions("Part Class") Is Nothing AndAlso oPart.Instructions("Part Class").Value = "Wood Part" Then 'Add Route format for first stage of part. Part Class = Wood Part Index is for part create script
                                'Remember wood part processing time is measured for one unit not whole length of window
                                lngStartTimeProd = CSng(Microsoft.VisualBasic.DateAndTime.Timer)
                                'Add instructions to the profile hose to make sure routing instructions are added to the hose sub-assembly in the scripting that follows this method. See Item 1768
                                oInstruction = New MultilevelBomInstructionList
                                ' A fresh instruction list is built for each oPart and passed both
                                ' here and to AddCutstockAssemblyWithCutstockAndLumberParts, so
                                ' both calls share the same list.
                                oWoodPartWrapperAssembly = AddFinishedWoodPartAssemblyWithPartsAndInstructions(Common, oWindow, oAssembly, oPart, oInstruction)
                                ' The wrapper takes the Assembly Label of oPart, not of its own
                                ' parts.
                                AddNewAssembyInstruction(oWoodPartWrapperAssembly, "Assembly Label", GetInstructionValues(oPart.Instructions("Assembly Label")))

                                'Check Instruction sets to see if scenarios match.
                                For Each oWoodPartPartSubAssembly In oWoodPartWrapperAssembly.Parts
                                    ' Each wrapper part is handled once, because the flag added
                                    ' after this block makes later passes skip it.
                                    If oWoodPartPartSubAssembly.Instructions("Wood Part Processing Complete") Is Nothing Then

                                        ' The Template Name test reads oPart, while the ID test
                                        ' below reads the wrapper part. Without a template name,
                                        ' the wrapper part only gets a Template Name instruction
                                        ' saying none is available.
                                        If Not oPart.Instructions("Template Name") Is Nothing Then 'If "MakeToOrderWoodPart"
                                            ' Only a wrapper part with this ID gets cutstock and
                                            ' lumber sub-assemblies.
                                            If oWoodPartPartSubAssembly.ID = "MakeToOrderWoodPart" Then
                                                'From Cutstock tab 'Cutstock Assy Add'
                                                AddCutstockAssemblyWithCutstockAndLumberParts(Common, oWoodPartWrapperAssembly, oWoodPartPartSubAssembly, oAssembly, oInstruction)

                                                'Add Lumber Sub-Assemblies with Parts
                                                If oWoodPartWrapperAssembly.Count > 0 AndAlso Not oWoodPartWrapperAssembly(0) Is Nothing AndAlso oWoodPartWrapperAssembly(0).Name = "Cutstock" Then
                                                    ' The server decides how deep lumber sub-assemblies
                                                    ' are attached. On dev or test they go on each child
                                                    ' of the wrapper's first child named Cutstock;
                                                    ' elsewhere they go on that Cutstock assembly
                                                    ' itself. Or evaluates both checks.
                                                    If CC_IsUserOnDevServer(Common.Windows(0)) Or CC_IsUserOnTestServer(Common.Windows(0)) Then
                                                        'Paramater changed become to cutstock part class
                                                        For Each oLumberSubAssembly As CommonLibrary.MultilevelBom In oWoodPartWrapperAssembly(0)
                                                            AddLumberSubAssembliesToCutstockAssembly(Common, oWindow, oLumberSubAssembly)
                                                        Next
                                                    Else
                                                        AddLumberSubAssembliesToCutstockAssembly(Common, oWindow, oWoodPartWrapperAssembly(0))
                                                    End If
                                                End If
                                            ElseIf oWoodPartPartSubAssembly.ID = "MakeToOrderRadiusWoodPart" Then
                                            End If
                                        Else
                                            AddNewPartInstruction(oWoodPartPartSubAssembly, "Template Name", "Template N/A in Sharepoint")
                                        End If

                                        ' Wood Profile Number comes from the wrapper part's own
                                        ' Profile; the Wood Part Processing Complete flag added
                                        ' right after marks the wrapper part as done.
                                        AddNewAssembyInstruction(oWoodPartWrapperAssembly, "Wood Profile Number", GetInstructionValues(oWoodPartPartSubAssembly.Instructions("Profile")))

                                        'Wood Part Processing Complete
                                        AddNewPartInstruction(oWoodPartPartSubAssembly, "Wood Part Processing Complete", "True")
                                        ' Seconds elapsed since the start taken for oPart, so for
                                        ' the second and later wrapper parts the figure also
                                        ' includes the time spent on the earlier ones.
                                        lngEndTimeWP = CSng(Microsoft.VisualBasic.DateAndTime.Timer - lngStartTimeProd)
                                        ' Whether the wrapper inherited template info decides
                                        ' which of two instructions receives the time. Each is
                                        ' written only if absent, so the first wrapper part's
                                        ' figure is the one kept.
                                        If oWoodPartWrapperAssembly.Instructions("Template Info Inherited from Similar Wood Part") Is Nothing Then
                                            If oWoodPartWrapperAssembly.Instructions("Sharepoint Processing Time") Is Nothing Then
                                                AddNewAssembyInstruction(oWoodPartWrapperAssembly, "Sharepoint Processing Time", CStr(lngEndTimeWP))
                                                If lngEndTimeWP < 0 Then lngEndTimeWP = lngEndTimeWP
                                            End If
                                        Else
                                            If oWoodPartWrapperAssembly.Instructions("Wood Part Processing Time") Is Nothing Then
                                                AddNewAssembyInstruction(oWoodPartWrapperAssembly, "Wood Part Processing Time", CStr(lngEndTimeWP))
                                                If lngEndTimeWP < 0 Then lngEndTimeWP = lngEndTimeWP
                                            End If
                                        End If


                                    End If
                                Next


                            End If
                        End If

                    End If
                End If
            End If
        Next

    End Sub
    '--------------------------------------------------------------------------------------------------------

    '--------------------------------------------------------------------------------------------------------
    Private Sub AddRadiusFinishedCutstockLumberAssembliesAndParts(ByVal Common As VSACommon, ByVal oWindow As AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal oPart As CommonLibrary.MultilevelBomPart)
        Dim oNewCutstockPart As CommonLibrary.MultilevelBomPart
        Dim oNewWoodPartAssembly As CommonLibrary.MultilevelBom
        Dim oOldCutstockInstruction As CommonLibrary.MultilevelBomInstruction


        'Lookup to determine correct part information
        oOldCutstockInstruction = New CommonLibrary.MultilevelBomInstruction("RemoveAssembly", "#$%&%")
        ' The new assembly is named Radius followed by oPart's Part Type value, with quantity 1.
        oNewWoodPartAssembly = New CommonLibrary.MultilevelBom("Radius " & GetInstructionValues(oPart.Instructions("Part Type")), 1)
        oNewCutstockPart = CopyBOMParts(New CommonLibrary.MultilevelBomPart, oPart)

        ' The marker is attached after CopyBOMParts has run, so it was not on oPart when the new
        ' part was built from it.
        oPart.Instructions.Add(oOldCutstockInstruction)  'Remove part
        oNewWoodPartAssembly.Parts.Add(oNewCutstockPart)
        oAssembly.Add(oNewWoodPartAssembly)
        ' Called after the new assembly is placed under oAssembly, with the new assembly passed
        ' first and its parent second.
        CopyAssemblyInstructionsToWoodAndExtrusionPartSubAssemblies(oNewWoodPartAssembly, oAssembly)

        ' Adds one Cutstock child to the new assembly per template row for the profile; the loop
        ' below visits exactly those children, so with no rows nothing is computed.
        LookupSharepointValue_RadiusTemplates(Common, oNewWoodPartAssembly, oPart)

        For Each oNewWoodPartAssembly1 As CommonLibrary.MultilevelBom In oNewWoodPartAssembly
            ' Writes SSL, Long Length, Cut Length, Angle, Quantity and the cutstock class onto the
            ' child; the fallback part below reads these back.
            CalculateCutstockBlocksForRadiusTemplates(Common, oNewWoodPartAssembly1, oNewCutstockPart)

            'Look to see if cutstock template has been determined, otherwise you need to add it back into the BOM section
            If Not oNewWoodPartAssembly1.Instructions("Cutstock Template") Is Nothing Then
                'Based on template name, load all instructions 
                LookupSharepointValue_CutStockPartsFromTemplate(Common, oNewWoodPartAssembly1, oNewCutstockPart)
            Else
                'Add variables but there are no cutstock templates, we deleted original part returned
                Dim oCutstockPart As CommonLibrary.MultilevelBomPart
                Dim dblPartQuantiy As Single
                Dim strCutstockClass As String
                ' Used when the template row gave no Cutstock Template. A single Cutstock part is
                ' built from the child's own instructions: the two Overall Template values come
                ' from the lookup row and the rest from CalculateCutstockBlocksForRadiusTemplates.
                oCutstockPart = New CommonLibrary.MultilevelBomPart("Cutstock", 1)
                'Cutstock Thickness, Cutstock Width, SSL, Long Length, Cut Length, Angle, Quantity
                AddNewPartInstruction(oCutstockPart, "Cutstock Thickness", GetInstructionValues_Numeric(oNewWoodPartAssembly1.Instructions("Overall Template Thickness")))
                AddNewPartInstruction(oCutstockPart, "Cutstock Width", GetInstructionValues_Numeric(oNewWoodPartAssembly1.Instructions("Overall Template Width")))
                AddNewPartInstruction(oCutstockPart, "SSL", GetInstructionValues_Numeric(oNewWoodPartAssembly1.Instructions("SSL")))
                AddNewPartInstruction(oCutstockPart, "Long Length", GetInstructionValues_Numeric(oNewWoodPartAssembly1.Instructions("Long Length")))
                AddNewPartInstruction(oCutstockPart, "Cut Length", GetInstructionValues_Numeric(oNewWoodPartAssembly1.Instructions("Cut Length")))
                AddNewPartInstruction(oCutstockPart, "Angle", GetInstructionValues_Numeric(oNewWoodPartAssembly1.Instructions("Angle")))

                ' The quantity is stored both as an instruction and as the part's Value, so a
                ' computed block count of 5 becomes both.
                dblPartQuantiy = GetInstructionValues_Numeric(oNewWoodPartAssembly1.Instructions("Quantity"))
                AddNewPartInstruction(oCutstockPart, "Quantity", dblPartQuantiy)
                oCutstockPart.Value = dblPartQuantiy
                ' The fallback part is always Solid, while the child assembly's own class may be
                ' Fingerjoint.
                strCutstockClass = "Solid"
                AddNewPartInstruction(oCutstockPart, "Cutstock Class", strCutstockClass)
                AddNewPartInstruction(oCutstockPart, "Cutstock Type", "Cutstock")
                oNewWoodPartAssembly1.Parts.Add(oCutstockPart)
            End If

        Next

        'Carry over routing from original assembly and instructions to report on radius templates throughout line
        Dim oRoutingWorkstation As CommonLibrary.Scheduling.Workstation
        ' Routing goes on the outer Radius assembly, not on its Cutstock children. The Ship Loose
        ' test reads the new part, while the (Modified) test reads oPart's description.
        For Each oRoutingWorkstation In oAssembly.Routing
            ' Excluded: the listed Bradedor workstations, any description containing "Capacity" or
            ' ending in "Master", and Bradedor VistaLuxe stations when the part ships loose and
            ' the original description has no "(Modified)".
            If Not oRoutingWorkstation.Description = "Bradedor Extrusions" And Not oRoutingWorkstation.Description = "Bradedor Hardware" And Not oRoutingWorkstation.Description = "Bradedor Metal Cutting" And Not oRoutingWorkstation.Description = "Bradedor PDL" And Not oRoutingWorkstation.Description = "Bradedor Purchasing" And Not oRoutingWorkstation.Description.Contains("Capacity") And Not (GetInstructionValues(oNewCutstockPart.Instructions("Ship Loose")) = "Yes" And oRoutingWorkstation.Name.StartsWith("Bradedor VistaLuxe") And Not oPart.Description.Contains("(Modified)")) And Not oRoutingWorkstation.Description.EndsWith("Master") Then
                'If user selected to remove child window assembly part, then only add to cutstock assembly
                oNewWoodPartAssembly.Routing.Add(oRoutingWorkstation)

                'Add all instructions from original part based on sequence number.  Check to make sure instruction is not already populated in new assembly 
                If oNewWoodPartAssembly.Instructions("Leadtime " & oRoutingWorkstation.Description) Is Nothing AndAlso Not oAssembly.Instructions("Leadtime " & oRoutingWorkstation.Description) Is Nothing Then
                    ' A leadtime instruction is taken from the parent only for stations the filter
                    ' keeps, and only when the new assembly lacks it and the parent has it, so no
                    ' name is added twice.
                    oNewWoodPartAssembly.Instructions.Add(oAssembly.Instructions("Leadtime " & oRoutingWorkstation.Description))
                End If
            End If
        Next

    End Sub
    '--------------------------------------------------------------------------------------------------------

    '--------------------------------------------------------------------------------------------------------
    Private Sub CalculateCutstockBlocksForRadiusTemplates(ByVal Common As VSACommon, ByVal oCutstockAssembly As CommonLibrary.MultilevelBom, ByVal oFinishedPart As CommonLibrary.MultilevelBomPart)
        ' Derives block geometry for one radius cutstock child from the finished part's Radius and
        ' Cut Length plus the child's Overall Template Width, and stores the results as assembly
        ' instructions.
        Dim dblSSLAngle As Single
        Dim dblSSLTangent As Single
        Dim dblSSLChordLength As Single
        Dim dblChordLength As Single
        Dim dblTemplateCutstockThickness As Single
        Dim dblTemplateCutstockWidth As Single
        Dim dblChordNeedToDiscardWaste As Single
        Dim dblProfileRadius As Single
        Dim dblTemplateGroupedFinishedPartsHeight As Single
        Dim dblBlockQuantityVariable As Single
        Dim dblChordRadius As Single
        Dim dblRadiusTemplateSSLArch As Single
        Dim dblChordCuttingLengthBeforeTangentEndCut As Single
        Dim strCutstockClass As String
        Dim dblProfileCutLength As Single
        Dim dblSSLAngleDateType As Object
        Dim strProfileNumber As String

        'Cutstock
        'Formula provided via excel sheet

        'Cutstock Variablie
        dblTemplateCutstockWidth = GetInstructionValues_Numeric(oCutstockAssembly.Instructions("Overall Template Width"))
        dblTemplateCutstockThickness = GetInstructionValues_Numeric(oCutstockAssembly.Instructions("Overall Template Thickness"))

        dblProfileRadius = GetInstructionValues_Numeric(oFinishedPart.Instructions("Radius"))
        dblProfileCutLength = GetInstructionValues_Numeric(oFinishedPart.Instructions("Cut Length"))

        'Calculate radius information 
        strProfileNumber = GetInstructionValues(oFinishedPart.Instructions("Profile"))

        'Get numbers based on formula
        dblChordRadius = ((360 * dblProfileCutLength) / (2 * dblProfileRadius * Math.PI))

        ' dblChordRadius is the arc's angle in degrees, 360·L / (2πR). Dividing by 57.29578, the
        ' degrees in a radian, gives radians, and the chord is 2R·sin(θ/2). Example: R 30 and L 20
        ' give 38.197 degrees, 0.6667 rad and a chord of 19.63.
        dblSSLAngle = dblChordRadius / 57.29578
        dblChordLength = 2 * dblProfileRadius * System.Math.Sin(dblSSLAngle / 2)

        'arch height
        dblSSLChordLength = 90
        dblBlockQuantityVariable = 4
        ' The chord picks the segment angle and block count from the first band it fits: 19.63 is
        ' over 13 but not over 23, so 22.5 degrees and 5 blocks. With a Radius of 0 the divisions
        ' give infinity or NaN, every comparison fails, and the Else band of 5 degrees and 15
        ' blocks is used.
        If dblChordLength <= 13 Then
            dblSSLChordLength = 30
            dblBlockQuantityVariable = 4
        ElseIf dblChordLength <= 23 Then
            dblSSLChordLength = 22.5
            dblBlockQuantityVariable = 5
        ElseIf dblChordLength <= 40 Then
            dblSSLChordLength = 15
            dblBlockQuantityVariable = 7
        ElseIf dblChordLength <= 66 Then
            dblSSLChordLength = 11.25
            dblBlockQuantityVariable = 9
        ElseIf dblChordLength <= 81 Then
            dblSSLChordLength = 9
            dblBlockQuantityVariable = 11
        ElseIf dblChordLength <= 120 Then
            dblSSLChordLength = 7.5
            dblBlockQuantityVariable = 13
        Else
            dblSSLChordLength = 5
            dblBlockQuantityVariable = 15
        End If

        dblChordNeedToDiscardWaste = 0
        ' Profile 1000 uses a fixed waste of 3.875; any other profile uses the template width
        ' minus 1, so a width of 5 gives 4.
        Select Case strProfileNumber
            Case "1000"
                dblChordNeedToDiscardWaste = 3.875
            Case Else
                dblChordNeedToDiscardWaste = dblTemplateCutstockWidth - 1
        End Select

        ' Continuing the example, the height is 30 − 4 = 26 and 22.5 degrees is 0.3927 rad. SSL is
        ' 2·26·sin(0.3927) + 0.375 ≈ 20.27, and Long Length adds 2·5·tan(0.3927) ≈ 4.14 for about
        ' 24.42.
        dblTemplateGroupedFinishedPartsHeight = dblProfileRadius - dblChordNeedToDiscardWaste
        dblSSLTangent = (dblSSLChordLength / 57.29578)
        dblRadiusTemplateSSLArch = (System.Math.Sin(dblSSLTangent) * dblTemplateGroupedFinishedPartsHeight * 2) + (0.375)
        dblChordCuttingLengthBeforeTangentEndCut = dblRadiusTemplateSSLArch + System.Math.Tan(dblSSLTangent) * dblTemplateCutstockWidth * 2
        ' Cut Length is Long Length plus 1, rounded to a 0.5 step, so 25.42 becomes 25.5; it is
        ' kept in an Object variable and written that way.
        dblSSLAngleDateType = dblChordCuttingLengthBeforeTangentEndCut + 1
        'rounds to the nearest 1/2 inch
        dblSSLAngleDateType = Me.Round(CType(dblSSLAngleDateType, Single), CType(0.5, Single), RoundingDirections.toNearest)

        AddNewAssembyInstruction(oCutstockAssembly, "SSL", dblRadiusTemplateSSLArch)
        AddNewAssembyInstruction(oCutstockAssembly, "Long Length", dblChordCuttingLengthBeforeTangentEndCut)
        AddNewAssembyInstruction(oCutstockAssembly, "Cut Length", dblSSLAngleDateType)
        ' The Angle instruction carries the band's segment angle in degrees, and Quantity carries
        ' the band's block count.
        AddNewAssembyInstruction(oCutstockAssembly, "Angle", dblSSLChordLength)
        AddNewAssembyInstruction(oCutstockAssembly, "Quantity", dblBlockQuantityVariable)

        strCutstockClass = "Solid"
        ' The class becomes Fingerjoint only when Manufacturing Process is exactly F -
        ' Fingerjoint; any other or missing value leaves Solid.
        If Not oCutstockAssembly.Instructions("Manufacturing Process") Is Nothing AndAlso oCutstockAssembly.Instructions("Manufacturing Process").Value = "F - Fingerjoint" Then strCutstockClass = "Fingerjoint"
        AddNewAssembyInstruction(oCutstockAssembly, "Cutstock Class", strCutstockClass)
        AddNewAssembyInstruction(oCutstockAssembly, "Cutstock Type", "Cutstock")

    End Sub
    '--------------------------------------------------------------------------------------------------------

    '--------------------------------------------------------------------------------------------------------
    Private Sub LookupSharepointValue_RadiusTemplates(ByVal Common As VSACommon, ByVal oFinishedPartAssembly As CommonLibrary.MultilevelBom, ByVal oFinishedPart As CommonLibrary.MultilevelBomPart)
        Dim oDR As DataRow

        'For each row with a Radius Variable, Radus Name, Radius Width or Height, see if there is an SSL.  If so, add a cutstock assembly for it
        Dim blnFoundRadiusTemplate As Boolean = False
        Dim oDT As DataTable
        Dim strProfileNumber As String

        strProfileNumber = GetInstructionValues(oFinishedPart.Instructions("Profile"))
        ' Rows come from BOM_GetWoodPartsRadiusTemplates for the part's profile; a Nothing table
        ' adds no children.
        oDT = BOM_GetWoodPartsRadiusTemplates(LibraryObject, strProfileNumber)

        If Not oDT Is Nothing Then
            Dim oNewCutstockAssembly As CommonLibrary.MultilevelBom
            Dim oColumn As DataColumn
            Dim strColumnName As String
            Dim dblPartQuantity As Single
            Dim strRadiusLetter As String

            'Loop thru for each row in SharePoint list and determine if there is radius information
            For Each oDR In oDT.Rows
                If Not oDR Is Nothing Then
                    'Create cut stock assembly for each row found with radius criteria data
                    dblPartQuantity = 1
                    ' A missing or DBNull Template Letter leaves the name as Cutstock with a
                    ' trailing space.
                    strRadiusLetter = ""
                    If Not oDR("Template Letter") Is Nothing AndAlso Not IsDBNull(oDR("Template Letter")) Then
                        strRadiusLetter = oDR("Template Letter")
                    End If
                    oNewCutstockAssembly = New CommonLibrary.MultilevelBom("Cutstock " & strRadiusLetter, dblPartQuantity)

                    'Loop through the data table to pull all data elements related to cut stock assy creation
                    For Each oColumn In oDT.Columns
                        strColumnName = oColumn.ColumnName.ToString
                        ' Each column with non-empty text becomes an instruction of the same name,
                        ' so DBNull cells, whose ToString is empty, are left out. This is how
                        ' columns such as Overall Template Width or Cutstock Template reach the
                        ' child when the table has them.
                        If oDR(strColumnName).ToString <> "" Then  'Only add a value if it exists from the SharePoint
                            AddNewAssembyInstruction(oNewCutstockAssembly, strColumnName, oDR(strColumnName).ToString)
                        End If
                    Next

                    'Add new cutstock assembly
                    oFinishedPartAssembly.Add(oNewCutstockAssembly)

                    blnFoundRadiusTemplate = True
                End If
            Next

            ' The table is disposed only after every row has been copied into instructions as
            ' strings.
            oDT.Dispose()
        End If
    End Sub
    '--------------------------------------------------------------------------------------------------------

    '--------------------------------------------------------------------------------------------------------
    Private Sub LookupSharepointValue_CutstockTemplateInstructions(ByVal Common As VSACommon, ByVal oCutstockAssembly As CommonLibrary.MultilevelBom)
        Dim strCutstockTemplate As String
        Dim strInstructions As String = ""

        ' Builds one Cutstock Assembly Instructions value from the template's rows; an empty
        ' template name skips the lookup and adds nothing.
        strCutstockTemplate = GetInstructionValues(oCutstockAssembly.Instructions("Cutstock Template"))

        Dim oDT As DataTable
        Dim oDR As DataRow
        Dim oColumn As DataColumn
        Dim strColumnName As String

        If strCutstockTemplate.Length > 0 Then
            oDT = BOM_GetCutstockTemplateInstructions(LibraryObject, strCutstockTemplate)
            If Not oDT Is Nothing Then
                'Build the instruction text from the sequence and instruction columns of each row
                For Each oDR In oDT.Rows
                    If Not oDR Is Nothing Then
                        For Each oColumn In oDT.Columns
                            strColumnName = oColumn.ColumnName.ToString
                            If oDR(strColumnName).ToString <> "" Then
                                ' Text is appended in column order within each row: a sequence
                                ' gets a leading 0 and a trailing space, and an instruction gets a
                                ' trailing ||. Example: rows (1, Rip) and (2, Plane) give 01
                                ' Rip||02 Plane|| before trimming, and a sequence of 12 becomes
                                ' 012.
                                Select Case strColumnName
                                    Case "Instruction Sequence"
                                        strInstructions = strInstructions & "0" & oDR(strColumnName).ToString & " "
                                    Case "Instruction"
                                        strInstructions = strInstructions & oDR(strColumnName).ToString & "||"
                                End Select
                            End If
                        Next
                    End If
                Next

                oDT.Dispose()
            End If
        End If

        If strInstructions.Length > 0 Then
            ' Only the final || separator is trimmed, giving 01 Rip||02 Plane; if the text ends
            ' with a sequence instead, nothing is trimmed.
            If strInstructions.EndsWith("||") Then
                strInstructions = strInstructions.Remove(strInstructions.Length - 2, 2)
            End If
            AddNewAssembyInstruction(oCutstockAssembly, "Cutstock Assembly Instructions", strInstructions)
        End If
    End Sub
End Class
