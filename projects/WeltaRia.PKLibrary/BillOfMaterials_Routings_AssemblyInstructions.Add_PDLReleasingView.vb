Imports ZALDETIA.Foundation.Common
Imports WeltaRia


Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits WeltaRia.VSAPKLibrary

    ''' <summary>
    ''' Sets the "PDL Releasing View" instruction on this assembly and, recursively, on every
    ''' sub-assembly routed through Bradedor PDL.
    ''' </summary>
    Private Sub Add_PDLReleasingView(ByVal oWindow As AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom)
        Dim bFoundExteriorBar As Boolean
        Dim bFoundInteriorBar As Boolean
        Dim bFoundInteriorGrid As Boolean
        Dim strProductLine As String
        Dim strPDLTypeWood As String
        Dim strPDLSashOrUnit_Wood As String
        Dim oPart As CommonLibrary.MultilevelBomPart
        Dim oSub As CommonLibrary.MultilevelBom
        Dim strValue As String

        ' Only assemblies routed through "Bradedor PDL" are tagged, but the recursion below still
        ' walks every sub-assembly.
        If (CSSharedFunctions.BOM_CheckRouteCodeExist(oAssembly, "Bradedor PDL") = True) Then
            ' The sash-level production line takes precedence; the unit-level one is used only
            ' when the sash lookup returns an empty string.
            strPDLSashOrUnit_Wood = GetProductionLine_Units_Wood(oWindow, "Sash")
            If (strPDLSashOrUnit_Wood.Length = 0) Then
                strPDLSashOrUnit_Wood = GetProductionLine_Units_Wood(oWindow, "Unit")
            End If

            ' Exit Sub leaves before the recursion at the end, so when the window is a
            ' component-parts PDL kit no sub-assembly is visited either, even one that carries the
            ' route code.
            If CSSharedFunctions.CC_IsComponentPartsPDLKit(oWindow) Then Exit Sub

            strProductLine = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model")
            strPDLTypeWood = ""

            bFoundExteriorBar = False
            bFoundInteriorBar = False
            bFoundInteriorGrid = False
            For Each oPart In oAssembly.Parts
                If (GetInstructionValues(oPart.Instructions("Bar Location")) = "Interior") Or _
                        ((GetInstructionValues(oPart.Instructions("Part Type")) = "K-Bar") And _
                        (GetInstructionValues(oPart.Instructions("Part Class")) = "Wood Part")) Then
                    bFoundInteriorBar = True
                Else
                    ' Every part that fails the interior test lands here, not only bars, so any
                    ' such part in the assembly sets the exterior flag.
                    bFoundExteriorBar = True
                End If
                'Check Aluminum grill on Interior side
                If ((strPDLSashOrUnit_Wood = "Casement Assembly") And bFoundExteriorBar = True And GetInstructionValues(oPart.Instructions("Part Class")) = "Wood Part") Then
                    bFoundInteriorGrid = True
                End If
            Next

            ' An exterior bar with no interior grid always gets the general view. Otherwise the
            ' product line decides, and that path also covers an assembly with no parts at all.
            If (bFoundExteriorBar And Not bFoundInteriorGrid) Then
                strPDLTypeWood = "2037W - PDL"
            Else
                Select Case strPDLSashOrUnit_Wood
                    Case "Casement Assembly", "Casement Push Out Assembly"
                        strPDLTypeWood = "2168W - Casement PDL"
                    Case "Double Hung Assembly", "Sliding Window Assembly"
                        ' The interior double-hung view is only for non-Majesta models whose
                        ' assembly lacks the loose-sash route. Majesta and loose-sash assemblies
                        ' get the general view.
                        If (strProductLine <> "Majesta") And CSSharedFunctions.BOM_CheckRouteCodeExist(oAssembly, "Bradedor Double Hung Loose Sash") = False Then
                            strPDLTypeWood = "2172W - Double Hung Interior PDL"
                        Else
                            strPDLTypeWood = "2037W - PDL"
                        End If

                    Case Else
                        strPDLTypeWood = "2037W - PDL"
                End Select
            End If
            AddNewAssemblyInstruction(oAssembly, "PDL Releasing View", strPDLTypeWood)
        End If

        For Each oSub In oAssembly
            Add_PDLReleasingView(oWindow, oSub)
        Next
    End Sub

    Private Sub Add_1088W_PullExteriorLinealPDLBars(ByVal oWindow As AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal oPart As CommonLibrary.MultilevelBomPart, ByVal strProductionLine As String)
        Dim oNew As CommonLibrary.MultilevelBomInstruction
        Dim strToleranceSetting As String

        If ((Not oPart.Instructions("Cut Length") Is Nothing) And _
    (Not oPart.Instructions("Profile") Is Nothing)) Then

            ' Only bar profiles (those starting with "B") on aluminum extrusion parts that have
            ' both a cut length and a profile are tagged.
            If oPart.Instructions("Profile").Value.StartsWith("B") = True Then
                If Not oPart.Instructions("Part Class") Is Nothing Then
                    If oPart.Instructions("Part Class").Value = "Aluminum Extrusion" Then
                        oNew = New CommonLibrary.MultilevelBomInstruction("1088W - Pull Exterior Lineal PDL Bars", strProductionLine)
                        strToleranceSetting = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Component Part Type")
                        ' The instruction value is the production line, replaced by "PDL Kit" when
                        ' the unit's component part type is a PDL kit.
                        If (strToleranceSetting = "PDL Kit") Then oNew.Value = strToleranceSetting
                        oPart.Instructions.Add(oNew)

                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the same tagging rules as 1088W, narrowed to parts with a fractional bar size and
    ''' one of three profiles.
    ''' </summary>
    Private Sub Add_1092W_ExteriorPDLSystematixCutPartsList(ByVal oWindow As AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal oPart As CommonLibrary.MultilevelBomPart, ByVal strProductionLine As String)
        Dim oNew As CommonLibrary.MultilevelBomInstruction
        Dim strToleranceSetting As String
        If ((Not oPart.Instructions("Cut Length") Is Nothing) And _
    (Not oPart.Instructions("Profile") Is Nothing)) Then

            If oPart.Instructions("Profile").Value.StartsWith("B") = True Then
                If Not oPart.Instructions("Part Class") Is Nothing Then
                    If oPart.Instructions("Part Class").Value = "Aluminum Extrusion" Then
                        If (Not oPart.Instructions("Bar Size (Fractional Inches)") Is Nothing) Then
                            Select Case oPart.Instructions("Profile").Value
                                Case "B8807", "B8803", "B8804"
                                    oNew = New CommonLibrary.MultilevelBomInstruction("1092W - Exterior PDL Systematix Cut Parts List", strProductionLine)
                                    strToleranceSetting = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Component Part Type")
                                    If (strToleranceSetting = "PDL Kit") Then oNew.Value = strToleranceSetting
                                    oPart.Instructions.Add(oNew)
                            End Select
                        End If
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Adds the "1168W - PDL Cut Parts List" instruction, valued with the bar type, unless one of
    ''' the checks below excludes the part.
    ''' </summary>
    Private Sub Add_1168W_WoodExteriorPDLPartsList(ByVal oWindow As AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal oPart As CommonLibrary.MultilevelBomPart, ByVal strPDLBarType As String)
        Dim bAllowPartForPDL As Boolean
        Dim strPDLSashOrUnit_Wood As String
        Dim oNew As CommonLibrary.MultilevelBomInstruction

        bAllowPartForPDL = True

        strPDLSashOrUnit_Wood = GetProductionLine_Units_Wood(oWindow, "Unit")
        If (strPDLSashOrUnit_Wood.Length = 0) Then
            strPDLSashOrUnit_Wood = GetProductionLine_Units_Wood(oWindow, "Unit")
        End If
        If (strPDLBarType = "Aluminum Exterior") Then
            'Check #1: Is part not a K-Bar with cut length and profile not bar (bug #3357)
            If ((Not oPart.Instructions("Bar Size (Fractional Inches)") Is Nothing) Or _
            GetInstructionValues(oPart.Instructions("Part Type")) = "K-Bar") Then

                'Check #2: For aluminum exterior bar, if the Bar Type is not LPN-E, include only "CH Aluminum Bar" (bug #3357).
                'So temporarily remove all PVC bars.
                Select Case GetInstructionValues(oPart.Instructions("Profile"))
                    ' Add_1092W tags these three profiles with the Systematix list. For aluminum
                    ' exterior bars they are kept out of this list unless the series is VistaLuxe
                    ' or the part is a K-Bar.
                    Case "B8807", "B8803", "B8804"
                        bAllowPartForPDL = False
                    Case Else
                        'do nothing
                End Select

                'VistaLuxe series isn't considered as CH brand, bug#4008
                If oWindow.SeriesName = "VistaLuxe Collection" Then
                    bAllowPartForPDL = True
                End If
            End If

        End If

        ' A K-Bar is always allowed here, overriding the profile exclusion above. Only the
        ' double-hung check below and the Frontline check can drop it again.
        If (GetInstructionValues(oPart.Instructions("Part Type")) = "K-Bar") Then
            bAllowPartForPDL = True
            'No need to add a new instruction if part is already a cut bar: 3179. 
            If oPart.Instructions("Cope Angle 1") Is Nothing Then
                AddNewPartInstruction(oPart, "Cope Angle 1", "90")
                AddNewPartInstruction(oPart, "Cope Angle 2", "90")
            End If

            'Only add bars to paperless documentation if: 
            '1. strPDLBarType is "Wood Interior", 
            '2. Bar is a K-bar and 
            '3. Assembly is sdh so that it doesn't display with the assembly "BRADEDOR DOUBLE HUNG"
            If (strPDLBarType = "Wood Interior") Then
                Select Case CSSharedFunctions.BOM_CheckRouteCodeExist(oAssembly, "Bradedor Double Hung Assembly")
                    Case True
                        bAllowPartForPDL = False
                End Select
            End If
        End If
        ' This check comes last, so a part whose ID contains "Frontline" never gets the cut parts
        ' list, whatever the checks above decided.
        If oPart.ID.Contains("Frontline") = True Then
            bAllowPartForPDL = False
        End If


        If (bAllowPartForPDL = True) Then
            oNew = New CommonLibrary.MultilevelBomInstruction("1168W - PDL Cut Parts List", strPDLBarType)
            oPart.Instructions.Add(oNew)

            ' PVC parts also go on the CNC schedule, with the part ID as the value.
            If oPart.ID = "PVCPDLBarGrid" Or GetInstructionValues(oPart.Instructions("Part Class")) = "PVC Component" Then
                AddNewPartInstruction(oPart, "1183W - Bradedor CNC Schedule", oPart.ID)

                'Fix bug 3340
                'Add Bradedor PDL routecode if above instruction been added
                Dim intDefaultLeadtime As Integer
                ' Add_PDLReleasingView tags only assemblies carrying this route code, so adding it
                ' here makes this assembly eligible for a releasing view. The default lead time of
                ' 2 is written only when the route was just added and no lead time instruction
                ' exists yet.
                If CSSharedFunctions.BOM_CheckRouteCodeExist(oAssembly, "Bradedor PDL") = False Then
                    CSSharedFunctions.BOM_AddRouteCodes(oAssembly.Routing, "Bradedor PDL", 117, 0, 0)
                    If (oAssembly.Instructions("Leadtime Bradedor PDL") Is Nothing) Then
                        intDefaultLeadtime = 2
                        AddNewAssemblyInstruction(oAssembly, "Leadtime Bradedor PDL", CStr(intDefaultLeadtime))
                    End If
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Tags parts that have a cut length and a profile. It then fills in grille pattern, OSM and
    ''' destination on the assembly, only where each is missing.
    ''' </summary>
    Private Sub Add_1091W_WoodGrilleAssemblyPartsList(ByVal oWindow As AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal oPart As CommonLibrary.MultilevelBomPart, ByVal strProductionLine As String)
        Dim strValue As String
        Dim oNew As CommonLibrary.MultilevelBomInstruction
        Dim strDefaultGrillePattern As String
        Dim oNewDimensions As CommonLibrary.MultilevelBomInstruction

        If ((Not oPart.Instructions("Cut Length") Is Nothing) And (Not oPart.Instructions("Profile") Is Nothing)) Then
            ' The value is built from the profile. A surround part with profile "P" gives "P
            ' Surround". Otherwise, bar size "7/8" and interior profile "Ogee" give "P-7/8
            ' Bar-Ogee", and a missing assembly instruction just drops its segment.
            strValue = oPart.Instructions("Profile").Value
            If oPart.Description.Contains("Surround") Then
                strValue = strValue & " Surround"
            Else
                If Not oAssembly.Instructions("Bar Size") Is Nothing Then strValue = strValue & "-" & oAssembly.Instructions("Bar Size").Value & " Bar"
                If Not oAssembly.Instructions("Bar Profile - Interior") Is Nothing Then strValue = strValue & "-" & oAssembly.Instructions("Bar Profile - Interior").Value
            End If
            oNew = New CommonLibrary.MultilevelBomInstruction("1091W - Wood Grille Assembly Parts List", strValue)

            oPart.Instructions.Add(oNew)

            ' The pattern is written once per assembly; Number Wide 3 and Number High 2 give
            ' "3W2H". "Grille Pattern" is used only when both counts are missing, and if it is
            ' missing too, the instruction is added with an empty value.
            If (oAssembly.Instructions("Grille Bar Pattern") Is Nothing) Then
                strDefaultGrillePattern = ""
                If Not oAssembly.Instructions("Number Wide") Is Nothing Then strDefaultGrillePattern = strDefaultGrillePattern & oAssembly.Instructions("Number Wide").Value & "W"
                If Not oAssembly.Instructions("Number High") Is Nothing Then strDefaultGrillePattern = strDefaultGrillePattern & oAssembly.Instructions("Number High").Value & "H"
                If (strDefaultGrillePattern = "" AndAlso (Not oAssembly.Instructions("Grille Pattern") Is Nothing)) Then
                    strDefaultGrillePattern = oAssembly.Instructions("Grille Pattern").Value
                End If

                oNewDimensions = New CommonLibrary.MultilevelBomInstruction("Grille Bar Pattern", strDefaultGrillePattern)
                oAssembly.Instructions.Add(oNewDimensions)
            End If

            If oAssembly.Instructions("Grille OSM") Is Nothing Then
                strValue = ""
                ' Width 24 and height 36 give "24 x 36". With only a width the value ends in " x
                ' ", and with neither no instruction is added.
                If Not oAssembly.Instructions("Grille OSM Width (Fractional Inches)") Is Nothing Then strValue = strValue & oAssembly.Instructions("Grille OSM Width (Fractional Inches)").Value & " x "
                If Not oAssembly.Instructions("Grille OSM Height (Fractional Inches)") Is Nothing Then strValue = strValue & oAssembly.Instructions("Grille OSM Height (Fractional Inches)").Value
                If strValue.Length > 0 Then
                    oNewDimensions = New CommonLibrary.MultilevelBomInstruction("Grille OSM", strValue)
                    oAssembly.Instructions.Add(oNewDimensions)
                End If
            End If

            ' An existing destination is left as it is.
            If oAssembly.Instructions("Destination") Is Nothing Then

                Dim strGrilleDestination As String = ""
                Dim oGrilleDestination As CommonLibrary.MultilevelBomInstruction
                strGrilleDestination = "WOOD GRILLE ASSEMBLY"
                oGrilleDestination = New CommonLibrary.MultilevelBomInstruction("Destination", strGrilleDestination)
                oAssembly.Instructions.Add(oGrilleDestination)

            End If
        End If
    End Sub

    Private Sub Add_1102W_CutliteAssemblyPartsList(ByVal oWindow As AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal oPart As CommonLibrary.MultilevelBomPart, ByVal strProductionLine As String)
        Dim oNew As CommonLibrary.MultilevelBomInstruction
        ' Only parts with both a cut length and a profile are tagged.
        If ((Not oPart.Instructions("Cut Length") Is Nothing) And _
(Not oPart.Instructions("Profile") Is Nothing)) Then
            oNew = New CommonLibrary.MultilevelBomInstruction("1102W - Cutlite Assembly Parts List", strProductionLine)
            oPart.Instructions.Add(oNew)
        End If
    End Sub
    Private Sub Add_1080W_FoldingDoorAccessoryPackPartsList(ByVal oWindow As AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal oPart As CommonLibrary.MultilevelBomPart, ByVal strProductionLine As String)
        Dim oNew As CommonLibrary.MultilevelBomInstruction
        Dim strBackEndExterior_FrameFinish As String
        Dim strExtColor As String
        Dim strExtFrameColor As String
        Dim strExteriorColor As String
        Dim strInteriorfinish As String
        Dim strSpecies As String
        ' Labor and overhead entries get neither the list instruction nor the color.
        If ((Not oPart.ID = "Bradedor Labor") And Not (oPart.ID = "Bradedor Overhead")) Then
            oNew = New CommonLibrary.MultilevelBomInstruction("1080W - Folding Door Accessory Pack Parts List", strProductionLine)
            oPart.Instructions.Add(oNew)

            'Add Exterior Color/Species Description Instructions
            If oAssembly.Instructions("Exterior Color/Species Description") Is Nothing Then
                ' The color description is set once per assembly, by the first qualifying part.
                strExteriorColor = ""
                If oWindow.SeriesName = "Heritage Series" Then
                    strBackEndExterior_FrameFinish = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Frame Finish", True)
                    ' Primed finishes are used as they are. K-Kron2 is prefixed with the exterior
                    ' color, or with the frame color when that is empty, e.g. "White K-Kron2".
                    ' Unfinished units read "Pine" unless both sides show the chosen species. Any
                    ' other Heritage finish ends with the placeholder.
                    If (strBackEndExterior_FrameFinish.Contains("Primed")) Then
                        strExteriorColor = strBackEndExterior_FrameFinish
                    ElseIf (strBackEndExterior_FrameFinish = "K-Kron2") Then
                        strExtColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Color", True)

                        strExteriorColor = strExtColor & " " & strBackEndExterior_FrameFinish

                        If strExtColor = "" Then
                            strExtFrameColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Frame Color", True)

                            ' If the frame color is also empty, the result is " K-Kron2". That is
                            ' not empty, so the placeholder below does not replace it.
                            strExteriorColor = strExtFrameColor & " " & strBackEndExterior_FrameFinish
                        End If

                    ElseIf (strBackEndExterior_FrameFinish = "Unfinished") Then
                        strExteriorColor = "Pine"
                        strInteriorfinish = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Change Species", True)
                        If strInteriorfinish = "Visible Interior and Exterior" Then
                            strSpecies = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Species", True)
                            strExteriorColor = strSpecies
                        End If
                    End If

                Else
                    ' Outside Heritage, only Ultra Series and complementary VistaLuxe products get
                    ' a color; all others end with the placeholder.
                    If (oWindow.SeriesName = "Ultra Series") Or _
(oWindow.SeriesName = "VistaLuxe Collection" AndAlso CSSharedFunctions.CC_IsComplementaryProducts(oWindow)) Then

                        strExtColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Color", True)
                        strExteriorColor = strExtColor

                        If strExtColor = "" Then
                            strExtFrameColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Frame Color", True)
                            strExteriorColor = strExtFrameColor
                        End If

                    End If
                End If

                ' An empty result becomes a placeholder, so the instruction is always added.
                If strExteriorColor = "" Then strExteriorColor = "Check Order for Exterior Color"
                'Bug #4813 - Add new instruction for Exterior Color/Species Description to CH assemblies
                AddNewAssemblyInstruction(oAssembly, "Exterior Color/Species Description", strExteriorColor)
            End If

        End If

    End Sub
    Private Sub Add_1133W_MultiSlideDoorAccessoryPackPartsList(ByVal oWindow As AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal oPart As CommonLibrary.MultilevelBomPart, ByVal strProductionLine As String)
        Dim oNew As CommonLibrary.MultilevelBomInstruction
        Dim strExtColor As String
        Dim strExtFrameColor As String
        Dim strExteriorColor As String
        If ((Not oPart.ID = "Bradedor Labor") And Not (oPart.ID = "Bradedor Overhead")) Then
            oNew = New CommonLibrary.MultilevelBomInstruction("1133W - Multi Slide Door Accessory Pack Parts List", strProductionLine)
            oPart.Instructions.Add(oNew)

            'Add Exterior Color/Species Description Instructions
            If oAssembly.Instructions("Exterior Color/Species Description") Is Nothing Then
                strExteriorColor = ""
                ' Unlike the folding door pack, any VistaLuxe multi-slide door gets the color,
                ' whether it is a complementary product or not.
                If (oWindow.SeriesName = "Ultra Series") Or _
(oWindow.SeriesName = "VistaLuxe Collection") Then

                    strExtColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Color", True)
                    strExteriorColor = strExtColor

                    If strExtColor = "" Then
                        strExtFrameColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Frame Color", True)
                        strExteriorColor = strExtFrameColor
                    End If

                End If

                If (strExteriorColor = "") Then strExteriorColor = "Check Order for Exterior Color"
                'Bug #4813 - Add new instruction for Exterior Color/Species Description to CH assemblies
                AddNewAssemblyInstruction(oAssembly, "Exterior Color/Species Description", strExteriorColor)
            End If

        End If

    End Sub
    ''' <summary>
    ''' Defaults to painting before glazing. Small Latitude units switch to False so the glass can
    ''' be broken out and painted separately.
    ''' </summary>
    Private Sub AddPaintBeforeGlassInstruction(ByVal oWindow As AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom)

        Dim strGlass_PreserveCoating As String
        Dim oPaintBeforeGlass As CommonLibrary.MultilevelBomInstruction
        strGlass_PreserveCoating = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass Preserve / Neat+ Coating")
        oPaintBeforeGlass = New CommonLibrary.MultilevelBomInstruction("Paint Before Glass", "True")


        'Find Product type (name) for Bug 2501 (All Only CA-MGBAL casement window with both width and height <= 23.5”, hung window with both width and height <= 29.5", Sliding Glass Door with both width and height <= 47.5 and 35.5 respectively) 
        'Bug #4964, Could be fentech unit, we need to exam unit's value
        Dim strProductName As String
        Dim bIsOpenFrame As Boolean
        strProductName = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)
        bIsOpenFrame = CSSharedFunctions.CC_IsFenTechUnit(oWindow)

        'Bug 2501 -- Paint before glass needs to be false in order to paint 
        '   glass preserve on CA-Unit with Preserve glass forcibly or Casement window with missing glass 
        'if paint before glass is false, then break glass out of unit/ sash, paint glass  options. 
        'for CA-unit with preserve glass selected forcibly / missing glass in Casement window.

        'Bug #4802, for Product Group condition instead of configuration
        Select Case True
            ' Select Case True runs only the first matching case, and the limits are inclusive. A
            ' 23.5 x 35.5 Latitude casement qualifies, while a 24 x 30 one does not.
            Case oWindow.SeriesName.ToString() = "Latitude Series" And strProductName = "Casement" And oWindow.Width <= 23.5 And oWindow.Height <= 35.5
                'in order to paint 
                '   glass preserve on CA-Unit with Preserve glass forcibly or Casement window with missing glass 
                'if paint before glass is false, then break glass out of unit/ sash, paint glass  options. 
                'for CA-unit with preserve glass selected forcibly / missing glass in Casement window.

                oPaintBeforeGlass.Value = "False"

            Case oWindow.SeriesName.ToString() = "Latitude Series" And (strProductName.Contains("Hung Studio") Or strProductName.Contains("Hung Transom")) And oWindow.Width <= 29.5 And oWindow.Height <= 29.5
                'in order to paint 
                '   glass preserve on CA-Unit with Preserve glass forcibly or Casement window with missing glass 
                'if paint before glass is false, then break glass out of unit/ sash, paint glass  options. 
                'for CA-unit with preserve glass selected forcibly /missing glass in Single/Double Hung Unit.

                oPaintBeforeGlass.Value = "False"


            Case oWindow.SeriesName.ToString() = "Latitude Series" And (strProductName = "Double Hung" Or strProductName = "Single Hung" Or strProductName = "Double Hung-Replacement : 3 1/4"" Frame") And oWindow.Width <= 35.5 And oWindow.Height <= 59.5
                'in order to paint 
                '   glass preserve on CA-Unit with Preserve glass forcibly or Casement window with missing glass 
                'if paint before glass is false, then break glass out of unit/ sash, paint glass  options. 
                'for CA-unit with preserve glass selected forcibly / missing glass in Single/Double Hung Unit.

                oPaintBeforeGlass.Value = "False"

            Case oWindow.SeriesName.ToString() = "Latitude Series" And (strProductName = "Double Slider" Or strProductName = "Single Slider" Or strProductName = "Double Slider-Replacement : 3 1/4"" Frame") And oWindow.Width <= 47.5 And oWindow.Height <= 35.5
                'in order to paint 
                '   glass preserve on CA-Unit with Preserve glass forcibly or Casement window with missing glass 
                'if paint before glass is false, then break glass out of unit/ sash, paint glass  options. 
                'for CA-unit with preserve glass selected forcibly /missing glass in Sliding Glass Door.

                oPaintBeforeGlass.Value = "False"
        End Select
        ' These overrides run after the size rules and win over them. A Latitude casement of 20 x
        ' 30 is "False", but it is "True" once Glass Preserve coating is chosen. A FenTech
        ' Latitude unit is then forced back to "False" regardless.
        If strGlass_PreserveCoating.Contains("Glass Preserve") Then
            oPaintBeforeGlass.Value = "True"
        ElseIf oWindow.SeriesName.ToString = "Windquest Series" Then
            oPaintBeforeGlass.Value = "True"
        ElseIf strProductName.Contains("SlidingDoor") Then
            oPaintBeforeGlass.Value = "True"
        End If
        'Stop the painting glass for Integrated Frontline fentech unit bug 4802
        If bIsOpenFrame = True And oWindow.SeriesName.ToString() = "Latitude Series" Then oPaintBeforeGlass.Value = CStr(False)

        ' An existing "Paint Before Glass" instruction is kept, and then everything computed above
        ' is discarded.
        If oAssembly.Instructions("Paint Before Glass") Is Nothing Then oAssembly.Instructions.Add(oPaintBeforeGlass)

    End Sub
    ''' <summary>
    ''' Both lead times default to 3 and are replaced by the glass lookup when a matching glass is
    ''' found for this assembly.
    ''' </summary>
    Private Sub AddPurchasedGlassLeadTimeInstruction(ByVal oWindow As AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom)

        Dim bIsVinylProduct As Boolean = CSSharedFunctions.CC_IsVinyl(oWindow)

        ' Add LeadTime and Rush Lead Time values for Glass parts
        Dim noPurchasedPartLeadtimeInstruction As New CommonLibrary.MultilevelBomInstruction("Purchased Leadtime", CStr(3))
        Dim noPurchasedPartRushLeadtimeInstruction As New CommonLibrary.MultilevelBomInstruction("Rush Purchased Leadtime", CStr(3))

        Dim oPartQuestionGlassDetails As AWindow
        oPartQuestionGlassDetails = CSSharedFunctions.GetMatchingGlassforGlassAssembly(oWindow, oAssembly)
        If Not oPartQuestionGlassDetails Is Nothing Then
            noPurchasedPartLeadtimeInstruction.Value = CStr(CSSharedFunctions.GetGlassLeadtimeValue(oWindow, oPartQuestionGlassDetails, "PurchaseLeadtime"))
            noPurchasedPartRushLeadtimeInstruction.Value = CStr(CSSharedFunctions.GetGlassLeadtimeValue(oWindow, oPartQuestionGlassDetails, "RushPurchaseLeadtime"))
        End If
        For Each oPart_Cur As CommonLibrary.MultilevelBomPart In oAssembly.Parts
            ' The presence of "Purchased Leadtime" decides both instructions. A part that already
            ' has it keeps its values and gets no rush lead time added here.
            If oPart_Cur.Instructions(noPurchasedPartLeadtimeInstruction.Name) Is Nothing Then
                oPart_Cur.Instructions.Add(noPurchasedPartLeadtimeInstruction)
                oPart_Cur.Instructions.Add(noPurchasedPartRushLeadtimeInstruction)
            End If

        Next

    End Sub
    ''' <summary>
    ''' This function adds Warehouse Department Locations to all window parts, 
    ''' so that window parts get routed to least cost warehouse automatically.  
    ''' </summary>
    ''' <param name="Common"></param>
    ''' <remarks></remarks>
    Public Sub AddDataWarehouseInstructions(ByVal Common As WeltaRia.VSACommon)
        Dim oWindow As WeltaRia.AWindow
        Dim oWindowBom, oCommonBom As CommonLibrary.MultilevelBom

        For Each oWindow In Common.Windows
            For Each oWindowBom In oWindow.MultiLevelBOM
                ' Window assemblies are tagged at "Unit" level, and the shared ones below at
                ' "Common".
                AddDataWarehouseInstructionsToAssemlies(Common, oWindow, oWindowBom, "Unit")
            Next
        Next

        For Each oCommonBom In Common.MultiLevelBOM
            ' Common BOMs are processed against the first window, so Common.Windows must hold at
            ' least one window whenever Common.MultiLevelBOM has entries.
            AddDataWarehouseInstructionsToAssemlies(Common, Common.Windows.Item(0), oCommonBom, "Common")
        Next

    End Sub


End Class
