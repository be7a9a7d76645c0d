' Four recursive walkers go through a window's multilevel bill of materials and mark parts for
' four shop parts lists (1288W, 1289W, 1298W, 1299W) by adding a part instruction named after the
' list. The value of that instruction is a size descriptor. Each call builds the descriptor from
' the current assembly's name, filters that assembly's parts by their Part Class, Part Type,
' Color, Radius and similar instructions, and then calls itself on every child assembly. The walks
' share no state except the instructions they write. Because an instruction is only added when it
' is absent, the first descriptor written to a part is the one that stays. The 1298W walk also
' sets a flag instruction on the unit assembly.
Imports TormeVex
Imports ZALDETIA.WindowClassLibrary

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits VSAPKLibrary

#Region "1288W - Radius and Direct Set Window Frame Parts List"

    ''' <summary>
    ''' Marks frame, mull post, casing and mull parts for the 1288W list. The sub-mull flags below
    ''' are recomputed on every recursive call, so each level sees the whole group of windows and
    ''' not just oWindow.
    ''' </summary>
    Private Sub Add_1288W_RadiusAndDirectSetWindowFramePartsList(ByVal oWindow As AWindow, _
                                                                 ByVal oAssembly As MultilevelBom)
        ' Box Size comes from the current assembly, not the window, so only the Frame assembly's
        ' own value shows up in its descriptor.
        Dim strBoxSize As String = GetInstructionValues(oAssembly.Instructions("Box Size"))

        Dim strUnit As String = oWindow.VisualIndicator

        ' The three flags below are computed over every window in the sub-mull group. If there is
        ' no group or no WIDs, all of them stay False.
        Dim oSMG As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(oWindow)

        Dim bIsNotRectangle As Boolean = False
        Dim bHasAGeometricWindow As Boolean = False
        Dim bHasAnExtensionJamb As Boolean = False
        If oSMG IsNot Nothing AndAlso oSMG.WIDs IsNot Nothing Then
            For Each cWindow As AWindow In oSMG.WIDs

                'See if any units are not rectangle
                If cWindow.Shape <> WindowTypes.Fixed Then
                    ' Any shape other than Fixed counts as non-rectangular. A single such window
                    ' makes ship-loose casing parts get listed.
                    bIsNotRectangle = True
                End If

                'See if any units are geometric or configurable
                If CSSharedFunctions.CC_IsGeometric(cWindow) Then
                    bHasAGeometricWindow = True
                End If

                'See if there are any extension jambs
                If cWindow.ProductConfiguration = ProductConfigurations.BayBow Then
                    ' A Bay/Bow configuration is the only thing treated as having extension jambs.
                    bHasAnExtensionJamb = True
                End If

            Next
        End If

        ' This back-end answer decides whether aluminum extrusions on the Exterior
        ' Casing/Accessories assembly are listed. Only the exact value "Yes" turns them on.
        Dim strIncludeBSBLists As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Radius Blind Stop/Casing", True)

        'Set the size descriptor for this couplet
        Dim strSizeDescriptor As String = ""

        ' Order matters here: "Mull Post" is tested before the general "Mull" prefix, which would
        ' also match it. For example, "Mull Post 2" becomes "20 Mull Post 2", not "40 Mull Post
        ' 2". Assemblies that match no branch get no descriptor.
        If oAssembly.Name = "Frame" Then
            ' With unit "A" and box size "24 X 36", the descriptor is "10 Frame - Unit A Frame
            ' Size 24 X 36".
            strSizeDescriptor = "10 Frame - Unit " & strUnit & " Frame Size " & strBoxSize
        ElseIf oAssembly.Name.StartsWith("Mull Post") Then
            strSizeDescriptor = "20 " & oAssembly.Name
        ElseIf oAssembly.Name = "Exterior Casing/Accessories" Then
            strSizeDescriptor = "30 " & oAssembly.Name
        ElseIf oAssembly.Name.StartsWith("Mull") Then
            strSizeDescriptor = "40 " & oAssembly.Name
        End If

        'List the parts
        If strSizeDescriptor <> "" Then
            ' Reached only for the four named assembly kinds. Parts of any other assembly are
            ' never marked here, but that assembly's children are still walked below.
            For Each oPart As MultilevelBomPart In oAssembly.Parts

                ' Parts that are not normally on reports are skipped before any of their
                ' instructions are read.
                If Not CheckIfPartIsNormallyOnReports(oPart) Then Continue For

                Dim strPartClass As String = GetInstructionValues(oPart.Instructions("Part Class"))
                Dim strPartType As String = GetInstructionValues(oPart.Instructions("Part Type"))
                Dim strShipLoose As String = GetInstructionValues(oPart.Instructions("Ship Loose"))

                Dim bAddThisPart As Boolean = False

                'Specify which parts from which assemblies should be added to the list
                If strPartClass = "Wood Part" Then

                    If oAssembly.Name = "Frame" Then
                        ' And binds tighter than Or, so the geometric test only limits jambs. For
                        ' example, on a geometric window a "Side Jamb" is left out while a "Sill"
                        ' or "Blindstop" is still added. Any part type containing "Extension" is
                        ' never listed from the frame.
                        If (strPartType.Contains("Jamb") And Not strPartType.Contains("Extension") And bHasAGeometricWindow = False) _
                        Or strPartType = "Sill" Or strPartType.Contains("Blind Stop") Or strPartType.Contains("Blindstop") Or strPartType.Contains("Exterior Stop") Then

                            bAddThisPart = True

                        End If

                    ElseIf oAssembly.Name.StartsWith("Mull Post") Then
                        ' Only the exact type "Interior Stop" is left out. Every other wood part
                        ' on a mull post is listed.
                        If strPartType = "Interior Stop" Then
                            'Dont include Interior Stops On this one
                        Else
                            bAddThisPart = True
                        End If

                    ElseIf oAssembly.Name = "Exterior Casing/Accessories" Then
                        ' Ship-loose casing parts are dropped only when every window in the group
                        ' is a fixed rectangle and none is Bay/Bow. Any non-ship-loose wood part
                        ' here is always listed.
                        If strShipLoose = "Yes" And bIsNotRectangle = False And bHasAnExtensionJamb = False Then
                            'Don't add these to the list.
                        Else
                            bAddThisPart = True
                        End If

                    ElseIf oAssembly.Name.StartsWith("Mull") Then
                        ' From plain mull assemblies, only wood parts whose type contains both
                        ' "Exterior" and "Mull Cover" are listed.
                        If strPartType.Contains("Exterior") AndAlso strPartType.Contains("Mull Cover") Then
                            bAddThisPart = True
                        End If
                    End If

                ElseIf strPartClass = "Aluminum Extrusion" Then

                    'I need to add in the BSB Precut parts from another window 'below' in the couplet, but in the same SMG vertically
                    If oAssembly.Name = "Exterior Casing/Accessories" AndAlso strIncludeBSBLists = "Yes" Then
                        ' Aluminum extrusions count only on this assembly name. On every other
                        ' assembly they are ignored.
                        bAddThisPart = True
                    End If

                End If

                If bAddThisPart Then

                    Dim strInstructionNameSHOW As String = "1288W - Radius and Direct Set Window Frame Parts List"

                    ' An existing instruction is left alone, so rerunning the walk, or reaching a
                    ' part twice, keeps the first descriptor.
                    If oPart.Instructions(strInstructionNameSHOW) Is Nothing Then

                        AddNewPartInstruction(oPart, strInstructionNameSHOW, strSizeDescriptor)

                    End If

                End If 'Add this part

            Next 'Part

        End If 'Name check

        ' Children are handled after this assembly's parts, which makes the walk depth-first,
        ' parent before child.
        For Each oChildAssembly As MultilevelBom In oAssembly
            Add_1288W_RadiusAndDirectSetWindowFramePartsList(oWindow, oChildAssembly)
        Next

    End Sub

#End Region

#Region "1289W - Radius and Direct Set Window Sash Parts List"

    ''' <summary>
    ''' Marks the wooden stiles and rails of sash assemblies for the 1289W list. The descriptor
    ''' includes either the sash OSM size or the glass size.
    ''' </summary>
    Private Sub Add_1289W_RadiusAndDirectSetWindowSashPartsList(ByVal oWindow As AWindow, _
                                                               ByVal oAssembly As MultilevelBom)


        Dim strBoxSize As String = GetInstructionValues(oAssembly.Instructions("Box Size"))

        ' These values are used as text, exactly as stored; nothing here converts or checks the
        ' fractions.
        Dim strOSMWidth As String = GetInstructionValues(oAssembly.Instructions("Sash OSM Width (Fractional Inches)"))
        Dim strOSMHeight As String = GetInstructionValues(oAssembly.Instructions("Sash OSM Height (Fractional Inches)"))

        Dim strGlassOSMWidth As String = GetInstructionValues(oAssembly.Instructions("Actual Glass Width (Fractional Inches)"))
        Dim strGlassOSMHeight As String = GetInstructionValues(oAssembly.Instructions("Actual Glass Height (Fractional Inches)"))

        Dim strUnit As String = oWindow.VisualIndicator

        'Set the size descriptor for this couplet
        Dim strSizeDescriptor As String = ""

        ' Only assemblies whose names start with "Sash" get a descriptor. A "Bottom" sash uses the
        ' sash OSM size only when both of its dimensions are non-empty. Otherwise it falls through
        ' to the glass branch, like any other sash.
        If oAssembly.Name.StartsWith("Sash") Then
            strSizeDescriptor = "20 " & oAssembly.Name & " - Unit " & strUnit
            If oAssembly.Name.Contains("Bottom") And strOSMWidth <> "" And strOSMHeight <> "" Then
                strSizeDescriptor &= " - Sash OSM " & strOSMWidth & " X " & strOSMHeight
            ElseIf strGlassOSMWidth <> "" And strGlassOSMHeight <> "" Then
                ' With "Sash Top", unit "B" and glass "20 1/2" by "30", the result is "20 Sash Top
                ' - Unit B - Glass OSM 20 1/2 X 30".
                strSizeDescriptor &= " - Glass OSM " & strGlassOSMWidth & " X " & strGlassOSMHeight
            End If

        End If

        'List the parts
        If strSizeDescriptor <> "" Then
            ' Runs only for sash assemblies, because every other name leaves the descriptor empty.
            For Each oPart As MultilevelBomPart In oAssembly.Parts

                If Not CheckIfPartIsNormallyOnReports(oPart) Then Continue For

                Dim strPartClass As String = GetInstructionValues(oPart.Instructions("Part Class"))
                Dim strPartType As String = GetInstructionValues(oPart.Instructions("Part Type"))

                Dim bAddThisPart As Boolean = False

                'Specify which parts from which assemblies should be added to the list
                If strPartClass = "Wood Part" Then


                    ' Only non-bottom sash assemblies can have parts marked. Wood is the only part
                    ' class considered.
                    If oAssembly.Name.StartsWith("Sash") And Not oAssembly.Name.Contains("Bottom") Then

                        ' Contains is case-sensitive, so "Rail" does not match "Checkrail"; the
                        ' separate check picks up checkrails.
                        If strPartType.Contains("Stile") Or strPartType.Contains("Rail") Or strPartType.Contains("Checkrail") Then

                            bAddThisPart = True

                        End If

                    End If

                End If

                If bAddThisPart Then

                    Dim strInstructionNameSHOW As String = "1289W - Radius and Direct Set Window Sash Parts List"

                    ' The first descriptor written for this list stays on the part.
                    If oPart.Instructions(strInstructionNameSHOW) Is Nothing Then

                        AddNewPartInstruction(oPart, strInstructionNameSHOW, strSizeDescriptor)

                    End If

                End If 'Add this part

            Next 'Part

        End If 'Name check

        ' Recursion continues through every child, including non-sash assemblies, because sash
        ' assemblies may be nested anywhere.
        For Each oChildAssembly As MultilevelBom In oAssembly
            Add_1289W_RadiusAndDirectSetWindowSashPartsList(oWindow, oChildAssembly)
        Next

    End Sub

#End Region

#Region "1298W - Radius Double Hung Sub Assembly Parts List"

    ''' <summary>
    ''' Marks frame, jambliner, sash and bottom PDL parts for the 1298W list. While handling a
    ''' bottom sash, it may also set a unit-level flag that requests the bottom sash message.
    ''' </summary>
    Private Sub Add_1298W_RadiusDoubleHungSubAssemblyPartsList(ByVal oWindow As AWindow, _
                                                               ByVal oAssembly As MultilevelBom)

        Dim strBoxSize As String = GetInstructionValues(oAssembly.Instructions("Box Size"))

        Dim strUnit As String = oWindow.VisualIndicator

        'Set the size descriptor for this couplet
        Dim strSizeDescriptor As String = ""

        ' Group numbers are 10 for Frame, 20 for Sash, 30 for Jambliner and 80 for PDL. A name
        ' that starts with "Sash" and also contains "PDL" takes the Sash branch, because that test
        ' comes first.
        If oAssembly.Name = "Frame" Then
            strSizeDescriptor = "10 Frame - Unit " & strUnit & " Frame Size " & strBoxSize

        ElseIf oAssembly.Name.StartsWith("Sash") Then
            strSizeDescriptor = "20 " & oAssembly.Name & " - Unit " & strUnit

        ElseIf oAssembly.Name = "Jambliner" Then
            strSizeDescriptor = "30 " & oAssembly.Name & " - Unit " & strUnit

        ElseIf oAssembly.Name.Contains("PDL") Then
            strSizeDescriptor = "80 " & oAssembly.Name & " - Unit " & strUnit

        End If

        If strSizeDescriptor <> "" Then

            'Show the bottom sash message at the unit level, but only if there is a movable bottom sash that needs glazing or painting
            If oAssembly.Name.StartsWith("Sash") And oAssembly.Name.Contains("Bottom") Then
                ' The flag lives on the window's "Unit" assembly. If there is no such assembly,
                ' the check is skipped.
                Dim oUnitAssembly As MultilevelBom = oWindow.MultiLevelBOM("Unit")
                If oUnitAssembly IsNot Nothing Then
                    ' Once the flag exists, later bottom sash assemblies skip the finish checks.
                    ' Because the flag is only added when the result is True, a False result
                    ' leaves it absent, and the next bottom sash evaluates it again.
                    If oUnitAssembly.Instructions("1298W - Show Bottom Sash Message") Is Nothing Then
                        Dim oBottomSashLowerGlass As AWindow = Nothing
                        ' Only the first sub-unit found for "Lower Glass" is checked. An empty
                        ' list leaves the variable Nothing.
                        Dim lsSubUnits As List(Of AWindow) = CommonConstants.FindSubUnits(oWindow, "Lower Glass")
                        'Assign only the first child value found if there is one
                        For Each oSubUnit As AWindow In lsSubUnits
                            oBottomSashLowerGlass = oSubUnit
                            Exit For
                        Next
                        If oBottomSashLowerGlass IsNot Nothing Then
                            ' The message applies only when that lower-glass sub-unit is an
                            ' included sash.
                            If CSSharedFunctions.CC_IsSubUnitIncludedSash(oBottomSashLowerGlass) = True Then
                                'Check to see if the exterior and/or interior finishes require painting / glazing.
                                Dim blShowMessage As Boolean = False
                                Dim strInteriorFinish As String = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Sash", "Interior", True).Finish
                                ' A finish counts as needing work when it is non-empty and is
                                ' neither "Primed Latex" nor "Unfinished".
                                If strInteriorFinish <> "" And strInteriorFinish <> "Primed Latex" And strInteriorFinish <> "Unfinished" Then
                                    blShowMessage = True
                                End If
                                ' The exterior finish is considered only when the Sash Material
                                ' answer is "Wood". Otherwise the interior finish decides on its
                                ' own.
                                If CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material", True) = "Wood" Then
                                    Dim strExteriorFinish As String = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Sash", "Exterior", True).Finish
                                    If strExteriorFinish <> "" And strExteriorFinish <> "Primed Latex" And strExteriorFinish <> "Unfinished" Then
                                        blShowMessage = True
                                    End If
                                End If
                                ' The value is always the text "True"; the presence of the
                                ' instruction is what later code can test.
                                If blShowMessage = True Then AddNewAssemblyInstruction(oUnitAssembly, "1298W - Show Bottom Sash Message", "True")
                            End If
                        End If
                    End If
                End If
            End If

            'List the parts
            For Each oPart As MultilevelBomPart In oAssembly.Parts

                If Not CheckIfPartIsNormallyOnReports(oPart) Then Continue For

                Dim strPartClass As String = GetInstructionValues(oPart.Instructions("Part Class"))
                Dim strPartType As String = GetInstructionValues(oPart.Instructions("Part Type"))

                ' An empty Radius marks a straight part. Parts with any radius value are left out
                ' below, except for the vinyl closure parts.
                Dim strPartRadius As String = GetInstructionValues(oPart.Instructions("Radius"))
                Dim strPartOrientation As String = GetInstructionValues(oPart.Instructions("Part Orientation"))

                Dim strColor As String = GetInstructionValues(oPart.Instructions("Color"))
                Dim strAccumulatedValue As String = GetInstructionValues(oPart.Instructions("Lookup_ItemMasters_Field2"))

                Dim blIsNewJamblinerClosureVinylPart As Boolean = False

                ' Vinyl parting stops and waterseals may carry a radius and still be listed.
                If (strPartType.Contains("Parting Stop") Or strPartType = "Waterseal") And strPartClass = "Vinyl Component" Then

                    blIsNewJamblinerClosureVinylPart = True

                End If

                Dim bAddThisPart As Boolean = False

                'Specify which parts from which assemblies should be added to the list
                If (strPartRadius = "" Or blIsNewJamblinerClosureVinylPart = True) _
                And (strPartClass = "Wood Part" Or strPartType = "Jambliner Closure" Or strPartType.Contains("Interlock") Or strPartType.Contains("Parting Stop") Or strPartType = "Waterseal") Then

                    ' Reached only when the part is straight (or is one of those vinyl parts) and
                    ' is a wood part or one of the listed closure, interlock, parting stop or
                    ' waterseal types. For example, a wood "Jamb" with a radius never gets this
                    ' far.
                    If oAssembly.Name = "Frame" Or oAssembly.Name = "Jambliner" Then

                        ' Exact type matches are used, so "Blind Stop" spelled with a space is not
                        ' caught here.
                        If strPartType = "Jamb" Or strPartType = "Side Jamb" Or strPartType = "Sill" Or strPartType = "Blindstop" Then

                            bAddThisPart = True

                        End If

                        ' Only extension jambs with a real color are listed here. The 1299W walk
                        ' takes the empty, Unfinished and Primed Latex ones.
                        If strPartType = "Extension Jamb" And strColor <> "" And strColor <> "Unfinished" And strColor <> "Primed Latex" Then

                            bAddThisPart = True

                        End If

                        ' This is the exact complement of the 1299W closure rule: a colored
                        ' closure with an accumulated value goes here, and any other closure goes
                        ' there.
                        If strPartType = "Jambliner Closure" And strColor <> "" And strColor <> "Unfinished" And strColor <> "Primed Latex" And strAccumulatedValue <> "" Then

                            bAddThisPart = True

                        End If

                        ' Parting stops and waterseals of any class that pass the gate above are
                        ' listed from Frame or Jambliner.
                        If strPartType.Contains("Parting Stop") Or strPartType = "Waterseal" Then

                            bAddThisPart = True
                        End If

                    ElseIf oAssembly.Name = "Accessory Pack" Then

                    ElseIf oAssembly.Name.StartsWith("Sash") And oAssembly.Name.Contains("Top") Then

                        ' Exact type matches only. Interlocks on the top sash are handled by the
                        ' color test below.
                        If strPartType = "Stile" Or strPartType = "Rail" Or strPartType = "Checkrail" Then

                            bAddThisPart = True

                        End If

                        ' Top sash interlocks are listed here when uncolored, when they lack an
                        ' accumulated value, or when the color contains "Custom".
                        If strPartType.Contains("Interlock") And (strColor = "" Or strColor = "Unfinished" Or strColor = "Primed Latex" Or strAccumulatedValue = "" Or strColor.Contains("Custom")) Then

                            bAddThisPart = True

                        End If

                    ElseIf oAssembly.Name.StartsWith("Sash") And oAssembly.Name.Contains("Bottom") Then

                        ' From the bottom sash, only glazing beads with a real color are listed.
                        If strPartType = "Glazing Bead" And (strColor <> "" And strColor <> "Unfinished" And strColor <> "Primed Latex") Then

                            bAddThisPart = True

                        End If

                    ElseIf oAssembly.Name.Contains("PDL") And oAssembly.Name.Contains("Bottom") Then

                        ' Reached only for PDL names containing "Bottom" that do not start with
                        ' "Sash". Any colored part that passed the gate is listed.
                        If strColor <> "" And strColor <> "Unfinished" And strColor <> "Primed Latex" Then

                            bAddThisPart = True

                        End If

                    End If

                End If

                If bAddThisPart Then

                    Dim strInstructionNameSHOW As String = "1298W - Radius Double Hung Sub Assembly Parts List"

                    ' The first descriptor written for this list stays on the part.
                    If oPart.Instructions(strInstructionNameSHOW) Is Nothing Then

                        AddNewPartInstruction(oPart, strInstructionNameSHOW, strSizeDescriptor)

                    End If

                End If 'Add this part

            Next 'Part

        End If 'Name check

        For Each oChildAssembly As MultilevelBom In oAssembly
            ' Every child assembly is walked, whatever its name, so nested sash or PDL assemblies
            ' are found.
            Add_1298W_RadiusDoubleHungSubAssemblyPartsList(oWindow, oChildAssembly)
        Next

    End Sub

#End Region

#Region "1299W - Radius Double Hung Final Assembly Parts List"

    ''' <summary>
    ''' Marks hardware, flanges, jambliners, balances and uncolored trim for the 1299W list. These
    ''' are the final assembly counterparts of many 1298W choices.
    ''' </summary>
    Private Sub Add_1299W_RadiusDoubleHungFinalAssemblyPartsList(ByVal oWindow As AWindow, _
                                                                ByVal oAssembly As MultilevelBom)

        Dim strBoxSize As String = GetInstructionValues(oAssembly.Instructions("Box Size"))

        Dim strUnit As String = oWindow.VisualIndicator

        'Set the size descriptor for this couplet
        Dim strSizeDescriptor As String = ""

        ' Group numbers are 10 for Frame, 20 for Sash, 30 for Jambliner and 40 for Accessory Pack.
        ' Other names get no descriptor.
        If oAssembly.Name = "Frame" Then
            strSizeDescriptor = "10 Frame - Unit " & strUnit & " Frame Size " & strBoxSize

        ElseIf oAssembly.Name.StartsWith("Sash") Then
            strSizeDescriptor = "20 " & oAssembly.Name & " - Unit " & strUnit

        ElseIf oAssembly.Name = "Jambliner" Then
            strSizeDescriptor = "30 " & oAssembly.Name & " - Unit " & strUnit

        ElseIf oAssembly.Name = "Accessory Pack" Then
            strSizeDescriptor = "40 " & oAssembly.Name & " - Unit " & strUnit

        End If

        If strSizeDescriptor <> "" Then

            For Each oPart As MultilevelBomPart In oAssembly.Parts

                ' Parts that are not normally on reports are skipped. This filter is not applied
                ' to the balance parts marked below.
                If Not CheckIfPartIsNormallyOnReports(oPart) Then Continue For

                Dim strPartClass As String = GetInstructionValues(oPart.Instructions("Part Class"))
                Dim strPartType As String = GetInstructionValues(oPart.Instructions("Part Type"))
                Dim strPartRadius As String = GetInstructionValues(oPart.Instructions("Radius"))
                Dim strPartOrientation As String = GetInstructionValues(oPart.Instructions("Part Orientation"))

                Dim strColor As String = GetInstructionValues(oPart.Instructions("Color"))
                Dim strAccumulatedValue As String = GetInstructionValues(oPart.Instructions("Lookup_ItemMasters_Field2"))


                Dim bAddThisPart As Boolean = False

                'Specify which parts from which assemblies should be added to the list
                If strPartRadius = "" Or strPartType = "Screen Channel" Then

                    ' Curved parts are left out unless the type is "Screen Channel", which is
                    ' listed even when it has a radius.
                    If oAssembly.Name = "Frame" Or oAssembly.Name = "Jambliner" Then
                        If strPartType = "Exterior Nosing" Or strPartType = "Outboard Weatherstrip Holder" Or strPartType = "Screen Channel" Or strPartType = "Rebar" Or strPartType.Contains("Half Screen") Then
                            bAddThisPart = True
                        End If

                        ' These are the uncolored extension jambs that the 1298W rule leaves out.
                        If strPartType = "Extension Jamb" And (strColor = "" Or strColor = "Unfinished" Or strColor = "Primed Latex") Then

                            bAddThisPart = True

                        End If

                        If strPartType = "Inboard Flange" Or strPartType = "Outboard Flange" Or strPartType = "Jambliner" Then

                            bAddThisPart = True

                        End If

                        ' A closure lands here when it is uncolored or has no accumulated value,
                        ' which is the case 1298W does not take.
                        If strPartType = "Jambliner Closure" And (strColor = "" Or strColor = "Unfinished" Or strColor = "Primed Latex" Or strAccumulatedValue = "") Then

                            bAddThisPart = True
                        End If

                        ' Balance parts sit in a child "Balance" assembly. That child gets no
                        ' descriptor of its own, so it is handled here with the Jambliner
                        ' descriptor. This loop runs once for each Jambliner part that passes the
                        ' filters above, and the presence check keeps later passes from changing
                        ' anything.
                        If oAssembly.Name = "Jambliner" Then
                            For Each oChildAssembly As MultilevelBom In oAssembly

                                If oChildAssembly.Name = "Balance" Then
                                    For Each oChildPart As MultilevelBomPart In oChildAssembly.Parts

                                        ' The match uses the part's Description, not its Part
                                        ' Type, and only parts in a child assembly named exactly
                                        ' "Balance" are considered.
                                        If oChildPart.Description.Contains("Balance") Then

                                            Dim strInstructionNameSHOW As String = "1299W - Radius Double Hung Final Assembly Parts List"

                                            ' Only the first pass writes the instruction, so the
                                            ' descriptor is the Jambliner's.
                                            If oChildPart.Instructions(strInstructionNameSHOW) Is Nothing Then

                                                AddNewPartInstruction(oChildPart, strInstructionNameSHOW, strSizeDescriptor)

                                            End If
                                        End If 'Balance

                                    Next
                                End If 'Balance
                            Next 'Child Assembly
                        End If 'Jambliner

                    ElseIf oAssembly.Name = "Accessory Pack" Then
                        ' Every accessory pack part is listed except types containing "Screw" and
                        ' the exact type "Bracket".
                        If strPartType.Contains("Screw") Or strPartType = "Bracket" Then
                            'Do not add screws or brackets
                        Else
                            bAddThisPart = True
                        End If

                    ElseIf oAssembly.Name.StartsWith("Sash") And oAssembly.Name.Contains("Top") Then

                        If strPartType = "Sash Cover" Or strPartType = "Rebar" Or strPartType = "Sash Keeper" Then
                            bAddThisPart = True
                        End If

                        ' A top sash interlock is listed here when it has a color that does not
                        ' contain "Custom". Unfinished and Primed Latex interlocks therefore meet
                        ' both this rule and the 1298W rule.
                        If strPartType.Contains("Interlock") And strColor <> "" And Not strColor.Contains("Custom") Then
                            bAddThisPart = True
                        End If

                    ElseIf oAssembly.Name.StartsWith("Sash") And oAssembly.Name.Contains("Bottom") Then

                        ' From the bottom sash, only the sash sill pin is listed.
                        If strPartType = "Sash Sill Pin" Then
                            bAddThisPart = True
                        End If

                    End If

                End If

                If bAddThisPart Then

                    Dim strInstructionNameSHOW As String = "1299W - Radius Double Hung Final Assembly Parts List"

                    ' An existing instruction is kept, which includes one written by the balance
                    ' loop above.
                    If oPart.Instructions(strInstructionNameSHOW) Is Nothing Then

                        AddNewPartInstruction(oPart, strInstructionNameSHOW, strSizeDescriptor)

                    End If

                End If 'Add this part

            Next 'Part

        End If 'Name check

        'Needs to be a separate loop
        For Each oChildAssembly As MultilevelBom In oAssembly
            ' The Balance child is walked too, but its name matches no descriptor, so its parts
            ' are only marked through the Jambliner pass above.
            Add_1299W_RadiusDoubleHungFinalAssemblyPartsList(oWindow, oChildAssembly)
        Next

    End Sub

#End Region

End Class
