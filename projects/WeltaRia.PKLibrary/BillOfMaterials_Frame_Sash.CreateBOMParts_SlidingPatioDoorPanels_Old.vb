' Builds the bill-of-materials parts for a sliding patio door panel assembly by reading unit-level
' answers and panel-level assembly instructions, then walking the segments of the first sash
' subunit whose glass matches the assembly. For each segment it adds a wood member and, depending
' on sash material, hinging and the stile and astragal locations, aluminum extrusions, vinyl
' interlocks, weatherstrip, fillers, brackets and end-cap hardware. Parts come from
' CreatePartsWithDimensions or CreatePartByLookup against oPanelAssembly. Most are then fetched
' back as the last entry of its Parts collection so a Cut Length from
' GetOffsets_Sash_SlidingPatioDoor can be attached. The parts list is sorted only once, after
' every part has been added.
Option Strict Off
Option Explicit On

Imports CABOTLib
Imports WeltaRia.PKLibrary.CSSharedFunctions
Imports TormeVex
Imports TormeVex.Objects
Imports WeltaRia
Imports WeltaRia.Objects
Imports ZALDETIA.IQLibrary
Imports ZALDETIA.WorkflowLibrary
Imports Microsoft.VisualBasic.ControlChars
Imports WeltaRia.PKLibrary.SharedLibrary

Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary

    ''' <summary>
    ''' oWindow supplies the unit questions, sash subunits and glass, and oPanelAssembly is both the
    ''' source of panel instructions and the target of every part created. At most one sash subunit
    ''' is processed: the first whose glass IsCorrectGlassforSash accepts for the assembly's name.
    ''' If none match, no parts are added and only the final sort runs.
    ''' </summary>
    Private Sub CreateBOMParts_SlidingPatioDoorPanels_Old(ByVal oWindow As AWindow, _
                                                          ByVal oPanelAssembly As MultiLevelBom)

        ' The Sash Material answer chooses the exterior treatment. "Extruded" and "Clad" each add
        ' an aluminum part over every wood member. Any other value, including an empty one, leaves
        ' each segment with only its wood part plus the hinging- and location-driven components.
        Dim strFrameMaterialsLine As String = GetQuestionCurrentBackEndValue(oWindow, _
                                                                             "Unit", _
                                                                             "Sash Material", _
                                                                             True)

        ' This unit-level Hinging answer is separate from the per-panel strHinging read later from
        ' the "Panel Hinging" instruction. It is used in one place: when it is "AFA", Fixed panels
        ' get no stile weatherstrip.
        Dim strHingingType As String = GetQuestionCurrentBackEndValue(oWindow, _
                                                                      "Unit", _
                                                                      "Hinging", _
                                                                      True)

        Dim oSubunit As Window

        Dim iPanelNo As Integer

        ' The thickness is compared later against the exact string 2 1/4" (the doubled quote in
        ' the literal is the inch mark). Only that value selects the 2 1/4" sill filler end caps,
        ' and any other value, including empty, selects the other pair.
        Dim strPanelThickness As String = GetQuestionCurrentBackEndValue(oWindow, _
                                                                          "Unit", _
                                                                          "Panel Thickness", _
                                                                          True)

        Dim strHardwareFinishLine As String

        Dim strProductSequenceCodeSash As String

        Dim strWeatherstripColor As String = GetQuestionCurrentBackEndValue(oWindow, _
                                                                            "Species-Finish-Color", _
                                                                            "Weatherstrip Color", _
                                                                            True)

        ' The sash product sequence code is resolved once per call and is passed unchanged to
        ' every CreatePartByLookup call below.
        strProductSequenceCodeSash = CustomString("ReturnProductSequenceCodeSash", oWindow.ParentCommon, oWindow)

        strHardwareFinishLine = GetQuestionCurrentBackEndValue(oWindow, _
                                                               "Hardware-Accessories", _
                                                               "Door Hardware", _
                                                               True)

        ' iPanelNo counts every Sash subunit the loop visits, including those the glass check
        ' rejects. For example, if the second sash is the first match,
        ' AddSlidingDoorPanelAssemblyInstructions receives panel number 2.
        iPanelNo = 0

        'For each panel
        For Each oSubunit In oWindow.SubUnits.GetByType(SubUnitTypes.Sash)

            iPanelNo = iPanelNo + 1

            ' Only a sash whose glass matches this assembly is expanded. Because the Exit For at
            ' the end of this block stops the loop, later matching sashes are never expanded into
            ' this assembly.
            If IsCorrectGlassforSash(oWindow, oPanelAssembly.Name, oSubunit.SubUnitName) = True Then

                ' This call runs before the instruction lookups below, so anything it adds to
                ' oPanelAssembly is visible to them.
                AddSlidingDoorPanelAssemblyInstructions(oSubunit, oPanelAssembly, iPanelNo)

                ' These defaults apply only when the matching assembly instruction is absent. They
                ' flow into the wood parts and into the color text appended to aluminum part
                ' names.
                Dim strPanelSpeciesLine As String = "Pine"
                Dim strInteriorSpeciesLine As String = "Pine"
                Dim strExteriorSpeciesLine As String = "Pine"
                Dim strExteriorColorLine As String = "Unfinished"
                Dim strInteriorFinishLine As String = "Unfinished"

                ' Each lookup checks for Nothing before reading .Value, because an instruction
                ' missing from the assembly comes back as Nothing. Reading .Value without the
                ' check would throw.
                If Not oPanelAssembly.Instructions("Panel Species") Is Nothing Then strPanelSpeciesLine = oPanelAssembly.Instructions("Panel Species").Value
                If Not oPanelAssembly.Instructions("Interior Species") Is Nothing Then strInteriorSpeciesLine = oPanelAssembly.Instructions("Interior Species").Value
                If Not oPanelAssembly.Instructions("Exterior Species") Is Nothing Then strExteriorSpeciesLine = oPanelAssembly.Instructions("Exterior Species").Value
                If Not oPanelAssembly.Instructions("Exterior Color") Is Nothing Then strExteriorColorLine = oPanelAssembly.Instructions("Exterior Color").Value
                If Not oPanelAssembly.Instructions("Interior Finish") Is Nothing Then strInteriorFinishLine = oPanelAssembly.Instructions("Interior Finish").Value

                ' The finish is resolved in this order: the Exterior Finish instruction, otherwise
                ' the Exterior Finish Type answer, and if that is empty, the Exterior Sash Finish
                ' answer. The result becomes Finish Type on Extruded parts and is the input to the
                ' finish test for the astragal margin cover and the extruded meeting stile cover.
                Dim strExteriorFinishLine As String = "70% Fluoropolymer"

                If Not oPanelAssembly.Instructions("Exterior Finish") Is Nothing Then
                    strExteriorFinishLine = oPanelAssembly.Instructions("Exterior Finish").Value
                ElseIf oPanelAssembly.Instructions("Exterior Finish") Is Nothing Then
                    strExteriorFinishLine = GetQuestionCurrentBackEndValue(oWindow, _
                                                                "Species-Finish-Color", _
                                                                "Exterior Finish Type", _
                                                                True)

                    If strExteriorFinishLine = "" Then strExteriorFinishLine = GetQuestionCurrentBackEndValue(oWindow, _
                                                                                                             "Species-Finish-Color", _
                                                                                                             "Exterior Sash Finish", _
                                                                                                             True)
                End If

                'UPDATE 5-22-2014
                'Added copy of Exterior Color to strexteriorcolorForExtrusions so that variable can be modified for extrusions
                'specifically to remove " K-Kron2" if it exists in the exterior color value. It's not desired for the extrusion
                'part class.

                Dim strExteriorColorForExtrusions As String = strExteriorColorLine

                ' Only this copy loses the suffix, and it feeds the Color instruction of aluminum
                ' parts. strExteriorColorLine keeps the full text for wood parts and for the color
                ' appended to part names. For example, "Bronze K-Kron2" becomes "Bronze" here.
                If strExteriorColorForExtrusions.Contains(" K-Kron2") Then
                    strExteriorColorForExtrusions = strExteriorColorForExtrusions.Replace(" K-Kron2", "")
                End If

                Dim oSpeciesFinishColorInfo As CSSharedFunctions.MilenixSpeciesFinishColorInfo
                ' The exterior sash color details are fetched once per panel. Their code,
                ' abbreviation and QA value are attached to the Extruded or Clad members, the
                ' astragal margin cover and the extruded meeting stile cover, but not to wood or
                ' vinyl parts.
                oSpeciesFinishColorInfo = GetSpeciesFinishColorDescription(oWindow, "Sash", "Exterior", True)
                Dim strColorCode As String = oSpeciesFinishColorInfo.ColorCode
                Dim strColorAbbr As String = oSpeciesFinishColorInfo.ColorAbbreviation
                Dim strColorQA As String = oSpeciesFinishColorInfo.Color_QA

                Dim strInteriorStileSide As String = ""
                Dim strExteriorStileSide As String = ""
                Dim strExteriorRailBottom As String = ""


                ' These locations are compared with the mapped profile names such as "Left Stile"
                ' or "Bottom Rail". Lock Stile Location picks lock versus non-lock extrusion
                ' names. Meeting Stile Location drives interlocks, meeting stile covers or
                ' fillers, and the stile weatherstrip exclusion. Astragal Location drives the
                ' astragal parts. When an instruction is absent the value stays empty, so no
                ' segment matches it.
                If Not oPanelAssembly.Instructions("Lock Stile Location") Is Nothing Then strInteriorStileSide = oPanelAssembly.Instructions("Lock Stile Location").Value
                If Not oPanelAssembly.Instructions("Meeting Stile Location") Is Nothing Then strExteriorStileSide = oPanelAssembly.Instructions("Meeting Stile Location").Value
                If Not oPanelAssembly.Instructions("Astragal Location") Is Nothing Then strExteriorRailBottom = oPanelAssembly.Instructions("Astragal Location").Value

                Dim strHinging As String = ""
                ' Panel Hinging is tested against "Fixed", "Active", "Stat" and "S". With any
                ' other value, including empty, none of the hinging-specific parts are added,
                ' although interlocks and astragal parts still depend only on their locations.
                If Not oPanelAssembly.Instructions("Panel Hinging") Is Nothing Then strHinging = oPanelAssembly.Instructions("Panel Hinging").Value

                ' This counts the glass of the whole window, not of this subunit. It is used in
                ' one test: an Active panel on a window with exactly four glass gets no stile
                ' weatherstrip.
                Dim dblGlassCount As Single = oWindow.glass.Count
                ' One instruction list serves every part created for this panel. Entries are added
                ' right before each create call, and this method never clears the list, so the
                ' same object with its accumulated entries is handed to every
                ' CreatePartsWithDimensions and CreatePartByLookup call.
                Dim oInstructionList As New MultilevelBomInstructionList
                Dim strProfile As String = ""
                Dim strPartDescription As String = ""
                ' At this point strPartDescription is still empty, so this starts empty. Only the
                ' Extruded branch assigns it, which means Clad parts always carry an empty Part
                ' Type Description instruction.
                Dim strExtrusionDescriptionForOverallDimensions As String = strPartDescription
                Dim strExtrusionDescription As String = ""

                ' The value is recomputed for nearly every part and then attached as that part's
                ' Cut Length. The interlock cover is the exception: it reuses the value computed
                ' for the interlock.
                Dim dblPanelOffset As Single = 0.0F

                'UPDATE 5-8-2014
                'Added Logic to AddnewAssemblyInstruction for Panel Designation
                'UPDATE 4-29-2014
                'Added statement to obtain the Panel Designation value from QA in order to use as a variable in the
                'creation of the Panel Designation assembly instruction.
                Dim strPanelDesignation As String
                ' AndAlso stops the Questions lookup when the Unit group is missing. The
                ' designation instruction is added only when both the group and the question
                ' exist.
                If Not oSubunit.QuestionGroups("Unit") Is Nothing AndAlso Not oSubunit.QuestionGroups("Unit").Questions("Panel Designation") Is Nothing Then
                    strPanelDesignation = oSubunit.QuestionGroups("Unit").Questions("Panel Designation").CurrentStringValue
                    'Create Assembly Instruction
                    AddNewAssembyInstruction(oPanelAssembly, "Panel Designation", strPanelDesignation)
                End If


                'Update to accomodate stile or rail of 5 1/2"
                Dim dblWidthTopRailOut As Single = GetStileRailWidthsFromQA_SlidingPatioDoors(oWindow, _
                                                                                              oSubunit, _
                                                                                              "Head")
                ' The widths are read per segment kind. Only the LeftSide value is taken for
                ' stiles, and it is used for both the left and the right stile.
                Dim dblWidthBottomRailOut As Single = GetStileRailWidthsFromQA_SlidingPatioDoors(oWindow, _
                                                                                              oSubunit, _
                                                                                              "Sill")
                Dim dblWidthStileOut As Single = GetStileRailWidthsFromQA_SlidingPatioDoors(oWindow, _
                                                                                            oSubunit, _
                                                                                            "LeftSide")

                ' Width instructions are written only if the assembly does not already have one
                ' and the width is positive, so an existing value is kept. For example, a top rail
                ' width of 5.5 adds both Top Rail Width and Top Rail Overall Width as 5.5, while a
                ' width of 0 adds neither.
                If oPanelAssembly.Instructions("Top Rail Width") Is Nothing And dblWidthTopRailOut > 0.0F Then
                    AddNewAssembyInstruction(oPanelAssembly, _
                                             "Top Rail Width", _
                                             dblWidthTopRailOut)

                    AddNewAssembyInstruction(oPanelAssembly, _
                                             "Top Rail Overall Width", _
                                             dblWidthTopRailOut)

                End If

                If oPanelAssembly.Instructions("Bottom Rail Width") Is Nothing And dblWidthBottomRailOut > 0.0F Then
                    AddNewAssembyInstruction(oPanelAssembly, _
                                             "Bottom Rail Width", _
                                             dblWidthBottomRailOut)

                    AddNewAssembyInstruction(oPanelAssembly, _
                                             "Bottom Rail Overall Width", _
                                             dblWidthBottomRailOut)
                End If

                ' A single stile width sets Stile Width and both the left and right overall
                ' widths. For example, 5.5 writes 5.5 to all three.
                If oPanelAssembly.Instructions("Stile Width") Is Nothing And dblWidthStileOut > 0.0F Then
                    AddNewAssembyInstruction(oPanelAssembly, _
                                             "Stile Width", _
                                             dblWidthStileOut)

                    AddNewAssembyInstruction(oPanelAssembly, _
                                             "Left Stile Overall Width", _
                                             dblWidthStileOut)

                    AddNewAssembyInstruction(oPanelAssembly, _
                                                    "Right Stile Overall Width", _
                                                    dblWidthStileOut)


                End If

                Dim oCompSegments() As CompSegment
                ' The segments come from the subunit's first glass, its window type and its
                ' facing, so the subunit must have at least one glass. Each segment yields one
                ' wood member plus whatever extras its orientation and the panel settings call
                ' for.
                oCompSegments = SharedLibrary.CalcComLengthHelpers.GetCompSegments(oSubunit.glass(0).GlassSegments, oSubunit.WindowType, oSubunit.Facing)

                'start to add parts
                For Each oCompSegment As CompSegment In oCompSegments


                    ' The orientation enum text is mapped to the profile names that the
                    ' instructions use: Head becomes Top Rail, Sill becomes Bottom Rail, LeftSide
                    ' becomes Left Stile and RightSide becomes Right Stile. Any other orientation
                    ' keeps its enum text and so matches none of the rail or stile tests below.
                    Dim strPanelProfile As String = oCompSegment.Orientation.ToString
                    'Update to accomodate stile or rail of 5 1/2"
                    Select Case strPanelProfile
                        Case "Head"
                            strPanelProfile = "Top Rail"
                        Case "Sill"
                            strPanelProfile = "Bottom Rail"
                        Case "LeftSide"
                            strPanelProfile = "Left Stile"
                        Case "RightSide"
                            strPanelProfile = "Right Stile"
                    End Select

                    ' strPartDescription is reset for each segment because the branches below
                    ' overwrite it with names such as "Top Rail Extrusion" or "Astragal". Without
                    ' the reset, those names would carry into the next segment's wood part.
                    strPartDescription = strPanelProfile

                    strProfile = GetPartProfile_Sash_SlidingPatioDoor(oWindow, _
                                                                     oPanelAssembly, _
                                                                     strPartDescription)


                    ' These instructions describe the wood member. Its profile was looked up above
                    ' from the plain rail or stile name.
                    oInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                    oInstructionList.Add(New MultilevelBomInstruction("Interior Species", strInteriorSpeciesLine))
                    oInstructionList.Add(New MultilevelBomInstruction("Exterior Species", strExteriorSpeciesLine))
                    oInstructionList.Add(New MultilevelBomInstruction("Exterior Color", strExteriorColorLine))
                    oInstructionList.Add(New MultilevelBomInstruction("Interior Finish", strInteriorFinishLine))

                    'Update to accomodate stile or rail of 5 1/2" using variable - strpanelprofile

                    CreatePartsWithDimensions(strPartDescription, _
                                             strProfile, _
                                             strPanelProfile, _
                                             0.0F, 'Width
                                             0.0F, 'Depth
                                             0.0F, 'Spacer
                                             0.0F, 'JambMullDepth
                                             0.0F, 'OpeningWidth
                                             "LapSideThrough", 'JambMullSide
                                             "LapSideThrough", 'SashPanelProfile
                                             strPartDescription, 'PartTypeDescription
                                             oWindow, _
                                             oPanelAssembly, _
                                             oInstructionList)

                    Dim oFramePart As MultilevelBomPart

                    ' The part just created is taken from the end of Parts. This relies on
                    ' CreatePartsWithDimensions appending the new part and on nothing being
                    ' created in between. Every later Count - 1 lookup in this loop follows the
                    ' same rule.
                    oFramePart = oPanelAssembly.Parts(oPanelAssembly.Parts.Count - 1)

                    'Update to accomodate stile or rail of 5 1/2" using variable - strpanelprofile
                    dblPanelOffset = GetOffsets_Sash_SlidingPatioDoor(oWindow, oSubunit, oPanelAssembly, strPanelProfile, strProfile)

                    ' The value returned for this profile and segment becomes the wood member's
                    ' Cut Length.
                    AddNewPartInstruction(oFramePart, _
                    "Cut Length", _
                    dblPanelOffset)

                    'Update to accomodate stile or rail of 5 1/2" - but had to change cut length algorithm to account
                    'for different width stiles or rails.
                    Select Case oCompSegment.Orientation.ToString
                        ' The widths are chosen by the raw orientation text, not by the mapped
                        ' name. For example, a Sill segment gets Part Width and Rail Width equal
                        ' to dblWidthBottomRailOut, and both stiles get dblWidthStileOut as Stile
                        ' Width.
                        Case "Head"
                            'Update to accomodate stile or rail of 5 1/2"
                            AddNewPartInstruction(oFramePart, _
                            "Part Width", _
                            dblWidthTopRailOut)

                            'UPDATE 5-22-2014
                            'Added Logic to addnewpartinstruction for rail width
                            AddNewPartInstruction(oFramePart, _
                                                            "Rail Width", _
                                                            dblWidthTopRailOut)


                        Case "Sill"
                            'Update to accomodate stile or rail of 5 1/2"
                            AddNewPartInstruction(oFramePart, _
                            "Part Width", _
                            dblWidthBottomRailOut)

                            'UPDATE 5-22-2014
                            'Added Logic to addnewpartinstruction for rail width
                            AddNewPartInstruction(oFramePart, _
                                                            "Rail Width", _
                                                            dblWidthBottomRailOut)

                        Case "LeftSide", "RightSide"
                            'Update to accomodate stile or rail of 5 1/2"
                            AddNewPartInstruction(oFramePart, _
                            "Part Width", _
                            dblWidthStileOut)

                            'UPDATE 5-22-2014
                            'Added Logic to addnewpartinstruction for stile width
                            AddNewPartInstruction(oFramePart, _
                                                            "Stile Width", _
                                                            dblWidthStileOut)

                    End Select

                    ' This branch adds one aluminum member over the wood member for every segment.
                    ' The two materials differ only in the name suffix, the profile lookup and the
                    ' Finish Type.
                    If strFrameMaterialsLine = "Extruded" Or strFrameMaterialsLine = "Clad" Then

                        ' For Extruded, the name gets " Extrusion" (for example "Left Stile
                        ' Extrusion"). Its profile comes from GetPartProfile_DoorPanelExtrusions,
                        ' keyed by the mapped profile name rather than by the new description.
                        If strFrameMaterialsLine = "Extruded" Then
                            strPartDescription = strPartDescription & " Extrusion"
                            strExtrusionDescription = "Door Panel Extrusion"
                            With oCompSegment
                                Select Case .Orientation.ToString
                                    Case "Head"
                                        strExtrusionDescriptionForOverallDimensions = "Top Rail"
                                    Case "Sill"
                                        strExtrusionDescriptionForOverallDimensions = "Bottom Rail"
                                    Case "LeftSide"
                                        ' The stile is a lock stile only when Lock Stile Location
                                        ' names that side. For example, with "Right Stile" the
                                        ' left segment becomes "Non-Lock Stile Left" and the right
                                        ' becomes "Lock Stile Right". When the location is empty,
                                        ' both stiles get the non-lock names.
                                        strExtrusionDescriptionForOverallDimensions = "Lock Stile Left"

                                        If strInteriorStileSide <> "Left Stile" Then
                                            strExtrusionDescriptionForOverallDimensions = "Non-Lock Stile Left"
                                        End If
                                    Case "RightSide"
                                        strExtrusionDescriptionForOverallDimensions = "Lock Stile Right"

                                        If strInteriorStileSide <> "Right Stile" Then
                                            strExtrusionDescriptionForOverallDimensions = "Non-Lock Stile Right"
                                        End If
                                    ' An unmatched orientation leaves the overall-dimensions
                                    ' description as it was for the previous segment.
                                    Case Else

                                End Select
                            End With

                            strProfile = GetPartProfile_DoorPanelExtrusions(oWindow, strPanelProfile, oPanelAssembly)

                        ElseIf strFrameMaterialsLine = "Clad" Then

                            ' For Clad, the name gets " Cladding" and the profile is looked up by
                            ' that full name through the sash lookup, for example "Bottom Rail
                            ' Cladding".
                            strPartDescription = strPartDescription & " Cladding"

                            strExtrusionDescription = "Door Panel Cladding"

                            strProfile = GetPartProfile_Sash_SlidingPatioDoor(oWindow, _
                                                                                oPanelAssembly, _
                                                                                strPartDescription)


                        End If


                        ' The aluminum member uses the color without the suffix, along with the
                        ' color code, abbreviation and QA value fetched before the loop.
                        oInstructionList.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
                        oInstructionList.Add(New MultilevelBomInstruction("Color", strExteriorColorForExtrusions))
                        oInstructionList.Add(New MultilevelBomInstruction("Part Type Description", strExtrusionDescriptionForOverallDimensions))
                        oInstructionList.Add(New MultilevelBomInstruction("Milenix Color Code", strColorCode))
                        oInstructionList.Add(New MultilevelBomInstruction("Color Abbreviation", strColorAbbr))
                        oInstructionList.Add(New MultilevelBomInstruction("Color_QA", strColorQA))
                        ' Extruded members take the resolved exterior finish. Clad members are
                        ' always given "Polyester", whatever finish was resolved.
                        If strFrameMaterialsLine = "Extruded" Then
                            oInstructionList.Add(New MultilevelBomInstruction("Finish Type", strExteriorFinishLine))
                        Else
                            oInstructionList.Add(New MultilevelBomInstruction("Finish Type", "Polyester"))
                        End If

                        'Update to accomodate stile or rail of 5 1/2" using variable - strpanelprofile

                        CreatePartsWithDimensions(strPartDescription & " " & strExteriorColorLine,
                                                strProfile,
                                                strPanelProfile,
                                                0.0F, 'Width
                                                0.0F, 'Depth
                                                0.0F, 'Spacer
                                                0.0F, 'JambMullDepth
                                                0.0F, 'OpeningWidth
                                                "LapSideThrough", 'JambMullSide
                                                "LapSideThrough", 'SashPanelProfile
                                                strExtrusionDescription, 'PartTypeDescription
                                                oWindow, _
                                                oPanelAssembly, _
                                                oInstructionList)

                        Dim oPanelPart As MultilevelBomPart

                        ' The part was created under the description plus the full exterior color,
                        ' for example "Top Rail Extrusion White", with strExtrusionDescription as
                        ' its part type. Its cut length is computed from the aluminum profile, not
                        ' from the wood profile.
                        oPanelPart = oPanelAssembly.Parts(oPanelAssembly.Parts.Count - 1)

                        'Update to accomodate stile or rail of 5 1/2" - for cladding to layer behind extrusion 5/8" offset variable will be necessary
                        'but will be off for application - still, offset dimension needed for 3D part.
                        dblPanelOffset = GetOffsets_Sash_SlidingPatioDoor(oWindow, _
                                                                         oSubunit, _
                                                                         oPanelAssembly, _
                                                                         strPanelProfile, _
                                                                         strProfile)

                        AddNewPartInstruction(oPanelPart, _
                                "Cut Length", _
                                dblPanelOffset)


                    End If

                    ' Astragal parts are added only to the segment whose mapped name equals
                    ' Astragal Location exactly, for example "Bottom Rail". Each such segment gets
                    ' three parts: a wood astragal, an aluminum margin cover and a weatherstrip
                    ' from the lookup.
                    If strExteriorRailBottom = strPanelProfile Then
                        strExtrusionDescription = "Astragal"

                        strPartDescription = "Astragal"

                        strProfile = GetPartProfile_Sash_SlidingPatioDoor(oWindow, _
                                                                 oPanelAssembly, _
                                                                 strPartDescription)

                        oInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                        oInstructionList.Add(New MultilevelBomInstruction("Interior Species", strInteriorSpeciesLine))
                        oInstructionList.Add(New MultilevelBomInstruction("Exterior Species", strExteriorSpeciesLine))
                        oInstructionList.Add(New MultilevelBomInstruction("Exterior Color", strExteriorColorLine))
                        oInstructionList.Add(New MultilevelBomInstruction("Interior Finish", strInteriorFinishLine))
                        ' The wood astragal repeats the wood member's species and finish
                        ' instructions and adds its own component name.
                        oInstructionList.Add(New MultilevelBomInstruction("Component Part Name", "Panel Astragal"))

                        CreatePartsWithDimensions(strPartDescription, 'SubUnitName
                                                          strProfile, 'Profile
                                                          strPanelProfile, 'SubUnitName
                                                          0.0F, 'Width
                                                          0.0F, 'Depth
                                                          0.0F, 'Spacer
                                                          0.0F, 'JambMullDepth
                                                          0.0F, 'OpeningWidth
                                                          "LapSideThrough", 'JambMullSide
                                                          "LapSideThrough", 'SashPanelProfile
                                                          strExtrusionDescription, 'PartTypeDescription
                                                          oWindow, _
                                                          oPanelAssembly, _
                                                          oInstructionList)

                        Dim oPanelPart As MultilevelBomPart

                        ' The astragal is fetched as the last part before its cut length is
                        ' attached, which must happen before the margin cover is created.
                        oPanelPart = oPanelAssembly.Parts(oPanelAssembly.Parts.Count - 1)

                        'Update to accomodate stile or rail of 5 1/2" using variable - strpanelprofile
                        dblPanelOffset = GetOffsets_Sash_SlidingPatioDoor(oWindow, _
                                                                         oSubunit, _
                                                                         oPanelAssembly, _
                                                                         strPanelProfile, _
                                                                         strProfile)

                        AddNewPartInstruction(oPanelPart, _
                                                "Cut Length", _
                                                dblPanelOffset)

                        ' The margin cover is an aluminum part. Its finish is limited to the
                        ' fluoropolymer or anodized values handled just below.
                        strExtrusionDescription = "Astragal Margin Cover"

                        strPartDescription = "Astragal Margin Cover"

                        Dim strextrusionfinishanodized As String = strExteriorFinishLine
                        ' A finish that neither contains "70% Fluoropolymer" nor equals "Anodized"
                        ' is replaced. For example, "Polyester" becomes "70% Fluoropolymer",
                        ' "Anodized" is kept, and "70% Fluoropolymer Premium" is kept because of
                        ' the Contains test.
                        If strextrusionfinishanodized.Contains("70% Fluoropolymer") = False And strextrusionfinishanodized <> "Anodized" Then
                            strextrusionfinishanodized = "70% Fluoropolymer"
                        End If

                        strProfile = GetPartProfile_Sash_SlidingPatioDoor(oWindow, _
                                                             oPanelAssembly, _
                                                             strPartDescription)

                        oInstructionList.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
                        oInstructionList.Add(New MultilevelBomInstruction("Color", strExteriorColorForExtrusions))
                        oInstructionList.Add(New MultilevelBomInstruction("Finish Type", strextrusionfinishanodized))
                        oInstructionList.Add(New MultilevelBomInstruction("Component Part Name", "Astragal Margin Cover"))
                        oInstructionList.Add(New MultilevelBomInstruction("Milenix Color Code", strColorCode))
                        oInstructionList.Add(New MultilevelBomInstruction("Color Abbreviation", strColorAbbr))
                        oInstructionList.Add(New MultilevelBomInstruction("Color_QA", strColorQA))

                        CreatePartsWithDimensions(strPartDescription & " " & strExteriorColorLine, 'SubUnitName
                                                          strProfile, 'Profile
                                                          strPanelProfile, 'SubUnitName
                                                          0.0F, 'Width
                                                          0.0F, 'Depth
                                                          0.0F, 'Spacer
                                                          0.0F, 'JambMullDepth
                                                          0.0F, 'OpeningWidth
                                                          "LapSideThrough", 'JambMullSide
                                                          "LapSideThrough", 'SashPanelProfile
                                                          strExtrusionDescription, 'PartTypeDescription
                                                          oWindow, _
                                                          oPanelAssembly, _
                                                          oInstructionList)

                        ' The oPanelPart variable from the astragal is reused, now pointing at the
                        ' margin cover just appended.
                        oPanelPart = oPanelAssembly.Parts(oPanelAssembly.Parts.Count - 1)

                        'Update to accomodate stile or rail of 5 1/2" using variable - strpanelprofile
                        dblPanelOffset = GetOffsets_Sash_SlidingPatioDoor(oWindow, _
                                                                         oSubunit, _
                                                                         oPanelAssembly, _
                                                                         strPanelProfile, _
                                                                         strProfile)

                        AddNewPartInstruction(oPanelPart, _
                                "Cut Length", _
                                dblPanelOffset)

                        'Update to accomodate stile or rail of 5 1/2" using variable - strpanelprofile
                        dblPanelOffset = GetOffsets_Sash_SlidingPatioDoor(oWindow, _
                                                                         oSubunit, _
                                                                         oPanelAssembly, _
                                                                         strPanelProfile, _
                                                                         strProfile)

                        ' strProfile still holds the margin cover's profile, so the weatherstrip's
                        ' cut length is computed from it. The value travels in the instruction
                        ' list because CreatePartByLookup receives the list directly and its part
                        ' is not fetched back afterward.
                        oInstructionList.Add(New MultilevelBomInstruction("Cut Length", dblPanelOffset))

                        oInstructionList.Add(New MultilevelBomInstruction("Component Part Name", "Sash Weatherstrip"))


                        ' The astragal weatherstrip is added by a fixed lookup with quantity 1 and
                        ' an empty color argument. It is tied to the sash through the product
                        ' sequence code.
                        CreatePartByLookup(oPanelAssembly, _
                                          "Weatherstrip", _
                                          "B5099", _
                                           "5066980", _
                                           "Astragal Weatherstrip", _
                                           1, _
                                           "", _
                                           "Astragal Weatherstrip", _
                                           strProductSequenceCodeSash, _
                                         oInstructionList, _
                                         Nothing)

                    End If

                    'Meeting Stile needs an interlock attached
                    If strExteriorStileSide.Contains(strPanelProfile) = True Then
                        ' Interlocks use Contains rather than equality, so a Meeting Stile
                        ' Location that holds the mapped name anywhere, such as "Left Stile",
                        ' gives this segment an interlock and then an interlock cover, both vinyl
                        ' and colored "Beige".
                        strExtrusionDescription = "Sash Interlock"
                        strPartDescription = "Sash Interlock"
                        'Update to accomodate stile or rail of 5 1/2" using variable - strpanelprofile
                        strProfile = GetPartProfile_Sash_SlidingPatioDoor(oWindow, _
                                                            oPanelAssembly, _
                                                             strPartDescription)

                        oInstructionList.Add(New MultilevelBomInstruction("Color", "Beige"))
                        oInstructionList.Add(New MultilevelBomInstruction("Part Class", "Vinyl Component"))
                        oInstructionList.Add(New MultilevelBomInstruction("Component Part Name", "Interlock"))

                        ' A second component name is added only for center subunits. The name test
                        ' matches "Left Center" or "Right Center" anywhere in the subunit name.
                        If oSubunit.SubUnitName.Contains("Left Center") = True Then
                            oInstructionList.Add(New MultilevelBomInstruction("Component Part Name 2", "Interlock-Left Center"))
                        End If

                        If oSubunit.SubUnitName.Contains("Right Center") = True Then
                            oInstructionList.Add(New MultilevelBomInstruction("Component Part Name 2", "Interlock-Right Center"))
                        End If

                        CreatePartsWithDimensions(strPartDescription, 'SubUnitName
                                                          strProfile, 'Profile
                                                          strPanelProfile, 'SubUnitName 
                                                          0.0F, 'Width
                                                          0.0F, 'Depth
                                                          0.0F, 'Spacer
                                                          0.0F, 'JambMullDepth
                                                          0.0F, 'OpeningWidth
                                                          "LapSideThrough", 'JambMullSide
                                                          "LapSideThrough", 'SashPanelProfile
                                                          strExtrusionDescription, 'PartTypeDescription
                                                          oWindow, _
                                                          oPanelAssembly, _
                                                          oInstructionList)

                        Dim oPanelPart As MultilevelBomPart

                        oPanelPart = oPanelAssembly.Parts(oPanelAssembly.Parts.Count - 1)

                        'Update to accomodate stile or rail of 5 1/2" using variable - strpanelprofile
                        dblPanelOffset = GetOffsets_Sash_SlidingPatioDoor(oWindow, _
                                                                         oSubunit, _
                                                                         oPanelAssembly, _
                                                                         strPanelProfile, _
                                                                         strProfile)

                        ' The interlock's cut length is computed from its own profile and is kept
                        ' in dblPanelOffset for the cover below.
                        AddNewPartInstruction(oPanelPart, _
                                "Cut Length", _
                                dblPanelOffset)


                        strExtrusionDescription = "Sash Interlock Cover"
                        strPartDescription = "Sash Interlock Cover"

                        'Update to accomodate stile or rail of 5 1/2" using variable - strpanelprofile
                        strProfile = GetPartProfile_Sash_SlidingPatioDoor(oWindow, _
                                                            oPanelAssembly, _
                                                             strPartDescription)

                        ' The cover follows the same pattern as the interlock, with only the
                        ' component names changed.
                        oInstructionList.Add(New MultilevelBomInstruction("Color", "Beige"))
                        oInstructionList.Add(New MultilevelBomInstruction("Part Class", "Vinyl Component"))
                        oInstructionList.Add(New MultilevelBomInstruction("Component Part Name", "Interlock Cover"))

                        If oSubunit.SubUnitName.Contains("Left Center") = True Then
                            oInstructionList.Add(New MultilevelBomInstruction("Component Part Name 2", "Interlock Cover-Left Center"))
                        End If

                        If oSubunit.SubUnitName.Contains("Right Center") = True Then
                            oInstructionList.Add(New MultilevelBomInstruction("Component Part Name 2", "Interlock Cover-Right Center"))
                        End If


                        CreatePartsWithDimensions(strPartDescription, 'SubUnitName
                                                          strProfile, 'Profile
                                                          strPanelProfile, 'SubUnitName
                                                          0.0F, 'Width
                                                          0.0F, 'Depth
                                                          0.0F, 'Spacer
                                                          0.0F, 'JambMullDepth
                                                          0.0F, 'OpeningWidth
                                                          "LapSideThrough", 'JambMullSide
                                                          "LapSideThrough", 'SashPanelProfile
                                                          strExtrusionDescription, 'PartTypeDescription
                                                          oWindow, _
                                                          oPanelAssembly, _
                                                          oInstructionList)


                        Dim oInterlockCoverPart As MultilevelBomPart

                        oInterlockCoverPart = oPanelAssembly.Parts(oPanelAssembly.Parts.Count - 1)

                        ' dblPanelOffset is not recomputed here, so the cover gets the same cut
                        ' length as the interlock.
                        AddNewPartInstruction(oInterlockCoverPart, _
                        "Cut Length", _
                        dblPanelOffset)

                    End If

                    'Sash Weatherstripping Location    
                    If strPanelProfile.Contains("Stile") And (strHinging = "Fixed" And strExteriorStileSide <> strPanelProfile Or strHinging = "Active" And dblGlassCount <> 4 And strExteriorStileSide <> strPanelProfile) Then


                        'Weatherstrip a stationary AFA
                        If Not (strHinging = "Fixed" And strHingingType = "AFA") Then

                            ' This point is reached only for stile segments that are not the
                            ' meeting stile (compared by equality here) when the panel is Fixed,
                            ' or Active on a window whose glass count is not 4. Fixed panels on an
                            ' "AFA" unit are excluded by the test above. For example, an Active
                            ' panel on a two-glass window with the meeting stile on the right
                            ' weatherstrips only its left stile.
                            strExtrusionDescription = "Sash Weatherstrip"
                            strPartDescription = "Sash Weatherstrip"

                            strProfile = GetPartProfile_Sash_SlidingPatioDoor(oWindow, _
                                                             oPanelAssembly, _
                                                              strPartDescription)

                            ' The quantity is 1 unless Panel Hinging is "S", in which case it is
                            ' 2. It is passed as the Quantity instruction.
                            Dim dblweatherstripQty As Single = 1.0F '20150201 - TFS #153
                            If strHinging = "S" Then '20150130 - TFS #148
                                dblweatherstripQty = 2.0F '20150130 - TFS #148
                            End If '20150130 - TFS #148

                            oInstructionList.Add(New MultilevelBomInstruction("Part Class", "Weatherstrip"))
                            oInstructionList.Add(New MultilevelBomInstruction("Quantity", dblweatherstripQty))
                            oInstructionList.Add(New MultilevelBomInstruction("Color", "Beige"))
                            oInstructionList.Add(New MultilevelBomInstruction("Component Part Name", "Sash Weatherstrip"))

                            ' The side-specific component name depends on the exact mapped name,
                            ' so only "Left Stile" or "Right Stile" adds one.
                            If strPanelProfile = "Left Stile" Then
                                oInstructionList.Add(New MultilevelBomInstruction("Component Part Name 2", "Sash Weatherstrip-Left"))
                            End If

                            If strPanelProfile = "Right Stile" Then
                                oInstructionList.Add(New MultilevelBomInstruction("Component Part Name 2", "Sash Weatherstrip-Right"))
                            End If

                            CreatePartsWithDimensions(strPartDescription,
                                                        strProfile,
                                                        strPanelProfile,
                                                        0.0F, 'Width
                                                        0.0F, 'Depth
                                                        0.0F, 'Spacer
                                                        0.0F, 'JambMullDepth
                                                        0.0F, 'OpeningWidth
                                                        "LapSideThrough", 'JambMullSide
                                                        "LapSideThrough", 'SashPanelProfile
                                                        strExtrusionDescription,
                                                        oWindow, _
                                                        oPanelAssembly, _
                                                        oInstructionList)
                            'UPDATE 2-3-2014
                            'Capture the weatherstrip and store to a variable, in order to attach the cut lengths.
                            Dim oComponentPart As MultilevelBomPart
                            ' The weatherstrip is fetched as the last part so its cut length,
                            ' computed from the weatherstrip profile, can be attached to it.
                            oComponentPart = oPanelAssembly.Parts(oPanelAssembly.Parts.Count - 1)
                            'The part specified by the oComponentPart has a quantity of 1, so the cut length attached
                            'to that part will represent both portions of weatherstripping required for the hinged stiles.
                            'UPDATE 2-3-2015
                            'Added back functionality to add weatherstrip cutlengths.
                            dblPanelOffset = GetOffsets_Sash_SlidingPatioDoor(oWindow, oSubunit, oPanelAssembly, strPanelProfile, strProfile)
                            AddNewPartInstruction(oComponentPart,
                                                      "Cut Length",
                                                      dblPanelOffset)

                        End If
                    End If '20150130 - TFS #148

                    'Sash Weather Channel Location - Active only Location
                    If strPanelProfile = "Bottom Rail" And strHinging = "Active" Then

                        ' Only the bottom rail of an Active panel gets a sill weather channel,
                        ' followed by a foam corner support. Both are weatherstrip parts named by
                        ' their description.
                        strExtrusionDescription = "Sill Weather Channel"
                        strPartDescription = "Sill Weather Channel"

                        strProfile = GetPartProfile_Sash_SlidingPatioDoor(oWindow, _
                                                             oPanelAssembly, _
                                                              strPartDescription)

                        'UPDATE 1-22-2015
                        Dim dblsillchannelQty As Single = 1.0F
                        If strHinging = "S" Then dblsillchannelQty = 2.0F

                        ' Only Part Class is added before this create. The dblsillchannelQty value
                        ' does not go into the instruction list.
                        oInstructionList.Add(New MultilevelBomInstruction("Part Class", "Weatherstrip"))

                        CreatePartsWithDimensions(strExtrusionDescription,
                                                        strProfile,
                                                        strPanelProfile,
                                                        0.0F, 'Width
                                                        0.0F, 'Depth
                                                        0.0F, 'Spacer
                                                        0.0F, 'JambMullDepth
                                                        0.0F, 'OpeningWidth
                                                        "LapSideThrough", 'JambMullSide
                                                        "LapSideThrough", 'SashPanelProfile
                                                        strExtrusionDescription,
                                                        oWindow, _
                                                        oPanelAssembly, _
                                                        oInstructionList)

                        Dim oSillWeatherChannelPart As MultilevelBomPart

                        ' The channel's cut length comes from its own profile and must be attached
                        ' before the foam support is created, because that create changes which
                        ' part is last.
                        oSillWeatherChannelPart = oPanelAssembly.Parts(oPanelAssembly.Parts.Count - 1)

                        dblPanelOffset = GetOffsets_Sash_SlidingPatioDoor(oWindow, _
                                                                         oSubunit, _
                                                                         oPanelAssembly, _
                                                                         strPanelProfile, _
                                                                         strProfile)

                        AddNewPartInstruction(oSillWeatherChannelPart, _
                                "Cut Length", _
                                dblPanelOffset)

                        'Add foam corner support here
                        strExtrusionDescription = "Foam Corner Support"
                        ' The foam support is created on the same bottom rail segment, and its cut
                        ' length comes from its own profile lookup.
                        strPartDescription = "Foam Corner Support"

                        strProfile = GetPartProfile_Sash_SlidingPatioDoor(oWindow, _
                                                                          oPanelAssembly, _
                                                                          strPartDescription)

                        oInstructionList.Add(New MultilevelBomInstruction("Part Class", "Weatherstrip"))

                        CreatePartsWithDimensions(strExtrusionDescription,
                                                 strProfile,
                                                 strPanelProfile,
                                                 0.0F, 'Width
                                                 0.0F, 'Depth
                                                 0.0F, 'Spacer
                                                 0.0F, 'JambMullDepth
                                                 0.0F, 'OpeningWidth
                                                 "LapSideThrough", 'JambMullSide
                                                 "LapSideThrough", 'SashPanelProfile
                                                 strExtrusionDescription,
                                                 oWindow, _
                                                 oPanelAssembly, _
                                                 oInstructionList)

                        Dim oCornerSupApart As MultilevelBomPart

                        oCornerSupApart = oPanelAssembly.Parts(oPanelAssembly.Parts.Count - 1)

                        dblPanelOffset = GetOffsets_Sash_SlidingPatioDoor(oWindow, _
                                                                         oSubunit, _
                                                                         oPanelAssembly, _
                                                                         strPanelProfile, _
                                                                         strProfile)

                        AddNewPartInstruction(oCornerSupApart, _
                                        "Cut Length", _
                                        dblPanelOffset)

                    End If

                    ' For a Fixed panel, the meeting stile (matched by Contains) gets an extruded
                    ' cover plus an interlock weatherstrip. For an Active panel, the meeting stile
                    ' (matched by equality) instead gets a wood filler. Other hinging values get
                    ' neither.
                    If strHinging = "Fixed" And strExteriorStileSide.Contains(strPanelProfile) Then

                        'UPDATE 6-27-2014
                        'Added logic to utilze an exterior side extruded cover for a STAT sash meeting stile, whereas a filler is required
                        'to substitute for a larger interlock on a fixed (AFA)
                        strExtrusionDescription = "Extruded Meeting Stile Cover"
                        ' The profile is looked up with the "Stat" description. The part is named
                        ' from that description plus the exterior color, and its part type is the
                        ' shorter extrusion description.
                        strPartDescription = "Extruded Stat Meeting Stile Cover"

                        Dim strextrusionfinishanodized As String = strExteriorFinishLine
                        ' The same finish rule as the margin cover applies: anything other than a
                        ' fluoropolymer or "Anodized" finish is set to "70% Fluoropolymer".
                        If strextrusionfinishanodized.Contains("70% Fluoropolymer") = False And strextrusionfinishanodized <> "Anodized" Then
                            strextrusionfinishanodized = "70% Fluoropolymer"
                        End If

                        strProfile = GetPartProfile_Sash_SlidingPatioDoor(oWindow, _
                                                     oPanelAssembly, _
                                                     strPartDescription)

                        oInstructionList.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
                        oInstructionList.Add(New MultilevelBomInstruction("Color", strExteriorColorForExtrusions))
                        oInstructionList.Add(New MultilevelBomInstruction("Finish Type", strextrusionfinishanodized))
                        oInstructionList.Add(New MultilevelBomInstruction("Milenix Color Code", strColorCode))
                        oInstructionList.Add(New MultilevelBomInstruction("Color Abbreviation", strColorAbbr))
                        oInstructionList.Add(New MultilevelBomInstruction("Color_QA", strColorQA))
                        CreatePartsWithDimensions(strPartDescription & " " & strExteriorColorLine,
                                                        strProfile,
                                                        strPanelProfile,
                                                        0.0F, 'Width
                                                        0.0F, 'Depth
                                                        0.0F, 'Spacer
                                                        0.0F, 'JambMullDepth
                                                        0.0F, 'OpeningWidth
                                                        "LapSideThrough", 'JambMullSide
                                                        "LapSideThrough", 'SashPanelProfile
                                                        strExtrusionDescription,
                                                        oWindow, _
                                                        oPanelAssembly, _
                                                        oInstructionList)

                        'UPDATE 2-7-2014
                        'Add Sash weatherstrip to meeting stile part of fixed sash panels - sash weatherstrip that applies a double layer of
                        'weatherstrip along the entire rail.
                        Dim oComponentPart As MultilevelBomPart
                        oComponentPart = oPanelAssembly.Parts(oPanelAssembly.Parts.Count - 1)
                        ' The cover's cut length is attached directly, because it is the last part
                        ' at this point.
                        dblPanelOffset = GetOffsets_Sash_SlidingPatioDoor(oWindow, oSubunit, oPanelAssembly, strPanelProfile, strProfile)
                        AddNewPartInstruction(oComponentPart, _
                                "Cut Length", _
                                dblPanelOffset)
                        'Add the cut length of weatherstripping to the extruded meeting stile cover
                        dblPanelOffset = GetOffsets_Sash_SlidingPatioDoor(oWindow, oSubunit, oPanelAssembly, strPanelProfile, strProfile)
                        ' strProfile is unchanged, so the weatherstrip's cut length is computed
                        ' from the cover's profile. It is carried in the list for the lookup part.
                        oInstructionList.Add(New MultilevelBomInstruction("Cut Length", dblPanelOffset))
                        oInstructionList.Add(New MultilevelBomInstruction("Component Part Name", "Sash Weatherstrip"))
                        ' The interlock weatherstrip is added by a fixed lookup with quantity 1
                        ' and color "Beige".
                        CreatePartByLookup(oPanelAssembly,
                                          "Weatherstrip",
                                          "B5706",
                                           "5046100",
                                           "Interlock Weatherstrip",
                                           1,
                                           "Beige",
                                           "Interlock Weatherstrip",
                                           strProductSequenceCodeSash,
                                          oInstructionList,
                                          Nothing)

                    ElseIf strHinging = "Active" And strExteriorStileSide = strPanelProfile Then

                        'Change filler to wood - no wood exterior species allowed
                        strExtrusionDescription = "Meeting Stile Filler Active"
                        ' The Active filler is a wood part. Its interior species and finish come
                        ' from the panel, and its exterior species and color are set to "-".
                        strPartDescription = "Meeting Stile Filler Active"

                        strProfile = GetPartProfile_Sash_SlidingPatioDoor(oWindow, _
                                                     oPanelAssembly, _
                                                     strPartDescription)

                        oInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                        oInstructionList.Add(New MultilevelBomInstruction("Interior Species", strInteriorSpeciesLine))
                        oInstructionList.Add(New MultilevelBomInstruction("Exterior Species", "-"))
                        oInstructionList.Add(New MultilevelBomInstruction("Exterior Color", "-"))
                        oInstructionList.Add(New MultilevelBomInstruction("Interior Finish", strInteriorFinishLine))
                        oInstructionList.Add(New MultilevelBomInstruction("Component Part Name", "Active Meeting Stile Filler"))

                        ' The filler gets a center-specific second name only when the subunit name
                        ' contains "Left Center" or "Right Center".
                        If oSubunit.SubUnitName.Contains("Left Center") = True Then
                            oInstructionList.Add(New MultilevelBomInstruction("Component Part Name 2", "Active Meeting Stile Filler-Left Center"))
                        End If

                        If oSubunit.SubUnitName.Contains("Right Center") = True Then
                            oInstructionList.Add(New MultilevelBomInstruction("Component Part Name 2", "Active Meeting Stile Filler-Right Center"))
                        End If

                        CreatePartsWithDimensions(strPartDescription,
                                                        strProfile,
                                                        strPanelProfile,
                                                        0.0F, 'Width
                                                        0.0F, 'Depth
                                                        0.0F, 'Spacer
                                                        0.0F, 'JambMullDepth
                                                        0.0F, 'OpeningWidth
                                                        "LapSideThrough", 'JambMullSide
                                                        "LapSideThrough", 'SashPanelProfile
                                                        strExtrusionDescription,
                                                        oWindow, _
                                                        oPanelAssembly, _
                                                        oInstructionList)

                        Dim oFillerPanelPart As MultilevelBomPart

                        ' The filler is fetched as the last part so its cut length, computed from
                        ' the filler profile, can be attached.
                        oFillerPanelPart = oPanelAssembly.Parts(oPanelAssembly.Parts.Count - 1)

                        'Update to accomodate stile or rail of 5 1/2" using variable - strpanelprofile
                        dblPanelOffset = GetOffsets_Sash_SlidingPatioDoor(oWindow, _
                                                                         oSubunit, _
                                                                         oPanelAssembly, _
                                                                         strPanelProfile, _
                                                                         strProfile)

                        AddNewPartInstruction(oFillerPanelPart, _
                         "Cut Length", _
                                dblPanelOffset)

                    End If

                    ' Stat panels get a stationary head bracket on the top rail here; Fixed panels get theirs below.
                    ' The part name forces Mill color regardless of the exterior color.
                    If strHinging = "Stat" And strPanelProfile = "Top Rail" Then

                        'Aluminum head bracket for a Stat sash.
                        strExtrusionDescription = "Aluminum Stationary Sash Bracket"
                        ' A Stat panel's top rail gets an aluminum head bracket. The name passed
                        ' to CreatePartsWithDimensions always ends in "Mill" and the Color is
                        ' "Mill", so the exterior color has no effect on it.
                        strPartDescription = "Aluminum Stationary Sash Bracket"

                        strProfile = GetPartProfile_Sash_SlidingPatioDoor(oWindow, _
                                                     oPanelAssembly, _
                                                     strPartDescription)

                        oInstructionList.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
                        oInstructionList.Add(New MultilevelBomInstruction("Color", "Mill"))
                        oInstructionList.Add(New MultilevelBomInstruction("Component Part Name", "Stationary Head Bracket"))

                        'Force Aluminum bracket color to Mill regardless
                        CreatePartsWithDimensions("Head Bracket Stationary Sash Mill",
                                                        strProfile,
                                                        strPanelProfile,
                                                        0.0F, 'Width
                                                        0.0F, 'Depth
                                                        0.0F, 'Spacer
                                                        0.0F, 'JambMullDepth
                                                        0.0F, 'OpeningWidth
                                                        "LapSideThrough", 'JambMullSide
                                                        "LapSideThrough", 'SashPanelProfile
                                                        strExtrusionDescription,
                                                        oWindow, _
                                                        oPanelAssembly, _
                                                        oInstructionList)
                        Dim oStationaryBracktPart As MultilevelBomPart
                        ' The bracket is fetched as the last part before its cut length is
                        ' computed and attached.
                        oStationaryBracktPart = oPanelAssembly.Parts(oPanelAssembly.Parts.Count - 1)
                        dblPanelOffset = GetOffsets_Sash_SlidingPatioDoor(oWindow, _
                                                                        oSubunit, _
                                                                        oPanelAssembly, _
                                                                        strPanelProfile, _
                                                                        strProfile)

                        AddNewPartInstruction(oStationaryBracktPart, _
                                "Cut Length", _
                                dblPanelOffset)

                    ElseIf (strHinging = "Fixed" Or strHinging = "Stat") And strPanelProfile = "Bottom Rail" Then

                        'Rigid Filler panel at the sill of a stationary or fixed sash unit.
                        strExtrusionDescription = "Sill Filler Stationary Panel"
                        ' Bottom rails of Fixed or Stat panels get a fiberglass sill filler.
                        ' Unlike the other parts, it is created with the profile name "Sill", a
                        ' width of 17/16 (1.0625), LapHeadThrough laps, Quantity 1 and a Parent
                        ' Assembly instruction of "Frame".
                        strPartDescription = "Sill Filler Stationary Panel"

                        strProfile = GetPartProfile_Sash_SlidingPatioDoor(oWindow, _
                                                     oPanelAssembly, _
                                                     strPartDescription)

                        oInstructionList.Add(New MultilevelBomInstruction("Part Class", "Fiberglass Component"))
                        oInstructionList.Add(New MultilevelBomInstruction("Quantity", 1))
                        oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
                        oInstructionList.Add(New MultilevelBomInstruction("Component Part Name", "Stationary Sill Filler"))
                        CreatePartsWithDimensions(strPartDescription,
                                                        strProfile,
                                                        "Sill",
                                                        (17 / 16), 'Width
                                                        0.0F, 'Depth
                                                        0.0F, 'Spacer
                                                        0.0F, 'JambMullDepth
                                                        0.0F, 'OpeningWidth
                                                        "LapHeadThrough", 'JambMullSide
                                                        "LapHeadThrough", 'SashPanelProfile
                                                        strExtrusionDescription,
                                                        oWindow, _
                                                        oPanelAssembly, _
                                                        oInstructionList)

                        ' The offset is computed before the part is fetched. This order is
                        ' harmless because no part is created in between.
                        dblPanelOffset = GetOffsets_Sash_SlidingPatioDoor(oWindow, _
                                                              oSubunit, _
                                                              oPanelAssembly, _
                                                              strPanelProfile, _
                                                              strProfile)

                        Dim oStationarySillFiller As MultilevelBomPart

                        oStationarySillFiller = oPanelAssembly.Parts(oPanelAssembly.Parts.Count - 1)

                        AddNewPartInstruction(oStationarySillFiller, _
                        "Cut Length", _
                        dblPanelOffset)

                        ' Two end caps are always added, one left and one right. The 2 1/4" pair
                        ' is chosen only on an exact text match of the panel thickness, and any
                        ' other thickness takes the other pair.
                        If strPanelThickness = "2 1/4""" Then
                            CreatePartByLookup(oPanelAssembly,
                            "Hardware",
                            "BHDGP",
                            "5160860",
                            "Sill Filler End Cap Left 2 1/4""",
                            1,
                            "",
                            "Sill Filler End Cap",
                            strProductSequenceCodeSash,
                             oInstructionList,
                             Nothing)

                            CreatePartByLookup(oPanelAssembly,
                            "Hardware",
                            "BHDGP",
                            "5160410",
                            "Sill Filler End Cap Right 2 1/4""",
                            1,
                            "",
                            "Sill Filler End Cap",
                            strProductSequenceCodeSash,
                             oInstructionList,
                             Nothing)
                        Else
                            ' This pair covers every panel thickness other than exactly 2 1/4",
                            ' including an empty answer.
                            CreatePartByLookup(oPanelAssembly,
                            "Hardware",
                            "BHDGP",
                            "5075730",
                            "Sill Filler End Cap Left",
                            1,
                            "",
                           "Sill Filler End Cap",
                           strProductSequenceCodeSash,
                            oInstructionList,
                            Nothing)

                            CreatePartByLookup(oPanelAssembly,
                            "Hardware",
                            "BHDGP",
                            "5075920",
                            "Sill Filler End Cap Right",
                            1,
                            "",
                            "Sill Filler End Cap",
                            strProductSequenceCodeSash,
                            oInstructionList,
                            Nothing)
                        End If

                    End If

                    ' A Fixed panel's top rail gets the same Mill head bracket as a Stat panel. It
                    ' is handled in a separate If because the If/ElseIf chain above gives Fixed
                    ' panels only the sill filler.
                    If strHinging = "Fixed" And strPanelProfile = "Top Rail" Then

                        'Aluminum head bracket for a Fixed sash.
                        strExtrusionDescription = "Aluminum Stationary Sash Bracket"
                        strPartDescription = "Aluminum Stationary Sash Bracket"

                        strProfile = GetPartProfile_Sash_SlidingPatioDoor(oWindow, _
                                                     oPanelAssembly, _
                                                     strPartDescription)

                        oInstructionList.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
                        oInstructionList.Add(New MultilevelBomInstruction("Color", "Mill"))
                        oInstructionList.Add(New MultilevelBomInstruction("Component Part Name", "Stationary Head Bracket"))

                        'Force Aluminum bracket color to Mill regardless
                        CreatePartsWithDimensions("Head Bracket Stationary Sash Mill",
                                                        strProfile,
                                                        strPanelProfile,
                                                        0.0F, 'Width
                                                        0.0F, 'Depth
                                                        0.0F, 'Spacer
                                                        0.0F, 'JambMullDepth
                                                        0.0F, 'OpeningWidth
                                                        "LapSideThrough", 'JambMullSide
                                                        "LapSideThrough", 'SashPanelProfile
                                                        strExtrusionDescription,
                                                        oWindow, _
                                                        oPanelAssembly, _
                                                        oInstructionList)
                        Dim oStationaryBracktPart As MultilevelBomPart
                        ' The bracket is fetched as the last part, and its cut length is computed
                        ' from the bracket profile.
                        oStationaryBracktPart = oPanelAssembly.Parts(oPanelAssembly.Parts.Count - 1)
                        dblPanelOffset = GetOffsets_Sash_SlidingPatioDoor(oWindow, _
                                                                        oSubunit, _
                                                                        oPanelAssembly, _
                                                                        strPanelProfile, _
                                                                        strProfile)

                        AddNewPartInstruction(oStationaryBracktPart, _
                                "Cut Length", _
                                dblPanelOffset)

                    End If


                Next 'oCompSegment

                ' Leaving after the first matching sash means at most one panel's parts are added
                ' to this assembly per call.
                Exit For

            End If

        Next

        ' The sort runs only after every part is added. Sorting earlier could reorder Parts so
        ' that the Count - 1 lookups would no longer find the part just created.
        oPanelAssembly.Parts.Sort()

    End Sub


End Class
