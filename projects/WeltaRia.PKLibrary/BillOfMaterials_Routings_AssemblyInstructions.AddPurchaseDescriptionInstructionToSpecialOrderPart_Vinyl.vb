' Builds one comma-separated purchase description for a special-order part of a vinyl window or
' door assembly and attaches it to that part as a PurchaseDescription instruction. The part's ID
' picks one of several text layouts. Each layout pulls answers from the assembly through
' GetInstructionValueFromAssemblyInstruction, and also reads colors, casing choices, mulls and
' layout questions from the shared VSACommon data and the window. Every appended segment ends in
' ", ", so empty answers leave stacked separators; a closing tidy-up pass trims and collapses
' these before the instruction is added. When no layout applies, the text stays empty and no
' instruction is added.
Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits VSAPKLibrary

#Region "Assembly Instructions"
#Region "Special Order Parts"
    ''' <summary>
    ''' Common supplies the mull list, the first window's wrapping questions and the multilevel BOM
    ''' sections for casing. oWindow feeds the layout, hinging and color lookups. oAssembly is the
    ''' BOM whose assembly instructions provide most answers. The result is written only onto
    ''' oSpecialOrderPart. Common.Windows must hold at least one window, because several branches
    ''' read Common.Windows(0) directly, whatever oWindow is.
    ''' </summary>
    Private Sub AddPurchaseDescriptionInstructionToSpecialOrderPart_Vinyl(ByVal Common As VSACommon, _
                                                                     ByVal oWindow As AWindow, _
                                                                     ByVal oAssembly As CommonLibrary.MultilevelBom, _
                                                                     ByVal oSpecialOrderPart As CommonLibrary.MultilevelBomPart)
        ' Accumulator for the whole description. Segments are appended in a fixed order, and
        ' nearly all end with ", ". An answer that comes back empty therefore produces ", , ",
        ' which the tidy-up at the end collapses.
        Dim sFusionPurchaseDescription As String = ""
        ' Scratch value reused throughout for whichever single question the next condition tests,
        ' such as frame assembly, model, glass or screen. It is also reused as the interim color
        ' string, so it holds no meaning between steps.
        Dim sGridLocation As String = ""
        Dim sExteriorAccessories As String
        Dim sInteriorAccessories As String
        Dim sFinalFrameExteriorColor As String
        Dim sInteriorColorDescription As String
        Dim sFinalFrameInteriorColor As String
        Dim sFinalSashExteriorColor As String
        Dim sGlass As String
        Dim sOtherGlass As String

        Dim sExtensionJambSpecies As String

        ' The ID is matched against exact literals. An ID that matches none of the listed groups
        ' falls into Case Else, which writes text only when the part carries a particular
        ' purchased-from instruction.
        Select Case oSpecialOrderPart.ID
            Case "DoorUnit-Energi", "DoorComponent-Energi", "Hardware-Energi"
                ' In this door and hardware group, most fields are written unconditionally with
                ' fixed labels, even when the answer is empty. For example, an empty Performance
                ' answer gives "Callout: X, , Door, ", which the tidy-up later reduces to
                ' "Callout: X, Door".
                sFusionPurchaseDescription &= "Callout: " & GetInstructionValueFromAssemblyInstruction("Product Code", oAssembly) & ", "
                sFusionPurchaseDescription &= GetInstructionValueFromAssemblyInstruction("Performance", oAssembly) & ", "
                sFusionPurchaseDescription &= GetInstructionValueFromAssemblyInstruction("Unit Type", oAssembly) & ", "
                sFusionPurchaseDescription &= GetInstructionValueFromAssemblyInstruction("Model", oAssembly) & ", "
                sFusionPurchaseDescription &= GetInstructionValueFromAssemblyInstruction("Hinging", oAssembly) & ", "
                sGridLocation = GetInstructionValueFromAssemblyInstruction("Frame Assembly", oAssembly)
                ' Any Frame Assembly answer containing "Setup" counts as assembled. Every other
                ' answer, including an empty one, is reported as knocked down.
                If sGridLocation.Contains("Setup") Then
                    sFusionPurchaseDescription &= "Frame Assembled, "
                Else
                    sFusionPurchaseDescription &= "Frame Knocked Down, "
                End If
                sFusionPurchaseDescription &= GetInstructionValueFromAssemblyInstruction("Exterior Color", oAssembly) & ", "
                sFusionPurchaseDescription &= "Jamb Depth " & GetInstructionValueFromAssemblyInstruction("Overall Jamb Depth (Fractional Inches)", oAssembly) & ", "
                sGridLocation = GetInstructionValueFromAssemblyInstruction("Prep for Installation", oAssembly)
                ' Only an exact "Yes" adds the installation-prep text. Values such as "yes" or "Y"
                ' are ignored.
                If sGridLocation = "Yes" Then
                    sFusionPurchaseDescription &= "Prep for Installation, "
                    sGridLocation &= "-" & GetInstructionValueFromAssemblyInstruction("Replacement Prep", oAssembly)
                End If
                sFusionPurchaseDescription &= "Frame Size: " & GetInstructionValueFromAssemblyInstruction("Overall Frame Width (Fractional Inches)", oAssembly) & " x "
                sFusionPurchaseDescription &= GetInstructionValueFromAssemblyInstruction("Overall Frame Height (Fractional Inches)", oAssembly) & ", "
                sFusionPurchaseDescription &= "Rough Opening: " & GetInstructionValueFromAssemblyInstruction("Overall Rough Opening Width (Fractional Inches)", oAssembly) & " x "
                sFusionPurchaseDescription &= GetInstructionValueFromAssemblyInstruction("Overall Rough Opening Height (Fractional Inches)", oAssembly) & ", "
                sFusionPurchaseDescription &= "Unit Dimension: " & GetInstructionValueFromAssemblyInstruction("Overall Unit Dimension Width (Fractional Inches)", oAssembly) & " x "
                sFusionPurchaseDescription &= GetInstructionValueFromAssemblyInstruction("Overall Unit Dimension Height (Fractional Inches)", oAssembly) & ", "
                sGridLocation = GetInstructionValueFromAssemblyInstruction("Glazing Bead", oAssembly)

                ' The glazing bead text is included only when its answer contains "Included". Note
                ' that this segment is appended without a trailing ", ", unlike the surrounding
                ' segments.
                If sGridLocation.Contains("Included") Then
                    sFusionPurchaseDescription &= "Glass: "
                    sFusionPurchaseDescription &= "Glazing Bead " & sGridLocation
                End If
                sFusionPurchaseDescription &= "Hardware: "
                sFusionPurchaseDescription &= GetInstructionValueFromAssemblyInstruction("Door Hardware", oAssembly) & ", "
                sFusionPurchaseDescription &= GetInstructionValueFromAssemblyInstruction("Hardware Color", oAssembly) & ", "

                sGridLocation = GetInstructionValueFromAssemblyInstruction("Coastal Hardware", oAssembly)
                If sGridLocation = "Yes" Then
                    sFusionPurchaseDescription &= "Coastal Hardware, "
                End If
                sFusionPurchaseDescription &= "Screen: "
                sFusionPurchaseDescription &= GetInstructionValueFromAssemblyInstruction("Screen", oAssembly) & ", "
                sFusionPurchaseDescription &= GetInstructionValueFromAssemblyInstruction("Screen Color", oAssembly) & ", "
                sFusionPurchaseDescription &= GetInstructionValueFromAssemblyInstruction("Mesh Type", oAssembly) & " Mesh, "
                sFusionPurchaseDescription &= "Accessories: "
                ' Accessories come from the first window's parent wrapping, not from oWindow. The
                ' exterior value is always written, even when empty.
                sExteriorAccessories = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True)
                sFusionPurchaseDescription &= sExteriorAccessories & ", "
                sInteriorAccessories = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Interior Casing/Accessories", True)
                ' Interior accessories are skipped when the answer is exactly "None" or empty.
                ' Because plain And is used, both tests are evaluated.
                If (Not sInteriorAccessories = "None" And sInteriorAccessories.Length > 0) Then
                    sFusionPurchaseDescription &= sInteriorAccessories & ", "
                End If
            ' This group covers window, glass, no-glass and door/hardware IDs. Within it, the
            ' checks on "Door" and "Hardware" prefixes split window-style content (frame profile
            ' and hinging) from door-style content (panels, operation and door hardware).
            Case "WindowUnit-Fentech", "WindowComponent-Fentech", "Glass-Fentech", "DoorUnit-Fentech", "DoorComponent-Fentech", "Hardware-Fentech",
                "NoGlassWindowUnit-Fentech"
                sFusionPurchaseDescription &= "Callout: " & GetInstructionValueFromAssemblyInstruction("Product Code", oAssembly) & ", "
                sFusionPurchaseDescription &= GetInstructionValueFromAssemblyInstruction("Shape Name", oAssembly) & ", "
                sGridLocation = GetInstructionValueFromAssemblyInstruction("Unit Type", oAssembly)
                ' A "Complete Unit" answer is left out as the default. Any other unit type,
                ' including an empty one, is listed.
                If sGridLocation <> "Complete Unit" Then
                    sFusionPurchaseDescription &= sGridLocation & ", "
                End If
                ' Window, glass and no-glass IDs do not start with "Door" or "Hardware", so they
                ' take this frame-profile path. Door and hardware IDs go to the panel and
                ' operation path instead.
                If Not oSpecialOrderPart.ID.StartsWith("Door") And Not oSpecialOrderPart.ID.StartsWith("Hardware") Then
                    Dim sFrameProfile As String = ""
                    Dim sLayoutHinging As String = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True)
                    ' Sliding-door sidelites and transoms of the checked kinds, plus sliding doors
                    ' whose Unit Hinging back-end value is "SDLT", get a fixed profile literal.
                    ' All other units ask GetFrameProfileForSpecialOrderVinylWindow for the
                    ' profile, using the window and assembly.
                    If (CSSharedFunctions.CC_IsTeutonicSlidingDoorSidelite(oWindow) Or CSSharedFunctions.CC_IsTeutonicSlidingDoorTransom(oWindow) _
                    Or (CSSharedFunctions.CC_IsFSCSlidingDoor(oWindow) AndAlso sLayoutHinging = "SDLT") _
                    Or CSSharedFunctions.CC_IsFSCSlidingDoorTransom(oWindow)) Then

                        sFrameProfile = "Profile: MW063, "
                    Else
                        sFrameProfile = "Profile: " & GetFrameProfileForSpecialOrderVinylWindow(oWindow, oAssembly) & ", "
                    End If
                    If sFrameProfile.Length > 0 Then
                        sFusionPurchaseDescription &= sFrameProfile
                    End If
                Else
                    ' The panel count is added only when answered. Operation and door hinging are
                    ' always written, so an empty answer leaves a separator to collapse later.
                    sGridLocation = GetInstructionValueFromAssemblyInstruction("Number of Panels Wide", oAssembly)
                    If sGridLocation.Length > 0 Then
                        sFusionPurchaseDescription &= sGridLocation & " Panels Wide, "
                    End If
                    sFusionPurchaseDescription &= GetInstructionValueFromAssemblyInstruction("Operation", oAssembly) & ", "
                    sFusionPurchaseDescription &= GetInstructionValueFromAssemblyInstruction("Hinging (As Door Pulls Towards You)", oAssembly) & ", "
                End If
                ' Frame colors come from the window's species/finish lookup, not from the
                ' assembly. Color gives the exterior and interior finish, and BaseColor is taken
                ' from the exterior lookup.
                sFinalFrameExteriorColor = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True).Color
                sFinalFrameInteriorColor = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior", True).Color
                sInteriorColorDescription = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True).BaseColor
                sGridLocation = ""
                ' Builds one color segment. If the exterior is "None", only the base color is
                ' used. Otherwise, for example, exterior "Black", base "White" and interior "Tan"
                ' give "Black | White | Tan".
                If sFinalFrameExteriorColor = "None" Then
                    sGridLocation = sInteriorColorDescription
                ElseIf sFinalFrameExteriorColor <> "" Or sFinalFrameInteriorColor <> "None" Then
                    sGridLocation = sFinalFrameExteriorColor & " | " & sInteriorColorDescription & " | " & sFinalFrameInteriorColor
                Else
                    sGridLocation = sFinalFrameExteriorColor & " | " & sInteriorColorDescription
                End If
                ' The composed color string replaces the base-color value. It is appended only
                ' when non-empty.
                sInteriorColorDescription = sGridLocation

                If sInteriorColorDescription <> "" Then
                    sFusionPurchaseDescription &= sInteriorColorDescription & ", "
                End If
                sGridLocation = GetInstructionValueFromAssemblyInstruction("Performance", oAssembly)
                ' "Standard Performance" is treated as the default and omitted. Any other answer
                ' is listed.
                If sGridLocation <> "Standard Performance" Then
                    sFusionPurchaseDescription &= sGridLocation & ", "
                End If

                ' At most one "Mull Unit" marker is added, at the first fixed or moving mull in
                ' Common.Mulls. Exit For keeps a unit with several mulls from repeating it. Other
                ' mull types never trigger it.
                If Common.Mulls.Count > 0 Then
                    For Each oMull As Mull In Common.Mulls
                        If oMull.MullType = MullTypes.FixedMull Or oMull.MullType = MullTypes.MovingMull Then
                            sFusionPurchaseDescription &= "Mull Unit, "
                            Exit For
                        End If
                    Next
                End If
                sGridLocation = GetInstructionValueFromAssemblyInstruction("Model", oAssembly)
                ' "New Construction" is omitted as the default model. Any other model answer,
                ' including an empty one, is written.
                If sGridLocation <> "New Construction" Then
                    sFusionPurchaseDescription &= sGridLocation & ", "
                End If
                sFusionPurchaseDescription &= GetInstructionValueFromAssemblyInstruction("Exterior Color", oAssembly) & ", "
                sGridLocation = GetInstructionValueFromAssemblyInstruction("Interior Color", oAssembly)
                If sGridLocation.Length > 0 Then
                    sFusionPurchaseDescription &= sGridLocation & ", "
                End If
                ' Jamb depth is added only for the exact door-unit ID of this group. Door
                ' components and hardware do not get it.
                If oSpecialOrderPart.ID = "DoorUnit-Fentech" Then
                    sFusionPurchaseDescription &= "Jamb Depth " & GetInstructionValueFromAssemblyInstruction("Overall Jamb Depth (Fractional Inches)", oAssembly) & ", "
                End If
                sGridLocation = GetInstructionValueFromAssemblyInstruction("Replacement Prep", oAssembly)
                ' Any Replacement Prep answer containing "Remove Fin" adds the marker. The rest of
                ' that answer is not copied.
                If sGridLocation.Contains("Remove Fin") Then
                    sFusionPurchaseDescription &= "Remove Fin, "
                End If
                sGridLocation = GetInstructionValueFromAssemblyInstruction("Inverted Unit", oAssembly)

                If sGridLocation = "Yes" Then
                    sFusionPurchaseDescription &= "Inverted Unit, "
                End If
                ' Hinging is written here only for non-door, non-hardware IDs. Door IDs already
                ' received their hinging through the door-pull question earlier.
                If Not oSpecialOrderPart.ID.StartsWith("Door") And Not oSpecialOrderPart.ID.StartsWith("Hardware") Then

                    sFusionPurchaseDescription &= GetInstructionValueFromAssemblyInstruction("Hinging", oAssembly) & ", "
                End If

                ' Frame width and height are always written as "W x H". Radius and short side
                ' appear only for shapes whose answers are non-empty.
                sFusionPurchaseDescription &= "Frame Size: " & GetInstructionValueFromAssemblyInstruction("Overall Frame Width (Fractional Inches)", oAssembly) & " x "
                sFusionPurchaseDescription &= GetInstructionValueFromAssemblyInstruction("Overall Frame Height (Fractional Inches)", oAssembly) & ", "
                sGridLocation = GetInstructionValueFromAssemblyInstruction("Frame Radius (Fractional Inches)", oAssembly)
                If sGridLocation.Length > 0 Then
                    sFusionPurchaseDescription &= "Frame Radius: " & sGridLocation & ", "
                End If
                sGridLocation = GetInstructionValueFromAssemblyInstruction("Individual Frame Short Side (Fractional Inches)", oAssembly)
                If sGridLocation.Length > 0 Then
                    sFusionPurchaseDescription &= "Frame Short Side: " & sGridLocation & ", "
                End If
                sGridLocation = GetInstructionValueFromAssemblyInstruction("Glass Thickness", oAssembly)
                If sGridLocation.Length > 0 Then
                    sFusionPurchaseDescription &= sGridLocation & ", "
                End If
                ' An answer containing "Solar" is rewritten into a short code chosen by which
                ' named solar variant it contains. A solar answer that matches no listed variant
                ' falls to the final default code. "Other" is replaced by the free-text Other
                ' Glass answer, and any other answer passes through unchanged.
                sGlass = GetInstructionValueFromAssemblyInstruction("Glass", oAssembly)
                sOtherGlass = GetInstructionValueFromAssemblyInstruction("Glass", oAssembly)
                If sGlass.Contains("Solar") Then
                    ' Here the coded string is appended directly, and the original sGlass is still
                    ' appended afterwards.
                    If sOtherGlass = "Triple Glazed" Then
                        If sGlass.Contains("Solar Gain") Then
                            sFusionPurchaseDescription &= " E180/E180"
                        ElseIf sGlass.Contains("Solar Advanced Control") Then
                            sFusionPurchaseDescription &= " E340/E180"
                        ElseIf sGlass.Contains("Solar Increased Control") Then
                            sFusionPurchaseDescription &= " E452/E180"
                        ElseIf sGlass.Contains("Solar Control") Then
                            sFusionPurchaseDescription &= " E366/E180"
                        Else
                            sFusionPurchaseDescription &= " E270/E180"
                        End If
                    ElseIf sGlass.Contains("ThermaPlus") Then
                        If sGlass.Contains("Solar Gain") Then
                            sGlass = "E180 with ThermaPlus"
                        ElseIf sGlass.Contains("Solar Advanced Control") Then
                            sGlass = "E340 with ThermaPlus"
                        ElseIf sGlass.Contains("Solar Increased Control") Then
                            sGlass = "E452 with ThermaPlus"
                        ElseIf sGlass.Contains("Solar Control") Then
                            sGlass = "E366 with ThermaPlus"
                        Else
                            sGlass = "E270 with ThermaPlus"
                        End If
                    Else
                        If sGlass.Contains("Solar Gain") Then
                            sGlass = "E180"
                        ElseIf sGlass.Contains("Solar Advanced Control") Then
                            sGlass = "E340"
                        ElseIf sGlass.Contains("Solar Increased Control") Then
                            sGlass = "E452"
                        ElseIf sGlass.Contains("Solar Control") Then
                            sGlass = "E366"
                        Else
                            sGlass = "E270"
                        End If
                    End If
                ElseIf sGlass = "Other" Then
                    sGlass = GetInstructionValueFromAssemblyInstruction("Other Glass", oAssembly)
                End If
                ' Whichever glass text was chosen above is written here. An empty Glass answer
                ' leaves only a separator.
                sFusionPurchaseDescription &= sGlass & ", "
                sFusionPurchaseDescription &= GetInstructionValueFromAssemblyInstruction("Glass Spacer", oAssembly) & " Spacer, "
                sGridLocation = GetInstructionValueFromAssemblyInstruction("High Altitude", oAssembly)
                If sGridLocation = "Yes" Then
                    sFusionPurchaseDescription &= "High Altitude, "
                End If
                sFusionPurchaseDescription &= GetInstructionValueFromAssemblyInstruction("Glass Preserve / Neat+ Coating", oAssembly) & ", "
                sGridLocation = GetInstructionValueFromAssemblyInstruction("Glazing Bead", oAssembly)

                If sGridLocation.Contains("Included") Then
                    sFusionPurchaseDescription &= "Glazing Bead " & sGridLocation
                End If
                sFusionPurchaseDescription &= GetInstructionValueFromAssemblyInstruction("Glass Type", oAssembly) & ", "
                sGridLocation = GetInstructionValueFromAssemblyInstruction("Obscure / Opaque Glass", oAssembly)
                ' The obscure or opaque text is added only when it is non-empty and not "None".
                ' The glass pattern is looked up only in that case, so a pattern answer without
                ' obscure glass is dropped.
                If sGridLocation.Length > 0 And Not sGridLocation = "None" Then
                    sFusionPurchaseDescription &= sGridLocation & ", "
                    sGridLocation = GetInstructionValueFromAssemblyInstruction("Glass Pattern", oAssembly)
                    If sGridLocation.Length > 0 Then
                        sFusionPurchaseDescription &= sGridLocation & ", "
                    End If
                End If

                sGridLocation = GetInstructionValueFromAssemblyInstruction("Tempered", oAssembly)
                If sGridLocation = "Yes" Then
                    sFusionPurchaseDescription &= "Tempered, "
                End If
                sGridLocation = GetInstructionValueFromAssemblyInstruction("Divided Lites", oAssembly)
                ' Any Divided Lites answer other than exactly "None", including an empty one,
                ' writes the "Lite Divisions" label. Bar color, internal spacers and grille
                ' pattern are nested under a non-empty bar size, so without a bar size none of
                ' them appear.
                If Not sGridLocation = "None" Then
                    sFusionPurchaseDescription &= "Lite Divisions: "
                    sFusionPurchaseDescription &= sGridLocation & ", "
                    sGridLocation = GetInstructionValueFromAssemblyInstruction("Bar Size", oAssembly)
                    If sGridLocation.Length > 0 Then
                        sFusionPurchaseDescription &= "Bar Size: " & sGridLocation & ", "
                        sGridLocation = GetInstructionValueFromAssemblyInstruction("Grids In Airspace Bar Color", oAssembly)
                        If sGridLocation.Length > 0 Then
                            sFusionPurchaseDescription &= sGridLocation & ", "
                        End If
                        sGridLocation = GetInstructionValueFromAssemblyInstruction("Internal Spacers", oAssembly)
                        If sGridLocation.Length > 0 Then
                            sFusionPurchaseDescription &= sGridLocation & " Internal Spacers, "
                        End If
                        sGridLocation = GetInstructionValueFromAssemblyInstruction("Grille Pattern", oAssembly)
                        If sGridLocation.Length > 0 Then
                            sFusionPurchaseDescription &= sGridLocation & ", "
                        End If
                    End If
                End If

                ' The door hardware block is limited to the door-unit, door-component and hardware
                ' IDs of this group. All five hardware answers are written unconditionally.
                If oSpecialOrderPart.ID = "DoorUnit-Fentech" Or oSpecialOrderPart.ID = "DoorComponent-Fentech" Or oSpecialOrderPart.ID = "Hardware-Fentech" Then
                    sFusionPurchaseDescription &= "Hardware: "
                    sFusionPurchaseDescription &= GetInstructionValueFromAssemblyInstruction("Door Hardware", oAssembly) & ", "
                    sFusionPurchaseDescription &= GetInstructionValueFromAssemblyInstruction("Hardware Color", oAssembly) & ", "
                    sFusionPurchaseDescription &= GetInstructionValueFromAssemblyInstruction("Door Handle Type", oAssembly) & ", "
                    sFusionPurchaseDescription &= GetInstructionValueFromAssemblyInstruction("Door Strike Color", oAssembly) & ", "
                    sFusionPurchaseDescription &= GetInstructionValueFromAssemblyInstruction("Keyed Alike", oAssembly) & ", "
                End If

                ' Unlike the first group, the screen section here, label included, is skipped
                ' entirely when the Screen answer is empty.
                sGridLocation = GetInstructionValueFromAssemblyInstruction("Screen", oAssembly)
                If sGridLocation.Length > 0 Then
                    sFusionPurchaseDescription &= "Screen: "
                    sFusionPurchaseDescription &= GetInstructionValueFromAssemblyInstruction("Screen", oAssembly) & ", "
                    sFusionPurchaseDescription &= GetInstructionValueFromAssemblyInstruction("Screen Color", oAssembly) & ", "
                    sFusionPurchaseDescription &= GetInstructionValueFromAssemblyInstruction("Mesh Type", oAssembly) & " Mesh, "
                End If
                ' The color variable is reused to hold the first window's exterior casing answer.
                ' Empty or "No Casing" suppresses the whole accessories section.
                sFinalFrameExteriorColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True)
                If Not sFinalFrameExteriorColor = "" And Not sFinalFrameExteriorColor = "No Casing" Then
                    sFusionPurchaseDescription &= "Accessories: "

                    ' Only the first part whose description contains "Head" is paired with the
                    ' casing answer, giving text such as "Brick Mould-1234, ". If that BOM section
                    ' is missing, only the "Accessories: " label is written.
                    If Common.MultiLevelBOM("Exterior Casing/Accessories") IsNot Nothing Then
                        For Each oMlbPart As CommonLibrary.MultilevelBomPart In Common.MultiLevelBOM("Exterior Casing/Accessories").Parts
                            If oMlbPart.Description.Contains("Head") Then
                                sFusionPurchaseDescription &= sFinalFrameExteriorColor & "-" & oMlbPart.ID & ", "
                                Exit For
                            End If
                        Next
                    End If
                End If
                ' The interior casing answer is held in the sash-color variable. It is skipped
                ' when it is "None", empty, or contains "Profile". When written, it appears once
                ' on its own and again joined to the first "Head" part ID.
                sFinalSashExteriorColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Interior Casing/Accessories", True)
                If sFinalSashExteriorColor <> "None" And sFinalSashExteriorColor.Length > 0 And Not sFinalSashExteriorColor.Contains("Profile") Then
                    sFusionPurchaseDescription &= sFinalSashExteriorColor & ", "
                    If Common.MultiLevelBOM("Interior Casing/Accessories") IsNot Nothing Then
                        For Each oMlbPart As CommonLibrary.MultilevelBomPart In Common.MultiLevelBOM("Interior Casing/Accessories").Parts
                            If oMlbPart.Description.Contains("Head") Then
                                sFusionPurchaseDescription &= sFinalSashExteriorColor & "-" & oMlbPart.ID & ", "
                                Exit For
                            End If
                        Next
                    End If
                End If
            ' Plain assignment discards anything accumulated so far and starts this part's fixed
            ' wording. The optional values after it come from the part's own Instructions, not
            ' from the assembly, and each is added only when that instruction exists.
            Case "CustomAstragal"
                sFusionPurchaseDescription = "Non-Standard Length"
                sFusionPurchaseDescription &= ", Pine"
                sFusionPurchaseDescription &= ", Manufactured and Routed Per Drawing # LPD3-301 through LPD3-301C"
                If Not oSpecialOrderPart.Instructions("Cut Length (Fractional Inches)") Is Nothing Then
                    sFusionPurchaseDescription &= ", Cut To " & oSpecialOrderPart.Instructions("Cut Length (Fractional Inches)").Value
                End If
                If Not oSpecialOrderPart.Instructions("Color") Is Nothing Then
                    sFusionPurchaseDescription &= ", " & oSpecialOrderPart.Instructions("Color").Value
                End If
                If Not oSpecialOrderPart.Instructions("Interior Finish Color") Is Nothing Then
                    sFusionPurchaseDescription &= ", " & oSpecialOrderPart.Instructions("Interior Finish Color").Value
                End If
            Case "ExtensionJamb"
                sGridLocation = GetInstructionValueFromAssemblyInstruction("Overall Jamb Depth (Fractional Inches)", oAssembly)
                sExtensionJambSpecies = GetInstructionValueFromAssemblyInstruction("Jamb Species", oAssembly)
            Case Else
                ' This branch runs only for parts that carry the purchased-from instruction. Its
                ' value is written into the description, and parts without it end up with an empty
                ' description and no instruction.
                If Not oSpecialOrderPart.Instructions("Purchased from Bradedor") Is Nothing Then
                    ' Unit-level answers are read from oWAssembly, which is oAssembly itself when
                    ' that assembly is named "Unit". Otherwise it is the first BOM named "Unit" on
                    ' the first window. If none is found, oAssembly is kept.
                    Dim oWAssembly As CommonLibrary.MultilevelBom = oAssembly

                    If oAssembly.Name <> "Unit" Then
                        For Each oMLB As CommonLibrary.MultilevelBom In Common.Windows(0).MultiLevelBOM
                            If oMLB.Name = "Unit" Then
                                oWAssembly = oMLB
                                Exit For
                            End If
                        Next
                    End If
                    Dim bIsBOWBAY As Boolean = False

                    sFusionPurchaseDescription &= "Callout: " & GetInstructionValueFromAssemblyInstruction("Product Code", oWAssembly) & ", "
                    sFusionPurchaseDescription &= GetInstructionValueFromAssemblyInstruction("Shape Name", oWAssembly) & ", "
                    sFusionPurchaseDescription &= oSpecialOrderPart.Instructions("Purchased from Bradedor").Value & ", "

                    ' Without a parent windowset, neither a width count nor the bow/bay flag is
                    ' set. With one, "Number of Panels Wide" is preferred, then "Number Wide", and
                    ' otherwise "1 Wide". A float value of 3 prints as "3 Wide, ".
                    If Not oWindow.ParentWindowset Is Nothing Then
                        If Not oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
                            sFusionPurchaseDescription &= oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue & " Wide, "
                        ElseIf Not oWindow.ParentWindowset.LayoutQuestions("Number Wide") Is Nothing Then
                            sFusionPurchaseDescription &= oWindow.ParentWindowset.LayoutQuestions("Number Wide").CurrentFloatValue & " Wide, "
                        Else
                            sFusionPurchaseDescription &= "1 Wide, "
                        End If

                        ' The bow/bay test is a case-sensitive substring check on the windowset
                        ' name. When it matches, the "Mull Unit" marker and the Hinging answer are
                        ' both left out below.
                        If oWindow.ParentWindowset.Name.Contains("Bow") Or oWindow.ParentWindowset.Name.Contains("Bay") Then
                            bIsBOWBAY = True
                        End If
                    End If


                    If Common.Mulls.Count > 0 And Not bIsBOWBAY Then
                        For Each oMull As Mull In Common.Mulls
                            If oMull.MullType = MullTypes.FixedMull Or oMull.MullType = MullTypes.MovingMull Then
                                sFusionPurchaseDescription &= "Mull Unit, "
                                Exit For
                            End If
                        Next
                    End If

                    sFusionPurchaseDescription &= GetInstructionValueFromAssemblyInstruction("Model", oWAssembly) & ", "

                    If Not bIsBOWBAY Then
                        sFusionPurchaseDescription &= GetInstructionValueFromAssemblyInstruction("Hinging", oWAssembly) & ", "
                    End If
                    sFusionPurchaseDescription &= GetInstructionValueFromAssemblyInstruction("Exterior Color", oWAssembly) & ", "

                    sGridLocation = GetInstructionValueFromAssemblyInstruction("Interior Color", oWAssembly)
                    If sGridLocation.Length > 0 Then
                        sFusionPurchaseDescription &= sGridLocation & ", "
                    End If

                    sGridLocation = GetInstructionValueFromAssemblyInstruction("Extension Jamb Species", oWAssembly)
                    If sGridLocation.Length > 0 Then
                        sFusionPurchaseDescription &= sGridLocation & ", "
                    End If
                    sGridLocation = GetInstructionValueFromAssemblyInstruction("Extension Jamb Finish", oWAssembly)
                    If sGridLocation.Length > 0 Then
                        sFusionPurchaseDescription &= sGridLocation & ", "
                    End If
                    sGridLocation = GetInstructionValueFromAssemblyInstruction("Extension Jamb Color", oWAssembly)
                    If sGridLocation.Length > 0 Then
                        sFusionPurchaseDescription &= sGridLocation & ", "
                    End If
                    sGridLocation = GetInstructionValueFromAssemblyInstruction("Extension Jamb & Head and/or Seat Board Species", oWAssembly)
                    If sGridLocation.Length > 0 Then
                        sFusionPurchaseDescription &= sGridLocation & ", "
                    End If
                    sGridLocation = GetInstructionValueFromAssemblyInstruction("Extension Jamb & Head and/or Seat Board Finish", oWAssembly)
                    If sGridLocation.Length > 0 Then
                        sFusionPurchaseDescription &= sGridLocation & ", "
                    End If
                    sGridLocation = GetInstructionValueFromAssemblyInstruction("Extension Jamb & Head and/or Seat Board Color", oWAssembly)
                    If sGridLocation.Length > 0 Then
                        sFusionPurchaseDescription &= sGridLocation & ", "
                    End If

                    ' Jamb depth, kerf jambs, support brackets, insulated platform and the
                    ' interior casing species, finish and color are read from oAssembly. Model,
                    ' colors, extension jamb answers and frame sizes come from the unit assembly
                    ' oWAssembly.
                    sFusionPurchaseDescription &= "Jamb Depth " & GetInstructionValueFromAssemblyInstruction("Overall Jamb Depth (Fractional Inches)", oAssembly) & ", "

                    sGridLocation = GetInstructionValueFromAssemblyInstruction("Kerf Jambs", oAssembly)
                    If sGridLocation = "Yes" Then
                        sFusionPurchaseDescription &= "Kerf Jambs, "
                    End If

                    sGridLocation = GetInstructionValueFromAssemblyInstruction("Support Brackets", oAssembly)
                    If sGridLocation = "Yes" Then
                        sFusionPurchaseDescription &= "Support Brackets, "
                    End If

                    sGridLocation = GetInstructionValueFromAssemblyInstruction("Insulated Platform", oAssembly)
                    If sGridLocation = "Yes" Then
                        sFusionPurchaseDescription &= "Insulated Platform, "
                    End If


                    ' The interior casing choice and its radius-only flag come from the first
                    ' window's wrapping, using the same "None"-or-empty exclusion as in the first
                    ' group.
                    sInteriorAccessories = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Interior Casing/Accessories", True)
                    If Not sInteriorAccessories = "None" And sInteriorAccessories.Length > 0 Then
                        sFusionPurchaseDescription &= sInteriorAccessories & ", "
                    End If


                    sGridLocation = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Interior Casing/Accessories Radius Piece Only", True)
                    If sGridLocation = "Yes" Then
                        sFusionPurchaseDescription &= "Radius Piece Only, "
                    End If


                    sGridLocation = GetInstructionValueFromAssemblyInstruction("Interior Casing/Accessories Species", oAssembly)
                    If sGridLocation.Length > 0 Then
                        sFusionPurchaseDescription &= sGridLocation & ", "
                    End If
                    sGridLocation = GetInstructionValueFromAssemblyInstruction("Interior Casing/Accessories Finish", oAssembly)
                    If sGridLocation.Length > 0 Then
                        sFusionPurchaseDescription &= sGridLocation & ", "
                    End If
                    sGridLocation = GetInstructionValueFromAssemblyInstruction("Interior Casing/Accessories Color", oAssembly)
                    If sGridLocation.Length > 0 Then
                        sFusionPurchaseDescription &= sGridLocation & ", "
                    End If

                    ' Frame size is always written from the unit assembly. Radius and short side
                    ' follow only when those answers are non-empty.
                    sFusionPurchaseDescription &= "Frame Size: " & GetInstructionValueFromAssemblyInstruction("Overall Frame Width (Fractional Inches)", oWAssembly) & " x "
                    sFusionPurchaseDescription &= GetInstructionValueFromAssemblyInstruction("Overall Frame Height (Fractional Inches)", oWAssembly) & ", "

                    sGridLocation = GetInstructionValueFromAssemblyInstruction("Frame Radius (Fractional Inches)", oWAssembly)
                    If sGridLocation.Length > 0 Then
                        sFusionPurchaseDescription &= "Frame Radius: " & sGridLocation & ", "
                    End If
                    sGridLocation = GetInstructionValueFromAssemblyInstruction("Individual Frame Short Side (Fractional Inches)", oWAssembly)
                    If sGridLocation.Length > 0 Then
                        sFusionPurchaseDescription &= "Frame Short Side: " & sGridLocation & ", "
                    End If
                End If
        End Select

        'tidy up, removing any spaces at the end or commas stacked
        If sFusionPurchaseDescription.Length > 0 Then
            ' At most one trailing space and then one trailing comma are removed. A normal ending
            ' of ", " therefore disappears entirely.
            If sFusionPurchaseDescription.EndsWith(" ") Then
                sFusionPurchaseDescription = sFusionPurchaseDescription.Remove(sFusionPurchaseDescription.Length - 1, 1)
            End If
            If sFusionPurchaseDescription.EndsWith(",") Then
                sFusionPurchaseDescription = sFusionPurchaseDescription.Remove(sFusionPurchaseDescription.Length - 1, 1)
            End If
            ' Replace scans without overlap, so one pass turns "A, , , B" into "A, , B". The
            ' second pass yields "A, B". Longer runs of empty segments can survive both passes.
            If sFusionPurchaseDescription.Contains(", , ") Then
                sFusionPurchaseDescription = sFusionPurchaseDescription.Replace(", , ", ", ")
            End If
            If sFusionPurchaseDescription.Contains(", , ") Then
                sFusionPurchaseDescription = sFusionPurchaseDescription.Replace(", , ", ", ")
            End If
            ' This call is reached only for a non-empty description. The finished text is passed
            ' to AddNewPartInstruction under the PurchaseDescription key for this special-order
            ' part.
            AddNewPartInstruction(oSpecialOrderPart, "PurchaseDescription", sFusionPurchaseDescription)
        End If

    End Sub

#End Region

#End Region

End Class
