' Two recursive routines walk a window's multilevel bill of materials and turn each assembly's
' name into a routing text that starts with a two-digit number, then write that text and sort keys
' onto the assembly's parts before recursing into its sub-assemblies. The 1194W routine writes one
' text to the assembly and to every qualifying part. The 1186W routine first returns early for
' standalone direct-set component part kits, then sends each part to one of several parts lists
' (1179W, 1185W, 1186W, 1246W, 1249W, 1250W, 1252W) based on radius, part class, part type, series
' and the other windows in its sub mull group. Most of its writes are guarded by a check that the
' part does not already hold that instruction, so whichever pass writes a given list first keeps
' its text.
Imports WeltaRia.PKLibrary.CMDS_Importing
Imports TormeVex.ParadigmPlus.CompleteApplication.MullHelpers
Imports WeltaRia
Imports TormeVex

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits VSAPKLibrary

#Region " 1194W Casement Transom Assembly"
    ''' <summary>
    ''' 1194W Casement Transom Assembly
    ''' </summary>
    Private Sub Add_1194W_CasementTransomAssembly(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)

        ' Values are read from the current assembly at each recursion level, not from the root, so
        ' each sub-assembly uses its own box and sash/glass sizes.
        Dim strBoxSize As String = GetInstructionValues(oAssembly.Instructions("Box Size"))

        Dim strSashOSMWidth As String = GetInstructionValues(oAssembly.Instructions("Sash OSM Width (Fractional Inches)"))
        Dim strSashOSMHeight As String = GetInstructionValues(oAssembly.Instructions("Sash OSM Height (Fractional Inches)"))
        Dim strGlassOSM As String = GetInstructionValues(oAssembly.Instructions("Glass OSM"))
        Dim strUnitNumber As String = oWindow.VisualIndicator
        Dim strInstructionValue As String = ""
        Dim strFrameInstruction As String
        Dim strJambDepth As String
        ' Branch order matters: any name containing "Frame" wins, while "Sash" must match exactly.
        ' A name matching no branch leaves the text empty, so that level writes nothing but its
        ' children are still visited.
        If oAssembly.Name.Contains("Frame") Then
            strInstructionValue = "10 Frame - Frame Size " & strBoxSize
        ElseIf oAssembly.Name = "Sash" Then
            strInstructionValue = "20 " & oAssembly.Name & " - " & "Sash OSM " & strSashOSMWidth & " X " & strSashOSMHeight
        ElseIf oAssembly.Name = "Exterior Casing/Accessories" Then
            ' The casing description comes from the parent wrapping's "Casing-Jambs-Trim"
            ' question, not from the assembly's own instructions.
            strFrameInstruction = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True, "")
            strInstructionValue = "50 " & oAssembly.Name & " -  " & strFrameInstruction
        ElseIf oAssembly.Name = "Extension Jambs" Then
            strJambDepth = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True, "")
            strInstructionValue = "60 " & oAssembly.Name & " -  " & strJambDepth
        ElseIf oAssembly.Name.StartsWith("Mull") Then
            strInstructionValue = "70 " & oAssembly.Name
        ElseIf oAssembly.Name.StartsWith("Glass") Then
            ' Example: unit "A1" and Glass OSM "23 1/2 X 35" give "25 Unit A1 - Glass - Glass
            ' Outside Measurement 23 1/2 X 35".
            strInstructionValue = "25 " & "Unit " & strUnitNumber & " - " & oAssembly.Name & " - " & "Glass Outside Measurement " & strGlassOSM
        End If

        ' Only a named assembly gets the assembly instruction and has its parts tagged; recursion
        ' below runs either way.
        If strInstructionValue <> "" Then
            AddNewAssemblyInstruction(oAssembly, "1194W - Casement Transom Assembly", strInstructionValue)
            ' Counts only the parts that survive the skips, so "Sort Parts" values run 0, 1, 2…
            ' within this assembly and restart for every assembly.
            Dim iCounter As Integer = 0
            For Each oPart As MultilevelBomPart In oAssembly.Parts
                ' Ship-loose parts are dropped only in Exterior Casing/Accessories; they get no
                ' sort keys and no routing text.
                If oAssembly.Name = "Exterior Casing/Accessories" AndAlso GetInstructionValues(oPart.Instructions("Ship Loose")) = "Yes" Then Continue For
                Dim strPartProfile As String = GetInstructionValues(oPart.Instructions("Profile"))
                ' BPT profile parts are skipped in every assembly.
                If strPartProfile = "BPT" Then Continue For
                Dim strPartTypeSort As String = ""

                ' The prefix letter groups parts by assembly kind. Example: a part with profile
                ' "X" in "Frame" gets "A-Frame-X", and a part with no Profile instruction gets
                ' "F". "A" needs the exact name "Frame", so a name like "Transom Frame" takes the
                ' 10 text above but sorts under "E".
                If Not oPart.Instructions("Profile") Is Nothing Then
                    If oAssembly.Name = "Frame" Then
                        strPartTypeSort &= "A-" & oAssembly.Name
                    ElseIf oAssembly.Name.Contains("Extension Jamb") Then
                        strPartTypeSort &= "B-" & oAssembly.Name
                    ElseIf oAssembly.Name = "Exterior Casing/Accessories" Or oAssembly.Name = "Interior Casing/Accessories" Then
                        strPartTypeSort &= "C-" & oAssembly.Name
                    ElseIf oAssembly.Name.Contains("Mull ") Then
                        strPartTypeSort &= "D-Mull Components"
                    Else
                        strPartTypeSort &= "E-" & oAssembly.Name
                    End If
                    strPartTypeSort &= "-" & oPart.Instructions("Profile").Value
                ElseIf oPart.Instructions("Profile") Is Nothing Then
                    strPartTypeSort &= "F"
                End If

                AddNewPartInstruction(oPart, "Part Type Sort", strPartTypeSort)
                AddNewPartInstruction(oPart, "Sort Parts", iCounter)
                iCounter += 1
                AddNewPartInstruction(oPart, "1194W - Casement Transom Assembly", strInstructionValue)
            Next
        End If

        ' Enumerating the assembly yields its child assemblies, so the tree is walked depth-first,
        ' with each parent's parts tagged before its children.
        For Each oSubAssembly As MultilevelBom In oAssembly
            Add_1194W_CasementTransomAssembly(oWindow, oSubAssembly)
        Next

    End Sub
#End Region

#Region "1186W Radius Direct Set Interior Parts List"
    ''' <summary>
    ''' Writes the 1186W interior list and the related direct-set and radius lists for one assembly
    ''' and its subtree. Every flag below is recomputed at each recursion level from the same
    ''' window.
    ''' </summary>
    Private Sub Add_1186W_RadiusDirectSetInteriorPartsList(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)
        Dim strBoxSize As String = GetInstructionValues(oAssembly.Instructions("Box Size"))
        Dim strSashOSMWidth As String = GetInstructionValues(oAssembly.Instructions("Sash OSM Width (Fractional Inches)"))
        Dim strSashOSMHeight As String = GetInstructionValues(oAssembly.Instructions("Sash OSM Height (Fractional Inches)"))
        Dim strUnitNumber = oWindow.VisualIndicator

        Dim bIsRadiusHead As Boolean = CSSharedFunctions.CC_IsRadiusHead(oWindow)
        Dim bisDirectSetCornerUnit As Boolean = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow) = "Direct Set Corner Units"
        Dim bisGeometricUnit As Boolean = CSSharedFunctions.CC_IsGeometric(oWindow)
        Dim bisInSquareOutUnit As Boolean = CSSharedFunctions.CC_IsRadiusInSquareOut(oWindow)
        Dim strWindowProductName As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)
        ' The production line name is fetched through a library call by class and function name;
        ' it is used only in the extension-jamb test further down.
        Dim strProductLineName As String = LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "GetProductionLine_Wrapping_Wood", New Object() {oWindow.ParentCommon, oAssembly})
        Dim bIsFieldMequalPacHouse As Boolean = CSSharedFunctions.BOM_CheckIfCommonLevelAssembly(oWindow.ParentCommon, oAssembly)

        Dim bIsDirectSetUnit As Boolean = CSSharedFunctions.CC_IsDirectSet(oWindow)
        Dim strUnitCase As String = ""
        Dim strUnitComponentPartType As String = ""
        Dim strUnitComponentPart As String = ""
        ' Unit questions are read only when the window has units. Otherwise strUnitCase stays
        ' empty, and no "Component Part Kit" test can match.
        If oWindow.NumberOfUnits > 0 Then
            strUnitCase = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True, "")
            strUnitComponentPartType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Component Part Type", True, "")
            ' Falls back to the replacement question when the regular component part type is
            ' blank.
            If strUnitComponentPartType = "" Then strUnitComponentPartType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Replacement Component Part Type", True, "")
            strUnitComponentPart = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Component Part", True, "")
            Dim bIsFieldService As Boolean = CSSharedFunctions.CC_IsFieldService(oWindow)
            Dim strReplacementItem As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Replacement Item", True, "")
            ' For field service with a replacement item, that item replaces the unit type in every
            ' later "Component Part Kit" test.
            If bIsFieldService And strReplacementItem <> "" Then
                strUnitCase = strReplacementItem
            End If
        End If
        ' Read from the window itself, unlike the casing questions. A "Yes" suppresses the 1179W
        ' text and the casing entries in 1186W.
        Dim strApplyBlindStopCasing As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Radius Blind Stop/Casing", True, "")

        ' The window counts as standalone when it has no sub mull group, or when every window in
        ' the group is a corner window for which neither corner-side check is true. Any other
        ' member clears the flag.
        Dim oSMG As SubMullGroup = GetSMGFromWindow(oWindow)
        Dim bIsStandalone As Boolean = True
        If oSMG IsNot Nothing Then
            For Each oMulledWindow As AWindow In oSMG.WIDs
                If oMulledWindow.Shape <> WindowTypes.CornerWindow OrElse _
                 (CSSharedFunctions.CC_IsCornerOnRightSide(oMulledWindow) OrElse CSSharedFunctions.CC_IsCornerOnLeftSide(oMulledWindow)) Then
                    bIsStandalone = False
                    Exit For
                End If
            Next
        End If
        ' Exiting here also skips the recursion at the end, so the whole subtree of a standalone
        ' direct-set component part kit gets nothing.
        If bIsStandalone And bIsDirectSetUnit And strUnitCase = "Component Part Kit" Then Exit Sub


        Dim strInstructionValue As String = ""

        Dim strFrameInstruction As String
        Dim strJambDepth As String
        ' The numbering differs from 1194W: Extension Jambs are 50, casing is 60, packaging is 65.
        ' Frame and sash texts also carry the unit number.
        If oAssembly.Name.Contains("Frame") Then
            strInstructionValue = "10 Frame - Unit " & strUnitNumber & " Frame Size " & strBoxSize
        ElseIf oAssembly.Name.Contains("Sash") Then
            strInstructionValue = "20 " & oAssembly.Name & " - Unit " & strUnitNumber & " Sash OSM " & strSashOSMWidth & " X " & strSashOSMHeight
        ElseIf oAssembly.Name = "Exterior Casing/Accessories" Then
            strFrameInstruction = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True, "")
            strInstructionValue = "60 " & oAssembly.Name & " - " & strFrameInstruction
            Dim strApplyExteriorCasing As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Apply Exterior Casing/Accessories", True, "")
            ' Without "Apply Exterior Casing/Accessories" = "Yes", the casing description is
            ' dropped, leaving only "60 Exterior Casing/Accessories".
            If strApplyExteriorCasing <> "Yes" Then strInstructionValue = "60 " & oAssembly.Name
        ElseIf oAssembly.Name = "Exterior Packaging" Then
            strInstructionValue = "65 " & oAssembly.Name
        ElseIf oAssembly.Name.Contains("Extension Jambs") Then
            strJambDepth = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True, "")
            strInstructionValue = "50 " & oAssembly.Name & " - " & strJambDepth
        ElseIf oAssembly.Name.StartsWith("Mull") Then
            strInstructionValue = "70 " & oAssembly.Name
        ElseIf oAssembly.Name.StartsWith("Glass") Then
            strInstructionValue = "25 " & "Unit " & strUnitNumber & " - " & oAssembly.Name
            ' For a corner unit with loose glass, the glass assembly's parts and its
            ' sub-assemblies are all skipped.
            If CSSharedFunctions.CC_IsCornerUnitWithLooseGlass(oWindow) Then Exit Sub
        ElseIf oAssembly.Name.Contains("PDL") Then
            strInstructionValue = "30 " & "Unit " & strUnitNumber & " - " & "PDL"
        ElseIf oAssembly.Name.Contains("Panel") Then
            ' A panel gets a text only when one of its parts is a glazing bead and the unit is a
            ' glazing-bead component part kit. Otherwise the text stays empty and only recursion
            ' runs.
            For Each oPart As MultilevelBomPart In oAssembly.Parts
                If oPart.Description.Contains("Glazing Bead") AndAlso strUnitCase = "Component Part Kit" And strUnitComponentPartType = "Glazing Bead" Then
                    strInstructionValue = "35 " & "Unit " & strUnitNumber & " - " & "Glazing Bead"
                End If
            Next
        End If

        If strInstructionValue <> "" Then
            ' As in 1194W, the counter advances only for parts that pass the skips below.
            Dim iCounter As Integer = 0
            For Each oPart As MultilevelBomPart In oAssembly.Parts

                Dim bPartIsShipLoose As Boolean = GetInstructionValues(oPart.Instructions("Ship Loose")) = "Yes"
                Dim strPartType As String = GetInstructionValues(oPart.Instructions("Part Type"))

                ' Pine extension jambs on double or single hung windows are skipped when the main
                ' parent assembly is "Unit". The parent lookup runs only after the earlier
                ' conditions hold.
                If strPartType = "Extension Jamb" And (CSSharedFunctions.CC_IsDoubleHung(oWindow) Or CSSharedFunctions.CC_IsSingleHung(oWindow)) And _
                    GetInstructionValues(oPart.Instructions("Interior Species")) = "Pine" AndAlso _
                    CSSharedFunctions.BOM_GetParentAssembly_MainAssembly(oWindow.ParentCommon, oAssembly).Name = "Unit" Then
                    Continue For
                End If

                ' Labor and overhead items get no sort keys or routing.
                If oPart.ID = "Bradedor Labor" Or oPart.ID = "Bradedor Overhead" Then Continue For

                Dim strPartTypeSort As String = ""

                ' Same letter scheme as 1194W, with "Exterior Packaging" added to C and a G group
                ' for kit glazing beads. A glazing bead outside such a kit leaves the key empty,
                ' and then the profile is not appended either.
                If Not oPart.Instructions("Profile") Is Nothing Then
                    If oAssembly.Name = "Frame" Then
                        strPartTypeSort &= "A-" & oAssembly.Name
                    ElseIf oAssembly.Name.Contains("Extension Jamb") Then
                        strPartTypeSort &= "B-" & oAssembly.Name
                    ElseIf oAssembly.Name = "Exterior Casing/Accessories" Or oAssembly.Name = "Interior Casing/Accessories" Or oAssembly.Name = "Exterior Packaging" Then
                        strPartTypeSort &= "C-" & oAssembly.Name
                    ElseIf oAssembly.Name.Contains("Mull ") Then
                        strPartTypeSort &= "D-Mull Components"
                    ElseIf oPart.Description.Contains("Glazing Bead") Then
                        If strUnitCase = "Component Part Kit" AndAlso strUnitComponentPartType = "Glazing Bead" Then
                            strPartTypeSort &= "G-Glazing Bead"
                        End If
                    Else
                        strPartTypeSort &= "E-" & oAssembly.Name
                    End If
                    If strPartTypeSort <> "" Then strPartTypeSort &= "-" & oPart.Instructions("Profile").Value
                ElseIf oPart.Instructions("Profile") Is Nothing Then
                    strPartTypeSort &= "F"
                End If

                AddNewPartInstruction(oPart, "Part Type Sort", strPartTypeSort)
                AddNewPartInstruction(oPart, "Sort Parts", iCounter)
                iCounter += 1

                ' Vinyl parting stops and BU940/BU941 profiles are treated like non-radius parts
                ' even when they carry a Radius instruction.
                Dim strPartClass As String = GetInstructionValues(oPart.Instructions("Part Class"))
                Dim strProfile As String = GetInstructionValues(oPart.Instructions("Profile"))
                Dim bPartIsException As Boolean = False

                If strPartType.Contains("Parting Stop") And strPartClass = "Vinyl Component" Then
                    bPartIsException = True
                ElseIf strProfile = "BU940" Or strProfile = "BU941" Then
                    bPartIsException = True
                End If

                ' Parts without a radius, and exception parts, take this branch. Radius parts go
                ' to the wood-only branch below, so radius parts of other classes get only sort
                ' keys.
                If oPart.Instructions("Radius") Is Nothing Or bPartIsException Then
                    ' Field-mull assemblies, casing, and parts marked with a loose corner post kit
                    ' skip the 1179W block. Of these, only casing or packaging parts reach the
                    ' ElseIf below.
                    If Not (oAssembly.Name.Contains("Mull") And GetInstructionValues(oAssembly.Instructions("Mull Type")) = "FieldMull") _
                        AndAlso oAssembly.Name <> "Exterior Casing/Accessories" _
                        AndAlso oPart.Instructions("Loose Corner Post Kit") Is Nothing Then
                        ' Extension jambs whose "Jambs Applied" is "No" get no 1179W text.
                        If Not (oAssembly.Name.Contains("Extension Jambs") And GetInstructionValues(oAssembly.Instructions("Jambs Applied")) = "No") Then
                            ' 1179W text is written only when the assembly carries this route
                            ' code.
                            If CSSharedFunctions.BOM_CheckRouteCodeExist(oAssembly, "Bradedor Radius and Direct Set Assembly") = True Then
                                ' An existing 1179W instruction blocks both writes below, so an
                                ' earlier writer's text is kept.
                                If oPart.Instructions("1179W - Direct Set/Geometric Assembly") Is Nothing Then
                                    ' Paint, installation clips, blind-stop/casing units and
                                    ' glazing-bead kits are kept out of the assembly text.
                                    If Not strPartType = "Paint" AndAlso Not strApplyBlindStopCasing = "Yes" AndAlso Not strPartType = "Installation Clip" AndAlso Not (strUnitCase = "Component Part Kit" And strUnitComponentPartType.Contains("Glazing Bead")) Then
                                        AddNewPartInstruction(oPart, "1179W - Direct Set/Geometric Assembly", strInstructionValue)
                                    End If

                                    ' Installation clips get the fixed text "80 Installation Clip"
                                    ' instead of the assembly text.
                                    If strPartType = "Installation Clip" AndAlso oPart.Instructions("1179W - Direct Set/Geometric Assembly") Is Nothing Then
                                        AddNewPartInstruction(oPart, "1179W - Direct Set/Geometric Assembly", "80 Installation Clip")
                                    End If
                                End If
                            End If
                        End If
                    ElseIf oAssembly.Name = "Exterior Casing/Accessories" Or oAssembly.Name = "Exterior Packaging" Then
                        ' Here a casing part qualifies only when it has no Ship Loose instruction
                        ' at all; the value of that instruction is not consulted.
                        If strApplyBlindStopCasing <> "Yes" AndAlso oPart.Instructions("Ship Loose") Is Nothing AndAlso CSSharedFunctions.BOM_CheckRouteCodeExist(oAssembly, "Bradedor Radius and Direct Set Assembly") Then
                            AddNewPartInstruction(oPart, "1179W - Direct Set/Geometric Assembly", strInstructionValue)
                        End If
                    End If

                    ' Wood mull posts inside a "Mull Post" assembly are also listed on the 1185W
                    ' exterior list.
                    If oAssembly.Name.Contains("Mull Post") AndAlso strPartType = "Mull Post" AndAlso strPartClass = "Wood Part" Then
                        If oPart.Instructions("1185W - Direct Set Exterior Parts List") Is Nothing Then
                            AddNewPartInstruction(oPart, "1185W - Direct Set Exterior Parts List", strInstructionValue)
                        End If
                    End If
                    ' Each part is flagged for at most one list: bPutinAssembly leads to 1186W and
                    ' bIsPartToBeCut to 1185W. Only parts with a Cut Length can set either flag.
                    Dim bIsPartToBeCut As Boolean = False
                    Dim bPutinAssembly As Boolean = False
                    If Not oPart.Instructions("Cut Length") Is Nothing Then
                        ' Interior-side wood parts qualify. For example, "Interior Stop"
                        ' qualifies, while "Exterior Stop", "Blind Stop" and "Parting Stop" do
                        ' not. Filler and mull types qualify unless they contain "Exterior", and
                        ' jambs qualify only when they also contain "Interior".
                        If strPartClass = "Wood Part" AndAlso (strPartType = "Glazing Bead" OrElse strPartType = "Extension Jamb" OrElse strPartType = "Transom Adapter" _
                            OrElse strPartType.Contains("Stool") OrElse oPart.Description.Contains("Threshold(Modified)") OrElse (strPartType.Contains("Jamb") And strPartType.Contains("Interior")) OrElse _
                            (strPartType.Contains("Filler") And Not strPartType.Contains("Exterior")) OrElse (strPartType.Contains("Mull") And Not strPartType.Contains("Exterior")) OrElse _
                            (strPartType.Contains("Stop") And Not (strPartType.Contains("Exterior") OrElse strPartType.Contains("Blind") OrElse strPartType.Contains("Parting")))) Then

                            ' An extension jamb stays out of 1186W only when its jambs are applied
                            ' (not "No" and not back-ordered), the line is "Exterior Door
                            ' Assembly" and bIsFieldMequalPacHouse is true. Failing any of these
                            ' lets it in.
                            Dim bIsExtensionJamb As Boolean = False
                            If strPartType = "Extension Jamb" Then
                                bIsExtensionJamb = True
                                'Jambs Applied may hold a "No" answer or a back order answer
                                If GetInstructionValues(oAssembly.Instructions("Jambs Applied")).Contains("No") OrElse GetInstructionValues(oAssembly.Instructions("Jambs Applied")) = "Component Back-Order" Then bIsExtensionJamb = False
                                If strProductLineName <> "Exterior Door Assembly" Then bIsExtensionJamb = False
                                If Not bIsFieldMequalPacHouse Then bIsExtensionJamb = False
                            End If
                            ' Mull Post assemblies add only their Interior Stop parts to 1186W.
                            If ((Not oAssembly.Name.StartsWith("Mull Post") OrElse (oAssembly.Name.StartsWith("Mull Post") AndAlso strPartType = "Interior Stop")) AndAlso Not bIsExtensionJamb) Then
                                bPutinAssembly = True
                            End If
                        ElseIf (strPartClass = "Wood Part" AndAlso oAssembly.Name = "Exterior Casing/Accessories") Then
                            If strApplyBlindStopCasing <> "Yes" Then bPutinAssembly = True
                        ElseIf oWindow.SeriesName = "Ultra Series" OrElse oWindow.SeriesName = "VistaLuxe Collection" Then
                            If bIsFieldMequalPacHouse Then
                                ' Aluminum extrusions other than sill nosing, excluding ship-loose
                                ' casing parts, are candidates for 1185W.
                                If (strPartClass = "Aluminum Extrusion" AndAlso strPartType <> "Sill Nosing") AndAlso Not (oAssembly.Name = "Exterior Casing/Accessories" AndAlso bPartIsShipLoose) Then
                                    'Loop through the mulled windows and check for a radius head or double hung among them
                                    Dim bDoDefaultTruFastSideRoutingForRadiusHead As Boolean = True
                                    If oSMG IsNot Nothing Then
                                        For Each ow As AWindow In oSMG.WIDs
                                            If CSSharedFunctions.CC_IsRadiusHead(ow) OrElse CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, ow) = "Double/Single Hung Studio" Then bDoDefaultTruFastSideRoutingForRadiusHead = False
                                        Next
                                    End If
                                    If bDoDefaultTruFastSideRoutingForRadiusHead = True Then bIsPartToBeCut = True
                                End If
                            ElseIf Not bIsRadiusHead AndAlso Not strWindowProductName = "Double/Single Hung Studio" AndAlso (strPartClass = "Aluminum Extrusion" OrElse (strPartClass = "Wood Part" AndAlso (strPartType.Contains("Jamb") AndAlso Not strPartType.Contains("Extension") OrElse strPartType.Contains("Rail") OrElse strPartType.Contains("Stile") OrElse strPartType = "Corner Base"))) AndAlso Not strPartType = "PDL Bar" Then
                                bIsPartToBeCut = True
                            End If
                        End If
                    End If

                    Dim strInstructionValueForLastCheck As String = strInstructionValue
                    ' Corner cover and base parts replace the assembly text with "95 Corner".
                    If oPart.Description.StartsWith("Corner Cover") OrElse oPart.Description.StartsWith("Corner Base") Then strInstructionValueForLastCheck = "95 Corner"

                    ' Grouped windows always pass. A standalone window excludes ship-loose parts
                    ' (except modified thresholds) and parts of field-mull assemblies.
                    If bIsStandalone = False OrElse (Not (bPartIsShipLoose AndAlso Not (oPart.Description.Contains("Threshold(Modified)")) Or (oAssembly.Name.Contains("Mull") AndAlso GetInstructionValues(oAssembly.Instructions("Mull Type")) = "FieldMull"))) Then

                        ' 1186W is tried first, so a part flagged for both lists lands on 1186W;
                        ' an existing instruction on either list blocks the write.
                        If bPutinAssembly And oPart.Instructions("1186W - Radius Direct Set Interior Parts List") Is Nothing Then
                            ' Example: a ship-loose casing part gets "60 Exterior
                            ' Casing/Accessories (Shipped Loose)".
                            If bPartIsShipLoose Then strInstructionValueForLastCheck &= " (Shipped Loose)"
                            AddNewPartInstruction(oPart, "1186W - Radius Direct Set Interior Parts List", strInstructionValueForLastCheck)
                        ElseIf bIsPartToBeCut And oPart.Instructions("1185W - Direct Set Exterior Parts List") Is Nothing Then
                            AddNewPartInstruction(oPart, "1185W - Direct Set Exterior Parts List", strInstructionValueForLastCheck)
                        End If
                    End If

                ElseIf strPartClass = "Wood Part" Then
                    ' Only extension jambs with a numeric radius above 12 go to the 1246W list.
                    ' The IsNumeric test keeps CDbl from failing on text, and a radius of 12 or a
                    ' non-numeric radius falls through to the tests below.
                    If oAssembly.Name.Contains("Extension Jambs") AndAlso IsNumeric(oPart.Instructions("Radius").Value) AndAlso CDbl(oPart.Instructions("Radius").Value) > 12 Then
                        If oPart.Instructions("1246W - Radius Extension Jambs Parts List") Is Nothing Then AddNewPartInstruction(oPart, "1246W - Radius Extension Jambs Parts List", strInstructionValue)
                    ElseIf (strPartType.Contains("Rail") Or strPartType.Contains("Stile") Or strPartType.Contains("Stop") Or strPartType.Contains("Glazing Bead")) AndAlso Not bisInSquareOutUnit Then
                        If oPart.Instructions("1250W - Jet Weld Parts List") Is Nothing Then AddNewPartInstruction(oPart, "1250W - Jet Weld Parts List", strInstructionValue)
                        If oPart.Instructions("1252W - CNC Parts List") Is Nothing Then AddNewPartInstruction(oPart, "1252W - CNC Parts List", strInstructionValue)
                    ElseIf strPartType.Contains("Glazing Bead") AndAlso Not oPart.Instructions("Radius") Is Nothing AndAlso bisInSquareOutUnit Then
                        AddNewPartInstruction(oPart, "1179W - Direct Set/Geometric Assembly", strInstructionValue)
                    ElseIf Not bisInSquareOutUnit Then
                        If oPart.Instructions("1249W - Finger Joint Parts List") Is Nothing Then AddNewPartInstruction(oPart, "1249W - Finger Joint Parts List", strInstructionValue)
                        If oPart.Instructions("1252W - CNC Parts List") Is Nothing Then AddNewPartInstruction(oPart, "1252W - CNC Parts List", strInstructionValue)
                    End If

                End If
            Next

        End If

        ' Children are processed after this assembly's parts, and each child re-evaluates every
        ' flag and early exit above.
        For Each oSubAssembly As MultilevelBom In oAssembly
            Add_1186W_RadiusDirectSetInteriorPartsList(oWindow, oSubAssembly)
        Next
    End Sub
#End Region

End Class
