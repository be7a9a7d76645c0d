' Builds the astragal parts of one window's multilevel bill of materials, choosing between two
' paths by the assembly's name. The panel path labels each panel subunit, then for the first panel
' whose label matches reads the unit's answers, takes cut lengths from that panel's height, and
' adds folding or multi-slide parts. It then copies location and hinging from matching frame BOMs
' onto the assembly and its parts. The door path maps the astragal to its frames and slabs, works
' out which leaf is stationary, sets one astragal height from slab components, and adds
' series-specific parts through lookups that share one growing instruction list.
Imports WeltaRia
Imports TormeVex
Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary

#Region "Bills of Materials"
#Region "Door Astragals"
    ''' <summary>
    ''' Builds every astragal part for one window. An assembly named exactly "Astragal" takes the
    ''' panel-driven path for folding and multi-slide units. Any other name takes the hinged-door
    ''' path, which expects "Astragal 1" to "Astragal 3".
    ''' </summary>
    Private Sub CreateBOMParts_DoorAstragals _
    (ByVal oWindow As AWindow, ByVal oAstragalAssembly As MultilevelBom)
        ' sCustomerType is later compared only against "Astragal Only" and "Stationary Astragal
        ' Only". On a field service unit, the Replacement Item answer replaces the Unit Type
        ' answer, so those values must also come from that question.
        Dim sCustomerType As String = GetQuestionCurrentBackEndValue _
            (oWindow, "Unit", "Unit Type", True, "")
        ' When the field-service test passes, the Unit Type answer read just above is thrown away,
        ' not merged. A blank Replacement Item answer then leaves sCustomerType blank, and neither
        ' "Astragal Only" test later in the method can match, even if Unit Type held that value.
        If CC_IsFieldService(oWindow) Then
            sCustomerType = GetQuestionCurrentBackEndValue _
                    (oWindow, "Unit", "Replacement Item", True, "")
        End If
        ' Used only to choose between the two VistaLuxe branches on the door path.
        Dim bComplementaryProducts As Boolean = _
            CC_IsComplementaryProducts(oWindow)
        ' Only an exact match on the name selects the panel path. "Astragal 1", a blank name or
        ' any other text falls through to the door path, which handles only the numbered names and
        ' otherwise adds just the location instruction.
        If oAstragalAssembly.Name = "Astragal" Then

            ' Every panel subunit gets a label instruction first. Parts are built only for the
            ' panel whose label equals the assembly's Panel Label.
            For Each oSpeciesPanel As Window In oWindow.SubUnits.GetByType _
                (CInt(SubUnitTypes.PANEL))

                ' Runs before the match test below, which reads the assembly's Panel Label
                ' instruction.
                AddPanelLabelInstruction _
                (oWindow, oSpeciesPanel, oAstragalAssembly)

                ' Filled only on the multi-slide path, where it carries one Cut Length to the
                ' weatherstrip and wedge pad lookups.
                Dim oInstructions As _
                New MultilevelBomInstructionList

                ' AndAlso keeps .Value from being read when the assembly has no Panel Label
                ' instruction.
                If Not (oAstragalAssembly.Instructions("Panel Label") _
                          Is Nothing) AndAlso _
                   (oAstragalAssembly.Instructions("Panel Label").Value = _
                   GetPanelLabelValueForSlabSubUnits _
                   (oWindow, oSpeciesPanel, oAstragalAssembly)) Then
                    ' These answers are read only inside the matching panel's block. The loop
                    ' exits after the first match, so they are read at most once per call.
                    ' Thickness and sash material choose the folding extension profile, the sill
                    ' drives the folding lengths, and performance drives the Maple swap.
                    Dim sPanelThickness As String = GetQuestionCurrentBackEndValue _
                        (oWindow, "Unit", "Panel Thickness", True, "")
                    ' The Sash Material answer is held under a frame name but is tested only
                    ' against the exact value "Extruded". Any other answer, blank included, takes
                    ' the non-extruded extension profiles and skips the aluminium cover and
                    ' retaining clip on the folding path.
                    Dim sFrameMaterial As String = GetQuestionCurrentBackEndValue _
                        (oWindow, "Unit", "Sash Material", True, "")
                    ' Kept as text and converted only on the multi-slide path, where IsNumeric
                    ' guards the conversion. The folding path never reads it, so flush extensions
                    ' never shorten a folding part.
                    Dim sNumberOfInteriorFlushExtensions As String = GetQuestionCurrentBackEndValue _
                        (oWindow, "Unit", "Number of Interior Flush Extensions (1/2"" each)", True, "")
                    ' The door sill answer is read from the parent wrapping, not from this window.
                    ' Only the folding path uses it: "Weep Sill" must match exactly, while
                    ' "Recessed" is a substring test, so any sill name containing that word
                    ' qualifies.
                    Dim sDoorSill As String = GetQuestionCurrentBackEndValue _
                        (oWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill", True, "")
                    ' From this block of species and finish answers, sInteriorColor and
                    ' sInteriorFinish seed sAdvancedInterior, sExteriorColor seeds
                    ' sAdvancedExterior, and sInteriorSashColor colours the folding cap and base.
                    ' The other colours sent to parts come from the descriptor lookups further
                    ' down.
                    Dim sSolidSpeciesMaterial As String = GetQuestionCurrentBackEndValue _
                        (oWindow, "Species-Finish-Color", "Solid Species Material", True, "")
                    Dim sVisibleInteriorSpecies As String = GetQuestionCurrentBackEndValue _
                        (oWindow, "Species-Finish-Color", "Visible Interior Species", True, "")
                    Dim sExteriorColor As String = GetQuestionCurrentBackEndValue _
                        (oWindow, "Species-Finish-Color", "Exterior Color", True, "")
                    Dim sExteriorSashColor As String = GetQuestionCurrentBackEndValue _
                        (oWindow, "Species-Finish-Color", "Exterior Sash Color", True, "")
                    Dim sExteriorFinishType As String = GetQuestionCurrentBackEndValue _
                        (oWindow, "Species-Finish-Color", "Exterior Finish Type", True, "")
                    Dim sInteriorFinish As String = GetQuestionCurrentBackEndValue _
                        (oWindow, "Species-Finish-Color", "Interior Finish", True, "")
                    Dim sInteriorSashFinish As String = GetQuestionCurrentBackEndValue _
                        (oWindow, "Species-Finish-Color", "Interior Sash Finish", True, "")
                    Dim sInteriorColor As String = GetQuestionCurrentBackEndValue _
                        (oWindow, "Species-Finish-Color", "Interior Color", True, "")
                    Dim sInteriorSashColor As String = GetQuestionCurrentBackEndValue _
                        (oWindow, "Species-Finish-Color", "Interior Sash Color", True, "")
                    ' The weatherstrip colour is appended to the folding weatherstrip's
                    ' description and part type. A blank answer therefore leaves a trailing space,
                    ' so the description becomes the base text followed by a single space.
                    Dim sWeatherstripColor As String = GetQuestionCurrentBackEndValue _
                        (oWindow, "Species-Finish-Color", "Weatherstrip Color", True, "")
                    ' Compared exactly against "High Performance" for the folding Maple swap and
                    ' for the extruded extension profile. Any other text, blank included, counts
                    ' as not high performance on this path.
                    Dim sPerformance As String = GetQuestionCurrentBackEndValue _
                            (oWindow, "Performance", "Performance", True, "")
                    ' Every folding and multi-slide cut length derives from this panel height, in
                    ' the same units as the deductions below.
                    Dim dHeight As Single = oSpeciesPanel.Height
                    ' Shared by every part on both panel paths, so each part gets whatever value
                    ' was last assigned. CStr turns it into the Cut Length text using the current
                    ' culture's number format, so 78.375 becomes "78.375" where the decimal
                    ' separator is a dot.
                    Dim dCutLength As Single = 0.0
                    ' Folding is tested before multi-slide in the If chain below, so a window for
                    ' which both tests hold gets only the folding parts. A window for which
                    ' neither holds gets no parts, only the hinging and location copy.
                    Dim bIsFoldingDoorOrWindow As Boolean = _
                        CC_IsFoldingDoorOrWindow(oWindow)
                    Dim bIsMultiSlide As Boolean = _
                       CC_IsMultiSlide(oWindow)
                    ' Exact series-name match. It picks the 2871 cap and the B1604 margin cover on
                    ' the multi-slide path. The folding path repeats the same comparison inline
                    ' rather than using this flag.
                    Dim bIsVistaLuxe As Boolean = _
                        (oWindow.SeriesName = "VistaLuxe Collection")
                    ' Must run before the three GetInstructionValues reads below. The species are
                    ' read back from instructions on the assembly rather than from question
                    ' answers, and this call is what places them there.
                    AddSpeciesFinishAssemblyInstructions_DoorPanels _
                        (oSpeciesPanel, oAstragalAssembly)
                    ' Panel Species goes unchanged onto every wood part on both the folding and
                    ' the multi-slide path.
                    Dim sPanelSpecies As String = GetInstructionValues _
                    (oAstragalAssembly.Instructions("Panel Species"))

                    ' Exterior species reaches only the folding base and extensions. No
                    ' multi-slide part sends an Exterior Species pair.
                    Dim sExteriorSpecies As String = GetInstructionValues _
                    (oAstragalAssembly.Instructions("Exterior Species"))

                    ' Interior species is sent with every folding and multi-slide wood part. On
                    ' the folding path it is also the input that the High Performance rule may
                    ' turn into Maple for the extension.
                    Dim sInteriorSpecies As String = GetInstructionValues _
                    (oAstragalAssembly.Instructions("Interior Species"))

                    ' Colour and finish are joined with one space, so colour "C" and finish "F"
                    ' give "C F", and two blank answers give a single space. An Interior Finish
                    ' instruction on the assembly then replaces the joined text entirely.
                    Dim sAdvancedInterior As String = sInteriorColor + " " + sInteriorFinish

                    ' The Value read sits inside the Then block, which runs only after the Nothing
                    ' test has passed. An assembly without the instruction keeps the joined
                    ' question answers.
                    If Not (oAstragalAssembly.Instructions("Interior Finish") _
                            Is Nothing) Then
                        sAdvancedInterior = oAstragalAssembly.Instructions( _
                            "Interior Finish").Value
                    End If

                    ' An Exterior Color instruction already on the assembly takes precedence over
                    ' the question answer.
                    Dim sAdvancedExterior As String = sExteriorColor
                    ' The instruction wins even when its value is blank. A blank value then
                    ' reaches the fallback test below, which sends the margin cover colour to the
                    ' Exterior Frame Color answer.
                    If Not (oAstragalAssembly.Instructions("Exterior Color") _
                            Is Nothing) Then
                        sAdvancedExterior = _
                            oAstragalAssembly.Instructions("Exterior Color").Value
                    End If

                    ' A copy is made so that the margin cover colour can be rewritten.
                    ' sAdvancedExterior keeps the unmodified value for the folding base, the
                    ' extensions and the extruded aluminium cover.
                    Dim sFrameExteriorColor As String = sAdvancedExterior

                    ' An unfinished, empty or primed exterior falls back to the Exterior Frame
                    ' Color answer. Otherwise a trailing " K-Kron2" is dropped, so "X K-Kron2"
                    ' becomes "X". This value colours only the multi-slide margin cover.
                    If (sAdvancedExterior = "Unfinished") Or _
                       (sAdvancedExterior = "") Or _
                       (sAdvancedExterior.Contains("Primed")) Then
                        ' The fallback answer is used as read. The suffix test in the ElseIf is
                        ' skipped on this branch, so a fallback colour that ends with that suffix
                        ' keeps it.
                        sFrameExteriorColor = GetQuestionCurrentBackEndValue _
                         (oWindow, "Species-Finish-Color", "Exterior Frame Color", True, "")
                    ElseIf (sFrameExteriorColor.EndsWith(" K-Kron2")) Then
                        ' Replace removes every occurrence of the suffix text, not only the
                        ' trailing one that EndsWith found. A colour with no suffix never reaches
                        ' this line.
                        sFrameExteriorColor = _
                         sFrameExteriorColor.Replace(" K-Kron2" _
                                            , "")
                    End If

                    'getting the interior color finish description
                    Dim oPanelInteriorColorFinishInfo _
                        As MilenixSpeciesFinishColorInfo = _
                        GetSpeciesFinishColorDescription _
                        (oWindow, "Panel", "Interior", True)
                    ' Two lookups on the "Panel" component. The interior one supplies the colour
                    ' finish for the folding extensions and for all multi-slide wood parts. The
                    ' exterior one supplies the colour codes that the folding aluminium cover may
                    ' receive.
                    Dim oPanelExteriorColorFinishInfo _
                        As MilenixSpeciesFinishColorInfo = _
                        GetSpeciesFinishColorDescription _
                        (oWindow, "Panel", "Exterior", True)
                    ' sInteriorColorFinish colours the folding extensions and every multi-slide
                    ' wood part. sExteriorColorFinish colours only the folding fallback extension
                    ' taken by a non-extruded sash that is not 2 1/4".
                    Dim sInteriorColorFinish As String = oPanelInteriorColorFinishInfo.ColorFinish
                    Dim sExteriorColorFinish As String = oPanelExteriorColorFinishInfo.ColorFinish
                    Dim sDWColor As String = oPanelExteriorColorFinishInfo.DW_Color
                    Dim sPanelExteriorFinishVariable As String = oPanelExteriorColorFinishInfo.Finish
                    ' Code, abbreviation and QA colour travel together to the folding aluminium
                    ' cover, and reach it only when the assembly carries an Exterior Color
                    ' instruction.
                    Dim sPanelExteriorColorCode As String = oPanelExteriorColorFinishInfo.ColorCode
                    Dim sPanelExteriorColorAbbreviation As String = oPanelExteriorColorFinishInfo.ColorAbbreviation
                    Dim sPanelExteriorColor_QA As String = oPanelExteriorColorFinishInfo.Color_QA
                    If sPanelExteriorColorCode = "" Then sPanelExteriorColorCode = oPanelExteriorColorFinishInfo.ColorCode
                    If sPanelExteriorColorAbbreviation = "" Then sPanelExteriorColorAbbreviation = oPanelExteriorColorFinishInfo.ColorAbbreviation
                    If sPanelExteriorColor_QA = "" Then sPanelExteriorColor_QA = oPanelExteriorColorFinishInfo.Color_QA
                    ' Used only by the multi-slide margin cover, whose colour codes come from this
                    ' lookup rather than from the panel.
                    Dim oAstragalMarginCoverExteriorColorFinishInfo _
                        As MilenixSpeciesFinishColorInfo = _
                        GetSpeciesFinishColorDescription _
                        (oWindow, "Astragal Margin Cover", "Exterior", True)
                    ' The margin cover has its own descriptor, looked up under "Astragal Margin
                    ' Cover". Its code, abbreviation and QA colour can therefore differ from the
                    ' panel's for the same answers. Only the multi-slide margin cover uses them.
                    Dim sAstragalMarginCoverExteriorColorCode As String = oAstragalMarginCoverExteriorColorFinishInfo.ColorCode
                    Dim sAstragalMarginCoverExteriorColorAbbreviation As String = oAstragalMarginCoverExteriorColorFinishInfo.ColorAbbreviation
                    Dim sAstragalMarginCoverExteriorColor_QA As String = oAstragalMarginCoverExteriorColorFinishInfo.Color_QA
                    Dim sAstragalMarginCoverExteriorFinish As String = oAstragalMarginCoverExteriorColorFinishInfo.ColorFinish
                    ' Holds a profile number. It is passed as both the part number and the Profile
                    ' of the cap, and on the multi-slide path of the margin cover too.
                    Dim sVistaLuxeColorCode As String = ""
                    ' Folding parts are added in this order: cap, then stop holder (skipped for
                    ' VistaLuxe), base, weatherstrip, one extension, and finally, for an extruded
                    ' sash only, the aluminium cover and its retaining clip.
                    If bIsFoldingDoorOrWindow Then
                        ' Only a Weep Sill, or a sill containing "Recessed", sets a length. Any
                        ' other sill leaves the cap and stop holder at the initial 0. With an 80
                        ' panel, Weep Sill gives 78.375 and Recessed gives 79.28125.
                        If sDoorSill = "Weep Sill" Then dCutLength = dHeight - 1.625

                        ' Both tests are separate If lines, so the later Contains test wins
                        ' whenever both could match. Because "Weep Sill" is an exact match it
                        ' contains no "Recessed", so at most one of the two applies.
                        If sDoorSill.Contains("Recessed") Then dCutLength = dHeight - 0.71875
                        ' Profile 2734 by default, 2870 for the VistaLuxe Collection.
                        sVistaLuxeColorCode = "2734"
                        ' Compares the series name inline. It gives the same result as
                        ' bIsVistaLuxe because both test the same exact string.
                        If oWindow.SeriesName = "VistaLuxe Collection" Then
                            sVistaLuxeColorCode = "2870"
                        End If
                        ' Name/value pairs are positional. Each "-", "-" pair fills a slot this
                        ' part does not use, so the later pairs stay aligned.
                        AddPartsAndInstructions _
                            (oWindow, oAstragalAssembly, oAstragalAssembly, _
                             "", "Wood Astragal Cap", 1, sVistaLuxeColorCode, "Wood Astragal Cap", _
                              "-", _
                             "Quantity", "1", _
                             "Profile", sVistaLuxeColorCode, _
                             "Cut Length", CStr(dCutLength), _
                             "Color", sInteriorSashColor, _
                             "Interior Species", sInteriorSpecies, _
                             "-", "-", _
                             "Panel Species", sPanelSpecies, _
                             "-", "-", _
                             "Part Class", "Wood Part", _
                             "Part Type", "Astragal Cap")
                        'part is being added for all series except for VistaLuxe collection
                        If oWindow.SeriesName <> "VistaLuxe Collection" Then
                            ' Cut at the same length as the cap above.
                            AddPartsAndInstructions _
                               (oWindow, oAstragalAssembly, oAstragalAssembly, _
                                "", "Stop Holder", 1, "B5199", "Stop Holder", "-", _
                                "Quantity", "1", _
                                "Profile", "B5199", _
                                "Cut Length", CStr(dCutLength), _
                                "-", "-", _
                                "-", "-", _
                                "-", "-", _
                                "-", "-", _
                                "-", "-", _
                                "Part Class", "Vinyl Component", _
                                "Part Type", "Interior Stop Holder Connection Barb")
                        End If

                        ' Same sill rule as the cap, so base, cap and stop holder share one
                        ' length.
                        If sDoorSill = "Weep Sill" Then dCutLength = dHeight - 1.625

                        ' Recomputing gives the same value as before. dHeight and sDoorSill have
                        ' not changed, and nothing between the cap and here writes dCutLength, so
                        ' an unmatched sill still leaves the base at 0.
                        If sDoorSill.Contains("Recessed") Then dCutLength = dHeight - 0.71875
                        ' The base is the only folding wood part that sends both Exterior Species
                        ' and Exterior Color. Its Color is the raw Interior Sash Color answer, not
                        ' a descriptor value.
                        AddPartsAndInstructions _
                            (oWindow, oAstragalAssembly, oAstragalAssembly, _
                             "", "Wood Astragal Base", 1, "2768", "Wood Astragal Base", _
                               "-", _
                             "Quantity", "1", _
                             "Profile", "2768", _
                             "Cut Length", CStr(dCutLength), _
                             "Color", sInteriorSashColor, _
                             "Interior Species", sInteriorSpecies, _
                             "Exterior Species", sExteriorSpecies, _
                             "Panel Species", sPanelSpecies, _
                             "Exterior Color", sAdvancedExterior, _
                             "Part Class", "Wood Part", _
                             "Part Type", "Astragal Base")

                        ' The weatherstrip runs the full panel height with no sill deduction.
                        dCutLength = dHeight
                        ' Because the weatherstrip colour is part of both the description and the
                        ' part type, each colour yields a distinct description and part type
                        ' string for the same B5605 profile.
                        AddPartsAndInstructions _
                           (oWindow, oAstragalAssembly, oAstragalAssembly, _
                             "", "Arloc Weatherstrip " & sWeatherstripColor, 1, "B5605", _
                             "Arloc Weatherstrip", _
                             "-", _
                             "Quantity", "1", _
                             "Profile", "B5605", _
                             "Cut Length", CStr(dCutLength), _
                             "Weatherstrip Color", sWeatherstripColor, _
                             "-", "-", _
                             "-", "-", _
                             "-", "-", _
                             "-", "-", _
                             "Part Class", "Weatherstrip", _
                             "Part Type", "Astragal Weatherstrip " & sWeatherstripColor)

                        ' Under High Performance, Pine becomes Maple for the extension only; other
                        ' parts keep the panel species.
                        Dim sAstragalExtensionInterior As String = sInteriorSpecies
                        ' Both sides are copied first, so an order that is not High Performance,
                        ' or that has no Pine side, keeps the panel species for the extension
                        ' unchanged.
                        Dim sAstragalExtensionExterior As String = sExteriorSpecies
                        ' Each side is swapped on its own. For example, High Performance with a
                        ' Pine interior and an Oak exterior sends Maple inside and Oak outside.
                        If (sPerformance = "High Performance") And (sInteriorSpecies = "Pine") Then sAstragalExtensionInterior = "Maple"
                        If (sPerformance = "High Performance") And (sExteriorSpecies = "Pine") Then sAstragalExtensionExterior = "Maple"
                        ' Every extension branch uses the full panel height, so an 80 panel gives
                        ' an 80 extension whatever the sill.
                        dCutLength = dHeight
                        ' Both 2 1/4" tests must come before the plain Extruded test, or an
                        ' extruded 2 1/4" panel would get 2638 or 2660 instead of 2709. Profiles:
                        ' 2687 for 2 1/4" non-extruded, 2709 for 2 1/4" extruded, 2638 or 2660 for
                        ' other extruded (by performance), 2638 otherwise.
                        If (sPanelThickness = "2 1/4""") And (sFrameMaterial <> "Extruded") Then
                            ' The thickness test compares answer text that includes the inch mark.
                            ' "2 1/4" without the quote, or with extra spaces, fails every 2 1/4"
                            ' test and falls to the extruded or fallback profiles.
                            AddPartsAndInstructions _
                            (oWindow, oAstragalAssembly, oAstragalAssembly, _
                             "", "Astragal Extension 2 1/4""", 1, "2687", "Astragal Extension 2 1/4""", _
                              "-", _
                             "Quantity", "1", _
                             "Profile", "2687", _
                             "Cut Length", CStr(dCutLength), _
                             "Color", sInteriorColorFinish, _
                             "Interior Species", sAstragalExtensionInterior, _
                             "Exterior Species", sAstragalExtensionExterior, _
                             "Panel Species", sPanelSpecies, _
                             "Exterior Color", sAdvancedExterior, _
                             "Part Class", "Wood Part", _
                             "Part Type", "Astragal Extension")
                        ElseIf (sPanelThickness = "2 1/4""") And (sFrameMaterial = "Extruded") Then
                            ' An extruded 2 1/4" panel gets 2709 with the same instruction pairs
                            ' as 2687. Only the description and the profile differ.
                            AddPartsAndInstructions _
                            (oWindow, oAstragalAssembly, oAstragalAssembly, _
                             "", "Astragal Extension Ultra", 1, "2709", "Astragal Extension Ultra", _
                              "-", _
                             "Quantity", "1", _
                             "Profile", "2709", _
                             "Cut Length", CStr(dCutLength), _
                             "Color", sInteriorColorFinish, _
                             "Interior Species", sAstragalExtensionInterior, _
                             "Exterior Species", sAstragalExtensionExterior, _
                             "Panel Species", sPanelSpecies, _
                             "Exterior Color", sAdvancedExterior, _
                             "Part Class", "Wood Part", _
                             "Part Type", "Astragal Extension")
                        ElseIf sFrameMaterial = "Extruded" Then
                            ' Inside the extruded branch only an exact "High Performance" answer
                            ' gives 2638. Any other performance value, blank included, gives 2660
                            ' under the same description.
                            If sPerformance = "High Performance" Then
                                AddPartsAndInstructions _
                                           (oWindow, oAstragalAssembly, oAstragalAssembly, _
                                            "", "Astragal Extension Ultra", 1, "2638", "Astragal Extension Ultra", _
                                            "-", _
                                            "Quantity", "1", _
                                            "Profile", "2638", _
                                            "Cut Length", CStr(dCutLength), _
                                            "Color", sInteriorColorFinish, _
                                            "Interior Species", sAstragalExtensionInterior, _
                                            "Exterior Species", sAstragalExtensionExterior, _
                                            "Panel Species", sPanelSpecies, _
                                            "Exterior Color", sAdvancedExterior, _
                                            "Part Class", "Wood Part", _
                                            "Part Type", "Astragal Extension")
                            Else
                                ' Standard or blank performance on an extruded sash that is not 2
                                ' 1/4" lands here with profile 2660.
                                AddPartsAndInstructions _
                                (oWindow, oAstragalAssembly, oAstragalAssembly, _
                                 "", "Astragal Extension Ultra", 1, "2660", "Astragal Extension Ultra", _
                                  "-", _
                                 "Quantity", "1", _
                                 "Profile", "2660", _
                                 "Cut Length", CStr(dCutLength), _
                                 "Color", sInteriorColorFinish, _
                                 "Interior Species", sAstragalExtensionInterior, _
                                 "Exterior Species", sAstragalExtensionExterior, _
                                 "Panel Species", sPanelSpecies, _
                                 "Exterior Color", sAdvancedExterior, _
                                 "Part Class", "Wood Part", _
                                 "Part Type", "Astragal Extension")
                            End If

                        Else
                            ' This fallback is coloured from the exterior colour finish and has no
                            ' Exterior Color pair, unlike the other three.
                            AddPartsAndInstructions _
                            (oWindow, oAstragalAssembly, oAstragalAssembly, _
                             "", "Astragal Extension Heritage", 1, "2638", "Astragal Extension Heritage", _
                               "-", _
                             "Quantity", "1", _
                             "Profile", "2638", _
                             "Cut Length", CStr(dCutLength), _
                             "Color", sExteriorColorFinish, _
                             "Interior Species", sAstragalExtensionInterior, _
                             "Exterior Species", sAstragalExtensionExterior, _
                             "Panel Species", sPanelSpecies, _
                             "-", "-", _
                             "Part Class", "Wood Part", _
                             "Part Type", "Astragal Extension")
                        End If
                        ' need to add aluminum astragal cover and pvc retaining clip to every door that has an astragal bottom rail
                        If sFrameMaterial = "Extruded" Then
                            ' Cover and clip are added only for an extruded sash, and both run the
                            ' full panel height.
                            dCutLength = dHeight
                            ' The cover is cut square at both ends and oriented vertically. Its
                            ' Exterior Color pair carries sAdvancedExterior, which is the
                            ' assembly's instruction value whenever that instruction exists.
                            AddPartsAndInstructions _
                            (oWindow, oAstragalAssembly, oAstragalAssembly, _
                             "", "Aluminum Astragal Cover", 1, "BU606", "Aluminum Astragal Cover", _
                               "-", _
                             "Quantity", "1", _
                             "Profile", "BU606", _
                             "Cut Length", CStr(dCutLength), _
                             "Exterior Color", sAdvancedExterior, _
                             "Cut Angle 1", "90", _
                             "Cut Angle 2", "90", _
                             "Part Orientation", "Vertical", _
                             "-", "-", _
                             "Part Class", "Aluminum Extrusion", _
                             "Part Type", "Astragal Cover")
                            ' Assumes the cover just added is the last entry in Parts. Adding any
                            ' part between the call above and this line would attach the colour
                            ' and finish instructions to the wrong part.
                            Dim oPart As MultilevelBomPart = oAstragalAssembly.Parts.Item(oAstragalAssembly.Parts.Count - 1)

                            ' Colour code, abbreviation and QA colour are attached only when the
                            ' assembly has an Exterior Color instruction.
                            If Not (oAstragalAssembly.Instructions("Exterior Color") _
                                    Is Nothing) Then

                                ' This block runs only when the instruction exists, so the Color
                                ' added here equals the Exterior Color pair already sent, since
                                ' both come from that one instruction.
                                AddNewPartInstruction(oPart, "Color", oAstragalAssembly.Instructions("Exterior Color").Value)
                                ' Code, abbreviation and QA colour come from the panel exterior
                                ' descriptor, not from the margin cover descriptor used on the
                                ' multi-slide path.
                                AddNewPartInstruction(oPart, "Milenix Color Code", sPanelExteriorColorCode)
                                AddNewPartInstruction(oPart, "Color Abbreviation", sPanelExteriorColorAbbreviation)
                                AddNewPartInstruction(oPart, "Color_QA", sPanelExteriorColor_QA)
                            End If
                            ' Exterior Finish Type wins, and an empty answer falls back to
                            ' Exterior Sash Finish. Only a value containing "70% Fluoropolymer",
                            ' or exactly "Anodized", is recorded as Finish Type.
                            If oPart.Instructions("Exterior Finish") Is Nothing Then
                                ' For example, a blank type answer with sash finish "Anodized"
                                ' records Finish Type "Anodized". A blank type with any sash
                                ' finish that neither contains the fluoropolymer text nor equals
                                ' "Anodized" adds nothing.
                                Dim sAstragalCoverFinishType As String = GetQuestionCurrentBackEndValue _
                                    (oWindow, "Species-Finish-Color", "Exterior Finish Type", True, "")
                                Dim sAstragalCoverSashFinish As String = GetQuestionCurrentBackEndValue _
                                    (oWindow, "Species-Finish-Color", "Exterior Sash Finish", True, "")
                                ' Only a blank type answer falls back. A non-blank type that fails
                                ' the test below is not retried with the sash finish.
                                If sAstragalCoverFinishType = "" Then sAstragalCoverFinishType = sAstragalCoverSashFinish
                                ' String.Contains is an ordinal, case-sensitive test, so any text
                                ' containing "70% Fluoropolymer" qualifies. "Anodized" must match
                                ' exactly, so "Anodized Bronze" adds no Finish Type.
                                If sAstragalCoverFinishType.Contains("70% Fluoropolymer") Or _
                                   sAstragalCoverFinishType = "Anodized" Then
                                    AddNewPartInstruction(oPart, "Finish Type", sAstragalCoverFinishType)
                                End If
                            End If

                            ' dCutLength still equals dHeight here, so the clip matches the cover.
                            AddPartsAndInstructions _
                            (oWindow, oAstragalAssembly, oAstragalAssembly, _
                             "", "PVC Retaining Clip", 1, "BU618", "PVC Retaining Clip", _
                               "-", _
                             "Quantity", "1", _
                             "Profile", "BU618", _
                             "Cut Length", CStr(dCutLength), _
                               "-", "-", _
                             "-", "-", _
                             "-", "-", _
                             "-", "-", _
                             "-", "-", _
                             "Part Class", "PVC Component", _
                             "Part Type", "PVC Retaining Clip")
                        End If

                    ElseIf bIsMultiSlide Then
                        ' The base uses profile 2804, or 2806 for a 2 1/4" panel, at full panel
                        ' height.
                        dCutLength = dHeight
                        ' The base profile depends only on thickness, not on series. Only the cap
                        ' and the margin cover change for VistaLuxe.
                        Dim sAstragalBaseProfile As String = "2804"
                        If sPanelThickness = "2 1/4""" Then sAstragalBaseProfile = "2806"
                        AddPartsAndInstructions _
                        (oWindow, oAstragalAssembly, oAstragalAssembly, _
                         "", "Wood Astragal Base", 1, sAstragalBaseProfile, "Wood Astragal Base", _
                           "-", _
                         "Quantity", "1", _
                         "Profile", sAstragalBaseProfile, _
                         "Cut Length", CStr(dCutLength), _
                         "Color", sInteriorColorFinish, _
                         "Interior Species", sInteriorSpecies, _
                           "-", "-", _
                         "Panel Species", sPanelSpecies, _
                           "-", "-", _
                         "Part Class", "Wood Part", _
                         "Part Type", "Astragal Base")
                        ' The cap deduction is 0.875, or 1.125 for a 2 1/4" panel, then 0.5 per
                        ' interior flush extension. Example: height 96, 2 1/4", two extensions
                        ' gives 96 - 1.125 - 1 = 93.875.
                        dCutLength = dHeight - 0.875
                        If sPanelThickness = "2 1/4""" Then dCutLength = dHeight - 1.125
                        ' The cap profile reuses sVistaLuxeColorCode, which the folding branch
                        ' cannot have set in this pass because the branches are exclusive. It
                        ' starts at 2805 and becomes 2871 for VistaLuxe.
                        sVistaLuxeColorCode = "2805"
                        If bIsVistaLuxe Then sVistaLuxeColorCode = "2871"
                        ' An empty or non-numeric answer leaves the cap length unreduced. CInt
                        ' rounds a fractional answer to a whole count, half to even.
                        If IsNumeric(sNumberOfInteriorFlushExtensions) Then
                            ' For example, a panel that is not 2 1/4" with height 96 and the
                            ' answer "3" gives 96 - 0.875 - 1.5 = 93.625. A negative numeric
                            ' answer lengthens the cap by 0.5 per unit instead.
                            dCutLength = dCutLength - CInt(sNumberOfInteriorFlushExtensions) * 0.5
                        End If

                        ' The multi-slide cap is coloured from sInteriorColorFinish, the
                        ' descriptor value. The folding cap uses the raw Interior Sash Color
                        ' answer instead.
                        AddPartsAndInstructions _
                    (oWindow, oAstragalAssembly, oAstragalAssembly, _
                     "", "Wood Astragal Cap", 1, sVistaLuxeColorCode, "Wood Astragal Cap", _
                       "-", _
                     "Quantity", "1", _
                     "Profile", sVistaLuxeColorCode, _
                     "Cut Length", CStr(dCutLength), _
                     "Color", sInteriorColorFinish, _
                     "Interior Species", sInteriorSpecies, _
                     "-", "-", _
                     "Panel Species", sPanelSpecies, _
                     "-", "-", _
                     "Part Class", "Wood Part", _
                     "Part Type", "Astragal Cap")
                        ' The margin cover is 1.25 shorter than the panel, with profile B1603, or
                        ' B1604 for VistaLuxe.
                        dCutLength = dHeight - 1.25
                        ' For example, a panel height of 96 gives a 94.75 margin cover. The 1.25
                        ' deduction does not change with thickness or series.
                        sVistaLuxeColorCode = "B1603"
                        If bIsVistaLuxe Then sVistaLuxeColorCode = "B1604"
                        ' Exterior Color and Color both receive sFrameExteriorColor. That is the
                        ' exterior value with its suffix removed, or the Exterior Frame Color
                        ' answer when the exterior was unfinished, blank or primed.
                        AddPartsAndInstructions _
                        (oWindow, oAstragalAssembly, oAstragalAssembly, _
                         "", "Astragal Margin Cover", 1, sVistaLuxeColorCode, "Astragal Margin Cover", _
                           "-", _
                         "Quantity", "1", _
                         "Profile", sVistaLuxeColorCode, _
                         "Cut Length", CStr(dCutLength), _
                         "Exterior Color", sFrameExteriorColor, _
                         "Color", sFrameExteriorColor, _
                         "Cut Angle 1", "90", _
                         "Cut Angle 2", "90", _
                         "Part Orientation", "Vertical", _
                         "Part Class", "Aluminum Extrusion", _
                          "Part Type", "Astragal Margin Cover")
                        ' Same rule as the extruded cover: relies on the margin cover being the
                        ' last part added.
                        Dim oPanelExteriorColorCoverPart As MultilevelBomPart = oAstragalAssembly.Parts.Item(oAstragalAssembly.Parts.Count - 1)

                        ' Finish type and the margin-cover colour codes are attached only when the
                        ' part has no Exterior Finish instruction.
                        If oPanelExteriorColorCoverPart.Instructions("Exterior Finish") Is Nothing Then
                            ' Same finish rule as the folding cover: the type answer comes first,
                            ' the sash finish is used only when the type is blank, and Finish Type
                            ' is recorded only for fluoropolymer or exactly "Anodized".
                            Dim sAstragalCoverFinishType As String = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Finish Type", True, "")
                            Dim sAstragalCoverSashFinish As String = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Sash Finish", True, "")
                            If sAstragalCoverFinishType = "" Then sAstragalCoverFinishType = sAstragalCoverSashFinish
                            If sAstragalCoverFinishType.Contains("70% Fluoropolymer") Or sAstragalCoverFinishType = "Anodized" Then
                                AddNewPartInstruction(oPanelExteriorColorCoverPart, "Finish Type", sAstragalCoverFinishType)
                            End If

                            ' Unlike the folding cover, these codes do not depend on an Exterior
                            ' Color instruction. They are added whenever the part lacks Exterior
                            ' Finish, and they come from the margin cover descriptor.
                            AddNewPartInstruction(oPanelExteriorColorCoverPart, "Milenix Color Code", sAstragalMarginCoverExteriorColorCode)
                            AddNewPartInstruction(oPanelExteriorColorCoverPart, "Color Abbreviation", sAstragalMarginCoverExteriorColorAbbreviation)
                            AddNewPartInstruction(oPanelExteriorColorCoverPart, "Color_QA", sAstragalMarginCoverExteriorColor_QA)

                        End If
                        ' dCutLength is not reset after the margin cover, so the weatherstrip and
                        ' both wedge pads are cut at dHeight - 1.25.
                        oInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
                        ' The weatherstrip lookup passes an empty string where the door path
                        ' passes the product sequence code. For example, height 96 gives the
                        ' weatherstrip and both pads a Cut Length of 94.75.
                        CreatePartByLookup _
                         (oAstragalAssembly, "Weatherstrip", "B5210", "5153510", "Astragal Weatherstrip", 1, _
                          "", "Astragal Weatherstrip", "", oInstructions)
                        ' Quantity 2 with the same instruction list, so both pads carry the same
                        ' Cut Length.
                        CreatePartByLookup _
                         (oAstragalAssembly, "Weatherstrip", "BFMTD", "5002510", "Astragal Wedge Pad", 2, _
                          "", "Astragal Wedge Pad", "", oInstructions)
                        ' Marks the multi-slide astragal as loose; the folding path never sets
                        ' this.
                        AddNewAssembyInstruction _
                            (oAstragalAssembly, "Loose Astragal", "Yes")
                    End If

                    ' Runs after all parts exist, so the copied hinging and location reach every
                    ' part; a part added after this block would not get them. Skipped when the
                    ' assembly already has an Astragal Location.
                    If (Not oAstragalAssembly.Instructions("Panel Label") Is Nothing) And _
                       (oAstragalAssembly.Instructions("Astragal Location") Is Nothing) Then
                        ' Scans every child of every top-level BOM on the window, not only
                        ' children named as frames. Any child carrying the same Panel Label value
                        ' qualifies as a source.
                        For Each oParentMultiBOM As MultilevelBom In oWindow.MultiLevelBOM
                            For Each oFrame As MultilevelBom In oParentMultiBOM
                                ' AndAlso keeps the Value read from running on children that have
                                ' no Panel Label instruction.
                                If Not (oFrame.Instructions("Panel Label") Is Nothing) AndAlso _
                                   (oFrame.Instructions("Panel Label").Value = _
                                    oAstragalAssembly.Instructions("Panel Label").Value) Then
                                    ' Once a name such as Astragal Location has been copied, the
                                    ' assembly has it, so a later matching child cannot overwrite
                                    ' it. Names other than the three listed in the Select are
                                    ' never copied, even when missing on the assembly.
                                    For Each oFrameInstruction As MultilevelBomInstruction In _
                                        oFrame.Instructions
                                        ' Instructions already on the assembly are never
                                        ' overwritten, so the first matching frame supplies each
                                        ' value.
                                        If oAstragalAssembly.Instructions(oFrameInstruction.Name) Is Nothing Then
                                            Select Case oFrameInstruction.Name
                                                ' Location and hinging go onto the assembly once and
                                                ' onto each part already in Parts. For example, an
                                                ' assembly with five parts gains one assembly
                                                ' instruction and five part instructions for each
                                                ' copied name.
                                                Case "Astragal Location", "Panel Hinging"
                                                    AddNewAssembyInstruction _
                                                        (oAstragalAssembly, oFrameInstruction.Name, _
                                                         oFrameInstruction.Value)
                                                    For Each oPart As MultilevelBomPart In oAstragalAssembly.Parts
                                                        AddNewPartInstruction _
                                                            (oPart, oFrameInstruction.Name, _
                                                             oFrameInstruction.Value)
                                                    Next
                                                ' Not copied for "Astragal Only" orders.
                                                Case "Is Subunit Included"
                                                    ' Only "Astragal Only" is excluded here. A
                                                    ' "Stationary Astragal Only" order still receives Is
                                                    ' Subunit Included on the panel path.
                                                    If sCustomerType <> "Astragal Only" Then
                                                        AddNewAssembyInstruction _
                                                            (oAstragalAssembly, oFrameInstruction.Name, _
                                                             oFrameInstruction.Value)
                                                    End If
                                            End Select
                                        End If
                                    Next
                                End If
                            Next
                        Next
                    End If

                    ' Only the first panel whose label matches builds parts. The loop ends here,
                    ' so later panels are not visited, not even for their label instruction.
                    Exit For
                End If
            Next
        Else
            ' Door path. From here on, an assembly name other than "Astragal 1" to "Astragal 3",
            ' or a non-exterior door, leaves every slab and frame name empty.
            AddSpeciesFinishAssemblyInstructions_DoorAstragal(oWindow, oAstragalAssembly)
            ' Species are read from the instructions that the door-astragal variant has just
            ' placed on the assembly, so these reads must follow that call.
            Dim sPanelInteriorSpecies As String = GetInstructionValues _
                     (oAstragalAssembly.Instructions("Interior Species"))

            Dim sPanelExteriorSpecies As String = GetInstructionValues _
                      (oAstragalAssembly.Instructions("Exterior Species"))
            ' Only its leading "No" matters. It is tested once, in the two-panel check below, and
            ' is used nowhere else in the method.
            Dim sAstragalType As String = GetQuestionCurrentBackEndValue _
                (oWindow, "Hardware-Accessories", "Astragal", True, "")
            ' Compared to exactly "Inswing" or "Outswing" throughout. Any other answer skips every
            ' branch keyed on operation, so those parts are not added and lengths keep their
            ' previous values.
            Dim sDoorOperation As String = GetQuestionCurrentBackEndValue _
                (oWindow, "Unit", "Operation", True, "")
            ' Door hinging is the key of the slab hinging lookup and of the screen stop lookup.
            ' The left-stationary test looks only at how its text ends.
            Dim sDoorHinging As String = GetQuestionCurrentBackEndValue _
                (oWindow, "Unit", "Hinging", True, "")
            Dim sDoorPanelThickness As String = GetQuestionCurrentBackEndValue _
                (oWindow, "Unit", "Panel Thickness", True, "")
            ' Frame thickness is used only as the fallback for a blank panel thickness.
            Dim sDoorFrameThickness As String = GetQuestionCurrentBackEndValue _
                (oWindow, "Unit", "Frame Thickness", True, "")
            Dim sDoorSill As String = GetQuestionCurrentBackEndValue _
                (oWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill", True, "")
            ' The weatherstrip colour is both appended to weatherstrip descriptions and passed as
            ' the colour argument of the weatherstrip and filler cover lookups.
            Dim sWeatherstripColor As String = GetQuestionCurrentBackEndValue _
                (oWindow, "Species-Finish-Color", "Weatherstrip Color", True, "")
            ' Decides the aluminium parts. StartsWith "Aluminum" triggers the finish override near
            ' the top of this path. Contains "Aluminum", "Wood", "Low" and "High" choose the part
            ' set in the Ultra, Heritage and Classic inswing branch.
            Dim sAstragalTypeVariable As String = GetQuestionCurrentBackEndValue _
                (oWindow, "Hardware-Accessories", "Astragal Type", True, "")
            ' Performance decides the Maple substitutions and several outswing extension profiles.
            ' "Standard Performance" is the only value treated as standard.
            Dim sPerformance As String = GetQuestionCurrentBackEndValue _
                (oWindow, "Performance", "Performance", True, "")
            Dim sCenterClosure As String = GetQuestionCurrentBackEndValue _
                (oWindow, "Hardware-Accessories", "Center Closure Seal", True, "")
            ' Only the exact answer "Yes" adds margin covers, either on the leaf frames in the
            ' VistaLuxe outswing branches or on the assembly in the Astragal Only case.
            Dim sAstragalMarginCover As String = GetQuestionCurrentBackEndValue _
                (oWindow, "Hardware-Accessories", "Astragal Margin Cover", True, "")
            ' Four descriptors, one for each of panel and frame on the interior and exterior.
            ' Throughout the branches, stationary parts take the frame values and hinged parts
            ' take the panel values, as each Color choice below shows.
            Dim oPanelInteriorColorFinishInfo As MilenixSpeciesFinishColorInfo = GetSpeciesFinishColorDescription(oWindow, "Panel", "Interior", True)
            Dim oPanelExteriorColorFinishInfo As MilenixSpeciesFinishColorInfo = GetSpeciesFinishColorDescription(oWindow, "Panel", "Exterior", True)
            Dim oFrameInteriorColorFinishInfo As MilenixSpeciesFinishColorInfo = GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior", True)
            Dim oFrameExteriorColorFinishInfo As MilenixSpeciesFinishColorInfo = GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True)
            Dim sFrameInteriorColorFinish As String = oFrameInteriorColorFinishInfo.ColorFinish
            Dim sFrameExteriorColorFinish As String = oFrameExteriorColorFinishInfo.ColorFinish
            ' The DW colours seed sFrameInteriorFinish, which becomes the colour argument of every
            ' aluminium extrusion lookup and the key for the end cap choice.
            Dim sFrameDWColor As String = oFrameExteriorColorFinishInfo.DW_Color
            Dim sPanelInteriorColorFinish As String = oPanelInteriorColorFinishInfo.ColorFinish
            Dim sPanelExteriorColorFinish As String = oPanelExteriorColorFinishInfo.ColorFinish
            Dim sPanelDWColor As String = oPanelExteriorColorFinishInfo.DW_Color
            Dim sFrameExteriorFinish As String = oFrameExteriorColorFinishInfo.Finish
            Dim sPanelExteriorFinish As String = oPanelExteriorColorFinishInfo.Finish
            Dim sPanelExteriorColorCode As String = oPanelExteriorColorFinishInfo.ColorCode
            Dim sPanelExteriorColorAbbreviation As String = oPanelExteriorColorFinishInfo.ColorAbbreviation
            Dim sPanelExteriorColor_QA As String = oPanelExteriorColorFinishInfo.Color_QA
            ' A blank panel colour code, abbreviation or QA colour each falls back to the frame's
            ' value on its own.
            If sPanelExteriorColorCode = "" Then sPanelExteriorColorCode = oFrameExteriorColorFinishInfo.ColorCode
            If sPanelExteriorColorAbbreviation = "" Then sPanelExteriorColorAbbreviation = oFrameExteriorColorFinishInfo.ColorAbbreviation
            If sPanelExteriorColor_QA = "" Then sPanelExteriorColor_QA = oFrameExteriorColorFinishInfo.Color_QA

            ' Sash Material answer. The code tests it against "Fiberglass", "Extruded" and "Wood",
            ' and any other value takes the default branch of each test.
            Dim sPanelSashSolidSpecies As String = GetQuestionCurrentBackEndValue _
                (oWindow, "Unit", "Sash Material", True, "")
            ' Grain is read only by the door path. The outswing tests treat blank like "Smooth",
            ' while the fiberglass finish override treats any value other than "Smooth", blank
            ' included, as textured.
            Dim sPanelGrain As String = GetQuestionCurrentBackEndValue _
                (oWindow, "Unit", "Panel Grain", True, "")
            Dim sPanelInteriorSashFinish As String = GetQuestionCurrentBackEndValue _
               (oWindow, "Species-Finish-Color", "Interior Sash Finish", True, "")
            Dim sPanelInteriorSashColor As String = GetQuestionCurrentBackEndValue _
                (oWindow, "Species-Finish-Color", "Interior Sash Color", True, "")
            ' When the panel interior colour finish is blank, the sash colour and finish are
            ' joined with a space; colour "C" and finish "F" give "C F". A blank colour gives the
            ' finish alone.
            If sPanelInteriorColorFinish = "" Then
                If sPanelInteriorSashColor = "" Then
                    sPanelInteriorColorFinish = sPanelInteriorSashFinish
                End If
                If sPanelInteriorSashColor <> "" Then
                    sPanelInteriorColorFinish = sPanelInteriorSashColor + " " + sPanelInteriorSashFinish
                End If

            End If

            ' sFrameInteriorFinish starts as the panel DW colour, or the frame DW colour when that
            ' is blank. sPanelInteriorFinish starts as the panel exterior finish, or the frame
            ' finish when blank. Both later become the colour and Finish Type of the aluminium
            ' parts.
            Dim sFrameInteriorFinish As String = sPanelDWColor
            If sPanelDWColor = "" Then sFrameInteriorFinish = sFrameDWColor
            Dim sPanelInteriorFinish As String = sPanelExteriorFinish
            If sPanelExteriorFinish = "" Then sPanelInteriorFinish = sFrameExteriorFinish
            ' Unfinished aluminium is ordered as 70% Fluoropolymer in Primed colour.
            If sPanelInteriorFinish = "Unfinished" Then
                sPanelInteriorFinish = "70% Fluoropolymer"
                sFrameInteriorFinish = "Primed"
            End If
            ' Applies to any astragal type starting "Aluminum" and to fiberglass Ultra Series
            ' sashes. K-Kron2 becomes 70% Fluoropolymer but keeps its colour. KP2, Unfinished and
            ' Primed Latex become 70% Fluoropolymer and also switch colour to Primed.
            If (sAstragalTypeVariable.StartsWith("Aluminum")) Or _
                ((oWindow.SeriesName = "Ultra Series") And _
                (sPanelSashSolidSpecies = "Fiberglass")) Then
                ' This runs after the Unfinished override, so an unfinished finish is already
                ' fluoropolymer here. Only the three named finishes still match, and only the last
                ' group switches the colour to Primed.
                If sPanelInteriorFinish = "K-Kron2" Then
                    sPanelInteriorFinish = "70% Fluoropolymer"
                ElseIf (sPanelInteriorFinish = "KP2") Or (sPanelInteriorFinish = "Unfinished") Or _
                       (sPanelInteriorFinish = "Primed Latex") Then
                    sPanelInteriorFinish = "70% Fluoropolymer"
                    sFrameInteriorFinish = "Primed"
                End If

            End If
            ' Passed to every lookup on this path.
            Dim sProductSeqCode As String = CustomString("ReturnProductSequenceCodeSash", oWindow.ParentCommon, CType(oWindow, Window))
            ' One list is reused for every lookup below. This method never clears it, so each call
            ' receives it with whatever earlier entries it still holds.
            Dim oSubInstructions As New MultilevelBomInstructionList
            ' A copy is made so the fallback below leaves sDoorPanelThickness as answered. Every
            ' later thickness test reads this copy.
            Dim sPanelThickness As String = sDoorPanelThickness
            ' A blank panel thickness falls back to frame thickness; every profile choice below
            ' tests this value.
            If sPanelThickness = "" Then sPanelThickness = sDoorFrameThickness
            ' Stays 0 when there is no windowset or no Number of Panels Wide question. "Astragal
            ' 1" then gets no adjacent slab, and "Astragal 2" gets neither slab.
            Dim dNumberOfPanelsWide As Single = 0
            ' AndAlso stops the LayoutQuestions read when the window has no windowset.
            If Not (oWindow.ParentWindowset Is Nothing) AndAlso _
               Not (oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing) Then
                ' CurrentFloatValue is converted to Single, and the Select below compares whole
                ' values. A fractional count such as 2.5 matches no case, so the adjacent slab
                ' stays empty.
                dNumberOfPanelsWide = CSng(oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue)

            End If

            Dim sOpposingSlab As String = ""
            Dim sAdjacentSlab As String = ""
            Dim sLeftSlabFrameName As String = ""
            Dim sRightSlabFrameName As String = ""
            ' Maps each astragal to the two frame BOMs beside it and to the slab subunits used for
            ' hinging. Astragal 1 sits between Panel 1 and Panel 2, Astragal 2 between Panel 2 and
            ' Panel 3, Astragal 3 between Panel 3 and Panel 4. Non-exterior doors leave all four
            ' names empty.
            If CC_IsExteriorDoor(oWindow) Then
                ' The Select compares names exactly. "Astragal 4", or any other name, matches no
                ' case and leaves all four names empty.
                Select Case oAstragalAssembly.Name
                    Case "Astragal 1"
                        sLeftSlabFrameName = "Panel 1"
                        sRightSlabFrameName = "Panel 2"

                        ' Astragal 1 always opposes the Left Slab. Only its adjacent slab depends
                        ' on the panel count.
                        sOpposingSlab = "Left Slab"
                        ' Compared as a Single, so only exactly 2, 3 or 4 match.
                        Select Case dNumberOfPanelsWide
                            Case 2
                                sAdjacentSlab = "Right Slab"
                            Case 3
                                sAdjacentSlab = "Center Slab"
                            Case 4
                                sAdjacentSlab = "Left Center Slab"
                        End Select
                    ' A panel count of 2 also leaves both slab names empty for Astragal 2, since
                    ' only 3 and 4 are handled. Its frame names are set on any count.
                    Case "Astragal 2"
                        sLeftSlabFrameName = "Panel 2"
                        sRightSlabFrameName = "Panel 3"
                        Select Case dNumberOfPanelsWide
                            Case 3
                                sOpposingSlab = "Center Slab"
                                sAdjacentSlab = "Right Slab"
                            Case 4
                                sOpposingSlab = "Left Center Slab"
                                sAdjacentSlab = "Right Center Slab"
                        End Select
                    ' Astragal 3 assumes a four-wide unit; the panel count is not checked.
                    Case "Astragal 3"
                        sLeftSlabFrameName = "Panel 3"
                        sRightSlabFrameName = "Panel 4"
                        sOpposingSlab = "Right Center Slab"
                        sAdjacentSlab = "Right Slab"
                End Select
            End If
            ' A later frame with the same name replaces an earlier match, so the last one in the
            ' BOM tree wins.
            Dim oHingedLeafFrame As MultilevelBom = Nothing
            Dim oStationaryLeafFrame As MultilevelBom = Nothing
            ' Names must match exactly. When several children share a name, the loops keep the
            ' last one and do not stop early.
            For Each oParentBOM As MultilevelBom In oWindow.MultiLevelBOM
                For Each oFrame As MultilevelBom In oParentBOM
                    If oFrame.Name = sLeftSlabFrameName Then
                        oHingedLeafFrame = oFrame
                    ElseIf oFrame.Name = sRightSlabFrameName Then
                        oStationaryLeafFrame = oFrame
                    End If
                Next
            Next
            ' The opposing slab is held as oHingedLeaf and the adjacent slab as oStationaryLeaf.
            ' Both stay Nothing when the names are empty or not found.
            Dim oHingedLeaf As AWindow = Nothing
            Dim oStationaryLeaf As AWindow = Nothing
            ' Only PANEL subunits are searched, the same type the panel path labels. Names are
            ' compared exactly against the slab names chosen above.
            For Each oSubunit As AWindow In oWindow.SubUnits.GetByType(CInt(SubUnitTypes.PANEL))
                If (oSubunit.SubUnitName = sOpposingSlab) Then
                    oHingedLeaf = oSubunit
                ElseIf (oSubunit.SubUnitName = sAdjacentSlab) Then
                    oStationaryLeaf = oSubunit
                End If
            Next
            'In most case, the panel hinging is defined as HL or HR
            'even for outswing door. However, for exterior outswing door,
            'the panel hinging is defined as L or R
            'Theoretically this is not the right way to define panel hinging for
            'exterior outswing door. For DW, this definititon makes the
            'geometry confusing. But, since it is existing definition, we are
            'going to use this

            Dim sLeftSlabHinging As String = CommonConstants.PK_LookupAttribute _
                (oWindow, "202", sDoorHinging, sOpposingSlab, sDoorOperation)
            ' Both slabs use the same lookup. "S" is the value the rest of the method treats as a
            ' stationary slab.
            Dim sRightSlabHinging As String = CommonConstants.PK_LookupAttribute _
               (oWindow, "202", sDoorHinging, sAdjacentSlab, sDoorOperation)
            ' True only for an astragal type starting "No" whose slabs swing apart: L then R on an
            ' outswing door, R then L on an inswing door. Every series branch below requires Not
            ' bIs2Panel. Such a unit therefore gets no astragal parts, only the Astragal Location
            ' and Is Subunit Included instructions.
            Dim bIs2Panel As Boolean = False

            If (sAstragalType.StartsWith("No")) Then
                If ((sDoorOperation = "Outswing") And (sLeftSlabHinging = "L") And _
                        (sRightSlabHinging = "R")) Or _
                    ((sDoorOperation = "Inswing") And (sLeftSlabHinging = "R") And _
                        (sRightSlabHinging = "L")) Then bIs2Panel = True
            End If
            ' True when either slab is stationary; this selects the stationary profiles and
            ' lengths below.
            Dim bIsStationaryLeaf As Boolean = False
            ' Either slab being "S" is enough. Any other hinging value, such as the "L" and "R"
            ' used by exterior outswing doors, counts as not stationary.
            If (sLeftSlabHinging = "S") Or (sRightSlabHinging = "S") Then bIsStationaryLeaf = True

            ' For VistaLuxe this replaces sFrameInteriorFinish outright, discarding any "Primed"
            ' set above. A hinged pair with a blank panel DW colour ends up blank here, with no
            ' frame fallback.
            If oWindow.SeriesName = "VistaLuxe Collection" Then

                If bIsStationaryLeaf Then
                    sFrameInteriorFinish = sFrameDWColor
                End If

                If Not bIsStationaryLeaf Then
                    sFrameInteriorFinish = sPanelDWColor
                End If

            End If

            ' The left slab counts as stationary when it alone is "S". When neither slab is "S",
            ' it follows the door hinging: inswing hinging ending "L", or outswing hinging ending
            ' "R". When both are "S" it stays False.
            Dim bIsLeftSlabStationary As Boolean = False
            ' Worked cases: left "S" only gives True, right "S" only gives False, and both "S"
            ' gives False. With neither "S", inswing hinging "HL" ends in L and gives True, while
            ' inswing "HR" gives False.
            If (sLeftSlabHinging = "S") And (sRightSlabHinging <> "S") Then
                bIsLeftSlabStationary = True
            ElseIf (sLeftSlabHinging <> "S") And (sRightSlabHinging <> "S") Then
                ' EndsWith looks only at the final text. For example, outswing hinging "HR" gives
                ' True and outswing "HL" gives False.
                If ((sDoorOperation = "Inswing") And (sDoorHinging.EndsWith("L"))) Or _
                    ((sDoorOperation = "Outswing") And (sDoorHinging.EndsWith("R"))) Then bIsLeftSlabStationary = True

            End If
            ' "Frame" whenever a slab is stationary. Otherwise it is the frame name on the
            ' stationary side of a hinged pair.
            Dim sPanelName As String = "Frame"
            ' Example: Astragal 1, neither slab "S", inswing hinging "HL". bIsLeftSlabStationary
            ' is True, so sPanelName is "Panel 1" and that becomes the Astragal Location.
            If Not bIsStationaryLeaf Then
                If bIsLeftSlabStationary Then
                    sPanelName = sLeftSlabFrameName
                Else
                    sPanelName = sRightSlabFrameName
                End If
            End If

            ' Written before the copy loop below, which finds frames by this same name or by a
            ' matching Panel Label.
            AddNewAssembyInstruction _
                (oAstragalAssembly, "Astragal Location", sPanelName)
            'finding the panel instructions for the sash and adding 
            'these instrucion to the assembly instructions
            For Each oParentBOM As MultilevelBom In oWindow.MultiLevelBOM
                ' With sPanelName "Frame", children named Frame match by name. With "Panel 1", a
                ' child named Panel 1, or one whose Panel Label value is Panel 1, matches.
                For Each oFrame As MultilevelBom In oParentBOM
                    ' Copies Is Subunit Included from the frame matched by label or name. Never
                    ' copied for "Astragal Only". For "Stationary Astragal Only", copied only when
                    ' the match is not the Frame itself.
                    If ((GetInstructionValues(oFrame.Instructions("Panel Label")) = sPanelName) Or _
                       (oFrame.Name = sPanelName)) AndAlso _
                       Not (oFrame.Instructions("Is Subunit Included") Is Nothing) AndAlso _
                       (Not ((oFrame.Name = "Frame") And (sCustomerType = "Stationary Astragal Only")) And _
                       Not (sCustomerType = "Astragal Only")) Then
                        AddNewAssembyInstruction _
                            (oAstragalAssembly, oFrame.Instructions("Is Subunit Included").Name, _
                             oFrame.Instructions("Is Subunit Included").Value)

                    End If
                Next
            Next

            ' dSashHeight is the whole unit height. It feeds only the Ultra, Heritage and Classic
            ' branch: its stationary lengths and its screen stop lengths. Every other length below
            ' uses dAstragalHeight.
            Dim dSashHeight As Single = oWindow.Height
            ' Starting value only. It is replaced by the opposing slab's OSMHeight component, then
            ' raised, never lowered, to a longer SubUnitLeftWidth component on the adjacent slab.
            Dim dAstragalHeight As Single = _
                   CustomValue("CalculateSashOSMHeight", _
                               oWindow.ParentCommon, oWindow)
            ' A missing opposing slab, or one without a drawing parametric, keeps the
            ' CalculateSashOSMHeight value as the astragal height.
            If Not (oHingedLeaf Is Nothing) Then
                Dim adpOpposingSlab As AAdvacnedDrawingParametric = oHingedLeaf.ADP

                If Not (adpOpposingSlab Is Nothing) Then
                    ' If several OSMHeight components exist, the last one wins.
                    For I As Integer = 0 To adpOpposingSlab.Components.Count - 1
                        ' For example, OSMHeight components with lengths 79 and then 80 leave 80,
                        ' and 80 then 79 leave 79, because the later component simply overwrites.
                        If adpOpposingSlab.Components(I).ComponentLocation = ComponentLocations.OSMHeight Then
                            dAstragalHeight = _
                                adpOpposingSlab.Components(I).Length
                        End If
                    Next
                End If
            End If
            ' The adjacent slab can only raise the height. A SubUnitLeftWidth of 81 over an
            ' astragal height of 80 gives 81, while 79 leaves 80.
            If Not (oStationaryLeaf Is Nothing) Then
                Dim adpAdjacentSlab As AAdvacnedDrawingParametric = oStationaryLeaf.ADP
                Dim dStationaryPanelFillerLength As Single = 0.0
                If Not (adpAdjacentSlab Is Nothing) Then
                    For I As Integer = 0 To adpAdjacentSlab.Components.Count - 1
                        If adpAdjacentSlab.Components(I).ComponentLocation = ComponentLocations.SubUnitLeftWidth Then
                            ' Only raises the height, so the astragal spans the taller of the two
                            ' sources.
                            If (adpAdjacentSlab.Components(I).Length > dAstragalHeight) Then
                                dAstragalHeight = _
                                    adpAdjacentSlab.Components(I).Length
                            End If
                        End If
                    Next
                End If
            End If
            ' Scratch values reused by every branch. Each part sets its part number and length
            ' just before its lookup, so a branch that skips an assignment inherits the previous
            ' part's value.
            Dim sAstragalPartNumber As String = ""
            Dim sWeatherstripPartNumber As String = ""
            Dim dAstragalPartLength As Single = 0.0
            Dim dAstragalOtherPartLength As Single = 0.0
            Dim sStationaryPanelFillerPartNumber As String = ""
            Dim sPilePadLookupCriteria As String = ""
            Dim dNumberofAstragalHalfEndCaps As Single = 0.0
            Dim sAstragalEndCapPartNumber As String = ""
            Dim dWoodWeatherstripExtensionLength As Single = 0.0
            Dim dWoodWeatherstripExtensionWidth As Single = 0.0
            ' Bevel inputs for the aluminium parts. 6.5 for a non-VistaLuxe inswing stationary
            ' leaf on an aluminium sill. 5 for an outswing stationary leaf on an aluminium sill,
            ' or for any Adjustable, Edge Glue, Mahogany, Oak or custom wood sill. Otherwise 0.
            ' Width is always 0.
            If (bIsStationaryLeaf) And (oWindow.SeriesName <> "VistaLuxe Collection") And (sDoorOperation = "Inswing") And (sDoorSill.StartsWith("Aluminum")) Then
                ' Example: a stationary inswing leaf on an aluminium sill outside VistaLuxe gives
                ' 6.5. A hinged inswing leaf on an Oak sill gives 5, because the wood sill tests
                ' do not depend on the leaf.
                dWoodWeatherstripExtensionLength = 6.5
                dWoodWeatherstripExtensionWidth = 0.0
            ElseIf ((bIsStationaryLeaf) And ((sDoorOperation = "Outswing") And (sDoorSill.StartsWith("Aluminum")))) Or _
                (sDoorSill.Contains("Adjustable")) Or (sDoorSill.Contains("Edge Glue")) Or _
                (sDoorSill = "Mahogany") Or (sDoorSill = "Oak") Or _
                (sDoorSill = "Custom Species Wood Sill") Then
                ' Adjustable and Edge Glue are substring tests, while Mahogany, Oak and the custom
                ' sill are exact matches.
                dWoodWeatherstripExtensionLength = 5
                dWoodWeatherstripExtensionWidth = 0.0
            End If
            ' VistaLuxe without complementary products.
            If (oWindow.SeriesName = "VistaLuxe Collection") And (Not bComplementaryProducts) And (Not bIs2Panel) Then
                ' And binds tighter than Or, so this reads (left not "S" and left not stationary)
                ' or (right not "S" and left stationary). When neither slab is "S", both this
                ' block and the B5605 block below add a weatherstrip.
                If Not (sLeftSlabHinging = "S") And Not (bIsLeftSlabStationary) Or _
                   Not (sRightSlabHinging = "S") And (bIsLeftSlabStationary) Then
                    ' Case by case, a single stationary slab on either side gives True, both slabs
                    ' "S" gives False, and neither "S" gives True.
                    sAstragalPartNumber = "B5603"
                    ' Inswing is 0.328125 shorter on an aluminium sill and 0.28125 longer on other
                    ' sills. Outswing is 0.3125 longer. Example: height 80, inswing, aluminium
                    ' sill gives 79.671875. Any other operation keeps the previous length.
                    If (sDoorOperation = "Inswing") Then
                        If (sDoorSill.StartsWith("Aluminum")) Then
                            ' Example at astragal height 80: inswing on aluminium gives 79.671875,
                            ' inswing on another sill gives 80.28125, and outswing gives 80.3125.
                            dAstragalPartLength = dAstragalHeight - 0.328125
                        Else
                            dAstragalPartLength = dAstragalHeight + 0.28125
                        End If
                    ElseIf (sDoorOperation = "Outswing") Then
                        dAstragalPartLength = dAstragalHeight + 0.3125
                    End If
                    ' Appended to the shared list, which is then passed to this weatherstrip
                    ' lookup and to every later lookup that takes the list.
                    oSubInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dAstragalPartLength)))
                    ' The weatherstrip is looked up with the same profile code in both code
                    ' positions, and with the weatherstrip colour as its colour argument.
                    CreatePartByLookup(oAstragalAssembly, "Weatherstrip", sAstragalPartNumber, sAstragalPartNumber, _
                                "Arloc Weatherstrip " & sWeatherstripColor, 1, sWeatherstripColor, "Arloc Weatherstrip", _
                                sProductSeqCode, oSubInstructions)
                    If (sDoorOperation = "Inswing") Then
                        ' Two end plugs per inswing weatherstrip, looked up without the shared
                        ' list, so no cut length is passed with them.
                        CreatePartByLookup(oAstragalAssembly, "Foam", "B5618", "5156100", _
                                           "Weatherstrip End Plug", 2, "", "Weatherstrip End Plug", _
                                           sProductSeqCode)
                        ' One pile seal per inswing weatherstrip side, also without the shared
                        ' list.
                        CreatePartByLookup(oAstragalAssembly, "Foam", "BFMDR", "5157220", _
                                          "Frame Astragal Pile Seal", 1, "", "Frame Astragal Pile Seal", _
                                          sProductSeqCode)
                        ' The pile pad is a fixed 2.5 regardless of height.
                        dAstragalPartLength = 2.5
                        oSubInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dAstragalPartLength)))
                        CreatePartByLookup(oAstragalAssembly, "Foam", "BFMMD", "5145370", "Astragal Pile Pad", 1, _
                                           "", "Astragal Pile Pad", sProductSeqCode, oSubInstructions)
                    End If
                End If


                ' Mirror of the B5603 test: (left not "S" and left stationary) or (right not "S"
                ' and left not stationary).
                If Not (sLeftSlabHinging = "S") And (bIsLeftSlabStationary) Or _
                   Not (sRightSlabHinging = "S") And Not (bIsLeftSlabStationary) Then
                    ' Case by case, a single stationary slab gives False, both slabs "S" gives
                    ' False, and neither "S" gives True. So a stationary pair never gets B5605.
                    sAstragalPartNumber = "B5605"
                    ' Inswing: 0.90625 less on aluminium sills, 0.15625 less otherwise. Outswing:
                    ' 0.21875 less on aluminium, 0.3125 more otherwise.
                    If (sDoorOperation = "Inswing") Then
                        If (sDoorSill.StartsWith("Aluminum")) Then
                            ' Example at height 80: inswing gives 79.09375 on aluminium and
                            ' 79.84375 on other sills. Outswing gives 79.78125 on aluminium and
                            ' 80.3125 on others.
                            dAstragalPartLength = dAstragalHeight - 0.90625
                        Else
                            dAstragalPartLength = dAstragalHeight - 0.15625

                        End If
                    ElseIf (sDoorOperation = "Outswing") Then
                        If (sDoorSill.StartsWith("Aluminum")) Then
                            dAstragalPartLength = dAstragalHeight - 0.21875
                        Else
                            ' A non-aluminium outswing adds 0.3125, the same as the B5603 outswing
                            ' length.
                            dAstragalPartLength = dAstragalHeight + 0.3125
                        End If
                    End If
                    oSubInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dAstragalPartLength)))
                    CreatePartByLookup(oAstragalAssembly, "Weatherstrip", sAstragalPartNumber, sAstragalPartNumber, _
                                "Arloc Weatherstrip " & sWeatherstripColor, 1, sWeatherstripColor, "Arloc Weatherstrip", _
                                sProductSeqCode, oSubInstructions)
                    If (sDoorOperation = "Inswing") Then
                        CreatePartByLookup(oAstragalAssembly, "Foam", "B5618", "5156100", _
                                           "Weatherstrip End Plug", 2, "", "Weatherstrip End Plug", _
                                           sProductSeqCode)
                        ' The backer rod runs the full astragal height.
                        dAstragalPartLength = dAstragalHeight
                        oSubInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dAstragalPartLength)))
                        ' The backer rod shares the B5618 code with the end plugs but uses its own
                        ' second code, and it does receive the shared list with a full-height Cut
                        ' Length.
                        CreatePartByLookup(oAstragalAssembly, "Foam", "B5618", "5160530", _
                                           "Weatherstrip Backer Rod", 1, "", "Weatherstrip Backer Rod", _
                                           sProductSeqCode, oSubInstructions)
                        CreatePartByLookup(oAstragalAssembly, "Foam", "BFMDR", "5157220", _
                                       "Frame Astragal Pile Seal", 1, "", "Frame Astragal Pile Seal", _
                                       sProductSeqCode)
                    End If
                End If

                'astragal filler piece (need margin cover for wood options)
                'weatherstrip also gets put on filler piece
                If ((sLeftSlabHinging = "S") And Not bIsLeftSlabStationary) Or _
                   ((sRightSlabHinging = "S") And bIsLeftSlabStationary) Then
                    ' With a single stationary slab, bIsLeftSlabStationary already follows it and
                    ' this test is False. It is True only when both slabs are "S", and then the
                    ' block below runs as well, giving two fillers and two filler covers.
                    sStationaryPanelFillerPartNumber = "Stationary Panel Filler"
                    ' Only the exact "1 3/4"" answer picks B5610. Every other thickness, blank
                    ' included, picks B5615.
                    If (sPanelThickness = "1 3/4""") Then
                        sAstragalPartNumber = "B5610"
                    Else
                        sAstragalPartNumber = "B5615"
                    End If
                    dAstragalPartLength = 0.0
                    sPilePadLookupCriteria = "Stationary Panel Filler Cover"
                    ' The filler cover is looked up as a weatherstrip-class part, B5013, with the
                    ' weatherstrip colour as its colour argument.
                    sWeatherstripPartNumber = "B5013"
                    dAstragalOtherPartLength = 0.0

                    ' Filler and cover lengths: ADA or No Sill +0.65625 and +0.15625; aluminium
                    ' inswing +0.0625 and -0.15625; aluminium outswing +0.125 and -0.625. Any
                    ' other sill leaves both at 0. Example: height 80 on an ADA sill gives
                    ' 80.65625 and 80.15625.
                    If (sDoorSill = "ADA-compliant w/ Thermal Break") Or (sDoorSill = "ADA-compliant w/o Thermal Break") Or (sDoorSill = "No Sill") Then
                        dAstragalPartLength = dAstragalHeight + 0.65625
                        dAstragalOtherPartLength = dAstragalHeight + 0.15625

                    ElseIf (sDoorSill.StartsWith("Aluminum")) Then
                        ' An aluminium sill with an operation other than Inswing or Outswing
                        ' leaves both lengths at 0.
                        If (sDoorOperation = "Inswing") Then
                            dAstragalPartLength = dAstragalHeight + 0.0625
                            dAstragalOtherPartLength = dAstragalHeight - 0.15625

                        ElseIf (sDoorOperation = "Outswing") Then
                            dAstragalPartLength = dAstragalHeight + 0.125
                            dAstragalOtherPartLength = dAstragalHeight - 0.625
                        End If
                    End If

                    ' Filler first, then its cover, each preceded by its own Cut Length appended
                    ' to the shared list.
                    oSubInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dAstragalPartLength)))
                    CreatePartByLookup(oAstragalAssembly, "Vinyl Component", sAstragalPartNumber, sAstragalPartNumber, _
                                        "Stationary Panel Filler", 1, "", "Stationary Panel Filler", _
                                        sProductSeqCode, oSubInstructions)

                    ' The cover's length comes from dAstragalOtherPartLength, set in the same sill
                    ' test as the filler.
                    oSubInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dAstragalOtherPartLength)))
                    CreatePartByLookup(oAstragalAssembly, "Weatherstrip", sWeatherstripPartNumber, sWeatherstripPartNumber, _
                                        "Stationary Panel Filler Cover", 1, sWeatherstripColor, "Stationary Panel Filler Cover", _
                                        sProductSeqCode, oSubInstructions)
                End If

                If ((sLeftSlabHinging = "S") And bIsLeftSlabStationary) Or _
                       ((sRightSlabHinging = "S") And Not bIsLeftSlabStationary) Then
                    ' Handles the usual single stationary slab on either side.
                    sStationaryPanelFillerPartNumber = "Stationary Panel Filler"

                    If (sPanelThickness = "1 3/4""") Then
                        sAstragalPartNumber = "B5610"
                    Else
                        sAstragalPartNumber = "B5615"
                    End If

                    dAstragalPartLength = 0.0
                    sPilePadLookupCriteria = "Stationary Panel Filler Cover"
                    sWeatherstripPartNumber = "B5013"
                    dAstragalOtherPartLength = 0.0

                    ' Example at height 80 on an aluminium outswing: a filler of 80.125 and a
                    ' cover of 79.375. On an aluminium inswing: 80.0625 and 79.84375.
                    If (sDoorSill = "ADA-compliant w/ Thermal Break") Or (sDoorSill = "ADA-compliant w/o Thermal Break") Or (sDoorSill = "No Sill") Then
                        dAstragalPartLength = dAstragalHeight + 0.65625
                        dAstragalOtherPartLength = dAstragalHeight + 0.15625
                    ElseIf (sDoorSill.StartsWith("Aluminum")) Then
                        If (sDoorOperation = "Inswing") Then
                            dAstragalPartLength = dAstragalHeight + 0.0625
                            dAstragalOtherPartLength = dAstragalHeight - 0.15625

                        ElseIf (sDoorOperation = "Outswing") Then
                            dAstragalPartLength = dAstragalHeight + 0.125
                            dAstragalOtherPartLength = dAstragalHeight - 0.625
                        End If
                    End If

                    oSubInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dAstragalPartLength)))
                    CreatePartByLookup(oAstragalAssembly, "Vinyl Component", sAstragalPartNumber, sAstragalPartNumber, _
                                        "Stationary Panel Filler", 1, "", "Stationary Panel Filler", _
                                        sProductSeqCode, oSubInstructions)

                    oSubInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dAstragalOtherPartLength)))
                    CreatePartByLookup(oAstragalAssembly, "Weatherstrip", sWeatherstripPartNumber, sWeatherstripPartNumber, _
                                        "Stationary Panel Filler Cover", 1, sWeatherstripColor, "Stationary Panel Filler Cover", _
                                        sProductSeqCode, oSubInstructions)
                End If

                ' Inswing extension: stationary uses 2611 for 2 1/8", else 2783; hinged uses 2607
                ' for 2 1/8", else 2615. Any thickness other than 2 1/8" takes the second profile.
                If (sDoorOperation = "Inswing") Then
                    ' "Stationary" here means bIsStationaryLeaf, which is true when either slab is
                    ' "S". It is not the left-slab flag used for the weatherstrip sides.
                    If (bIsStationaryLeaf) Then
                        If sPanelThickness = "2 1/8""" Then
                            sAstragalPartNumber = "2611"
                        Else
                            sAstragalPartNumber = "2783"
                            ' Tenon Type is added only for profile 2783.
                            oSubInstructions.Add(New MultilevelBomInstruction("Tenon Type", _
                                    CStr(GetTenonTypeForProfile(oWindow, oAstragalAssembly, sAstragalPartNumber))))
                        End If

                        ' Stationary extension is +0.125 on aluminium sills and +0.65625
                        ' otherwise; hinged stays at the astragal height.
                        If (sDoorSill.StartsWith("Aluminum")) Then
                            ' Example at height 80: stationary on aluminium gives 80.125,
                            ' stationary on other sills 80.65625, and hinged 80.
                            dAstragalPartLength = dAstragalHeight + 0.125
                        Else
                            dAstragalPartLength = dAstragalHeight + 0.65625
                        End If
                    Else
                        If sPanelThickness = "2 1/8""" Then
                            sAstragalPartNumber = "2607"
                        Else
                            sAstragalPartNumber = "2615"
                        End If
                        dAstragalPartLength = dAstragalHeight
                    End If
                    oSubInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dAstragalPartLength)))
                    ' The species is the panel interior species for both stationary and hinged
                    ' extensions.
                    oSubInstructions.Add(New MultilevelBomInstruction("Species", sPanelInteriorSpecies))
                    ' Stationary parts take the frame interior colour, hinged parts the panel
                    ' interior colour.
                    If (bIsStationaryLeaf) Then oSubInstructions.Add(New MultilevelBomInstruction("Color", sFrameInteriorColorFinish))
                    If Not (bIsStationaryLeaf) Then oSubInstructions.Add(New MultilevelBomInstruction("Color", sPanelInteriorColorFinish))
                    ' The wood extension lookup passes a blank colour argument. Its colour travels
                    ' only as the Color instruction in the list.
                    CreatePartByLookup(oAstragalAssembly, "Wood Part", sAstragalPartNumber, sAstragalPartNumber, _
                           "Astragal Extension", 1, "", "Astragal Extension", sProductSeqCode, oSubInstructions)

                    '2nd astragal part
                    sAstragalPartNumber = "B1001"
                    ' B1001: stationary is 0.234375 less on aluminium and full height otherwise;
                    ' hinged is 1.203125 less on aluminium and 0.421875 less otherwise. Example:
                    ' height 80, hinged, aluminium sill gives 78.796875.
                    If (bIsStationaryLeaf) Then
                        ' Example at height 80: stationary on aluminium gives 79.765625, hinged on
                        ' aluminium 78.796875, and hinged on other sills 79.578125.
                        If (sDoorSill.StartsWith("Aluminum")) Then
                            dAstragalPartLength = dAstragalHeight - 0.234375
                        Else
                            dAstragalPartLength = dAstragalHeight
                        End If
                    Else
                        If (sDoorSill.StartsWith("Aluminum")) Then
                            dAstragalPartLength = dAstragalHeight - 1.203125
                        Else
                            dAstragalPartLength = dAstragalHeight - 0.421875
                        End If
                    End If
                    oSubInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dAstragalPartLength)))
                    ' The bevel inputs set before the series branches go to each aluminium part.
                    ' The wood parts in this branch receive no bevel instructions.
                    oSubInstructions.AddRange( _
                      AddBevelAndEdgeAngleInstructions( _
                      dWoodWeatherstripExtensionLength, dWoodWeatherstripExtensionWidth))
                    ' Finish comes from sPanelInteriorFinish; colour codes come from the panel
                    ' exterior lookup, with frame fallback.
                    oSubInstructions.Add(New MultilevelBomInstruction("Finish Type", sPanelInteriorFinish))
                    ' The panel's code is used, or the frame's where the panel value was blank and
                    ' was replaced near the top of this path.
                    oSubInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", sPanelExteriorColorCode))
                    oSubInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", sPanelExteriorColorAbbreviation))
                    oSubInstructions.Add(New MultilevelBomInstruction("Color_QA", sPanelExteriorColor_QA))
                    ' The colour argument is sFrameInteriorFinish, which may have been forced to
                    ' "Primed" by the unfinished or aluminium override earlier.
                    CreatePartByLookup(oAstragalAssembly, "Aluminum Extrusion", sAstragalPartNumber, sAstragalPartNumber, _
                           "Astragal Base", 1, sFrameInteriorFinish, "Astragal Base", sProductSeqCode, oSubInstructions)

                    ' third astragal part
                    sAstragalPartNumber = "B1088"
                    ' B1088 matches B1001 except for the stationary aluminium deduction, which is
                    ' 0.1875.
                    If (bIsStationaryLeaf) Then
                        If (sDoorSill.StartsWith("Aluminum")) Then
                            ' Example at height 80, stationary on aluminium: B1088 is 79.8125
                            ' against 79.765625 for B1001. Hinged lengths match B1001's.
                            dAstragalPartLength = dAstragalHeight - 0.1875
                        Else
                            dAstragalPartLength = dAstragalHeight
                        End If
                    Else
                        If (sDoorSill.StartsWith("Aluminum")) Then
                            dAstragalPartLength = dAstragalHeight - 1.203125
                        Else
                            dAstragalPartLength = dAstragalHeight - 0.421875
                        End If
                    End If
                    oSubInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dAstragalPartLength)))
                    oSubInstructions.AddRange( _
                      AddBevelAndEdgeAngleInstructions( _
                      dWoodWeatherstripExtensionLength, dWoodWeatherstripExtensionWidth))
                    oSubInstructions.Add(New MultilevelBomInstruction("Finish Type", sPanelInteriorFinish))
                    oSubInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", sPanelExteriorColorCode))
                    oSubInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", sPanelExteriorColorAbbreviation))
                    oSubInstructions.Add(New MultilevelBomInstruction("Color_QA", sPanelExteriorColor_QA))
                    CreatePartByLookup(oAstragalAssembly, "Aluminum Extrusion", sAstragalPartNumber, sAstragalPartNumber, _
                           "Astragal Cap", 1, sFrameInteriorFinish, "Astragal Cap", sProductSeqCode, oSubInstructions)
                    ' Two half end caps for a trapezoid, one otherwise.
                    dNumberofAstragalHalfEndCaps = CSng(2)
                    If oWindow.Shape <> WindowTypes.TRAPEZOID Then dNumberofAstragalHalfEndCaps = CSng(1)
                    ' The end cap is chosen from sFrameInteriorFinish: the first colour list gives
                    ' 5038373, the second gives 5038375, and any other value, blank included,
                    ' gives 5038374.
                    Select Case sFrameInteriorFinish
                        ' Example: sFrameInteriorFinish "White" gives 5038373, "Sand" gives
                        ' 5038375, and "Primed" gives 5038374.
                        Case "Abalone", "Alabaster", "Ultra Pure White", "White"
                            sAstragalEndCapPartNumber = "5038373"
                        Case "Basil", "Bay Leaf", "Beige", "Butterscotch", "Camel", "Cape Cod", "Frosted Jade", "Green Tea Leaf", "Kiwi", "Manchester", "Mystic Ivy", "Natural Cotton", "Patriotic Blue", "Pumpkin Spice", "Sand", "Spice Vinegar", "Steel Blue", "Timberwolf", "Waterford"
                            sAstragalEndCapPartNumber = "5038375"
                        Case Else
                            sAstragalEndCapPartNumber = "5038374"

                    End Select
                    ' The end cap count is a Single, so 1 or 2 is passed as a real number. The
                    ' shared list is passed as well.
                    CreatePartByLookup(oAstragalAssembly, "End Cap", "BHDDR", sAstragalEndCapPartNumber, _
                    "Astragal End Cap", dNumberofAstragalHalfEndCaps, "", "Astragal End Cap", sProductSeqCode, oSubInstructions)
                ElseIf (sDoorOperation = "Outswing") Then
                    ' Outswing stationary first piece: 2573 for 2 1/8" (+0.765625 on aluminium,
                    ' +0.65625 otherwise), else 2564 (+0.734375 on aluminium, +0.65625 otherwise).
                    ' The hinged piece is 2574 or 2660 at full height.
                    If (bIsStationaryLeaf) Then
                        'first frame piece
                        If (sPanelThickness = "2 1/8""") Then
                            ' Example at height 80: 2573 gives 80.765625 on aluminium and 80.65625
                            ' otherwise. 2564 gives 80.734375 on aluminium.
                            sAstragalPartNumber = "2573"
                            If (sDoorSill.StartsWith("Aluminum")) Then
                                dAstragalPartLength = dAstragalHeight + 0.765625
                            Else
                                dAstragalPartLength = dAstragalHeight + 0.65625
                            End If
                        Else
                            sAstragalPartNumber = "2564"
                            If (sDoorSill.StartsWith("Aluminum")) Then
                                dAstragalPartLength = dAstragalHeight + 0.734375
                            Else
                                dAstragalPartLength = dAstragalHeight + 0.65625
                            End If
                        End If
                    Else

                        '1 piece frame piece
                        If (sPanelThickness = "2 1/8""") Then
                            ' Only the exact 2 1/8" answer gives 2574. Every other thickness,
                            ' blank included, gives 2660, at full astragal height.
                            sAstragalPartNumber = "2574"
                        Else
                            sAstragalPartNumber = "2660"
                        End If
                        dAstragalPartLength = dAstragalHeight
                    End If
                    oSubInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dAstragalPartLength)))
                    oSubInstructions.Add(New MultilevelBomInstruction("Species", sPanelInteriorSpecies))
                    If bIsStationaryLeaf Then oSubInstructions.Add(New MultilevelBomInstruction("Color", sFrameInteriorColorFinish))
                    If Not bIsStationaryLeaf Then oSubInstructions.Add(New MultilevelBomInstruction("Color", sPanelInteriorColorFinish))
                    CreatePartByLookup(oAstragalAssembly, "Wood Part", sAstragalPartNumber, sAstragalPartNumber, _
                            "Astragal Extension", 1, "", "Astragal Extension", sProductSeqCode, oSubInstructions)


                    'second frame piece (applies to both)
                    sAstragalPartNumber = "2870"
                    ' 2870 and 2808 share lengths except for the stationary aluminium deduction
                    ' (0.65625 vs 0.640625). Hinged: 0.9375 less on aluminium, 0.5 less otherwise.
                    If (bIsStationaryLeaf) Then
                        If (sDoorSill.StartsWith("Aluminum")) Then
                            ' Example at height 80, stationary on aluminium: 2870 gives 79.34375
                            ' and 2808 gives 79.359375.
                            dAstragalPartLength = dAstragalHeight - 0.65625
                        Else
                            dAstragalPartLength = dAstragalHeight + 0.15625
                        End If
                    Else
                        If (sDoorSill.StartsWith("Aluminum")) Then
                            ' Hinged example at height 80: 79.0625 on aluminium and 79.5 on other
                            ' sills, for both 2870 and 2808.
                            dAstragalPartLength = dAstragalHeight - 0.9375
                        Else
                            dAstragalPartLength = dAstragalHeight - 0.5
                        End If
                    End If
                    oSubInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dAstragalPartLength)))
                    oSubInstructions.Add(New MultilevelBomInstruction("Species", sPanelInteriorSpecies))
                    If bIsStationaryLeaf Then oSubInstructions.Add(New MultilevelBomInstruction("Color", sFrameInteriorColorFinish))
                    If Not bIsStationaryLeaf Then oSubInstructions.Add(New MultilevelBomInstruction("Color", sPanelInteriorColorFinish))
                    CreatePartByLookup(oAstragalAssembly, "Wood Part", sAstragalPartNumber, sAstragalPartNumber, _
                           "Astragal Base Cap", 1, "", "Astragal Base Cap", sProductSeqCode, oSubInstructions)

                    '3rd frame piece (Different from 4 piece frame - different part number )
                    sAstragalPartNumber = "2808"
                    If (bIsStationaryLeaf) Then
                        If (sDoorSill.StartsWith("Aluminum")) Then
                            dAstragalPartLength = dAstragalHeight - 0.640625
                        Else
                            dAstragalPartLength = dAstragalHeight + 0.15625
                        End If
                    Else
                        If (sDoorSill.StartsWith("Aluminum")) Then
                            dAstragalPartLength = dAstragalHeight - 0.9375
                        Else
                            dAstragalPartLength = dAstragalHeight - 0.5
                        End If
                    End If
                    oSubInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dAstragalPartLength)))
                    oSubInstructions.Add(New MultilevelBomInstruction("Species", sPanelInteriorSpecies))
                    If bIsStationaryLeaf Then oSubInstructions.Add(New MultilevelBomInstruction("Color", sFrameInteriorColorFinish))
                    If Not bIsStationaryLeaf Then oSubInstructions.Add(New MultilevelBomInstruction("Color", sPanelInteriorColorFinish))
                    CreatePartByLookup(oAstragalAssembly, "Wood Part", sAstragalPartNumber, sAstragalPartNumber, _
                           "Astragal Base", 1, "", "Astragal Base", sProductSeqCode, oSubInstructions)

                    ' The cover follows the three wood parts and comes before its retaining clip.
                    sAstragalPartNumber = "BU606"
                    ' BU606 stationary: +0.75 on aluminium, +0.65625 otherwise; hinged runs full
                    ' height.
                    If (bIsStationaryLeaf) Then
                        If (sDoorSill.StartsWith("Aluminum")) Then
                            ' Example at height 80, stationary: 80.75 on aluminium and 80.65625 on
                            ' other sills.
                            dAstragalPartLength = dAstragalHeight + 0.75
                        Else
                            dAstragalPartLength = dAstragalHeight + 0.65625
                        End If
                    Else
                        dAstragalPartLength = dAstragalHeight
                    End If
                    oSubInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dAstragalPartLength)))
                    oSubInstructions.AddRange( _
                      AddBevelAndEdgeAngleInstructions( _
                      dWoodWeatherstripExtensionLength, dWoodWeatherstripExtensionWidth))
                    oSubInstructions.Add(New MultilevelBomInstruction("Finish Type", sPanelInteriorFinish))
                    oSubInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", sPanelExteriorColorCode))
                    oSubInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", sPanelExteriorColorAbbreviation))
                    oSubInstructions.Add(New MultilevelBomInstruction("Color_QA", sPanelExteriorColor_QA))
                    CreatePartByLookup(oAstragalAssembly, "Aluminum Extrusion", sAstragalPartNumber, sAstragalPartNumber, _
                        "Astragal Cover", 1, sFrameInteriorFinish, "Astragal Cover", sProductSeqCode, oSubInstructions)

                    sAstragalPartNumber = "BU618"
                    ' BU618 stationary: +0.5625 on aluminium, +0.5 otherwise; hinged is 0.03215
                    ' less.
                    If (bIsStationaryLeaf) Then
                        If (sDoorSill.StartsWith("Aluminum")) Then
                            dAstragalPartLength = dAstragalHeight + 0.5625
                        Else
                            dAstragalPartLength = dAstragalHeight + 0.5
                        End If
                    Else
                        ' Example at hinged height 80: 79.96785.
                        dAstragalPartLength = dAstragalHeight - 0.03215
                    End If
                    oSubInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dAstragalPartLength)))
                    CreatePartByLookup(oAstragalAssembly, "Vinyl Component", sAstragalPartNumber, sAstragalPartNumber, _
                                        "Astragal Cover Retaining Clip", 1, "", "Astragal Cover Retaining Clip", _
                                         sProductSeqCode, oSubInstructions)

                    ' Margin cover and bulb weatherstrip are added only when Astragal Margin Cover
                    ' is "Yes", and only on the same side as B5603. They are created on leaf frame
                    ' BOMs rather than the astragal assembly, inside a check that the leaf frame
                    ' was found.
                    If (((Not (sLeftSlabHinging = "S") And Not bIsLeftSlabStationary) Or ((Not (sRightSlabHinging = "S") And bIsLeftSlabStationary))) And (sAstragalMarginCover = "Yes")) Then
                        ' Both the margin cover and its bulb weatherstrip are cut at the astragal
                        ' height, with no sill adjustment.
                        sAstragalPartNumber = "BU675"
                        sWeatherstripPartNumber = "B5099"
                        dAstragalPartLength = dAstragalHeight
                        ' Reached when bIsLeftSlabStationary is False and the left slab is not
                        ' "S". That covers neither slab "S" with hinging toward the right, or only
                        ' the right slab "S". The parts go to the frame named by
                        ' sLeftSlabFrameName.
                        If Not (sLeftSlabHinging = "S") And Not (bIsLeftSlabStationary) Then
                            If (Not oHingedLeafFrame Is Nothing) Then
                                If (Not oHingedLeafFrame Is Nothing) Then
                                    oSubInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dAstragalPartLength)))
                                    oSubInstructions.Add(New MultilevelBomInstruction("Finish Type", sPanelInteriorFinish))
                                    oSubInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", sPanelExteriorColorCode))
                                    oSubInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", sPanelExteriorColorAbbreviation))
                                    oSubInstructions.Add(New MultilevelBomInstruction("Color_QA", sPanelExteriorColor_QA))
                                    ' Created on the leaf frame BOM and given the same shared list
                                    ' as every earlier lookup.
                                    CreatePartByLookup(oHingedLeafFrame, "Aluminum Extrusion",
                                            sAstragalPartNumber, sAstragalPartNumber, _
                                             "Astragal Margin Cover", 1, sFrameInteriorFinish, _
                                            "Astragal Margin Cover", sProductSeqCode, oSubInstructions)
                                    oSubInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dAstragalPartLength)))
                                    ' The bulb weatherstrip is always looked up in "Black", not in
                                    ' the weatherstrip colour answer.
                                    CreatePartByLookup(oHingedLeafFrame, "Weatherstrip",
                                            sWeatherstripPartNumber, sWeatherstripPartNumber, _
                                            "Outswing Margin Cover Bulb Weatherstrip", 1, "Black", _
                                            "Outswing Margin Cover Bulb Weatherstrip", sProductSeqCode, oSubInstructions)
                                End If
                            End If
                        ElseIf Not (sRightSlabHinging = "S") And (bIsLeftSlabStationary) Then
                            ' Reached when the left slab is stationary, either because only the
                            ' left slab is "S" or because neither is and the hinging points left.
                            ' The parts go to the frame named by sRightSlabFrameName.
                            If (Not oStationaryLeafFrame Is Nothing) Then
                                If (Not oStationaryLeafFrame Is Nothing) Then
                                    oSubInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dAstragalPartLength)))
                                    oSubInstructions.Add(New MultilevelBomInstruction("Finish Type", sPanelInteriorFinish))
                                    oSubInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", sPanelExteriorColorCode))
                                    oSubInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", sPanelExteriorColorAbbreviation))
                                    oSubInstructions.Add(New MultilevelBomInstruction("Color_QA", sPanelExteriorColor_QA))
                                    CreatePartByLookup(oStationaryLeafFrame, "Aluminum Extrusion",
                                            sAstragalPartNumber, sAstragalPartNumber, _
                                             "Astragal Margin Cover", 1, sFrameInteriorFinish, _
                                             "Astragal Margin Cover", sProductSeqCode, oSubInstructions)
                                    oSubInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dAstragalPartLength)))
                                    CreatePartByLookup(oStationaryLeafFrame, "Weatherstrip", sWeatherstripPartNumber, sWeatherstripPartNumber, _
                                            "Outswing Margin Cover Bulb Weatherstrip", 1, "Black", _
                                            "Outswing Margin Cover Bulb Weatherstrip", sProductSeqCode, oSubInstructions)
                                End If
                            End If
                        End If
                    End If
                End If
            ElseIf ((oWindow.SeriesName = "VistaLuxe Collection") AndAlso (bComplementaryProducts)) And (Not bIs2Panel) Then
                ' Complementary products follow the same weatherstrip and hinging rules as above.
                ' Differences: the filler is B5620 or B5621 with no filler cover, and the wood
                ' profiles key on 2 1/4" instead of 2 1/8".
                If Not (sLeftSlabHinging = "S") And Not (bIsLeftSlabStationary) Or _
                   Not (sRightSlabHinging = "S") And (bIsLeftSlabStationary) Then
                    ' Uses the same B5603 lengths and inswing foam parts as the non-complementary
                    ' branch.
                    sAstragalPartNumber = "B5603"

                    If (sDoorOperation = "Inswing") Then
                        ' Example at height 80: inswing gives 79.671875 on aluminium and 80.28125
                        ' otherwise, and outswing gives 80.3125.
                        If (sDoorSill.StartsWith("Aluminum")) Then
                            dAstragalPartLength = dAstragalHeight - 0.328125
                        Else
                            dAstragalPartLength = dAstragalHeight + 0.28125
                        End If
                    ElseIf (sDoorOperation = "Outswing") Then
                        dAstragalPartLength = dAstragalHeight + 0.3125
                    End If
                    oSubInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dAstragalPartLength)))
                    CreatePartByLookup(oAstragalAssembly, "Weatherstrip", sAstragalPartNumber, sAstragalPartNumber, _
                                "Arloc Weatherstrip " & sWeatherstripColor, 1, sWeatherstripColor, "Arloc Weatherstrip", _
                                sProductSeqCode, oSubInstructions)
                    If (sDoorOperation = "Inswing") Then
                        CreatePartByLookup(oAstragalAssembly, "Foam", "B5618", "5156100", _
                                           "Weatherstrip End Plug", 2, "", "Weatherstrip End Plug", _
                                           sProductSeqCode)
                        CreatePartByLookup(oAstragalAssembly, "Foam", "BFMDR", "5157220", _
                                          "Frame Astragal Pile Seal", 1, "", "Frame Astragal Pile Seal", _
                                          sProductSeqCode)
                        ' The pile pad is again a fixed 2.5.
                        dAstragalPartLength = 2.5
                        oSubInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dAstragalPartLength)))
                        CreatePartByLookup(oAstragalAssembly, "Foam", "BFMMD", "5145370", "Astragal Pile Pad", 1, _
                                           "", "Astragal Pile Pad", sProductSeqCode, oSubInstructions)
                    End If
                End If


                ' Same B5605 side test and lengths as the non-complementary branch.
                If Not (sLeftSlabHinging = "S") And (bIsLeftSlabStationary) Or _
                   Not (sRightSlabHinging = "S") And Not (bIsLeftSlabStationary) Then
                    sAstragalPartNumber = "B5605"
                    If (sDoorOperation = "Inswing") Then
                        If (sDoorSill.StartsWith("Aluminum")) Then
                            ' Example at height 80: inswing on aluminium gives 79.09375. Outswing
                            ' gives 79.78125 on aluminium.
                            dAstragalPartLength = dAstragalHeight - 0.90625
                        Else
                            dAstragalPartLength = dAstragalHeight - 0.15625

                        End If
                    ElseIf (sDoorOperation = "Outswing") Then
                        If (sDoorSill.StartsWith("Aluminum")) Then
                            dAstragalPartLength = dAstragalHeight - 0.21875
                        Else
                            dAstragalPartLength = dAstragalHeight + 0.3125
                        End If
                    End If
                    oSubInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dAstragalPartLength)))
                    CreatePartByLookup(oAstragalAssembly, "Weatherstrip", sAstragalPartNumber, sAstragalPartNumber, _
                                "Arloc Weatherstrip " & sWeatherstripColor, 1, sWeatherstripColor, "Arloc Weatherstrip", _
                                sProductSeqCode, oSubInstructions)
                    If (sDoorOperation = "Inswing") Then
                        CreatePartByLookup(oAstragalAssembly, "Foam", "B5618", "5156100", _
                                           "Weatherstrip End Plug", 2, "", "Weatherstrip End Plug", _
                                           sProductSeqCode)
                        dAstragalPartLength = dAstragalHeight
                        oSubInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dAstragalPartLength)))
                        CreatePartByLookup(oAstragalAssembly, "Foam", "B5618", "5160530", _
                                           "Weatherstrip Backer Rod", 1, "", "Weatherstrip Backer Rod", _
                                           sProductSeqCode, oSubInstructions)
                        CreatePartByLookup(oAstragalAssembly, "Foam", "BFMDR", "5157220", _
                                       "Frame Astragal Pile Seal", 1, "", "Frame Astragal Pile Seal", _
                                       sProductSeqCode)
                    End If
                End If

                'astragal filler piece (need margin cover for wood options)
                If ((sLeftSlabHinging = "S") And Not bIsLeftSlabStationary) Or _
                   ((sRightSlabHinging = "S") And bIsLeftSlabStationary) Then
                    ' Example at height 80 on "No Sill": the filler is 80.65625, and no cover part
                    ' follows it on this branch.
                    sStationaryPanelFillerPartNumber = "Stationary Panel Filler"
                    If (sPanelThickness = "1 3/4""") Then
                        sAstragalPartNumber = "B5620"
                    Else
                        sAstragalPartNumber = "B5621"
                    End If
                    dAstragalPartLength = 0.0


                    ' Filler length: ADA or No Sill +0.65625; aluminium +0.0625 inswing or +0.125
                    ' outswing; other sills 0.
                    If (sDoorSill = "ADA-compliant w/ Thermal Break") Or (sDoorSill = "ADA-compliant w/o Thermal Break") Or (sDoorSill = "No Sill") Then
                        dAstragalPartLength = dAstragalHeight + 0.65625
                    ElseIf (sDoorSill.StartsWith("Aluminum")) Then
                        If (sDoorOperation = "Inswing") Then
                            ' Example at height 80: an aluminium inswing gives 80.0625 and an
                            ' aluminium outswing 80.125.
                            dAstragalPartLength = dAstragalHeight + 0.0625

                        ElseIf (sDoorOperation = "Outswing") Then
                            dAstragalPartLength = dAstragalHeight + 0.125
                        End If
                    End If

                    oSubInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dAstragalPartLength)))
                    CreatePartByLookup(oAstragalAssembly, "Vinyl Component", sAstragalPartNumber, sAstragalPartNumber, _
                                        "Stationary Panel Filler", 1, "", "Stationary Panel Filler", _
                                        sProductSeqCode, oSubInstructions)

                End If

                If ((sLeftSlabHinging = "S") And bIsLeftSlabStationary) Or _
                       ((sRightSlabHinging = "S") And Not bIsLeftSlabStationary) Then
                    sStationaryPanelFillerPartNumber = "Stationary Panel Filler"

                    If (sPanelThickness = "1 3/4""") Then
                        sAstragalPartNumber = "B5620"
                    Else
                        sAstragalPartNumber = "B5621"
                    End If

                    dAstragalPartLength = 0.0

                    If (sDoorSill = "ADA-compliant w/ Thermal Break") Or (sDoorSill = "ADA-compliant w/o Thermal Break") Or (sDoorSill = "No Sill") Then
                        dAstragalPartLength = dAstragalHeight + 0.65625
                    ElseIf (sDoorSill.StartsWith("Aluminum")) Then
                        If (sDoorOperation = "Inswing") Then
                            dAstragalPartLength = dAstragalHeight + 0.0625
                        ElseIf (sDoorOperation = "Outswing") Then
                            dAstragalPartLength = dAstragalHeight + 0.125
                        End If
                    End If

                    oSubInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dAstragalPartLength)))
                    CreatePartByLookup(oAstragalAssembly, "Vinyl Component", sAstragalPartNumber, sAstragalPartNumber, _
                                        "Stationary Panel Filler", 1, "", "Stationary Panel Filler", _
                                        sProductSeqCode, oSubInstructions)
                End If

                If (sDoorOperation = "Inswing") Then
                    If (bIsStationaryLeaf) Then
                        ' Inswing extension: stationary uses 2642 for 2 1/4", else 2783 with tenon
                        ' type; hinged uses 2637 for 2 1/4", else 2615.
                        If sPanelThickness = "2 1/4""" Then
                            ' Example: a stationary 2 1/4" leaf gives 2642 with no tenon type. A
                            ' stationary 2 1/8" leaf gives 2783 with a tenon type, since only 2
                            ' 1/4" is special on this branch.
                            sAstragalPartNumber = "2642"
                        Else
                            sAstragalPartNumber = "2783"
                            oSubInstructions.Add(New MultilevelBomInstruction("Tenon Type", _
                                  CStr(GetTenonTypeForProfile(oWindow, oAstragalAssembly, sAstragalPartNumber))))

                        End If
                        If (sDoorSill.StartsWith("Aluminum")) Then
                            dAstragalPartLength = dAstragalHeight + 0.125
                        Else
                            dAstragalPartLength = dAstragalHeight + 0.65625
                        End If
                    Else
                        If sPanelThickness = "2 1/4""" Then
                            ' A hinged 2 1/4" leaf gives 2637 and any other thickness gives 2615,
                            ' both at full astragal height.
                            sAstragalPartNumber = "2637"
                        Else
                            sAstragalPartNumber = "2615"
                        End If
                        dAstragalPartLength = dAstragalHeight
                    End If
                    oSubInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dAstragalPartLength)))
                    oSubInstructions.Add(New MultilevelBomInstruction("Species", sPanelInteriorSpecies))
                    If bIsStationaryLeaf Then oSubInstructions.Add(New MultilevelBomInstruction("Color", sFrameInteriorColorFinish))
                    If Not bIsStationaryLeaf Then oSubInstructions.Add(New MultilevelBomInstruction("Color", sPanelInteriorColorFinish))
                    CreatePartByLookup(oAstragalAssembly, "Wood Part", sAstragalPartNumber, sAstragalPartNumber, _
                           "Astragal Extension", 1, "", "Astragal Extension", sProductSeqCode, oSubInstructions)

                    '2nd astragal part
                    sAstragalPartNumber = "B1001"
                    If (bIsStationaryLeaf) Then
                        If (sDoorSill.StartsWith("Aluminum")) Then
                            dAstragalPartLength = dAstragalHeight - 0.234375
                        Else
                            dAstragalPartLength = dAstragalHeight
                        End If
                    Else
                        If (sDoorSill.StartsWith("Aluminum")) Then
                            dAstragalPartLength = dAstragalHeight - 1.203125
                        Else
                            dAstragalPartLength = dAstragalHeight - 0.421875
                        End If
                    End If
                    oSubInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dAstragalPartLength)))
                    oSubInstructions.AddRange( _
                      AddBevelAndEdgeAngleInstructions( _
                      dWoodWeatherstripExtensionLength, dWoodWeatherstripExtensionWidth))
                    oSubInstructions.Add(New MultilevelBomInstruction("Finish Type", sPanelInteriorFinish))
                    oSubInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", sPanelExteriorColorCode))
                    oSubInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", sPanelExteriorColorAbbreviation))
                    oSubInstructions.Add(New MultilevelBomInstruction("Color_QA", sPanelExteriorColor_QA))
                    ' Same B1001 lengths, finish and colour instructions as the non-complementary
                    ' inswing branch.
                    CreatePartByLookup(oAstragalAssembly, "Aluminum Extrusion", sAstragalPartNumber, sAstragalPartNumber, _
                        "Astragal Base", 1, sFrameInteriorFinish, "Astragal Base", sProductSeqCode, oSubInstructions)

                    ' third astragal part
                    sAstragalPartNumber = "B1088"
                    If (bIsStationaryLeaf) Then
                        If (sDoorSill.StartsWith("Aluminum")) Then
                            dAstragalPartLength = dAstragalHeight - 0.1875
                        Else
                            dAstragalPartLength = dAstragalHeight
                        End If
                    Else
                        If (sDoorSill.StartsWith("Aluminum")) Then
                            ' Hinged example at height 80: 78.796875 on aluminium and 79.578125 on
                            ' other sills.
                            dAstragalPartLength = dAstragalHeight - 1.203125
                        Else
                            dAstragalPartLength = dAstragalHeight - 0.421875
                        End If
                    End If
                    oSubInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dAstragalPartLength)))
                    oSubInstructions.AddRange( _
                      AddBevelAndEdgeAngleInstructions( _
                      dWoodWeatherstripExtensionLength, dWoodWeatherstripExtensionWidth))
                    oSubInstructions.Add(New MultilevelBomInstruction("Finish Type", sPanelInteriorFinish))
                    oSubInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", sPanelExteriorColorCode))
                    oSubInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", sPanelExteriorColorAbbreviation))
                    oSubInstructions.Add(New MultilevelBomInstruction("Color_QA", sPanelExteriorColor_QA))

                    CreatePartByLookup(oAstragalAssembly, "Aluminum Extrusion", sAstragalPartNumber, sAstragalPartNumber, _
                        "Astragal Cap", 1, sFrameInteriorFinish, "Astragal Cap", sProductSeqCode, oSubInstructions)
                    ' Same end cap rule as the non-complementary inswing branch.
                    dNumberofAstragalHalfEndCaps = CSng(2)
                    If oWindow.Shape <> WindowTypes.TRAPEZOID Then dNumberofAstragalHalfEndCaps = CSng(1)
                    Select Case sFrameInteriorFinish
                        Case "Abalone", "Alabaster", "Ultra Pure White", "White"
                            sAstragalEndCapPartNumber = "5038373"
                        Case "Basil", "Bay Leaf", "Beige", "Butterscotch", "Camel", "Cape Cod", "Frosted Jade", "Green Tea Leaf", "Kiwi", "Manchester", "Mystic Ivy", "Natural Cotton", "Patriotic Blue", "Pumpkin Spice", "Sand", "Spice Vinegar", "Steel Blue", "Timberwolf", "Waterford"
                            sAstragalEndCapPartNumber = "5038375"
                        Case Else
                            sAstragalEndCapPartNumber = "5038374"
                    End Select
                    CreatePartByLookup(oAstragalAssembly, "End Cap", "BHDDR", sAstragalEndCapPartNumber, _
                    "Astragal End Cap", dNumberofAstragalHalfEndCaps, "", "Astragal End Cap", sProductSeqCode, oSubInstructions)
                ElseIf (sDoorOperation = "Outswing") Then
                    ' Outswing first piece: 2708 for 2 1/4", stationary or hinged; otherwise 2659
                    ' for stationary and 2660 for hinged.
                    If (bIsStationaryLeaf) Then
                        'first frame piece
                        If (sPanelThickness = "2 1/4""") Then
                            ' 2708 serves both stationary and hinged 2 1/4" leaves here, unlike
                            ' the 2573 and 2574 split on the other branch.
                            sAstragalPartNumber = "2708"
                            If (sDoorSill.StartsWith("Aluminum")) Then
                                dAstragalPartLength = dAstragalHeight + 0.765625
                            Else
                                dAstragalPartLength = dAstragalHeight + 0.65625
                            End If
                        Else
                            ' Example at height 80, stationary and not 2 1/4", on aluminium: 2659
                            ' at 80.734375.
                            sAstragalPartNumber = "2659"
                            If (sDoorSill.StartsWith("Aluminum")) Then
                                dAstragalPartLength = dAstragalHeight + 0.734375
                            Else
                                dAstragalPartLength = dAstragalHeight + 0.65625
                            End If
                        End If
                    Else

                        '1 piece frame piece
                        If (sPanelThickness = "2 1/4""") Then
                            sAstragalPartNumber = "2708"
                        Else
                            sAstragalPartNumber = "2660"
                        End If
                        dAstragalPartLength = dAstragalHeight
                    End If
                    oSubInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dAstragalPartLength)))
                    oSubInstructions.Add(New MultilevelBomInstruction("Species", sPanelInteriorSpecies))
                    If bIsStationaryLeaf Then oSubInstructions.Add(New MultilevelBomInstruction("Color", sFrameInteriorColorFinish))
                    If Not bIsStationaryLeaf Then oSubInstructions.Add(New MultilevelBomInstruction("Color", sPanelInteriorColorFinish))
                    CreatePartByLookup(oAstragalAssembly, "Wood Part", sAstragalPartNumber, sAstragalPartNumber, _
                            "Astragal Extension", 1, "", "Astragal Extension", sProductSeqCode, oSubInstructions)


                    'second frame piece (applies to both)
                    sAstragalPartNumber = "2870"
                    If (bIsStationaryLeaf) Then
                        If (sDoorSill.StartsWith("Aluminum")) Then
                            ' Example at height 80, stationary on a non-aluminium sill: 80.15625
                            ' for both the 2870 cap and the 2768 base.
                            dAstragalPartLength = dAstragalHeight - 0.65625
                        Else
                            dAstragalPartLength = dAstragalHeight + 0.15625
                        End If
                    Else
                        If (sDoorSill.StartsWith("Aluminum")) Then
                            dAstragalPartLength = dAstragalHeight - 0.9375
                        Else
                            dAstragalPartLength = dAstragalHeight - 0.5
                        End If
                    End If
                    oSubInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dAstragalPartLength)))
                    oSubInstructions.Add(New MultilevelBomInstruction("Species", sPanelInteriorSpecies))
                    If bIsStationaryLeaf Then oSubInstructions.Add(New MultilevelBomInstruction("Color", sFrameInteriorColorFinish))
                    If Not bIsStationaryLeaf Then oSubInstructions.Add(New MultilevelBomInstruction("Color", sPanelInteriorColorFinish))
                    CreatePartByLookup(oAstragalAssembly, "Wood Part", sAstragalPartNumber, sAstragalPartNumber, _
                           "Astragal Base Cap", 1, "", "Astragal Base Cap", sProductSeqCode, oSubInstructions)

                    '3rd frame piece (Different from 4 piece frame - different part number )
                    sAstragalPartNumber = "2768"
                    ' The base is profile 2768 here, with the same lengths the other branch uses
                    ' for 2808.
                    If (bIsStationaryLeaf) Then
                        If (sDoorSill.StartsWith("Aluminum")) Then
                            dAstragalPartLength = dAstragalHeight - 0.640625
                        Else
                            dAstragalPartLength = dAstragalHeight + 0.15625
                        End If
                    Else
                        If (sDoorSill.StartsWith("Aluminum")) Then
                            dAstragalPartLength = dAstragalHeight - 0.9375
                        Else
                            dAstragalPartLength = dAstragalHeight - 0.5
                        End If
                    End If
                    oSubInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dAstragalPartLength)))
                    oSubInstructions.Add(New MultilevelBomInstruction("Species", sPanelInteriorSpecies))
                    If bIsStationaryLeaf Then oSubInstructions.Add(New MultilevelBomInstruction("Color", sFrameInteriorColorFinish))
                    If Not bIsStationaryLeaf Then oSubInstructions.Add(New MultilevelBomInstruction("Color", sPanelInteriorColorFinish))
                    CreatePartByLookup(oAstragalAssembly, "Wood Part", sAstragalPartNumber, sAstragalPartNumber, _
                           "Astragal Base", 1, "", "Astragal Base", sProductSeqCode, oSubInstructions)

                    ' This branch uses the B5199 clip rather than BU606 and BU618. Hinged: 0.9375
                    ' less on aluminium sills, 0.5 more on others.
                    sAstragalPartNumber = "B5199"
                    ' Stationary lengths mirror the 2870 cap: 0.65625 less on aluminium and
                    ' 0.15625 more otherwise. For example, hinged at height 80 on another sill
                    ' gives 80.5.
                    If (bIsStationaryLeaf) Then
                        If (sDoorSill.StartsWith("Aluminum")) Then
                            dAstragalPartLength = dAstragalHeight - 0.65625
                        Else
                            dAstragalPartLength = dAstragalHeight + 0.15625
                        End If
                    Else
                        If (sDoorSill.StartsWith("Aluminum")) Then
                            dAstragalPartLength = dAstragalHeight - 0.9375
                        Else
                            dAstragalPartLength = dAstragalHeight + 0.5
                        End If
                    End If
                    oSubInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dAstragalPartLength)))
                    CreatePartByLookup(oAstragalAssembly, "Vinyl Component", sAstragalPartNumber, sAstragalPartNumber, _
                                       "Astragal Cover Retaining Clip", 1, "", "Astragal Cover Retaining Clip", _
                                        sProductSeqCode, oSubInstructions)

                    ' Uses the same margin cover routing as the non-complementary outswing branch.
                    If (((Not (sLeftSlabHinging = "S") And Not bIsLeftSlabStationary) Or ((Not (sRightSlabHinging = "S") And bIsLeftSlabStationary))) And (sAstragalMarginCover = "Yes")) Then
                        sAstragalPartNumber = "BU675"
                        sWeatherstripPartNumber = "B5099"
                        dAstragalPartLength = dAstragalHeight
                        If Not (sLeftSlabHinging = "S") And Not (bIsLeftSlabStationary) Then
                            If (Not oHingedLeafFrame Is Nothing) Then
                                If (Not oHingedLeafFrame Is Nothing) Then
                                    ' The five instructions added here stay in the shared list, so
                                    ' the bulb weatherstrip lookup that follows is handed them
                                    ' along with its own Cut Length.
                                    oSubInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dAstragalPartLength)))
                                    oSubInstructions.Add(New MultilevelBomInstruction("Finish Type", sPanelInteriorFinish))
                                    oSubInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", sPanelExteriorColorCode))
                                    oSubInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", sPanelExteriorColorAbbreviation))
                                    oSubInstructions.Add(New MultilevelBomInstruction("Color_QA", sPanelExteriorColor_QA))
                                    CreatePartByLookup(oHingedLeafFrame, "Aluminum Extrusion",
                                        sAstragalPartNumber, sAstragalPartNumber, _
                                        "Astragal Margin Cover", 1, sFrameInteriorFinish, _
                                        "Astragal Margin Cover", sProductSeqCode, oSubInstructions)
                                    oSubInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dAstragalPartLength)))
                                    CreatePartByLookup(oHingedLeafFrame, "Weatherstrip",
                                        sWeatherstripPartNumber, sWeatherstripPartNumber, _
                                        "Outswing Margin Cover Bulb Weatherstrip", 1, "Black", _
                                        "Outswing Margin Cover Bulb Weatherstrip", sProductSeqCode, oSubInstructions)
                                End If
                            End If
                        ElseIf Not (sRightSlabHinging = "S") And (bIsLeftSlabStationary) Then
                            If (Not oStationaryLeafFrame Is Nothing) Then
                                If (Not oStationaryLeafFrame Is Nothing) Then
                                    oSubInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dAstragalPartLength)))
                                    oSubInstructions.Add(New MultilevelBomInstruction("Finish Type", sPanelInteriorFinish))
                                    oSubInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", sPanelExteriorColorCode))
                                    oSubInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", sPanelExteriorColorAbbreviation))
                                    oSubInstructions.Add(New MultilevelBomInstruction("Color_QA", sPanelExteriorColor_QA))
                                    CreatePartByLookup(oStationaryLeafFrame, "Aluminum Extrusion",
                                        sAstragalPartNumber, sAstragalPartNumber, _
                                        "Astragal Margin Cover", 1, sFrameInteriorFinish, _
                                        "Astragal Margin Cover", sProductSeqCode, oSubInstructions)
                                    oSubInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dAstragalPartLength)))
                                    CreatePartByLookup(oStationaryLeafFrame, "Weatherstrip",
                                        sWeatherstripPartNumber, sWeatherstripPartNumber, _
                                        "Outswing Margin Cover Bulb Weatherstrip", 1, "Black", _
                                        "Outswing Margin Cover Bulb Weatherstrip", sProductSeqCode, oSubInstructions)
                                End If
                            End If
                        End If
                    End If
                End If
            ElseIf (((oWindow.SeriesName = "Ultra Series") Or (oWindow.SeriesName = "Heritage Series") Or _
                     (oWindow.SeriesName = "Classic Series")) And (Not bIs2Panel)) Then
                'adding the screen stop or screen track here since some customers would like some indication
                'on screen stop
                Dim sScreenTrack As String = GetQuestionCurrentBackEndValue _
                    (oWindow, "Hardware-Accessories", "Screen Track", True, "")
                ' Lookup 421 is keyed on door hinging and astragal name, and a blank result counts
                ' as "Sweep". Only "Stop", together with a Screen Track answer other than "No",
                ' selects the screen stop profiles.
                Dim sScreenStopCode As String = CommonConstants.PK_LookupAttribute(oWindow, "421" _
                    , sDoorHinging, oAstragalAssembly.Name, "-")
                If sScreenStopCode = "" Then sScreenStopCode = "Sweep"
                ' Same side tests as the VistaLuxe branches. Inswing: ADA w/ Thermal Break or No
                ' Sill +2.5, Adjustable +0.65625, other sills (ADA w/o Thermal Break included)
                ' full height. Outswing is 1.375 less.
                If Not (sLeftSlabHinging = "S") And Not bIsLeftSlabStationary Or _
                   Not (sRightSlabHinging = "S") And bIsLeftSlabStationary Then
                    ' Example at height 80: inswing gives 82.5 on ADA w/ Thermal Break, 80.65625
                    ' on Adjustable and 80 on aluminium. Outswing gives 78.625.
                    sAstragalPartNumber = "B5603"
                    If (sDoorOperation = "Inswing") Then
                        If (sDoorSill = "ADA-compliant w/ Thermal Break") Or (sDoorSill = "No Sill") Then
                            dAstragalPartLength = dAstragalHeight + 2.5
                        ElseIf (sDoorSill.Contains("Adjustable")) Then
                            dAstragalPartLength = dAstragalHeight + 0.65625
                        Else
                            dAstragalPartLength = dAstragalHeight
                        End If
                    ElseIf (sDoorOperation = "Outswing") Then
                        dAstragalPartLength = dAstragalHeight - 1.375
                    End If
                    oSubInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dAstragalPartLength)))
                    CreatePartByLookup(oAstragalAssembly, "Weatherstrip", sAstragalPartNumber, sAstragalPartNumber, _
                                "Arloc Weatherstrip " & sWeatherstripColor, 1, sWeatherstripColor, "Arloc Weatherstrip", _
                                sProductSeqCode, oSubInstructions)
                    ' End plugs go only on the B5603 side; B5605 gets none on this branch.
                    If (sDoorOperation = "Inswing") Then
                        CreatePartByLookup(oAstragalAssembly, "Foam", "B5618", "5156100", _
                                           "Weatherstrip End Plug", 2, "", "Weatherstrip End Plug", _
                                           sProductSeqCode)
                    End If
                End If


                If Not (sLeftSlabHinging = "S") And bIsLeftSlabStationary Or _
                   Not (sRightSlabHinging = "S") And Not bIsLeftSlabStationary Then
                    ' Same lengths as the B5603 weatherstrip on this branch.
                    sAstragalPartNumber = "B5605"
                    If (sDoorOperation = "Inswing") Then
                        If (sDoorSill = "ADA-compliant w/ Thermal Break") Or (sDoorSill = "No Sill") Then
                            dAstragalPartLength = dAstragalHeight + 2.5

                        ElseIf (sDoorSill.Contains("Adjustable")) Then
                            dAstragalPartLength = dAstragalHeight + 0.65625
                        Else
                            dAstragalPartLength = dAstragalHeight
                        End If
                    ElseIf (sDoorOperation = "Outswing") Then
                        dAstragalPartLength = dAstragalHeight - 1.375
                    End If
                    oSubInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dAstragalPartLength)))
                    CreatePartByLookup(oAstragalAssembly, "Weatherstrip", sAstragalPartNumber, sAstragalPartNumber, _
                                "Arloc Weatherstrip " & sWeatherstripColor, 1, sWeatherstripColor, "Arloc Weatherstrip", _
                                sProductSeqCode, oSubInstructions)
                End If


                If (sDoorOperation = "Inswing") Then
                    ' Inswing extension, stationary / hinged: 2 1/4" gives 2642 / 2637, fiberglass
                    ' gives 2641 / 2639, otherwise 2783 with tenon type / 2782. Thickness is
                    ' tested before fiberglass.
                    If (bIsStationaryLeaf) Then
                        ' Example: a stationary 2 1/4" fiberglass leaf gives 2642, because
                        ' thickness is tested before fiberglass.
                        If (sPanelThickness = "2 1/4""") Then
                            sAstragalPartNumber = "2642"
                        ElseIf (sPanelSashSolidSpecies = "Fiberglass") Then
                            sAstragalPartNumber = "2641"
                        Else
                            sAstragalPartNumber = "2783"
                            oSubInstructions.Add(New MultilevelBomInstruction("Tenon Type", _
                                CStr(GetTenonTypeForProfile(oWindow, oAstragalAssembly, sAstragalPartNumber))))
                        End If
                        ' Stationary lengths come from the whole sash height. Example: sash 82 on
                        ' an aluminium sill gives 80.625.
                        If (sDoorSill.StartsWith("Aluminum")) Then
                            dAstragalPartLength = dSashHeight - 1.375
                        ElseIf (sDoorSill.Contains("Adjustable")) Then
                            dAstragalPartLength = dSashHeight - 1.21875
                        ElseIf (sDoorSill = "ADA-compliant w/ Thermal Break") Then
                            dAstragalPartLength = dSashHeight - 1.25
                        ElseIf (sDoorSill.Contains("Edge Glue")) Or (sDoorSill = "Custom Species Wood Sill") Then
                            dAstragalPartLength = dSashHeight - 2.28125
                        Else
                            ' Any sill not listed, including "No Sill" and "ADA-compliant w/o
                            ' Thermal Break", takes 0.75 off. For example, sash 82 gives 81.25.
                            dAstragalPartLength = dSashHeight - 0.75
                        End If
                    Else
                        ' The hinged extension runs the full astragal height on every sill.
                        If (sPanelThickness = "2 1/4""") Then
                            sAstragalPartNumber = "2637"
                        ElseIf (sPanelSashSolidSpecies = "Fiberglass") Then
                            sAstragalPartNumber = "2639"
                        Else
                            sAstragalPartNumber = "2782"
                        End If
                        dAstragalPartLength = dAstragalHeight
                        If (sDoorSill = "ADA-compliant w/ Thermal Break") Or (sDoorSill = "No Sill") Then
                            dAstragalPartLength = dAstragalHeight
                        End If
                    End If
                    ' Any Performance other than exactly "Standard Performance", blank included,
                    ' orders the extension in Maple.
                    Dim sAstragalExtensionSpecies As String = sPanelInteriorSpecies
                    ' Example: "High Performance" with an Oak interior sends Maple. "Standard
                    ' Performance" with Oak sends Oak.
                    If sPerformance <> "Standard Performance" Then sAstragalExtensionSpecies = "Maple"
                    oSubInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dAstragalPartLength)))
                    oSubInstructions.Add(New MultilevelBomInstruction("Species", sAstragalExtensionSpecies))
                    If bIsStationaryLeaf Then oSubInstructions.Add(New MultilevelBomInstruction("Color", sFrameInteriorColorFinish))
                    If Not bIsStationaryLeaf Then oSubInstructions.Add(New MultilevelBomInstruction("Color", sPanelInteriorColorFinish))
                    CreatePartByLookup(oAstragalAssembly, "Wood Part", sAstragalPartNumber, sAstragalPartNumber, _
                           "Astragal Extension", 1, "", "Astragal Extension", sProductSeqCode, oSubInstructions)

                    ' Only astragal types containing "Aluminum" get an aluminium base, cap or
                    ' sweep, and "Wood" types take the wood branch. Any other type gets only the
                    ' extension and weatherstrip.
                    If sAstragalTypeVariable.Contains("Aluminum") Then
                        ' A blank Panel Grain counts as textured here. These changes persist for
                        ' every later part in the method. On the Primed path the colour codes are
                        ' cleared, so later parts carry a blank code, abbreviation and QA colour.
                        If (sPanelSashSolidSpecies = "Fiberglass") AndAlso (sPanelGrain <> "Smooth") Then
                            ' Example: fiberglass with a textured grain and finish "Stained"
                            ' becomes fluoropolymer and Primed, and the colour code, abbreviation
                            ' and QA colour are cleared.
                            If sPanelInteriorFinish = "K-Kron2" Then
                                sPanelInteriorFinish = "70% Fluoropolymer"
                            ElseIf (sPanelInteriorFinish = "KP2") Or (sPanelInteriorFinish = "Unfinished") Or _
                                   (sPanelInteriorFinish = "Primed Latex") Or (sPanelInteriorFinish = "Stained") Then
                                sPanelInteriorFinish = "70% Fluoropolymer"
                                sFrameInteriorFinish = "Primed"
                                sPanelExteriorColorCode = ""
                                sPanelExteriorColorAbbreviation = ""
                                sPanelExteriorColor_QA = ""
                            End If
                        End If

                        '2nd astragal part
                        sAstragalPartNumber = "B1001"
                        ' Stationary B1001 lengths come from sash height, hinged ones from
                        ' astragal height. Example: sash 82 on an Adjustable sill gives 79.875.
                        If (bIsStationaryLeaf) Then
                            ' Example at sash 82, stationary: 78.90625 on aluminium, 80.125 on ADA
                            ' w/ Thermal Break, and 80.6875 on unlisted sills.
                            If (sDoorSill.StartsWith("Aluminum")) Then
                                dAstragalPartLength = dSashHeight - 3.09375
                            ElseIf (sDoorSill.Contains("Adjustable")) Then
                                dAstragalPartLength = dSashHeight - 2.125
                            ElseIf (sDoorSill = "ADA-compliant w/ Thermal Break") Then
                                dAstragalPartLength = dSashHeight - 1.875
                            ElseIf (sDoorSill.Contains("Edge Glue")) Or (sDoorSill = "Custom Species Wood Sill") Then
                                dAstragalPartLength = dSashHeight - 2.765625
                            Else
                                dAstragalPartLength = dSashHeight - 1.3125
                            End If
                        Else
                            If (sDoorSill.StartsWith("Aluminum")) Then
                                ' Hinged example at height 80: aluminium 79.015625, Adjustable
                                ' 79.6875, ADA w/ 79.578125, Edge Glue 79.84375, and others
                                ' 79.203125.
                                dAstragalPartLength = dAstragalHeight - 0.984375
                            ElseIf (sDoorSill.Contains("Adjustable")) Then
                                dAstragalPartLength = dAstragalHeight - 0.3125
                            ElseIf (sDoorSill = "ADA-compliant w/ Thermal Break") Then
                                dAstragalPartLength = dAstragalHeight - 0.421875
                            ElseIf (sDoorSill.Contains("Edge Glue")) Or (sDoorSill = "Custom Species Wood Sill") Then
                                dAstragalPartLength = dAstragalHeight - 0.15625
                            Else
                                dAstragalPartLength = dAstragalHeight - 0.796875
                            End If
                        End If
                        oSubInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dAstragalPartLength)))
                        oSubInstructions.AddRange( _
                          AddBevelAndEdgeAngleInstructions( _
                          dWoodWeatherstripExtensionLength, dWoodWeatherstripExtensionWidth))
                        oSubInstructions.Add(New MultilevelBomInstruction("Finish Type", sPanelInteriorFinish))
                        oSubInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", sPanelExteriorColorCode))
                        oSubInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", sPanelExteriorColorAbbreviation))
                        oSubInstructions.Add(New MultilevelBomInstruction("Color_QA", sPanelExteriorColor_QA))
                        CreatePartByLookup(oAstragalAssembly, "Aluminum Extrusion", sAstragalPartNumber, sAstragalPartNumber, _
                            "Astragal Base", 1, sFrameInteriorFinish, "Astragal Base", sProductSeqCode, oSubInstructions)

                        ' "Low" adds the B1002 cap; "High" adds either screen stop B1004 or sweep
                        ' B1005. A type with neither word stops after the base.
                        If sAstragalTypeVariable.Contains("Low") Then
                            ' A type containing both "Low" and "High" takes this branch, because
                            ' "Low" is tested first.
                            sAstragalPartNumber = "B1002"
                            If (bIsStationaryLeaf) Then
                                If (sDoorSill.StartsWith("Aluminum")) Then
                                    ' B1002 differs from B1001 only in the stationary aluminium
                                    ' deduction (3.015625) and Adjustable deduction (2.078125).
                                    dAstragalPartLength = dSashHeight - 3.015625
                                ElseIf (sDoorSill.Contains("Adjustable")) Then
                                    dAstragalPartLength = dSashHeight - 2.078125
                                ElseIf (sDoorSill = "ADA-compliant w/ Thermal Break") Then
                                    dAstragalPartLength = dSashHeight - 1.875
                                ElseIf (sDoorSill.Contains("Edge Glue")) Or (sDoorSill = "Custom Species Wood Sill") Then
                                    dAstragalPartLength = dSashHeight - 2.765625
                                Else
                                    dAstragalPartLength = dSashHeight - 1.3125
                                End If
                            Else
                                ' Hinged B1002 lengths match B1001's exactly.
                                If (sDoorSill.StartsWith("Aluminum")) Then
                                    dAstragalPartLength = dAstragalHeight - 0.984375
                                ElseIf (sDoorSill.Contains("Adjustable")) Then
                                    dAstragalPartLength = dAstragalHeight - 0.3125
                                ElseIf (sDoorSill = "ADA-compliant w/ Thermal Break") Then
                                    dAstragalPartLength = dAstragalHeight - 0.421875
                                ElseIf (sDoorSill.Contains("Edge Glue")) Or (sDoorSill = "Custom Species Wood Sill") Then
                                    dAstragalPartLength = dAstragalHeight - 0.15625
                                Else
                                    dAstragalPartLength = dAstragalHeight - 0.796875
                                End If
                            End If
                            oSubInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dAstragalPartLength)))
                            oSubInstructions.AddRange( _
                              AddBevelAndEdgeAngleInstructions( _
                              dWoodWeatherstripExtensionLength, dWoodWeatherstripExtensionWidth))
                            oSubInstructions.Add(New MultilevelBomInstruction("Finish Type", sPanelInteriorFinish))
                            oSubInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", sPanelExteriorColorCode))
                            oSubInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", sPanelExteriorColorAbbreviation))
                            oSubInstructions.Add(New MultilevelBomInstruction("Color_QA", sPanelExteriorColor_QA))
                            CreatePartByLookup(oAstragalAssembly, "Aluminum Extrusion", sAstragalPartNumber, sAstragalPartNumber, _
                                "Astragal Cap", 1, sFrameInteriorFinish, "Astragal Cap", sProductSeqCode, oSubInstructions)

                            ' Fiberglass sashes get no end caps.
                            If (sPanelSashSolidSpecies <> "Fiberglass") Then
                                ' As on the other end cap choices, a trapezoid gets 2 half caps
                                ' and any other shape gets 1.
                                dNumberofAstragalHalfEndCaps = CSng(2)
                                If oWindow.Shape <> WindowTypes.TRAPEZOID Then dNumberofAstragalHalfEndCaps = CSng(1)
                                ' Keyed on the panel exterior QA colour, unlike the other end cap
                                ' choices, which key on sFrameInteriorFinish. After the Primed
                                ' override above this value is blank, which gives 5038374.
                                Select Case sPanelExteriorColor_QA
                                    ' Example: a QA colour of "White" gives 5038373.
                                    Case "Abalone", "Alabaster", "Ultra Pure White", "White"
                                        sAstragalEndCapPartNumber = "5038373"
                                    Case "Basil", "Bay Leaf", "Beige", "Butterscotch", "Camel", "Cape Cod", "Frosted Jade", "Green Tea Leaf", "Kiwi", "Manchester", "Mystic Ivy", "Natural Cotton", "Patriotic Blue", "Pumpkin Spice", "Sand", "Spice Vinegar", "Steel Blue", "Timberwolf", "Waterford"
                                        sAstragalEndCapPartNumber = "5038375"
                                    Case Else
                                        sAstragalEndCapPartNumber = "5038374"
                                End Select
                                CreatePartByLookup(oAstragalAssembly, "End Cap", "BHDDR", sAstragalEndCapPartNumber, _
                                "Astragal End Cap", dNumberofAstragalHalfEndCaps, "", "Astragal End Cap", sProductSeqCode, oSubInstructions)
                            End If
                        ElseIf (sAstragalTypeVariable.Contains("High")) Then
                            ' Screen stop length depends on series, not on which leaf is
                            ' stationary; only an Adjustable sill overrides the series deduction.
                            If (Not (sScreenTrack = "No") And (sScreenStopCode = "Stop")) Then
                                ' Example at sash 82: Adjustable gives 80.546875, Ultra or
                                ' Heritage 79.890625, and Classic 79.609375.
                                sAstragalPartNumber = "B1004"
                                If (sDoorSill.Contains("Adjustable")) Then
                                    dAstragalPartLength = dSashHeight - 1.453125
                                ElseIf oWindow.SeriesName = "Ultra Series" Then
                                    dAstragalPartLength = dSashHeight - 2.109375
                                ElseIf oWindow.SeriesName = "Classic Series" Then
                                    dAstragalPartLength = dSashHeight - 2.390625
                                ElseIf oWindow.SeriesName = "Heritage Series" Then
                                    dAstragalPartLength = dSashHeight - 2.109375
                                Else
                                    dAstragalPartLength = dSashHeight - 1.087
                                End If
                                oSubInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dAstragalPartLength)))
                                oSubInstructions.AddRange( _
                                  AddBevelAndEdgeAngleInstructions( _
                                  dWoodWeatherstripExtensionLength, dWoodWeatherstripExtensionWidth))
                                oSubInstructions.Add(New MultilevelBomInstruction("Finish Type", sPanelInteriorFinish))
                                oSubInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", sPanelExteriorColorCode))
                                oSubInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", sPanelExteriorColorAbbreviation))
                                oSubInstructions.Add(New MultilevelBomInstruction("Color_QA", sPanelExteriorColor_QA))
                                CreatePartByLookup(oAstragalAssembly, "Aluminum Extrusion", sAstragalPartNumber, sAstragalPartNumber, _
                                    "Astragal Screen Stop", 1, sFrameInteriorFinish, "Astragal Screen Stop", sProductSeqCode, oSubInstructions)
                            Else
                                ' Chosen when Screen Track is "No" or when the lookup code is
                                ' anything other than "Stop", blank included.
                                sAstragalPartNumber = "B1005"
                                ' The sweep differs from B1001 only in the stationary aluminium
                                ' deduction (2.921875) and Adjustable deduction (2.015625).
                                If (bIsStationaryLeaf) Then
                                    If (sDoorSill.StartsWith("Aluminum")) Then
                                        ' Example at sash 82, stationary: 79.078125 on aluminium
                                        ' and 79.984375 on Adjustable.
                                        dAstragalPartLength = dSashHeight - 2.921875
                                    ElseIf (sDoorSill.Contains("Adjustable")) Then
                                        dAstragalPartLength = dSashHeight - 2.015625
                                    ElseIf sDoorSill = "ADA-compliant w/ Thermal Break" Then
                                        dAstragalPartLength = dSashHeight - 1.875
                                    ElseIf (sDoorSill.Contains("Edge Glue")) Or (sDoorSill = "Custom Species Wood Sill") Then
                                        dAstragalPartLength = dSashHeight - 2.765625
                                    Else
                                        dAstragalPartLength = dSashHeight - 1.3125
                                    End If
                                Else
                                    If (sDoorSill.StartsWith("Aluminum")) Then
                                        dAstragalPartLength = dAstragalHeight - 0.984375
                                    ElseIf (sDoorSill.Contains("Adjustable")) Then
                                        dAstragalPartLength = dAstragalHeight - 0.3125
                                    ElseIf (sDoorSill = "ADA-compliant w/ Thermal Break") Then
                                        dAstragalPartLength = dAstragalHeight - 0.421875
                                    ElseIf (sDoorSill.Contains("Edge Glue")) Or (sDoorSill = "Custom Species Wood Sill") Then
                                        dAstragalPartLength = dAstragalHeight - 0.15625
                                    Else
                                        dAstragalPartLength = dAstragalHeight - 0.796875
                                    End If
                                End If
                                oSubInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dAstragalPartLength)))
                                oSubInstructions.AddRange( _
                                  AddBevelAndEdgeAngleInstructions( _
                                  dWoodWeatherstripExtensionLength, dWoodWeatherstripExtensionWidth))
                                oSubInstructions.Add(New MultilevelBomInstruction("Finish Type", sPanelInteriorFinish))
                                oSubInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", sPanelExteriorColorCode))
                                oSubInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", sPanelExteriorColorAbbreviation))
                                oSubInstructions.Add(New MultilevelBomInstruction("Color_QA", sPanelExteriorColor_QA))
                                CreatePartByLookup(oAstragalAssembly, "Aluminum Extrusion", sAstragalPartNumber, sAstragalPartNumber, _
                                    "Astragal Sweep", 1, sFrameInteriorFinish, "Astragal Sweep", sProductSeqCode, oSubInstructions)

                            End If
                            ' End caps follow whichever High part was added. Unlike the Low
                            ' branch, they are keyed on sFrameInteriorFinish.
                            If (sPanelSashSolidSpecies <> "Fiberglass") Then
                                dNumberofAstragalHalfEndCaps = CSng(2)
                                If oWindow.Shape <> WindowTypes.TRAPEZOID Then dNumberofAstragalHalfEndCaps = CSng(1)
                                Select Case sFrameInteriorFinish
                                    Case "Abalone", "Alabaster", "Ultra Pure White", "White"
                                        sAstragalEndCapPartNumber = "5038373"
                                    Case "Basil", "Bay Leaf", "Beige", "Butterscotch", "Camel", "Cape Cod", "Frosted Jade", "Green Tea Leaf", "Kiwi", "Manchester", "Mystic Ivy", "Natural Cotton", "Patriotic Blue", "Pumpkin Spice", "Sand", "Spice Vinegar", "Steel Blue", "Timberwolf", "Waterford"
                                        sAstragalEndCapPartNumber = "5038375"
                                    Case Else
                                        sAstragalEndCapPartNumber = "5038374"
                                End Select
                                CreatePartByLookup(oAstragalAssembly, "End Cap", "BHDDR", sAstragalEndCapPartNumber, _
                                "Astragal End Cap", dNumberofAstragalHalfEndCaps, "", "Astragal End Cap", sProductSeqCode, oSubInstructions)
                            End If
                        End If
                    ElseIf sAstragalTypeVariable.Contains("Wood") Then
                        ' Wood parts use exterior species and exterior colour finishes, unlike the
                        ' inswing extension, which uses interior ones.
                        sAstragalPartNumber = "2768"
                        ' Example at sash 82, stationary: 78.890625 on aluminium, 79.859375 on
                        ' Adjustable, and 80.1875 on ADA w/ Thermal Break.
                        If (bIsStationaryLeaf) Then
                            If (sDoorSill.StartsWith("Aluminum")) Then
                                dAstragalPartLength = dSashHeight - 3.109375
                            ElseIf (sDoorSill.Contains("Adjustable")) Then
                                dAstragalPartLength = dSashHeight - 2.140625
                            ElseIf sDoorSill = "ADA-compliant w/ Thermal Break" Then
                                dAstragalPartLength = dSashHeight - 1.8125
                            ElseIf (sDoorSill.Contains("Edge Glue")) Or (sDoorSill = "Custom Species Wood Sill") Then
                                dAstragalPartLength = dSashHeight - 2.765625
                            Else
                                dAstragalPartLength = dSashHeight - 1.3125

                            End If

                        Else
                            ' The hinged wood base has no ADA case, so ADA sills take the full
                            ' astragal height.
                            If (sDoorSill.StartsWith("Aluminum")) Then
                                ' Example at hinged height 80: 79.28125 on aluminium and 79.6875
                                ' on Adjustable.
                                dAstragalPartLength = dAstragalHeight - 0.71875
                            ElseIf (sDoorSill.Contains("Adjustable")) Then
                                dAstragalPartLength = dAstragalHeight - 0.3125
                            ElseIf (sDoorSill.Contains("Edge Glue")) Or (sDoorSill = "Custom Species Wood Sill") Then
                                dAstragalPartLength = dAstragalHeight - 0.15625
                            Else
                                dAstragalPartLength = dAstragalHeight
                            End If
                        End If
                        oSubInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dAstragalPartLength)))
                        ' Wood parts send the exterior species. Color is the frame exterior finish
                        ' for stationary leaves and the panel exterior finish for hinged ones.
                        oSubInstructions.Add(New MultilevelBomInstruction("Species", sPanelExteriorSpecies))
                        If (bIsStationaryLeaf) Then oSubInstructions.Add(New MultilevelBomInstruction("Color", sFrameExteriorColorFinish))
                        If Not (bIsStationaryLeaf) Then oSubInstructions.Add(New MultilevelBomInstruction("Color", sPanelExteriorColorFinish))
                        CreatePartByLookup(oAstragalAssembly, "Wood Part", sAstragalPartNumber, sAstragalPartNumber, _
                               "Astragal Base", 1, "", "Astragal Base", sProductSeqCode, oSubInstructions)

                        ' "Low" adds the 2734 cap. "High" adds either screen stop 2751 or sweep
                        ' 2747, using the same Screen Track and lookup test as the aluminium
                        ' branch.
                        If (sAstragalTypeVariable.Contains("Low")) Then
                            sAstragalPartNumber = "2734"
                            If (bIsStationaryLeaf) Then

                                ' Adjustable sill deductions exist only for Heritage (2.109375)
                                ' and Classic (2.078125). An Ultra Series stationary leaf on an
                                ' Adjustable sill takes the final 1.3125 deduction.
                                If (sDoorSill.StartsWith("Aluminum")) Then
                                    ' Example at sash 82 on an Adjustable sill: Ultra Series falls
                                    ' through to 80.6875, Heritage gives 79.890625, and Classic
                                    ' gives 79.921875.
                                    dAstragalPartLength = dSashHeight - 3.0625
                                ElseIf (sDoorSill.Contains("Adjustable")) And (oWindow.SeriesName = "Heritage Series") Then
                                    dAstragalPartLength = dSashHeight - 2.109375
                                ElseIf (sDoorSill.Contains("Adjustable")) And (oWindow.SeriesName = "Classic Series") Then
                                    dAstragalPartLength = dSashHeight - 2.078125
                                ElseIf sDoorSill = "ADA-compliant w/ Thermal Break" Then
                                    dAstragalPartLength = dSashHeight - 1.8125
                                ElseIf (sDoorSill.Contains("Edge Glue")) Or (sDoorSill = "Custom Species Wood Sill") Then
                                    dAstragalPartLength = dSashHeight - 2.765625
                                Else
                                    dAstragalPartLength = dSashHeight - 1.3125
                                End If
                            Else
                                If (sDoorSill.StartsWith("Aluminum")) Then
                                    dAstragalPartLength = dAstragalHeight - 0.71875
                                ElseIf (sDoorSill.Contains("Adjustable")) Then
                                    dAstragalPartLength = dAstragalHeight - 0.3125
                                ElseIf (sDoorSill.Contains("Edge Glue")) Or (sDoorSill = "Custom Species Wood Sill") Then
                                    dAstragalPartLength = dAstragalHeight - 0.15625
                                Else
                                    dAstragalPartLength = dAstragalHeight
                                End If
                            End If
                            oSubInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dAstragalPartLength)))
                            oSubInstructions.Add(New MultilevelBomInstruction("Species", sPanelExteriorSpecies))
                            If bIsStationaryLeaf Then oSubInstructions.Add(New MultilevelBomInstruction("Color", sFrameExteriorColorFinish))
                            If Not bIsStationaryLeaf Then oSubInstructions.Add(New MultilevelBomInstruction("Color", sPanelExteriorColorFinish))
                            CreatePartByLookup(oAstragalAssembly, "Wood Part", sAstragalPartNumber, sAstragalPartNumber, _
                                    "Astragal Cap", 1, "", "Astragal Cap", sProductSeqCode, oSubInstructions)

                        ElseIf (sAstragalTypeVariable.Contains("High")) Then

                            If (Not (sScreenTrack = "No") And (sScreenStopCode = "Stop")) Then
                                ' Same screen stop deductions as B1004, sent as a wood part with
                                ' exterior species and colour.
                                sAstragalPartNumber = "2751"


                                If (sDoorSill.Contains("Adjustable")) Then
                                    dAstragalPartLength = dSashHeight - 1.453125
                                ElseIf (oWindow.SeriesName = "Ultra Series") Then
                                    dAstragalPartLength = dSashHeight - 2.109375
                                ElseIf (oWindow.SeriesName = "Classic Series") Then
                                    dAstragalPartLength = dSashHeight - 2.390625
                                ElseIf (oWindow.SeriesName = "Heritage Series") Then
                                    dAstragalPartLength = dSashHeight - 2.109375
                                Else
                                    dAstragalPartLength = dSashHeight - 1.087
                                End If
                                oSubInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dAstragalPartLength)))
                                oSubInstructions.Add(New MultilevelBomInstruction("Species", sPanelExteriorSpecies))
                                If bIsStationaryLeaf Then oSubInstructions.Add(New MultilevelBomInstruction("Color", sFrameExteriorColorFinish))
                                If Not bIsStationaryLeaf Then oSubInstructions.Add(New MultilevelBomInstruction("Color", sPanelExteriorColorFinish))
                                CreatePartByLookup(oAstragalAssembly, "Wood Part", sAstragalPartNumber, sAstragalPartNumber, _
                                    "Astragal Screen Stop", 1, "", "Astragal Screen Stop", sProductSeqCode, oSubInstructions)

                            Else
                                ' Stationary sweep 2747 takes 1.5625 off for Edge Glue and custom
                                ' sills, less than the 2.765625 used by the other wood parts.
                                sAstragalPartNumber = "2747"
                                ' Example at sash 82, stationary on an Edge Glue sill: 80.4375.
                                If bIsStationaryLeaf Then
                                    If (sDoorSill.StartsWith("Aluminum")) Then
                                        dAstragalPartLength = dSashHeight - 2.921875
                                    ElseIf (sDoorSill.Contains("Adjustable")) Then
                                        dAstragalPartLength = dSashHeight - 2.015625
                                    ElseIf sDoorSill = "ADA-compliant w/ Thermal Break" Then
                                        dAstragalPartLength = dSashHeight - 1.8125
                                    ElseIf (sDoorSill.Contains("Edge Glue")) Or (sDoorSill = "Custom Species Wood Sill") Then
                                        dAstragalPartLength = dSashHeight - 1.5625
                                    Else
                                        dAstragalPartLength = dSashHeight - 1.3125
                                    End If

                                Else
                                    ' Example at hinged height 80: 79.84375 on ADA w/ Thermal
                                    ' Break, and 79.46875 on a sill not listed.
                                    If (sDoorSill.StartsWith("Aluminum")) Then
                                        dAstragalPartLength = dAstragalHeight - 0.71875
                                    ElseIf (sDoorSill.Contains("Adjustable")) Then
                                        dAstragalPartLength = dAstragalHeight - 0.3125
                                    ElseIf (sDoorSill.Contains("Edge Glue")) Or (sDoorSill = "Custom Species Wood Sill") Or sDoorSill = "ADA-compliant w/ Thermal Break" Then
                                        dAstragalPartLength = dAstragalHeight - 0.15625
                                    Else
                                        dAstragalPartLength = dAstragalHeight - 0.53125
                                    End If
                                End If
                                oSubInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dAstragalPartLength)))
                                oSubInstructions.Add(New MultilevelBomInstruction("Species", sPanelExteriorSpecies))
                                If bIsStationaryLeaf Then oSubInstructions.Add(New MultilevelBomInstruction("Color", sFrameExteriorColorFinish))
                                If Not bIsStationaryLeaf Then oSubInstructions.Add(New MultilevelBomInstruction("Color", sPanelExteriorColorFinish))
                                CreatePartByLookup(oAstragalAssembly, "Wood Part", sAstragalPartNumber, sAstragalPartNumber, _
                                    "Astragal Sweep", 1, "", "Astragal Sweep", sProductSeqCode, oSubInstructions)
                            End If
                        End If
                    End If
                ElseIf sDoorOperation = "Outswing" Then

                    'adding astragal extension
                    If (bIsStationaryLeaf) Then
                        ' Outswing stationary extension: 2707 for 2 1/4"; 2769 for Heritage with
                        ' both slabs "S"; 2641 for other Heritage; 2659 when both slabs are "S";
                        ' otherwise 2658. Lengths come from sash height.
                        If (sPanelThickness = "2 1/4""") Then
                            ' Example: a Heritage 2 1/4" leaf with both slabs "S" still gets 2707,
                            ' because thickness is tested first.
                            sAstragalPartNumber = "2707"
                        ElseIf (oWindow.SeriesName = "Heritage Series") And (sLeftSlabHinging = "S") And (sRightSlabHinging = "S") Then
                            sAstragalPartNumber = "2769"
                        ElseIf oWindow.SeriesName = "Heritage Series" Then
                            sAstragalPartNumber = "2641"
                        ElseIf (sLeftSlabHinging = "S") And (sRightSlabHinging = "S") Then
                            sAstragalPartNumber = "2659"
                        Else
                            sAstragalPartNumber = "2658"

                        End If
                        ' Mahogany, Oak and custom wood sills share the aluminium deduction of
                        ' 1.859375. ADA w/ takes 1.5625, ADA w/o takes 1.3125, anything else
                        ' 1.0625.
                        If (sDoorSill.StartsWith("Aluminum")) Or _
                        (sDoorSill = "Mahogany") Or (sDoorSill = "Oak") Or _
                        (sDoorSill = "Custom Species Wood Sill") Then
                            ' Example at sash 82: aluminium, Mahogany, Oak or custom sills give
                            ' 80.140625, ADA w/ gives 80.4375, ADA w/o gives 80.6875, and others
                            ' 80.9375.
                            dAstragalPartLength = dSashHeight - 1.859375
                        ElseIf (sDoorSill = "ADA-compliant w/ Thermal Break") Then
                            dAstragalPartLength = dSashHeight - 1.5625
                        ElseIf sDoorSill = "ADA-compliant w/o Thermal Break" Then
                            dAstragalPartLength = dSashHeight - 1.3125
                        Else
                            dAstragalPartLength = dSashHeight - 1.0625
                        End If
                    Else

                        ' Order-dependent. In the two 1 3/4" tests And binds before Or. Once the 2
                        ' 1/4" tests and the 2660 test have failed, fiberglass with smooth or
                        ' blank grain gives 2639 at any thickness, and any textured grain gives
                        ' 2638 at any thickness.
                        If (sPanelThickness = "2 1/4""") And (sPanelSashSolidSpecies = "Extruded") Then
                            ' Examples: 1 3/4", Extruded, Standard Performance and "Smooth" grain
                            ' give 2660. The same with "High Performance" gives 2639. A 1 3/4"
                            ' Wood sash with any performance gives 2638.
                            sAstragalPartNumber = "2709"
                        ElseIf (sPanelThickness = "2 1/4""") And (sPanelSashSolidSpecies <> "Extruded") And (sPerformance <> "Standard Performance") Then
                            sAstragalPartNumber = "2689"
                        ElseIf (sPanelThickness = "2 1/4""") Then
                            sAstragalPartNumber = "2687"
                        ElseIf (sPanelThickness = "1 3/4""") And (sPanelSashSolidSpecies <> "Wood") And (sPerformance = "Standard Performance") And ((sPanelGrain = "") Or (sPanelGrain = "Smooth")) Then
                            sAstragalPartNumber = "2660"
                        ElseIf (sPanelThickness = "1 3/4""") And (sPanelSashSolidSpecies <> "Wood") And (sPerformance <> "Standard Performance") Or _
                               (sPanelSashSolidSpecies = "Fiberglass") And ((sPanelGrain = "") Or (sPanelGrain = "Smooth")) Then
                            sAstragalPartNumber = "2639"
                        ElseIf (sPanelThickness = "1 3/4""") And (sPanelSashSolidSpecies = "Wood") Or ((sPanelGrain <> "") And (sPanelGrain <> "Smooth")) Then
                            sAstragalPartNumber = "2638"
                        End If
                        dAstragalPartLength = dAstragalHeight
                    End If
                    ' Extruded sashes use the interior species. Any Performance other than
                    ' Standard that does not contain "Impact Missile D - Zone 3" forces Maple.
                    Dim sPanelExteriorSpeciesForAstraStationary As String = sPanelExteriorSpecies
                    ' Example: an Extruded sash with an Oak interior under Standard Performance
                    ' sends Oak, and "High Performance" sends Maple.
                    If (sPanelSashSolidSpecies = "Extruded") Then sPanelExteriorSpeciesForAstraStationary = sPanelInteriorSpecies
                    If ((sPerformance = "Standard Performance") = False) And (sPerformance.Contains("Impact Missile D - Zone 3") = False) Then sPanelExteriorSpeciesForAstraStationary = "Maple"
                    oSubInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dAstragalPartLength)))
                    oSubInstructions.Add(New MultilevelBomInstruction("Species", sPanelExteriorSpeciesForAstraStationary))
                    ' The outswing extension always takes the panel interior colour, stationary or
                    ' not.
                    oSubInstructions.Add(New MultilevelBomInstruction("Color", sPanelInteriorColorFinish))
                    CreatePartByLookup(oAstragalAssembly, "Wood Part", sAstragalPartNumber, sAstragalPartNumber, _
                           "Astragal Extension", 1, "", "Astragal Extension", sProductSeqCode, oSubInstructions)

                    ' Base cap, stationary from sash height: 3.515625 off for aluminium and wood
                    ' sills, 2.0625 for ADA w/, 1.8125 for ADA w/o, 1.96875 for others. Hinged:
                    ' 0.5625 off on any sill starting "ADA", 1.375 off otherwise.
                    sAstragalPartNumber = "2734"
                    ' Example: stationary at sash 82 on aluminium gives 78.484375. Hinged at
                    ' height 80 gives 79.4375 on an ADA sill and 78.625 otherwise.
                    If (bIsStationaryLeaf) Then
                        If (sDoorSill.StartsWith("Aluminum")) Or _
                        (sDoorSill = "Mahogany") Or (sDoorSill = "Oak") Or _
                        (sDoorSill = "Custom Species Wood Sill") Then
                            dAstragalPartLength = dSashHeight - 3.515625
                        ElseIf (sDoorSill = "ADA-compliant w/ Thermal Break") Then
                            dAstragalPartLength = dSashHeight - 2.0625
                        ElseIf sDoorSill = "ADA-compliant w/o Thermal Break" Then
                            dAstragalPartLength = dSashHeight - 1.8125
                        Else
                            dAstragalPartLength = dSashHeight - 1.96875
                        End If


                    Else
                        ' StartsWith "ADA" covers both ADA sill answers.
                        If (sDoorSill.StartsWith("ADA")) Then
                            dAstragalPartLength = dAstragalHeight - 0.5625
                        Else
                            dAstragalPartLength = dAstragalHeight - 1.375
                        End If
                    End If
                    oSubInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dAstragalPartLength)))
                    oSubInstructions.Add(New MultilevelBomInstruction("Species", sPanelInteriorSpecies))
                    oSubInstructions.Add(New MultilevelBomInstruction("Color", sPanelInteriorColorFinish))
                    CreatePartByLookup(oAstragalAssembly, "Wood Part", sAstragalPartNumber, sAstragalPartNumber, _
                           "Astragal Base Cap", 1, "", "Astragal Base Cap", sProductSeqCode, oSubInstructions)


                    ' The stop holder reuses the base cap length just set.
                    oSubInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dAstragalPartLength)))
                    ' The stop holder is added on every outswing leaf in this branch, cut at the
                    ' base cap length.
                    CreatePartByLookup(oAstragalAssembly, "Vinyl Component", "B5199", "B5199", "Stop Holder", 1, "", _
                                        "Stop Holder", sProductSeqCode, oSubInstructions)

                    ' Same length rules as the base cap.
                    sAstragalPartNumber = "2768"
                    If (bIsStationaryLeaf) Then
                        If (sDoorSill.StartsWith("Aluminum")) Or _
                        (sDoorSill = "Mahogany") Or (sDoorSill = "Oak") Or _
                        (sDoorSill = "Custom Species Wood Sill") Then
                            dAstragalPartLength = dSashHeight - 3.515625
                        ElseIf (sDoorSill = "ADA-compliant w/ Thermal Break") Then
                            dAstragalPartLength = dSashHeight - 2.0625
                        ElseIf sDoorSill = "ADA-compliant w/o Thermal Break" Then
                            dAstragalPartLength = dSashHeight - 1.8125
                        Else
                            dAstragalPartLength = dSashHeight - 1.96875
                        End If


                    Else
                        If (sDoorSill.StartsWith("ADA")) Then
                            dAstragalPartLength = dAstragalHeight - 0.5625
                        Else
                            dAstragalPartLength = dAstragalHeight - 1.375
                        End If
                    End If
                    oSubInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dAstragalPartLength)))
                    oSubInstructions.Add(New MultilevelBomInstruction("Species", sPanelInteriorSpecies))
                    oSubInstructions.Add(New MultilevelBomInstruction("Color", sPanelInteriorColorFinish))
                    CreatePartByLookup(oAstragalAssembly, "Wood Part", sAstragalPartNumber, sAstragalPartNumber, _
                           "Astragal Base", 1, "", "Astragal Base", sProductSeqCode, oSubInstructions)

                    ' Cover and clip are added only for Ultra Series standard performance with
                    ' smooth or blank grain, or Heritage fiberglass with smooth grain, and never
                    ' for a wood sash.
                    If ((oWindow.SeriesName = "Ultra Series") And (sPerformance = "Standard Performance") And ((sPanelGrain = "") Or (sPanelGrain = "Smooth"))) Or _
                    ((oWindow.SeriesName = "Heritage Series") AndAlso (sPanelSashSolidSpecies = "Fiberglass") AndAlso (sPanelGrain = "Smooth")) Then
                        ' A wood sash that passes the series test gets no cover or clip, but can
                        ' still reach the margin cover test below.
                        If (sPanelSashSolidSpecies <> "Wood") Then
                            sAstragalPartNumber = "BU606"
                            ' Stationary cover uses the same deductions as the extension, except
                            ' that unlisted sills take the full sash height.
                            If (bIsStationaryLeaf) Then
                                If (sDoorSill.StartsWith("Aluminum")) Or _
                                (sDoorSill = "Mahogany") Or (sDoorSill = "Oak") Or _
                                (sDoorSill = "Custom Species Wood Sill") Then
                                    ' Example at sash 82, stationary on aluminium: 80.15625.
                                    ' Unlisted sills keep the full 82.
                                    dAstragalPartLength = dSashHeight - 1.84375
                                ElseIf sDoorSill = "ADA-compliant w/ Thermal Break" Then
                                    dAstragalPartLength = dSashHeight - 1.5625
                                ElseIf sDoorSill = "ADA-compliant w/o Thermal Break" Then
                                    dAstragalPartLength = dSashHeight - 1.3125
                                Else
                                    dAstragalPartLength = dSashHeight
                                End If
                            Else
                                dAstragalPartLength = dAstragalHeight
                            End If
                            oSubInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dAstragalPartLength)))
                            oSubInstructions.AddRange( _
                              AddBevelAndEdgeAngleInstructions( _
                              dWoodWeatherstripExtensionLength, dWoodWeatherstripExtensionWidth))
                            oSubInstructions.Add(New MultilevelBomInstruction("Finish Type", sPanelInteriorFinish))
                            oSubInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", sPanelExteriorColorCode))
                            oSubInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", sPanelExteriorColorAbbreviation))
                            oSubInstructions.Add(New MultilevelBomInstruction("Color_QA", sPanelExteriorColor_QA))
                            CreatePartByLookup(oAstragalAssembly, "Aluminum Extrusion", sAstragalPartNumber, sAstragalPartNumber, _
                                "Astragal Cover", 1, sFrameInteriorFinish, "Astragal Cover", sProductSeqCode, oSubInstructions)

                            sAstragalPartNumber = "BU618"
                            ' The clip reuses the cover's length rules exactly.
                            If (bIsStationaryLeaf) Then
                                If (sDoorSill.StartsWith("Aluminum")) Or _
                                (sDoorSill = "Mahogany") Or (sDoorSill = "Oak") Or _
                                (sDoorSill = "Custom Species Wood Sill") Then
                                    dAstragalPartLength = dSashHeight - 1.84375
                                ElseIf sDoorSill = "ADA-compliant w/ Thermal Break" Then
                                    dAstragalPartLength = dSashHeight - 1.5625
                                ElseIf sDoorSill = "ADA-compliant w/o Thermal Break" Then
                                    dAstragalPartLength = dSashHeight - 1.3125
                                Else
                                    dAstragalPartLength = dSashHeight
                                End If
                            Else
                                dAstragalPartLength = dAstragalHeight
                            End If
                            oSubInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dAstragalPartLength)))
                            CreatePartByLookup(oAstragalAssembly, "Vinyl Component", sAstragalPartNumber, sAstragalPartNumber, _
                                "Astragal Cover Retaining Clip", 1, "", "Astragal Cover Retaining Clip", sProductSeqCode, oSubInstructions)
                        End If
                        ' Astragal-only outswing orders with a margin cover get it on the astragal
                        ' assembly itself. This is reached only when the series and grain test
                        ' above holds.
                        If (sCustomerType = "Astragal Only") AndAlso _
                           ((sAstragalMarginCover = "Yes") And (sDoorOperation = "Outswing")) Then
                            ' Starts from sFrameInteriorFinish, the aluminium colour worked out
                            ' earlier on this path, not from the raw exterior answer.
                            Dim sMarginCoverColor As String = sFrameInteriorFinish
                            ' Same colour rule as the folding path. An unfinished, blank or primed
                            ' colour takes Exterior Frame Color when that is not blank; otherwise
                            ' " K-Kron2" is stripped. Anything unfinished or primed is then
                            ' ordered as "Primed".
                            If (sFrameInteriorFinish = "Unfinished") Or (sFrameInteriorFinish = "") Or _
                               (sFrameInteriorFinish.Contains("Primed")) Then
                                Dim sExteriorFrameColor As String = GetQuestionCurrentBackEndValue _
                                    (oWindow, "Species-Finish-Color", "Exterior Frame Color", True, "")
                                ' Unlike the folding path, a blank Exterior Frame Color keeps the
                                ' original value here. An unfinished value then becomes "Primed"
                                ' below, while a blank one stays blank.
                                If sExteriorFrameColor <> "" Then sMarginCoverColor = sExteriorFrameColor
                            ElseIf sMarginCoverColor.EndsWith(" K-Kron2") Then
                                sMarginCoverColor = sMarginCoverColor.Replace(" K-Kron2", "")
                            End If
                            ' Example: "Unfinished" becomes "Primed", and any value containing
                            ' "Primed" becomes just "Primed".
                            If sMarginCoverColor = "Unfinished" Then sMarginCoverColor = "Primed"
                            If sMarginCoverColor.Contains("Primed") Then sMarginCoverColor = "Primed"
                            dAstragalPartLength = dAstragalHeight
                            sAstragalPartNumber = "B1603"
                            ' Added with AddPartsAndInstructions rather than a lookup, and the
                            ' shared list is not passed, so the part carries only the listed
                            ' pairs.
                            AddPartsAndInstructions _
                                (oWindow, oAstragalAssembly, oAstragalAssembly, _
                                 "", "Astragal Margin Cover", 1, sAstragalPartNumber, "Astragal Margin Cover", _
                                   "-", _
                                 "Quantity", "1", _
                                 "Profile", sAstragalPartNumber, _
                                 "Cut Length", CStr(dAstragalPartLength), _
                                 "Exterior Color", sMarginCoverColor, _
                                 "Color", sMarginCoverColor, _
                                 "Cut Angle 1", "90", _
                                 "Cut Angle 2", "90", _
                                 "Part Orientation", "Vertical", _
                                 "Part Class", "Aluminum Extrusion", _
                                 "Part Type", "Astragal Margin Cover")
                            ' Relies on the margin cover being the last part added.
                            Dim oMarginCoverPart As MultilevelBomPart = oAstragalAssembly.Parts.Item(oAstragalAssembly.Parts.Count - 1)
                            If oMarginCoverPart.Instructions("Exterior Finish") Is Nothing Then
                                ' Only the sash finish is read here. The Exterior Finish Type
                                ' answer is not consulted, unlike on the folding cover.
                                Dim sMarginCoverSashFinish As String = GetQuestionCurrentBackEndValue _
                                    (oWindow, "Species-Finish-Color", "Exterior Sash Finish", True, "")
                                ' A blank finish falls back to Exterior Sash Finish, and a primed
                                ' colour or K-Kron2 becomes 70% Fluoropolymer. Finish Type is
                                ' recorded only for fluoropolymer or Anodized.
                                If sPanelInteriorFinish = "" Then sPanelInteriorFinish = sMarginCoverSashFinish
                                ' Example: a "Primed" colour with finish "Anodized" becomes
                                ' fluoropolymer and is recorded. A non-primed colour with
                                ' "Anodized" stays "Anodized" and is also recorded.
                                If sMarginCoverColor.Contains("Primed") Or (sPanelInteriorFinish = "K-Kron2") Then
                                    sPanelInteriorFinish = "70% Fluoropolymer"
                                End If
                                If sPanelInteriorFinish.Contains("70% Fluoropolymer") Or (sPanelInteriorFinish = "Anodized") Then
                                    AddNewPartInstruction(oMarginCoverPart, "Finish Type", sPanelInteriorFinish)
                                End If
                            End If
                            ' Cut length and weatherstrip colour are appended to the shared list
                            ' before the weatherstrip lookup.
                            oSubInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dAstragalPartLength)))
                            oSubInstructions.Add(New MultilevelBomInstruction("Weatherstrip Color", sWeatherstripColor))
                            ' Holds the weatherstrip part, 5157340, or 5066980 for Beige
                            ' weatherstrip. It is cut at the margin cover length.
                            sAstragalEndCapPartNumber = "5157340"
                            If sWeatherstripColor = "Beige" Then sAstragalEndCapPartNumber = "5066980"
                            ' This lookup passes an empty sequence code and a blank colour
                            ' argument, unlike the other lookups on the door path.
                            CreatePartByLookup(oAstragalAssembly, "Weatherstrip", "B5099", sAstragalEndCapPartNumber, _
                                               "Margin Cover Weatherstrip " & sWeatherstripColor, 1, "", _
                                               "Astragal Weatherstrip " & sWeatherstripColor, "", oSubInstructions)
                        End If

                    End If

                End If

            End If
        End If
    End Sub
#End Region
#End Region 'Bills of Materials
End Class
