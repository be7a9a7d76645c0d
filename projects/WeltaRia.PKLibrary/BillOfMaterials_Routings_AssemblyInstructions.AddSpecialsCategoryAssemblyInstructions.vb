' Writes shop-floor instructions onto the multilevel bills of materials of each window in a
' VSACommon. The main routine walks every window, every BOM level and every frame or sash
' assembly. For each one it builds a dash-joined Specials Category, and an optional Specials
' Description, from flags computed once per window. It then adds unit-level entries for external
' vendor units and tags the mull component and bow/bay accessory BOMs held on the common itself.
' Each remaining routine takes a window and one assembly (and, for the saw and frame fabbing
' lists, one part) and appends a numbered schedule or parts-list instruction, often with companion
' instructions, after early exits for the unit types it skips. The routines share no fields: all
' state travels through the window, assembly and instruction collections they modify.
Imports ZALDETIA.DataObjects.BusinessLayer
Imports TormeVex

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits VSAPKLibrary
    ''' <summary>
    ''' For each window, derives the grille, radius, geometric, bow/bay, oversized and
    ''' external-vendor facts once, then visits every BOM level of that window. Frame and sash
    ''' assemblies get Specials instructions, and a level named Unit gets its own pair when the unit
    ''' comes from an external vendor. After all windows it scans the common's top-level BOMs for
    ''' mull components and bow/bay accessories.
    ''' </summary>
    Private Sub AddSpecialsCategoryAssemblyInstructions(ByVal Common As VSACommon)


        ' With zero windows, only the mull and bow/bay pass at the end runs.
        For lWindow As Integer = 0 To Common.Windows.Count - 1
            Dim PDL_ApplyExteriorAccessory As String = ""
            ' The back-end grille value is compared later against the PDL name; any other grille
            ' value leaves out the PDL category and grille description entirely.
            Dim gGrilleName As String = GetGrilleAppBackEndValue(Common.Windows.Item(lWindow).Grilleapp)
            Dim gUnitType As String = ""
            Dim gProductTreeName As String = ""
            Dim gWindowProductName As String = ""
            Dim RadiusPlacedIn As Boolean = False
            Dim geometricPlacedIn As Boolean = False
            Dim barnSashPlacedIn As Boolean = False
            Dim bIsExternalVendorUnit As Boolean = False

            ' The product tree name drives the bow/bay match (a case-sensitive substring test) and
            ' the swinging-door match (exact equality) further down.
            gProductTreeName = CustomString("ReturnProductTreeName", Nothing, Common.Windows(lWindow))
            gWindowProductName = CustomString("ReturnWindowProductName", Nothing, Common.Windows(lWindow))
            gUnitType = GetQuestionCurrentBackEndValue(Common.Windows.Item(lWindow), "Unit", "Model", False, "")

            ' These flags are evaluated once per window and reused for every BOM level and
            ' assembly of that window, so the checks are not repeated inside the nested loops.
            RadiusPlacedIn = CC_IsRadiusHead(Common.Windows(lWindow))
            geometricPlacedIn = CC_IsGeometric(Common.Windows(lWindow))
            barnSashPlacedIn = CC_IsBarnSash(Common.Windows(lWindow))
            bIsExternalVendorUnit = CC_IsExternalVendorUnit(Common.Windows(lWindow))
            ' Oversized vinyl is only a first filter: the frame/sash branch also demands a width
            ' or height over 95.5 and excludes sliding doors, and barn sash units never take that
            ' branch.
            Dim bisOversizedPVCUnit As Boolean = CheckIfOversizedVinylUnit(Common.Windows(lWindow))

            'Add a Specials Category instruction, and a Specials Description where it
            'applies, to the frame and sash assemblies of PDL, radius, geometric,
            'bow/bay and oversized units...

            For lMultilevelBom As Integer = 0 To Common.Windows.Item(lWindow).MultiLevelBOM.count - 1


                ' Enumerating a BOM level yields its child assemblies; only the one named exactly
                ' Frame and any whose name contains Sash (for example both sashes of a two-sash
                ' unit) are coded.
                For Each lAssembly As MultilevelBom In Common.Windows.Item(lWindow).MultiLevelBOM.Item(lMultilevelBom)
                    If (lAssembly.Name = "Frame") Or lAssembly.Name.Contains("Sash") Then
                        ' Both instructions start empty and are built by appending dash-prefixed
                        ' fragments, so independent conditions can stack; the leading dash is
                        ' stripped just before the instruction is added.
                        Dim gSpecialsCategoryInstruction As MultilevelBomInstruction = New MultilevelBomInstruction("Specials Category", "")
                        Dim gSpecialsDescriptionInstruction As MultilevelBomInstruction = New MultilevelBomInstruction("Specials Description", "")
                        'Specials Category...
                        If gGrilleName = "Performance Divided Lites" Then
                            With gSpecialsCategoryInstruction
                                .Value += "-PDL"
                            End With

                            ' Pattern and bar size are both required; without either one the
                            ' category still says PDL, but no grille description is written.
                            If Not lAssembly.Instructions.Item("Grille Pattern") Is Nothing And Not lAssembly.Instructions.Item("Bar Size") Is Nothing Then
                                Dim GrillePatternValue As String = lAssembly.Instructions.Item("Grille Pattern").Value
                                Dim BarSizeValue As String = lAssembly.Instructions.Item("Bar Size").Value
                                Dim GrilleNumberWideValue As String = ""
                                Dim GrilleNumberHighValue As String = ""
                                Dim BarSizeSecondaryValue As String = ""
                                If Not lAssembly.Instructions.Item("Number Wide") Is Nothing Then
                                    GrilleNumberWideValue = lAssembly.Instructions.Item("Number Wide").Value
                                End If
                                If Not lAssembly.Instructions.Item("Number High") Is Nothing Then
                                    GrilleNumberHighValue = lAssembly.Instructions.Item("Number High").Value
                                End If
                                ' A Second Bar Size of None leaves the secondary value empty,
                                ' which gives the single-size wording; any other value produces
                                ' the mixed wording.
                                If Not lAssembly.Instructions.Item("Second Bar Size") Is Nothing Then
                                    If lAssembly.Instructions.Item("Second Bar Size").Value = "None" Then
                                        'Decoupling condition code...
                                    Else 'Mixed bar size...
                                        BarSizeSecondaryValue = lAssembly.Instructions.Item("Second Bar Size").Value
                                    End If
                                End If
                                ' Example: pattern P, 3 wide, 2 high, bar size B and no second
                                ' size give -P 3Wx2H, B Bars; with a second size C the text ends
                                ' in Mixed B-C Bars. The x..H, part is appended whenever a high
                                ' count exists, even when there is no wide count.
                                With gSpecialsDescriptionInstruction
                                    .Value += "-" & GrillePatternValue
                                    If GrilleNumberWideValue.Length > 0 Then
                                        .Value += " " & GrilleNumberWideValue & "W"
                                    End If
                                    If GrilleNumberHighValue.Length > 0 Then
                                        .Value += "x" & GrilleNumberHighValue & "H, "
                                    End If
                                    If BarSizeSecondaryValue.Length > 0 Then
                                        .Value += "Mixed " & BarSizeValue & "-" & BarSizeSecondaryValue & " Bars"
                                    Else
                                        .Value += BarSizeValue & " Bars"
                                    End If
                                End With
                            End If
                        End If

                        ' Only one of radius, geometric, bow/bay or oversized applies, checked in
                        ' that order, so a radius bow unit is coded as Radius only.
                        If RadiusPlacedIn Then
                            With gSpecialsCategoryInstruction
                                .Value += "-Radius"
                                ' Without a parent window set the category is still written, but
                                ' no description fragment is added for the shape.
                                If Not Common.Windows.Item(lWindow).ParentWindowset Is Nothing Then
                                    Dim windowsetName As String = Common.Windows.Item(lWindow).ParentWindowset.Name
                                    ' Replace strips every occurrence of each of the two series
                                    ' prefixes, and what remains of the window set name becomes
                                    ' the description fragment.
                                    If windowsetName.Contains("Latitude ") Then
                                        windowsetName = Replace(windowsetName, "Latitude ", "")
                                    End If
                                    If windowsetName.Contains("Windquest ") Then
                                        windowsetName = Replace(windowsetName, "Windquest ", "")
                                    End If
                                    gSpecialsDescriptionInstruction.Value += "-" & windowsetName
                                End If
                            End With
                        ElseIf geometricPlacedIn Then
                            ' Uses the same window set naming as the radius branch, with Geometric
                            ' as the category fragment.
                            With gSpecialsCategoryInstruction
                                .Value += "-Geometric"
                                If Not Common.Windows.Item(lWindow).ParentWindowset Is Nothing Then
                                    Dim windowsetName As String = Common.Windows.Item(lWindow).ParentWindowset.Name
                                    If windowsetName.Contains("Latitude ") Then
                                        windowsetName = Replace(windowsetName, "Latitude ", "")
                                    End If
                                    If windowsetName.Contains("Windquest ") Then
                                        windowsetName = Replace(windowsetName, "Windquest ", "")
                                    End If
                                    gSpecialsDescriptionInstruction.Value += "-" & windowsetName
                                End If
                            End With
                            'Flag bow and bay instructions on specials sheets...
                        ElseIf gProductTreeName.Contains("Bow") Or gProductTreeName.Contains("Bay") Then
                            ' Any product tree name containing either word qualifies here,
                            ' provided the unit is neither radius nor geometric.
                            With gSpecialsCategoryInstruction
                                .Value += "-Bow/Bay"
                                Dim deflectionAngle As String = ""
                                ' The deflection angle is read from the first window set of the
                                ' common, not from this window's parent window set. The fragment
                                ' is added only when that dimension and its current answer both
                                ' exist; a display name of 30 gives -30 Degrees.
                                If Not Common.WindowSets(0).Dimensions.Item("Angle Of Deflection") Is Nothing Then
                                    If Not Common.WindowSets(0).Dimensions.Item("Angle Of Deflection").CurrentAnswer Is Nothing Then
                                        deflectionAngle = Common.WindowSets(0).Dimensions.Item("Angle Of Deflection").CurrentAnswer.DisplayName.ToString
                                        gSpecialsDescriptionInstruction.Value += "-" & deflectionAngle & " Degrees"
                                    End If
                                End If
                            End With

                        ElseIf bisOversizedPVCUnit And Not barnSashPlacedIn Then

                            Dim bIsUnitMeetsFullCriteria As Boolean = False
                            ' The limit is strict: a unit 96 wide by 60 high qualifies, while one
                            ' 95.5 by 95.5 does not. Product names ending in SlidingDoor are
                            ' excluded however large they are.
                            If (Common.Windows(lWindow).Width > 95.5 Or Common.Windows(lWindow).Height > 95.5) AndAlso Not gWindowProductName.EndsWith("SlidingDoor") Then
                                bIsUnitMeetsFullCriteria = True
                            End If

                            If bIsUnitMeetsFullCriteria = True Then
                                With gSpecialsCategoryInstruction
                                    .Value += "-Oversized Unit"
                                    ' Both box size instructions must be present on the assembly
                                    ' for a description to be written; otherwise only the
                                    ' Oversized Unit category is added.
                                    If Not lAssembly.Instructions.Item("Box Size Width (Fractional Inches)") Is Nothing And Not lAssembly.Instructions.Item("Box Size Height (Fractional Inches)") Is Nothing Then
                                        Dim gBoxWidth As String = lAssembly.Instructions.Item("Box Size Width (Fractional Inches)").Value
                                        Dim gBoxHeight As String = lAssembly.Instructions.Item("Box Size Height (Fractional Inches)").Value
                                        gSpecialsDescriptionInstruction.Value += "-" & gBoxWidth & " Box Width x " & gBoxHeight & " Box Height"
                                    End If
                                End With
                            End If
                        End If
                        ' An empty category means no rule matched and nothing is added; a
                        ' description is only ever added together with a category.
                        If gSpecialsCategoryInstruction.Value <> "" Then
                            If gSpecialsCategoryInstruction.Value.StartsWith("-") Then
                                ' Only the first character is removed, so an inner dash, as in
                                ' PDL-Radius, stays as the separator.
                                gSpecialsCategoryInstruction.Value = gSpecialsCategoryInstruction.Value.Substring(1, gSpecialsCategoryInstruction.Value.Length - 1)
                            End If
                            lAssembly.Instructions.Add(gSpecialsCategoryInstruction)
                            If gSpecialsDescriptionInstruction.Value <> "" Then
                                If gSpecialsDescriptionInstruction.Value.StartsWith("-") Then
                                    gSpecialsDescriptionInstruction.Value = gSpecialsDescriptionInstruction.Value.Substring(1, gSpecialsDescriptionInstruction.Value.Length - 1)
                                End If
                                lAssembly.Instructions.Add(gSpecialsDescriptionInstruction)
                            End If
                        End If
                    End If
                Next


                'Handle radius instructions on the composite
                'unit C-sheets...
                If Common.Windows.Item(lWindow).MultiLevelBOM.Item(lMultilevelBom).Name = "Unit" And bIsExternalVendorUnit = True Then
                    ' Unit-level instructions go on the Unit BOM level itself rather than on its
                    ' child assemblies, and only for external vendor units; they follow the same
                    ' append-then-strip pattern as the frame and sash pair.
                    Dim UnitSpecialsCategoryInstruction As MultilevelBomInstruction = New MultilevelBomInstruction("Specials Category", "")
                    Dim UnitSpecialsDescriptionInstruction As MultilevelBomInstruction = New MultilevelBomInstruction("Specials Description", "")

                    If RadiusPlacedIn Then
                        With UnitSpecialsCategoryInstruction
                            .Value += "-Radius"
                            If Not Common.Windows.Item(lWindow).ParentWindowset Is Nothing Then
                                Dim windowsetName As String = Common.Windows.Item(lWindow).ParentWindowset.Name
                                If windowsetName.Contains("Latitude ") Then
                                    windowsetName = Replace(windowsetName, "Latitude ", "")
                                End If
                                If windowsetName.Contains("Windquest ") Then
                                    windowsetName = Replace(windowsetName, "Windquest ", "")
                                End If
                                UnitSpecialsDescriptionInstruction.Value += "-" & windowsetName
                            End If
                        End With
                    ElseIf geometricPlacedIn Then
                        With UnitSpecialsCategoryInstruction
                            .Value += "-Geometric"
                            If Not Common.Windows.Item(lWindow).ParentWindowset Is Nothing Then
                                Dim windowsetName As String = Common.Windows.Item(lWindow).ParentWindowset.Name
                                If windowsetName.Contains("Latitude ") Then
                                    windowsetName = Replace(windowsetName, "Latitude ", "")
                                End If
                                If windowsetName.Contains("Windquest ") Then
                                    windowsetName = Replace(windowsetName, "Windquest ", "")
                                End If
                                UnitSpecialsDescriptionInstruction.Value += "-" & windowsetName
                            End If
                        End With
                    ElseIf gProductTreeName = "Exterior Swinging Door" Or gProductTreeName = "Swinging Door Transom" Or gProductTreeName = "Commercial Swinging Door" Then
                        ' Reached only for the three swinging door tree names, matched exactly,
                        ' and only when neither radius nor geometric applies. The PDL text here
                        ' reads its grille instructions from the Unit BOM level, not from a child
                        ' assembly.
                        If gGrilleName = "Performance Divided Lites" Then
                            With UnitSpecialsCategoryInstruction
                                .Value += "-PDL"
                                If Not Common.Windows.Item(lWindow).MultiLevelBOM.Item(lMultilevelBom).Instructions.Item("Grille Pattern") Is Nothing And Not Common.Windows.Item(lWindow).MultiLevelBOM.Item(lMultilevelBom).Instructions.Item("Bar Size") Is Nothing Then
                                    Dim GrillePatternValue As String = Common.Windows.Item(lWindow).MultiLevelBOM.Item(lMultilevelBom).Instructions.Item("Grille Pattern").Value
                                    Dim BarSizeValue As String = Common.Windows.Item(lWindow).MultiLevelBOM.Item(lMultilevelBom).Instructions.Item("Bar Size").Value
                                    Dim GrilleNumberWideValue As String = ""
                                    Dim GrilleNumberHighValue As String = ""
                                    Dim BarSizeSecondaryValue As String = ""
                                    If Not Common.Windows.Item(lWindow).MultiLevelBOM.Item(lMultilevelBom).Instructions.Item("Number Wide") Is Nothing Then
                                        GrilleNumberWideValue = Common.Windows.Item(lWindow).MultiLevelBOM.Item(lMultilevelBom).Instructions.Item("Number Wide").Value
                                    End If
                                    If Not Common.Windows.Item(lWindow).MultiLevelBOM.Item(lMultilevelBom).Instructions.Item("Number High") Is Nothing Then
                                        GrilleNumberHighValue = Common.Windows.Item(lWindow).MultiLevelBOM.Item(lMultilevelBom).Instructions.Item("Number High").Value
                                    End If
                                    If Not Common.Windows.Item(lWindow).MultiLevelBOM.Item(lMultilevelBom).Instructions.Item("Second Bar Size") Is Nothing Then
                                        If Common.Windows.Item(lWindow).MultiLevelBOM.Item(lMultilevelBom).Instructions.Item("Second Bar Size").Value = "None" Then
                                            'Decoupling condition code...
                                        Else 'Mixed bar size...
                                            BarSizeSecondaryValue = Common.Windows.Item(lWindow).MultiLevelBOM.Item(lMultilevelBom).Instructions.Item("Second Bar Size").Value
                                        End If
                                    End If
                                    With UnitSpecialsDescriptionInstruction
                                        .Value += "-" & GrillePatternValue
                                        If GrilleNumberWideValue.Length > 0 Then
                                            .Value += " " & GrilleNumberWideValue & "W"
                                        End If
                                        If GrilleNumberHighValue.Length > 0 Then
                                            .Value += "x" & GrilleNumberHighValue & "H, "
                                        End If
                                        If BarSizeSecondaryValue.Length > 0 Then
                                            .Value += "Mixed " & BarSizeValue & "-" & BarSizeSecondaryValue & " Bars"
                                        Else
                                            ' Example: pattern P, 3 wide, no high count and bar B
                                            ' give -P 3W B Bars.
                                            .Value += " " & BarSizeValue & " Bars"
                                        End If
                                    End With
                                End If
                            End With
                        End If
                        'Oversize Door Burden
                        Dim gAccessoryValue As String = GetQuestionCurrentBackEndValue(Common.Windows.Item(0).ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True, "")
                        ' Both accessory answers are read from the wrapping of the first window in
                        ' the common, whatever window is being processed. Only the exact answer
                        ' Yes adds the accessory fragments, which stack after any PDL fragments,
                        ' giving for example PDL-Apply Exterior Accessory.
                        PDL_ApplyExteriorAccessory = GetQuestionCurrentBackEndValue(Common.Windows.Item(0).ParentWrapping, "Casing-Jambs-Trim", "Apply Exterior Casing/Accessories", True, "")

                        If PDL_ApplyExteriorAccessory = "Yes" Then
                            With UnitSpecialsCategoryInstruction
                                .Value += "-Apply Exterior Accessory"
                            End With

                            With UnitSpecialsDescriptionInstruction
                                .Value += "-" & gAccessoryValue
                            End With
                        End If

                    End If
                    ' If the door branch set nothing, or the unit was neither radius, geometric
                    ' nor one of the listed doors, no Unit instruction is added.
                    If UnitSpecialsCategoryInstruction.Value <> "" Then
                        If UnitSpecialsCategoryInstruction.Value.StartsWith("-") Then
                            UnitSpecialsCategoryInstruction.Value = UnitSpecialsCategoryInstruction.Value.Substring(1, UnitSpecialsCategoryInstruction.Value.Length - 1)
                        End If
                        Common.Windows.Item(lWindow).MultiLevelBOM.Item(lMultilevelBom).Instructions.Add(UnitSpecialsCategoryInstruction)
                        If UnitSpecialsDescriptionInstruction.Value <> "" Then
                            If UnitSpecialsDescriptionInstruction.Value.StartsWith("-") Then
                                UnitSpecialsDescriptionInstruction.Value = UnitSpecialsDescriptionInstruction.Value.Substring(1, UnitSpecialsDescriptionInstruction.Value.Length - 1)
                            End If
                            Common.Windows.Item(lWindow).MultiLevelBOM.Item(lMultilevelBom).Instructions.Add(UnitSpecialsDescriptionInstruction)
                        End If
                    End If
                End If
            Next
        Next

        'Add Specials Category item to all mull wrapping components
        'that contain a "Wood Mull Reinforcement" part...
        For lUnitMullCompBom As Integer = 0 To Common.MultiLevelBOM.Count - 1
            ' Top-level BOMs of the common are matched by exact name; a mull components BOM and a
            ' bow/bay accessories BOM are each handled independently in the same pass.
            Dim gTestName As String = Common.MultiLevelBOM.Item(lUnitMullCompBom).Name
            If gTestName = "Mull Components" Then

                For Each gReinforcementAssembly As MultilevelBom In Common.MultiLevelBOM.Item(lUnitMullCompBom)
                    ' The flag ensures a single Specials Category per assembly even when several
                    ' of its parts match.
                    Dim bAddSpecsCatItem As Boolean = False
                    'Does this assembly contain a "Reinforcement"part?  If it does then we will want to code this assembly
                    For Each aPart As MultilevelBomPart In gReinforcementAssembly.Parts
                        ' The match is a case-sensitive substring test on the part description.
                        If aPart.Description.Contains("Wood Mull Reinforcement") = True Then
                            bAddSpecsCatItem = True
                        End If
                    Next
                    If bAddSpecsCatItem Then
                        ' The category text is fixed, and no Specials Description is added for
                        ' mull reinforcement.
                        Dim aSpecCatItem As MultilevelBomInstruction = New MultilevelBomInstruction("Specials Category", "Wood Mull Reinforcements")
                        gReinforcementAssembly.Instructions.Add(aSpecCatItem)
                    End If
                Next
            End If


            'Provide all bow/bay accessories with specials category/description
            'text...
            If gTestName = "Bow/Bay Accessories" Then
                ' These instructions go on the accessories BOM itself, not on its children.
                Dim aSpecCatItem As MultilevelBomInstruction = New MultilevelBomInstruction("Specials Category", "Bow/Bay")
                Dim aSpecDescItem As MultilevelBomInstruction = New MultilevelBomInstruction("Specials Description", "")

                Dim deflectionAngle As String = ""
                If Not Common.WindowSets(0).Dimensions.Item("Angle Of Deflection") Is Nothing Then
                    If Not Common.WindowSets(0).Dimensions.Item("Angle Of Deflection").CurrentAnswer Is Nothing Then
                        deflectionAngle = Common.WindowSets(0).Dimensions.Item("Angle Of Deflection").CurrentAnswer.DisplayName.ToString
                        ' The value is set directly with no leading dash, so no stripping step is
                        ' needed here.
                        aSpecDescItem.Value = deflectionAngle & " Degrees"
                    End If
                End If
                Common.MultiLevelBOM.Item(lUnitMullCompBom).Instructions.Add(aSpecCatItem)
                ' The description is added even when the angle is missing, in which case its value
                ' stays empty.
                Common.MultiLevelBOM.Item(lUnitMullCompBom).Instructions.Add(aSpecDescItem)
            End If

        Next

    End Sub

    ''' <summary>
    ''' Builds the 1034M saw parts list value from the part's Profile instruction plus an assembly
    ''' label. Sash assemblies are labelled Sash, and every other assembly defaults to Frame; only
    ''' the one named exactly Frame also appends the part type. For example, Profile X on a Frame
    ''' part with part type Head gives X - Frame Head. The Profile instruction is read without a
    ''' Nothing check, so it must be present on the part.
    ''' </summary>
    Private Sub Add_1034M_CasementSawPartsListInstruction(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal oPart As MultilevelBomPart)
        Dim gAssemblyName As String = " - Frame"
        If oAssembly.Name.Contains("Sash") Then
            gAssemblyName = " - Sash"
        End If
        If oAssembly.Name = "Frame" And Not oPart.Instructions.Item("Part Type") Is Nothing Then
            gAssemblyName += " " & GetInstructionValues(oPart.Instructions.Item("Part Type"))
        End If

        Dim SawPartsListInstruction As MultilevelBomInstruction = New MultilevelBomInstruction("1034M - Casement Saw Parts List", "")
        SawPartsListInstruction.Value = oPart.Instructions.Item("Profile").Value & gAssemblyName
        oPart.Instructions.Add(SawPartsListInstruction)
    End Sub

    ''' <summary>
    ''' Adds the 1030M frame fabbing parts list instruction, skipping transom, studio and picture
    ''' product names. The value is Head/Sill for a Horizontal orientation and Jamb for any other
    ''' orientation value; when there is no orientation instruction, the instruction is still added
    ''' with an empty value.
    ''' </summary>
    Private Sub Add_1030M_CasementFrameFabbingPartsListInstruction(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal oPart As MultilevelBomPart)

        Dim gProductName As String = CustomString("ReturnWindowProductName", Nothing, oWindow)
        If gProductName.Contains("Transom") Or gProductName.Contains("Studio") Or gProductName.Contains("Picture") Then
            Exit Sub
        End If

        Dim FrameFabbingPartsListInstruction As MultilevelBomInstruction = New MultilevelBomInstruction("1030M - Casement Frame Fabbing Parts List", "")
        If Not oPart.Instructions.Item("Part Orientation") Is Nothing Then
            If oPart.Instructions.Item("Part Orientation").Value = "Horizontal" Then
                FrameFabbingPartsListInstruction.Value = "Head/Sill"
            Else '"Vertical"
                FrameFabbingPartsListInstruction.Value = "Jamb"
            End If
        End If
        oPart.Instructions.Add(FrameFabbingPartsListInstruction)
    End Sub

    ''' <summary>
    ''' Adds the 1276M frame fabbing schedule, labelled Frame, plus a Hinging instruction unless the
    ''' assembly already has one, so an existing hinge value is never overwritten. Direct set
    ''' product names get neither.
    ''' </summary>
    Private Sub Add_1276M_CasementFrameFabbingSchedule(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)

        'Prevent writing out instruction of 1276M
        'on direct set units...
        Dim Unitbom As MultilevelBom = oWindow.MultiLevelBOM.Item(0)
        Dim gProductName As String = CustomString("ReturnWindowProductName", Nothing, oWindow)
        If gProductName.Contains("Direct Set") Then
            Exit Sub
        End If

        Dim FrameCasementFabbingScheduleInstruction As MultilevelBomInstruction
        Dim gProductSequenceCodeFrame As String = CustomString("ReturnProductSequenceCodeFrame", oWindow.ParentCommon, oWindow)
        Dim gHingeType As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")

        ' A missing hinge answer on a picture or studio unit becomes Stationary; for other units
        ' the Hinging instruction is created with the empty or missing answer.
        If gHingeType Is Nothing Or gHingeType = "" Then
            'Studio and picture units that lack a hinging type
            'are stationary...
            If gProductName.Contains("Picture") Or gProductName.Contains("Studio") Then
                gHingeType = "Stationary"
            End If
        End If

        Dim gLabel As String = "Frame"
        FrameCasementFabbingScheduleInstruction = New MultilevelBomInstruction("1276M - Casement Frame Fabbing Schedule", gLabel)
        Dim HingeInstruction As MultilevelBomInstruction = New MultilevelBomInstruction("Hinging", gHingeType)

        oAssembly.Instructions.Add(FrameCasementFabbingScheduleInstruction)
        If oAssembly.Instructions.Item("Hinging") Is Nothing Then
            oAssembly.Instructions.Add(HingeInstruction)
        End If
    End Sub

    ''' <summary>
    ''' Adds the 1039M sub assembly schedule to the assembly, then may add unit-level Applied
    ''' Accessories and Applied Jambs instructions and a glazing note. Component part kits get none
    ''' of these, since the exit comes before the schedule is added.
    ''' </summary>
    Private Sub Add_1039M_CasementSubAssemblyScheduleInstruction(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)

        'Prevent writing out casement subassembly
        'text on component parts...
        Dim gUnitType As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True, "")
        If gUnitType = "Component Part Kit" Then
            Exit Sub
        End If


        '===1039M Subassembly
        Dim SubAssemblyScheduleInstruction As MultilevelBomInstruction = New MultilevelBomInstruction("1039M - Casement Sub Assembly Schedule", "Casement Line")
        oAssembly.Instructions.Add(SubAssemblyScheduleInstruction)

        Dim WrapCapAppliedValue As String = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True, "")
        Dim ApplyExteriorCasingValue As String = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Apply Exterior Casing/Accessories", True, "")
        Dim JambsAppliedValue As String = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Jambs Applied", True, "")

        ' This variable holds the product tree name, which drives the bow/bay and
        ' transom/picture/studio tests that follow.
        Dim gProductSequenceCodeFrame As String = CustomString("ReturnProductTreeName", Nothing, oWindow)

        '"J" channels are no longer added at the unit level.
        If ApplyExteriorCasingValue = "Yes" And Not WrapCapAppliedValue = """J"" Channel" Then
            ' One instruction object is added to every BOM level named Unit, so all of them share
            ' the same instance. The J channel casing answer is excluded even when exterior casing
            ' is applied.
            Dim AppliedAccessoriesInstruction As MultilevelBomInstruction = New MultilevelBomInstruction("Applied Accessories", "")
            AppliedAccessoriesInstruction.Value = WrapCapAppliedValue
            For Each aBom As MultilevelBom In oWindow.MultiLevelBOM
                If aBom.Name = "Unit" Then
                    aBom.Instructions.Add(AppliedAccessoriesInstruction)
                End If
            Next
        End If

        ' Extension jambs are flagged only when jambs are applied and the tree name contains
        ' neither Bow nor Bay.
        If JambsAppliedValue = "Yes" And Not (gProductSequenceCodeFrame.Contains("Bow") Or gProductSequenceCodeFrame.Contains("Bay")) Then
            Dim AppliedJambsInstruction As MultilevelBomInstruction = New MultilevelBomInstruction("Applied Jambs", "")
            AppliedJambsInstruction.Value = "Extension Jambs"
            For Each aBom As MultilevelBom In oWindow.MultiLevelBOM
                If aBom.Name = "Unit" Then
                    aBom.Instructions.Add(AppliedJambsInstruction)
                End If
            Next
        End If

        'Provide information to the windquest coder only,
        'on windquest transom, picture and studio units...
        If oWindow.SeriesName = "Windquest Series" And (gProductSequenceCodeFrame.Contains("Transom") Or gProductSequenceCodeFrame.Contains("Picture") Or gProductSequenceCodeFrame.Contains("Studio")) Then
            ' The scan stops at the first sub unit whose glass type starts with the tested prefix;
            ' a window with no sub units never sets the flag.
            Dim bFoundLamianted46GlassUnit As Boolean = False
            For Each gSubUnit As AWindow In oWindow.SubUnits
                Dim gGlassTypeValue As String = GetQuestionCurrentBackEndValue(gSubUnit, "Glass", "Glass Type", True, "")
                If gGlassTypeValue.StartsWith("Lami46") Then
                    bFoundLamianted46GlassUnit = True
                    Exit For
                End If
            Next

            'Does the window contain a lamianted glass selection?  If so,
            'write out additional 1039M subassembly note on windquest 
            'studio and picture units only...
            If bFoundLamianted46GlassUnit And oAssembly.Instructions.Item("Oversized Glazing Description") Is Nothing Then
                ' The Nothing check keeps a single glazing description on the assembly if one was
                ' already present.
                AddNewAssemblyInstruction(oAssembly, "Oversized Glazing Description", "MAXIM")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Adds the 1036M welding schedule to each child of the assembly whose name contains Frame or
    ''' Sash; oversized vinyl units get none.
    ''' </summary>
    Private Sub Add_1036M_CasementWeldingScheduleInstruction(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)
        'Oversized vinyl units get no welding schedule.
        Dim bOversizedVinylUnit As Boolean = CheckIfOversizedVinylUnit(oWindow)

        If bOversizedVinylUnit Then
            Exit Sub
        End If


        For Each aPartAssembly As MultilevelBom In oAssembly

            ' The default for every child is Both, unless the parent's product sequence starts
            ' with the tested prefix.
            Dim FramesToWeld As String = "Both"

            'Code one frame per
            'W350 unit just as 2.0 does...
            If oAssembly.Instructions.Item("Product Sequence") IsNot Nothing Then
                ' This reads the parent assembly's Product Sequence on each pass, so it gives the
                ' same answer for every child. When it passes, the value becomes the child's own
                ' name, or Sash for any sash: a child named Frame gets Frame, and one named Top
                ' Sash gets Sash.
                If oAssembly.Instructions.Item("Product Sequence").Value.StartsWith("W350") Then
                    'Code unit to have one frame part per unit...
                    FramesToWeld = aPartAssembly.Name
                    If aPartAssembly.Name.Contains("Sash") Then
                        FramesToWeld = "Sash"
                    End If
                End If
            End If

            ' Children matching neither word are skipped, even though a FramesToWeld value was
            ' worked out for them.
            If aPartAssembly.Name.Contains("Frame") Or aPartAssembly.Name.Contains("Sash") Then
                Dim WeldingScheduleInstruction As MultilevelBomInstruction = New MultilevelBomInstruction("1036M - Casement Welding Schedule", FramesToWeld)
                aPartAssembly.Instructions.Add(WeldingScheduleInstruction)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Adds the 1044M sash hardware schedule to sash assemblies only, after a run of early exits.
    ''' It skips glass-only units, stand-alone component parts glass, windows with no BOM levels,
    ''' non-sash assemblies, hinge type S, and a first BOM level that lacks Product Sequence.
    ''' </summary>
    Private Sub Add_1044M_CasementSashHardwareScheduleInstruction(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)

        'Subunit information is added per unit
        'opposed to once per window set...
        Dim gUnitType As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True, "")
        'Unit type checks below...
        If gUnitType = "Glass Only" Then
            Exit Sub
        End If
        If CC_IsStandAloneComponentPartsGlass(oWindow) Then
            Exit Sub
        End If
        Dim gHingeType As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")
        Dim gHasHardwareSetting As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "With Hardware", True, "")
        ' This check must stay before the Item(0) read further down, which would otherwise index
        ' an empty collection.
        If oWindow.MultiLevelBOM.Count = 0 Then
            Exit Sub
        End If


        If Not oAssembly.Name.Contains("Sash") Then
            Exit Sub
        End If

        'Prevent hardware schedule from being added
        'to stationary sashes...
        If gHingeType = "S" Then
            Exit Sub
        End If

        Dim Unitbom As MultilevelBom = oWindow.MultiLevelBOM.Item(0)
        If Unitbom.Instructions.Item("Product Sequence") Is Nothing Then
            Exit Sub
        End If
        ' The schedule value is the product sequence of the first BOM level, taken as the unit,
        ' not of the sash assembly.
        Dim gProductSequenceCode As String = Unitbom.Instructions.Item("Product Sequence").Value

        'Add call to 1044M assembly instruction....
        Dim SashHardwareScheduleInstruction As MultilevelBomInstruction = New MultilevelBomInstruction("1044M - Casement Sash Hardware Schedule", gProductSequenceCode)
        oAssembly.Instructions.Add(SashHardwareScheduleInstruction)
        ' Any answer other than exactly Yes or No adds no Hardware Applied instruction; No gives
        ' No Hardware, and Yes gives Hardware Applied.
        If gHasHardwareSetting = "No" Or gHasHardwareSetting = "Yes" Then
            Dim HardwareAppliedInstruction As MultilevelBomInstruction = New MultilevelBomInstruction("Hardware Applied", "No Hardware")
            If gHasHardwareSetting = "Yes" Then
                HardwareAppliedInstruction.Value = "Hardware Applied"
            End If
            oAssembly.Instructions.Add(HardwareAppliedInstruction)
        End If
    End Sub

End Class
