Imports TormeVex
Imports WeltaRia

Partial Public Class BillOfMaterials_Hardware_Misc
    Inherits VSAPKLibrary

#Region " Private Methods "

    ''' <summary>
    ''' SourceWindow supplies the option answers, the unit's Width and Height, its shape, facing,
    ''' named dimensions and glass count; oMLB is the top-level bom whose child boms are matched by
    ''' Name. Nothing is returned: the method's whole effect is the parts and instructions it
    ''' appends to oMLB and its children, and the door blocks append straight to oMLB itself. The
    ''' blocks run one after another with no early exit, so a unit can collect parts from a series
    ''' block, a sliding-door block and the screen plunger block in the same call.
    ''' </summary>
    Private Sub AddHardwareParts_Vinyl(ByVal SourceWindow As Window, ByVal oMLB As MultilevelBom)
        'NOTE: This is like AddHardwareParts_Generic1... Originally this code was written as part of the Generic1 code and 
        ' then moved here... this one is just done a little differently
        Dim FirstBackEnd, WithHardware As String
        ' Set from CC_IsPictureSlider; when True it overrides strProductType before the tree-name
        ' test gets a chance, so a picture slider is keyed as "PictureSlider" even if its tree
        ' name also contains "Picture".
        Dim LiteChosen As Boolean
        ' Reassigned before nearly every add; it is both the lookup ID passed to
        ' AddPartandInstructions and the text passed in the description slot of that call.
        Dim PartID As String
        ' Count passed to AddPartandInstructions and echoed as the "Quantity" pair. A few adds
        ' (handles and gaskets on hung sashes, the locking mechanism after a lock) do not reset
        ' it, so their count follows whatever the part before them used.
        Dim PartQuantity As Single
        ' Despite the name this is the whole unit's Width taken from SourceWindow, not a measured
        ' sash width; operator models, lock counts and some snubber choices compare against it.
        Dim SashWidth As Single
        ' The unit's Height, used for keeper, hinge, tie bar and guide counts; the hinge arm and
        ' track models, and the snubber cut lengths in the second-series casement block, are taken
        ' from it.
        Dim SashLength As Single
        ' Series name as text; every series block below compares it for exact equality, so
        ' spelling and spacing must match the two strings tested.
        Dim strSeriesName As String = SourceWindow.SeriesName.ToString
        ' strProductTreeName comes from CustomString and is tested directly by the door and
        ' sliding-door blocks; strProductType is the enum name, possibly replaced below.
        Dim strProductTreeName, strProductType As String
        ' strCheckPart2 carries the chosen tie bar length as text between the scan and the
        ' CuttingLength assignment; Result holds the raw text from PK_LookupAttribute.
        Dim strCheckPart2, Result As String
        ' Holds the SQL text built for the tie bar queries, filled in just before each
        ' FillAttributeDataset call.
        Dim strBOM As String    'used for lookups in the CATALOG database
        ' Attribute group passed into the tie bar query; every tie bar lookup sets it to "218"
        ' before building strBOM.
        Dim TieBarGroupID As String
        ' Scratch text for one Attr3 value during the tie bar scans, converted with CSng before
        ' each comparison.
        Dim ParseString As String
        ' Height plus the looked-up offset from PK_LookupAttribute, computed in the first casement
        ' frame branch.
        Dim BOMLength As Single
        ' Running minimum during the tie bar scan. It starts at 999 so the first qualifying row
        ' replaces it, and it stays 999 when no row qualifies, which then becomes the cut length
        ' "999".
        Dim TieBarLength As Single
        ' Table handed to FillAttributeDataset; it is set to Nothing before each fill so rows from
        ' an earlier lookup cannot be read again.
        Dim dsLookups As DataTable
        ' Answers from the Unit and Species-Finish-Color tabs; the colors become suffixes of part
        ' IDs such as grommets, gaskets, receptacles and snubbers.
        Dim ReverseOperation, wq_model, ExteriorColor, ExteriorCoating, InteriorColor As String
        ' Hardware-Accessories answers; each is compared against exact strings such as "Yes" or
        ' "Multi-Point Lock" further down.
        Dim CoastalHardware, EgressHardware, AwningMultiPointHardware, NiteLatch, PassThruOption As String
        ' The sash limiter answer is tested with Contains("Yes"), while the other two are tested
        ' with exact equality.
        Dim strTopSashHandle, strSashLimiter, WindowOpeningControlDevice As String
        ' Door answers used by the swinging-door and sliding-door blocks; DoorHardware is searched
        ' with Contains for "Prep", "Dual Point", "Single Point" and "w/ Keyed Cylinder".
        Dim DoorHardware, DoorHandleType, BypassHandle, AuxiliarySecurityLock, Performance As String
        ' Hinging holds single letters for casements and multi-letter codes for sliding doors;
        ' ProductType is the "Unit Type" answer and is separate from strProductType.
        Dim Hinging, ProductType, HandlesLoose, CrankHandleLoose, SashHardware, ComponentPart As String
        ' Latch or pivot-pin group text inserted into the second-series hung and slider part IDs.
        Dim GroupID As String
        ' IsCasement and IsAwning come from helper calls and pick the screen plunger part number;
        ' IsFenTechUnit changes several casement choices.
        Dim IsCasement, IsAwning, IsFenTechUnit As Boolean
        ' strTempNumber is the series-and-type key passed to most AddPartandInstructions calls and
        ' used in the tie bar queries.
        Dim strTempNumber, BOMQty, CuttingLength, PartModel, XCustomLength, YCustomLength, WQSlidePostColored As String

        ' CType to WindowTypes followed by ToString gives the enum member's name, for example
        ' "Casement" or "DoubleHung"; the product-type tests below compare against these names.
        strProductType = CType(SourceWindow.BaseProductType, WindowTypes).ToString
        ' Checked first so the picture-slider override wins over the tree-name test.
        LiteChosen = CC_IsPictureSlider(SourceWindow)
        ' The tree name drives the swinging-door and sliding-door blocks and can replace
        ' strProductType just below.
        strProductTreeName = CustomString("ReturnProductTreeName", Nothing, SourceWindow)

        'Special multipart (vent and fixed) available 
        If LiteChosen Then
            ' Forces the triple/picture slider block to run for this unit, where the lift handles
            ' and sash limiters are skipped because the type is not "TripleSlider".
            strProductType = "PictureSlider"
        ElseIf strProductTreeName.Contains("Transom") Or strProductTreeName.Contains("Studio") Or strProductTreeName.Contains("Picture") Then
            ' The whole tree name replaces the type, so a unit whose tree name contains "Transom",
            ' "Studio" or "Picture" matches none of the Casement, Awning, hung or slider blocks;
            ' only blocks keyed on the tree name or the series alone can add parts for it.
            strProductType = strProductTreeName
        End If

        ' When True, the first casement block gives butt hinges in place of the hinge arm and
        ' track pairs, picks single-arm operators, and looks up the tie bar by the frame short
        ' side for some shapes.
        IsFenTechUnit = CC_IsFenTechUnit(SourceWindow)

        ' Hardware color answer; it is appended to many part IDs, for example "Hdwr Sash Lock " &
        ' FirstBackEnd, and becomes the fallback for AuxiliarySecurityLock further down.
        FirstBackEnd = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hardware Color", True)
        ' Compared with "Yes" and "No" to decide which slider sash carries the lock; a value equal
        ' to neither matches neither sash test, and that sash gets no lock, keeper or roller.
        ReverseOperation = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Reverse Operation", True)

        'In Windquest, '//Use the Model questions to designate the handing, operating, etc. characteristics in the Windquest Series
        wq_model = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True)
        ' Exterior color is appended to grommet, gasket, receptacle, bypass handle and snubber
        ' part IDs and passed as the "Color" pair on the second-series snubbers.
        ExteriorColor = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Color", True)
        ' Only read by the bypass handle: "Yes" drops the color from that part ID.
        ExteriorCoating = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Coating", True)
        ' Three laminate values change the casement and awning screen grommet color; every other
        ' value falls through to ExteriorColor.
        InteriorColor = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Color", True)

        ' When "Yes", " - Coastal" is appended to keepers, tracks, brackets, hinge arms, panel
        ' rollers and single point locks, after any egress suffix.
        CoastalHardware = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Coastal Hardware", True)

        ' "Yes" appends " - Egress" to the casement hinge arms, and in the second-series casement
        ' block it also forces an operator track regardless of width.
        EgressHardware = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Egress Hardware", True)
        ' "No" stops the casement and awning hardware blocks entirely; the second-series snubber
        ' blocks do not test it.
        WithHardware = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "With Hardware", True)

        ' Exactly "Multi-Point Lock" swaps the first awning block to multi-point keepers, lock
        ' handles, tie bars and guides; any other answer takes the standard keeper and lock path.
        AwningMultiPointHardware = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Awning Multi-Point Hardware", True)

        ' Exactly "Yes" adds nite latches to the hung and single slider blocks, as does a
        ' ComponentPart of "Nite Latch".
        NiteLatch = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Nite Latch/Fall Protection", True)
        ' Exactly "Yes" (or ComponentPart "Pass Thru Kit") adds the pass-thru bracket and its two
        ' screw parts in the first-series hung and slider blocks.
        PassThruOption = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Pass Thru Option", True)
        '        //Find out from the front-end if a Top Sash Handle has been chosen
        strTopSashHandle = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Top Sash Handle", True)

        ' Tested with Contains("Yes"), so any answer text containing "Yes" adds a limiter; the
        ' whole answer text is then copied into the "Loose Sash Limiter" instruction.
        strSashLimiter = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Sash Limiter", True)

        'Need to find out if a Window Opening Control Device is chosen or not based on the Front-end choice
        WindowOpeningControlDevice = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Window Opening Control Device", True)

        ' If this answer is empty it is replaced by ComponentPart below, so a component order can
        ' pick the door lock type.
        DoorHardware = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Hardware", True)

        ' Inserted between the part name and the color in the swinging-door lockset and dummy
        ' handle IDs and passed as the "Handle Type" pair.
        DoorHandleType = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Handle Type", True)
        ' Exactly "Yes" adds the bypass handle and post nuts on the operating panel of a
        ' first-series sliding door.
        BypassHandle = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Bypass Handle", True)
        ' An empty answer is replaced by the hardware color below; "No" or empty after that skips
        ' the auxiliary lock parts.
        AuxiliarySecurityLock = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Auxiliary Security Lock", True)
        ' Exactly "Standard Performance" selects the standard snubbers; any other value selects
        ' the other snubber kind, and "Non-Impact" enables the second-series auxiliary lock.
        Performance = GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Performance", True)

        ' "L" and "R" are swapped for stud brackets and window opening devices; "S" keeps the unit
        ' out of the casement and awning blocks; the sliding-door blocks compare it with
        ' multi-letter codes.
        Hinging = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True)
        ' Only compared with "Frame Only" in the second-series single slider, where it adds a
        ' second set of receptacles.
        ProductType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        ' Copied into the "Loose Handle" instructions on door handles; the multi-point lockset
        ' branch turns an empty value into "Yes".
        HandlesLoose = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Handle(s) Shipped Loose", True)
        ' Copied as-is into every "Loose Crank Handle" instruction on casement, awning and ADA
        ' handles.
        CrankHandleLoose = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Crank Handle Loose", True)
        ' Read from the "Vintage" question; the second-series hung and slider blocks search it for
        ' latch and pivot-pin names to choose GroupID.
        SashHardware = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Vintage", True)

        ' Starts empty; the group tests below leave it unchanged when SashHardware matches none of
        ' their cases, so a part ID can carry the previous group or an empty group.
        GroupID = ""
        ' A single component order; specific values force parts such as the sash limiter, ADA
        ' handle, nite latch, lock strike or screen plunger kit even when the matching option was
        ' not chosen.
        ComponentPart = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Component Part", True)

        ' These helper results, not strProductType, decide the screen plunger part number, so they
        ' still apply when strProductType was replaced by a tree name.
        IsCasement = CC_IsCasement(SourceWindow)
        IsAwning = CC_IsAwning(SourceWindow)

        '***********************************************************************************************************************
        'TROUBLESHOOTING TIP - Just assign Width & Height values to variables
        '***********************************************************************************************************************
        SashWidth = SourceWindow.Width
        ' Height, not width, sets hinge-side counts such as keepers, tie bars and guides; width
        ' sets operator models and most lock counts.
        SashLength = SourceWindow.Height

        '***********************************************************************************************************************
        'Start with specifying the first two parts of the BOM Code for Attributes lookups
        '***********************************************************************************************************************
        PartID = "-"
        ' Filled with a purchase description only in the second-series sliding door parts.
        WQSlidePostColored = ""
        ' Lookup key such as "<series>-Casement" or "<series>-PictureSlider"; the sliding-door
        ' blocks pass fixed key strings instead.
        strTempNumber = strSeriesName & "-" & strProductType
        ' Set from PartID while it is still "-".
        BOMQty = PartID
        ' Default cut length; only the tie bar branches replace it, and they set it back to "-"
        ' right after adding the tie bar.
        CuttingLength = "-"
        ' Starting count; each branch sets its own count before adding a part, apart from the
        ' carried-over cases noted above.
        PartQuantity = 1
        ' Model passed with the "Part Model" pair on the 13 inch hinge arms and tracks.
        PartModel = "-"
        ' Custom length placeholders initialised to "-".
        XCustomLength = "-"
        YCustomLength = "-"

        ' With no door hardware answer the component part takes its place, so "Custom Lock" or a
        ' "Dual Point" component can still drive the door lock choices.
        If DoorHardware = "" Then DoorHardware = ComponentPart
        ' With no auxiliary lock answer the hardware color takes its place, so unless that color
        ' is also empty the sliding-door auxiliary lock parts are added in that color.
        If AuxiliarySecurityLock = "" Then AuxiliarySecurityLock = FirstBackEnd

        'CASEMENT AMESBURY HARDWARE QUESTIONS
        If strSeriesName = "Latitude Series" And strProductType = "Casement" And Hinging <> "S" And WithHardware <> "No" Then

            'Now we want to add ALL of the Parts to the Casement LatitudeSeries ProductTree
            For Each SashOB As MultilevelBom In oMLB
                ' First casement block: the unit must be a casement of the first series, with
                ' Hinging other than "S" and With Hardware other than "No". The "Sash" child gets
                ' keepers, operator track, stud bracket, hinge arms or butt hinges, snubbers and
                ' the optional limiter and window opening device; the "Frame" child gets the lock,
                ' operator, gasket, plate, handles, grommets, tie bar, guides and tracks.
                If SashOB.Name = "Sash" Then
                    '//PART ID:=             Keeper
                    PartID = "Hdwr Keeper"
                    ' The coastal variant is a separate catalog ID formed by suffix, for example
                    ' "Hdwr Keeper - Coastal".
                    If CoastalHardware = "Yes" Then
                        PartID += " - Coastal"
                    End If
                    '//PART DESC:=          Keeper
                    If SashLength <= 35.9375 Then
                        ' Keeper count by height: up to 35.9375 gives 2, up to 67.9375 gives 3,
                        ' above that 4. A 48 inch unit gets 3; exactly 35.9375 still gets 2
                        ' because the test is <=.
                        PartQuantity = 2
                    ElseIf SashLength <= 67.9375 Then
                        PartQuantity = 3
                    Else
                        PartQuantity = 4
                    End If
                    ' The key/value pairs after CuttingLength fill fixed slots; slots with nothing
                    ' to say are passed "-".
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Keeper", "-", "-", "-")

                    ' The instruction goes on the last entry of SashOB.Parts, which the code takes
                    ' to be the keeper just added, so this line has to stay directly after the
                    ' AddPartandInstructions call.
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Keeper")

                    ' Narrow sashes get no operator track; the cut-off is a unit width of 23.5.
                    If SashWidth >= 23.5 Then
                        '//PART ID:=             Operator Track
                        PartID = "Hdwr Operator Track"
                        If CoastalHardware = "Yes" Then
                            PartID += " - Coastal"
                        End If
                        '//PART DESC:=          Operator Track
                        PartQuantity = 1
                        ' Same key and description as the other sash parts; only the part ID and
                        ' Part Type differ.
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Operator Track", "-", "-", "-")
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Operator Track")
                    End If

                    ' Object-typed copy of Hinging used to build side-specific part IDs;
                    ' concatenation with & turns it into text.
                    Dim strTempHandleSideChoice As Object = Hinging
                    'First set the Stud Bracket Flipper variable
                    '//PART ID:=             Stud Bracket
                    If Hinging = "L" Then
                        ' The bracket goes on the side opposite the hinge, so "L" becomes "R" and
                        ' "R" becomes "L"; any other Hinging value passes through unchanged.
                        strTempHandleSideChoice = "R"
                    ElseIf Hinging = "R" Then
                        strTempHandleSideChoice = "L"
                    End If
                    ' Hinging "L" gives "Hdwr Stud Bracket R", or "Hdwr Stud Bracket R - Coastal"
                    ' with coastal hardware.
                    PartID = "Hdwr Stud Bracket " & strTempHandleSideChoice
                    If CoastalHardware = "Yes" Then
                        PartID += " - Coastal"
                    End If

                    '//PART DESC:=          Stud Bracket
                    PartQuantity = 1
                    ' Registered with Part Type "Operator", while the same bracket in the
                    ' second-series block is registered as "Bracket".
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Operator", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Stud Bracket")

                    ' Non-IsFenTechUnit sashes get a pair of 13 inch hinge arms; IsFenTechUnit
                    ' sashes get butt hinges further down instead.
                    If Not IsFenTechUnit Then
                        '//PART ID:=             Stationary Arm - 13"
                        PartID = "Hdwr Hinge Arm LL 13"
                        ' Suffixes stack in a fixed order, egress then coastal, for example "Hdwr
                        ' Hinge Arm LL 13 - Egress - Coastal".
                        If EgressHardware = "Yes" Then
                            PartID += " - Egress"
                        End If
                        If CoastalHardware = "Yes" Then
                            PartID += " - Coastal"
                        End If

                        '//PART DESC:=          Single Arm - 13"
                        PartModel = "13"
                        PartQuantity = 1
                        ' The 13 inch model is passed again as the "Part Model" pair so the arm
                        ' can be told apart from other lengths.
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Hinge Arm 1", "Part Model", PartModel, "-")
                        ' Both arms share the component name "Hinge Arm Pair", grouping them as
                        ' one component.
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Hinge Arm Pair")

                        '//PART ID:=             Sliding Arm - 13"
                        PartID = "Hdwr Hinge Arm UL 13"
                        If EgressHardware = "Yes" Then
                            PartID += " - Egress"
                        End If
                        If CoastalHardware = "Yes" Then
                            PartID += " - Coastal"
                        End If

                        '//PART DESC:=          Single Arm - 13"
                        PartModel = "13"
                        PartQuantity = 1
                        ' The second arm of the pair is "Hinge Arm 2", mirroring the LL arm above.
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Hinge Arm 2", "Part Model", PartModel, "-")
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Hinge Arm Pair")
                    End If

                    'Add Snubbers if necessary - Amesbury Hardware
                    If SashLength >= 47.5 And Performance = "Standard Performance" Then
                        ' The standard snubber needs a height of at least 47.5 and standard
                        ' performance; the next block needs the opposite performance test, so a
                        ' sash never gets both kinds.
                        PartID = "Hdwr Snubber"
                        PartQuantity = 1
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Snubber", "-", "-", "-")
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Snubber")
                    End If
                    'Add Snubbers if necessary - Hipro
                    If Performance <> "Standard Performance" Then
                        ' Non-standard performance adds a different snubber whose count scales
                        ' with height rather than one fixed piece.
                        PartID = "Hdwr Snubber - Hipro"
                        ' Up to 35.5 gives 2, up to 53.5 gives 3, above that 4; a 40 inch unit
                        ' gets 3.
                        If SashLength <= 35.5 Then
                            PartQuantity = 2
                        ElseIf SashLength <= 53.5 Then
                            PartQuantity = 3
                        Else
                            PartQuantity = 4
                        End If
                        ' This snubber gets no Component Part Name instruction after it.
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Snubber", "-", "-", "-")
                    End If

                    '****************************** Add Sash Limiter ******************************
                    Dim SashLimiter As New MultilevelBomPart
                    ' Added when the limiter answer contains "Yes" or the order is the limiter
                    ' component itself.
                    If strSashLimiter.Contains("Yes") Or ComponentPart = "Sash Limiter" Then
                        PartID = "Hdwr Sash Limiter"
                        PartQuantity = 1
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Sash Limiter", "-", "-", "-")
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Sash Limiter")
                        ' Marks the limiter as shipped loose with a fixed "Yes", unlike the hung
                        ' and slider limiters that copy the answer text.
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Ship Loose Sash Limiter", "Yes")
                    End If

                    '****************************** Add Window Opening Control Device ******************************
                    If WindowOpeningControlDevice = "Yes, Sent Loose" Or ComponentPart = "Window Opening Control Device" Then
                        ' The exact answer "Yes, Sent Loose" is required; the device is handed on
                        ' the same side as the stud bracket, for example "...Control Device R" for
                        ' Hinging "L".
                        PartID = "Hdwr Window Opening Control Device " & strTempHandleSideChoice
                        PartQuantity = 1
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Window Opening Control Device", "-", "-", "-")
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Window Opening Control Device")
                        ' The loose flag is added as a second instruction after the component
                        ' name.
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Loose Window Opening Control Device", "Yes")
                    End If

                    ' IsFenTechUnit sashes skip the hinge arms above and take butt hinges counted
                    ' by height.
                    If IsFenTechUnit Then
                        'There is no Stationary Arm option in this FenTech Part
                        '//PART ID:=             Butt Hinge
                        PartID = "Hdwr Butt Hinge"
                        ' Strict comparisons: below 41.5 gives 2, below 59.5 gives 3, otherwise 4.
                        ' Exactly 41.5 gives 3 and exactly 59.5 gives 4.
                        If SashLength < 41.5 Then
                            PartQuantity = 2
                        ElseIf SashLength < 59.5 Then
                            PartQuantity = 3
                        Else
                            PartQuantity = 4
                        End If

                        '//PART DESC:=          Butt Hinge FenTech
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Butt Hinge", "-", "-", "-")
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Butt Hinge")
                    End If

                ElseIf SashOB.Name = "Frame" Then
                    ' The frame lock handle takes the hardware color as its suffix, for example
                    ' "Hdwr Lock Handle/Housing " plus the color answer.
                    If WithHardware <> "No" Then
                        '//PART ID:=             Lock Handle
                        PartID = "Hdwr Lock Handle/Housing " & FirstBackEnd
                        PartQuantity = 1
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Lock", "-", "-", "-")
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Multi-Point Lock")
                    End If

                    '//PART ID:=             Operator Right - Double Arm
                    Dim OperatorModel As String = "-"

                    ' Operator model by width. IsFenTechUnit with width 20.5 or more gives "SglArm
                    ' 14"; width below 17.5, or IsFenTechUnit between 17.5 and 20.5, gives
                    ' "SglArm"; otherwise below 23.5 gives "Dyad" and 23.5 or more gives
                    ' "DualArm". A 22 inch non-IsFenTechUnit unit is "Dyad"; an IsFenTechUnit unit
                    ' never reaches "Dyad" or "DualArm".
                    If SashWidth >= 20.5 And IsFenTechUnit Then
                        OperatorModel = "SglArm 14"
                    ElseIf SashWidth < 17.5 Or (IsFenTechUnit = True And SashWidth >= 17.5 And SashWidth < 20.5) Then
                        OperatorModel = "SglArm"
                    ElseIf SashWidth < 23.5 Then
                        OperatorModel = "Dyad"
                    Else
                        OperatorModel = "DualArm"
                    End If

                    ' Hinging and model form the ID, for example "Hdwr Operator L Dyad"; the model
                    ' also goes in the "Part Model" pair.
                    PartID = "Hdwr Operator " & Hinging & " " & OperatorModel
                    PartQuantity = 1
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Operator", "Part Model", OperatorModel, "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Operator")

                    '//PART ID:=             Operator Gasket
                    PartID = "Hdwr Operator Gasket"
                    ' One gasket per frame, added after the operator.
                    PartQuantity = 1
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Operator Gasket", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Operator Gasket")

                    '//PART ID:=             Support Plate
                    PartID = "Hdwr Support Plate"
                    ' One support plate per casement frame; the awning frames below use two.
                    PartQuantity = 1
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Support Plate", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Support Plate")

                    'First set the Stud Bracket Flipper variable
                    '//PART ID:=             Handle Right
                    Dim strTempHandleSideChoice As Object = Hinging
                    ' Unlike the sash bracket, the handle side flips only for a Dyad operator;
                    ' single and dual arm handles keep the hinge side.
                    If Hinging = "L" And OperatorModel = "Dyad" Then
                        strTempHandleSideChoice = "R"
                    ElseIf Hinging = "R" And OperatorModel = "Dyad" Then
                        strTempHandleSideChoice = "L"
                    End If

                    If WithHardware <> "No" Then
                        ' Hinging "R" with a DualArm operator gives "Hdwr Folding Handle/Cover R "
                        ' plus the color; with a Dyad it gives the "L" handle.
                        PartID = "Hdwr Folding Handle/Cover " & strTempHandleSideChoice & " " & FirstBackEnd
                        PartQuantity = 1
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Handle", "-", "-", "-")
                        ' Records whether the crank handle ships loose, copying the answer text
                        ' unchanged.
                        Dim HardwareInstruction = New MultilevelBomInstruction("Loose Crank Handle", CrankHandleLoose)
                        SashOB.Parts(SashOB.Parts.Count - 1).Instructions.Add(HardwareInstruction)
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Handle with Cover")
                    End If

                    ' The construction handle is added outside the With Hardware test, next to the
                    ' folding handle.
                    PartID = "Hdwr Construction Handle"
                    PartQuantity = 1
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Handle", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Construction Handle")

                    'Add Snubbers if necessary - Amesbury Hardware
                    If SashLength >= 47.5 And Performance = "Standard Performance" Then
                        ' The frame repeats the sash snubber rule, so a qualifying unit gets one
                        ' standard snubber on the sash and one on the frame.
                        PartID = "Hdwr Snubber"
                        PartQuantity = 1
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Snubber", "-", "-", "-")
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Snubber")
                    End If
                    'Add Snubbers if necessary - Hipro
                    If Performance <> "Standard Performance" Then
                        ' Same height bands as the sash snubber above, so sash and frame receive
                        ' matching counts.
                        PartID = "Hdwr Snubber - Hipro"
                        If SashLength <= 35.5 Then
                            PartQuantity = 2
                        ElseIf SashLength <= 53.5 Then
                            PartQuantity = 3
                        Else
                            PartQuantity = 4
                        End If
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Snubber", "-", "-", "-")
                    End If

                    '//PART ID:=			   Screen Grommet
                    If InteriorColor = "White Ash Laminate" Then
                        ' White ash laminate interiors take white grommets and the three wood
                        ' laminates take "Clay"; other interiors use the exterior color, for
                        ' example "Hdwr Scrn Grommet " plus ExteriorColor.
                        PartID = "Hdwr Scrn Grommet White"
                    ElseIf InteriorColor = "Natural Cherry Laminate" Or InteriorColor = "Dark Oak Laminate" Or InteriorColor = "Natural Oak Laminate" Then
                        PartID = "Hdwr Scrn Grommet Clay"
                    Else
                        PartID = "Hdwr Scrn Grommet " & ExteriorColor
                    End If
                    ' The threshold is 19.875 + 1.25 = 21.125: a 21 inch unit gets 2 grommets and
                    ' a 21.125 inch unit gets 4.
                    If SashLength < (19.875 + 1.25) Then
                        PartQuantity = 2
                    Else
                        PartQuantity = 4
                    End If
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Screen Grommet", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Screen Grommet")

                    ' The tie bar is needed from a height of 18.875 + 1.0625 = 19.9375 upward;
                    ' shorter units get guides but no tie bar.
                    If SashLength >= (18.875 + 1.0625) Then
                        PartID = "Hdwr Tie Bar"
                        PartQuantity = 1
                        ' CuttingLength temporarily carries the lookup argument "BoxHeight," for
                        ' PK_LookupAttribute before it becomes the real cut length.
                        CuttingLength = "BoxHeight,"
                        'Determines frame height used to calculate longer length sash dimension
                        Result = PK_LookupAttribute(SourceWindow, "213", strTempNumber, PartID, CuttingLength)
                        ' Height plus the looked-up offset; a 30 inch unit with a result of "1.5"
                        ' gives 31.5.
                        BOMLength = SashLength + CSng(Result)

                        ' The tie bar state is reset before each scan so a previous block's
                        ' minimum cannot leak in.
                        strCheckPart2 = "0"
                        TieBarLength = 999

                        TieBarGroupID = "218"
                        ' Selects the candidate tie bar lengths (Attr3) for this product key and
                        ' part; apostrophes in strTempNumber are doubled so they stay inside the
                        ' SQL string literal.
                        strBOM = "SELECT AttrValue, Attr3 FROM Attributes WHERE GroupID = " & TieBarGroupID & " AND Attr1 = '" & strTempNumber.Replace("'", "''") & "' AND Attr2 = '" & PartID & "'"
                        dsLookups = Nothing

                        'Loop through each element in the FrameWidth Column in the attributes table stored in the dataset
                        FillAttributeDataset(strBOM, dsLookups)
                        ' The scan reads dsLookups after FillAttributeDataset, so that call has to
                        ' leave a table there; if it stays Nothing, reading Rows throws.
                        If Not IsFenTechUnit Then
                            ' Chooses the shortest stocked tie bar that is at least as long as the
                            ' unit height. With Attr3 rows 24, 36 and 48 and a 30 inch unit, 36
                            ' wins; 48 is skipped because it is not below the current 36.
                            For Each Row As DataRow In dsLookups.Rows
                                If Row IsNot Nothing Then
                                    ' CStr on a DBNull Attr3 throws, as does CSng on text that is
                                    ' not a number, so one bad row stops the whole method.
                                    ParseString = CStr(Row.Item("Attr3"))
                                    If CSng(ParseString) >= SashLength And CSng(ParseString) < TieBarLength Then
                                        TieBarLength = CSng(ParseString)
                                    End If
                                End If
                            Next
                        Else
                            ' Short side of the frame if that dimension exists, otherwise 0.
                            Dim CatalogCuttingLength As Single = 0
                            If SourceWindow.Dimensions("Frame Short Side") IsNot Nothing Then CatalogCuttingLength = SourceWindow.Dimensions("Frame Short Side").Value
                            ' By default the lookup length is the full unit height, as in the
                            ' non-IsFenTechUnit scan.
                            Dim DeterminingSashLength As Single = SashLength

                            '// For round and single DH shapes face right and face left degree and degree-L casement and awning need to be looked up by short side
                            If (SourceWindow.Shape = WindowTypes.Round) Or (((SourceWindow.Facing = FacingTypes.FacingLeft) And (Hinging = "R")) Or _
                            ((SourceWindow.Facing = FacingTypes.FacingRight) And (Hinging = "L"))) Then
                                ' Round units, and units facing left with right hinging or facing
                                ' right with left hinging, are sized by the frame short side. If
                                ' that dimension was missing the length is 0 and the scan returns
                                ' the shortest row in the table.
                                DeterminingSashLength = CatalogCuttingLength
                            End If

                            ' Same minimum search as above but against DeterminingSashLength.
                            For Each Row As DataRow In dsLookups.Rows
                                If Row IsNot Nothing Then
                                    ParseString = CStr(Row.Item("Attr3"))
                                    If CSng(ParseString) >= DeterminingSashLength And CSng(ParseString) < TieBarLength Then
                                        TieBarLength = CSng(ParseString)
                                    End If
                                End If
                            Next
                        End If

                        ' Converts the chosen length to text; with no qualifying row this is
                        ' "999".
                        strCheckPart2 = CStr(TieBarLength)

                        'Set line variables for Part Cut Length Instruction
                        CuttingLength = strCheckPart2

                        ' The tie bar is the one frame part added with a real cut length in
                        ' CuttingLength.
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Tie Bar", "-", "-", "-")
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Tie Bar")

                        ' Back to "-" so the tie bar guides and later parts do not inherit the tie
                        ' bar's cut length.
                        CuttingLength = "-"

                    End If

                    ' Tie bar guides are added whether or not the tie bar was.
                    PartID = "Hdwr Tie Bar Guide"

                    ' Below 33.375 + 2.5625 = 35.9375 gives 2, below 67.9375 gives 3, otherwise 4.
                    ' At exactly 35.9375 this gives 3 guides while the keeper rule above gives 2
                    ' keepers, because one test is < and the other <=.
                    If SashLength < (33.375 + 2.5625) Then
                        PartQuantity = 2
                    ElseIf SashLength < 67.9375 Then
                        PartQuantity = 3
                    Else
                        PartQuantity = 4
                    End If
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Tie Bar Guide", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Tie Bar Guide")

                    '//PART ID:=             Single Arm - 13"
                    If IsFenTechUnit = False Then
                        ' Non-IsFenTechUnit frames get the matching pair of 13 inch hinge tracks
                        ' for the sash arms.
                        PartID = "Hdwr Hinge Track LL 13"
                        PartModel = "13"
                        PartQuantity = 1
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Hinge Track 1", "Part Model", PartModel, "-")
                        ' Both tracks share the component name "Hinge Track Pair", mirroring the
                        ' arm pair on the sash.
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Hinge Track Pair")

                        '//PART ID:=             Double Arm Sliding - 13"
                        PartID = "Hdwr Hinge Track UL 13"
                        PartModel = "13"
                        PartQuantity = 1
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Hinge Track 2", "Part Model", PartModel, "-")
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Hinge Track Pair")
                    End If

                    ' Single-component ADA orders: "ADA Handle" and "ADA Cover" are exclusive, and
                    ' either one also carries the loose crank instruction.
                    If ComponentPart = "ADA Handle" Then
                        '//PART ID:=             Cam Handle
                        PartID = "Hdwr ADA Handle " & FirstBackEnd
                        PartQuantity = 1
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Handle", "-", "-", "-")
                        ' Each branch declares its own HardwareInstruction, so the names do not
                        ' clash with the one in the With Hardware block above.
                        Dim HardwareInstruction = New MultilevelBomInstruction("Loose Crank Handle", CrankHandleLoose)
                        SashOB.Parts(SashOB.Parts.Count - 1).Instructions.Add(HardwareInstruction)
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "ADA Handle")
                    ElseIf ComponentPart = "ADA Cover" Then
                        '//PART ID:=             Cam Cover
                        PartID = "Hdwr ADA Cover " & FirstBackEnd
                        PartQuantity = 1
                        ' The cover is registered with Part Type "Handle", the same as the ADA
                        ' handle.
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Handle", "-", "-", "-")
                        Dim HardwareInstruction = New MultilevelBomInstruction("Loose Crank Handle", CrankHandleLoose)
                        SashOB.Parts(SashOB.Parts.Count - 1).Instructions.Add(HardwareInstruction)
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "ADA Cover")
                    End If

                End If
            Next

        End If

        'AWNING AMESBURY HARDWARE QUESTIONS
        If strSeriesName = "Latitude Series" And strProductType = "Awning" And Hinging <> "S" And WithHardware <> "No" Then
            'Now we want to add ALL of the Parts to the Awning LatitudeSeries ProductTree
            For Each SashOB As MultilevelBom In oMLB
                ' First awning block, with the same hinging and With Hardware gates as the first
                ' casement block. The "Sash" child gets keepers, operator track, hinge arms and an
                ' optional snubber; the "Frame" child gets locks, operator, plates, grommets,
                ' handle, tracks and ADA parts.
                If SashOB.Name = "Sash" Then
                    ' The ElseIf tests the exact complement, so exactly one keeper kind is added:
                    ' two standard keepers, or four multi-point keepers.
                    If AwningMultiPointHardware <> "Multi-Point Lock" Then
                        '//PART ID:=             Keeper
                        PartID = "Hdwr Keeper"
                        PartQuantity = 2
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Keeper", "-", "-", "-")
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Keeper")
                        ' A second component name ties this keeper to the lock as the "Sash Lock &
                        ' Keeper" group.
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name 2", "Sash Lock & Keeper")
                    ElseIf AwningMultiPointHardware = "Multi-Point Lock" Then
                        PartID = "Hdwr Mpt Keeper"
                        ' The multi-point option uses four keepers and adds no component name
                        ' instruction.
                        PartQuantity = 4
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Keeper", "-", "-", "-")
                    End If

                    '//PART ID:=             Operator Track
                    PartID = "Hdwr Operator Track"
                    ' Awning operator tracks are added at every size, unlike casements which need
                    ' 23.5 inches of width.
                    If CoastalHardware = "Yes" Then
                        PartID += " - Coastal"
                    End If
                    PartQuantity = 1
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Operator Track", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Operator Track")

                    '//PART ID:=             Conventional Arm
                    Dim HingeArmModel As String = "-"

                    ' Hinge arm model from height: below 17.5 gives "13", below 23.5 "14", below
                    ' 30 "18", otherwise "22". A 25 inch unit gets "18".
                    If SashLength < 17.5 Then
                        HingeArmModel = "13"
                    ElseIf SashLength < 23.5 Then
                        HingeArmModel = "14"
                    ElseIf SashLength < 30 Then
                        HingeArmModel = "18"
                    ElseIf SashLength >= 30 Then
                        HingeArmModel = "22"
                    End If
                    ' For example "Hdwr Hinge Arm 18 LH", or "Hdwr Hinge Arm 18 LH - Coastal" with
                    ' coastal hardware.
                    PartID = "Hdwr Hinge Arm " & HingeArmModel & " LH"
                    If CoastalHardware = "Yes" Then
                        PartID += " - Coastal"
                    End If
                    PartQuantity = 1
                    ' The model is repeated in the "Part Model" pair so left and right arms of one
                    ' size can be matched.
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Hinge Arm 1", "Part Model", HingeArmModel, "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Hinge Arm")

                    '//PART ID:=             Conventional Arm
                    PartID = "Hdwr Hinge Arm " & HingeArmModel & " RH"
                    If CoastalHardware = "Yes" Then
                        PartID += " - Coastal"
                    End If
                    PartQuantity = 1
                    ' The right-hand arm repeats the model choice; only the side letter and Part
                    ' Type differ.
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Hinge Arm 2", "Part Model", HingeArmModel, "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Hinge Arm")

                    'Add Snubbers if necessary
                    If SashWidth >= 23.5 Then
                        ' Awning snubbers depend on width, not height, and ignore the performance
                        ' answer; 23.5 inches or more adds one.
                        PartID = "Hdwr Snubber"
                        PartQuantity = 1
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Snubber", "-", "-", "-")
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Snubber")
                    End If

                ElseIf SashOB.Name = "Frame" Then
                    ' Frame lock choice follows the same multi-point test as the sash keepers, so
                    ' the keeper and lock kinds stay matched.
                    If AwningMultiPointHardware <> "Multi-Point Lock" Then
                        '//PART ID:=             Lock Handle
                        PartID = "Hdwr Lock Handle/Housing " & FirstBackEnd
                        ' Two standard lock handles per awning frame.
                        PartQuantity = 2
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Lock", "-", "-", "-")
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Locking Handle")
                    ElseIf AwningMultiPointHardware = "Multi-Point Lock" Then
                        '//PART ID:=             Multi-Point Lock Handle
                        PartID = "Hdwr Mpt Lock Handle " & FirstBackEnd
                        ' The multi-point path adds two lock handles, two tie bars and four
                        ' guides.
                        PartQuantity = 2
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Lock", "-", "-", "-")
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Multi-Point Lock")

                        '//PART ID:=             Tie Bar
                        PartID = "Hdwr Tie Bar"
                        ' This tie bar is added without a length lookup, so CuttingLength is still
                        ' "-".
                        PartQuantity = 2
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Tie Bar", "-", "-", "-")
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Tie Bar")

                        'Add Tie Bar Guides if necessary
                        PartID = "Hdwr Tie Bar Guide"
                        ' Four guides, fixed, for the multi-point path.
                        PartQuantity = 4
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Tie Bar Guide", "-", "-", "-")
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Tie Bar Guide")
                    End If

                    '//PART ID:=             Operator
                    PartID = "Hdwr Operator"
                    ' The awning operator has no hinge or model suffix, unlike the casement
                    ' operator.
                    PartQuantity = 1
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Operator", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Operator")

                    '//PART ID:=             Operator Gasket
                    PartID = "Hdwr Operator Gasket"
                    PartQuantity = 1
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Operator Gasket", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Operator Gasket")

                    '//PART ID:=             Support Plate
                    PartID = "Hdwr Support Plate"
                    ' Two support plates on the awning frame versus one on the casement frame.
                    PartQuantity = 2
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Support Plate", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Support Plate")

                    '//PART ID:=			   Screen Grommet
                    If InteriorColor = "White Ash Laminate" Then
                        ' Same grommet color and count rules as the first casement frame.
                        PartID = "Hdwr Scrn Grommet White"
                    ElseIf InteriorColor = "Natural Cherry Laminate" Or InteriorColor = "Dark Oak Laminate" Or InteriorColor = "Natural Oak Laminate" Then
                        PartID = "Hdwr Scrn Grommet Clay"
                    Else
                        PartID = "Hdwr Scrn Grommet " & ExteriorColor
                    End If
                    ' 21.125 inches is the cut-off: below it 2 grommets, otherwise 4.
                    If SashLength < (19.875 + 1.25) Then
                        PartQuantity = 2
                    Else
                        PartQuantity = 4
                    End If
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Screen Grommet", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Screen Grommet")


                    '//PART ID:=             Handle with Cover - Left Hand Awning
                    PartID = "Hdwr Folding Handle/Cover L " & FirstBackEnd
                    ' This block always adds the left-hand folding handle with cover in the
                    ' hardware color; the side is fixed in the ID.
                    PartQuantity = 1
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Handle", "-", "-", "-")
                    ' Loose crank flag copied from the answer, as on the casement handle.
                    Dim HardwareInstruction = New MultilevelBomInstruction("Loose Crank Handle", CrankHandleLoose)
                    SashOB.Parts(SashOB.Parts.Count - 1).Instructions.Add(HardwareInstruction)
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Handle with Cover")

                    '//PART ID:=             Hinge Track Assmbly - Left Hand Awning
                    Dim HingeTrackModel As String = "-"
                    ' Same height bands as the hinge arms, so track and arm models agree; the two
                    ' ladders have to change together.
                    If SashLength < 17.5 Then
                        HingeTrackModel = "13"
                    ElseIf SashLength < 23.5 Then
                        HingeTrackModel = "14"
                    ElseIf SashLength < 30 Then
                        HingeTrackModel = "18"
                    ElseIf SashLength >= 30 Then
                        HingeTrackModel = "22"
                    End If

                    '//PART ID:=             Hinge Track LH
                    PartID = "Hdwr Hinge Track " & HingeTrackModel & " LH"
                    ' Coastal variant of the track, formed by suffix as with the arms.
                    If CoastalHardware = "Yes" Then
                        PartID += " - Coastal"
                    End If
                    PartQuantity = 1
                    ' Track model repeated in the "Part Model" pair.
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Hinge Track 1", "Part Model", HingeTrackModel, "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Hinge Track")

                    '//PART ID:=             Hinge Track RH
                    PartID = "Hdwr Hinge Track " & HingeTrackModel & " RH"
                    If CoastalHardware = "Yes" Then
                        PartID += " - Coastal"
                    End If
                    PartQuantity = 1
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Hinge Track 2", "Part Model", HingeTrackModel, "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Hinge Track")

                    'Add Snubbers if necessary
                    If SashWidth >= 23.5 Then
                        ' A second snubber on the frame, under the same width rule as the sash
                        ' snubber.
                        PartID = "Hdwr Snubber"
                        PartQuantity = 1
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Snubber", "-", "-", "-")
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Snubber")
                    End If

                    ' Here the cover is matched as "ADA Cover Left", while the casement block
                    ' matches "ADA Cover".
                    If ComponentPart = "ADA Handle" Then
                        '//PART ID:=             Cam Handle
                        PartID = "Hdwr ADA Handle " & FirstBackEnd
                        PartQuantity = 1
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Handle", "-", "-", "-")
                        Dim AdaInstruction = New MultilevelBomInstruction("Loose Crank Handle", CrankHandleLoose)
                        SashOB.Parts(SashOB.Parts.Count - 1).Instructions.Add(AdaInstruction)
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "ADA Handle")
                    ElseIf ComponentPart = "ADA Cover Left" Then
                        '//PART ID:=             Cam Cover
                        PartID = "Hdwr ADA Cover " & FirstBackEnd
                        PartQuantity = 1
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Handle", "-", "-", "-")
                        Dim AdaInstruction = New MultilevelBomInstruction("Loose Crank Handle", CrankHandleLoose)
                        SashOB.Parts(SashOB.Parts.Count - 1).Instructions.Add(AdaInstruction)
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "ADA Cover Left")
                    End If

                End If
            Next

        End If


        'DOUBLEHUNG !!!
        If strSeriesName = "Latitude Series" And strProductType = "DoubleHung" Then
            'Now we want to add ALL of the Parts to the Latitude Series DoubleHung
            For Each SashOB As MultilevelBom In oMLB
                ' First-series double hung: the bottom sash carries locks, lift handles, gaskets,
                ' pivot pins and tilt latches; the top sash carries keepers, optional handles,
                ' pivot pins, tilt latches and nite latches; the frame carries the optional
                ' limiter. No hinging or With Hardware test applies here.
                If SashOB.Name = "Sash - Bottom" Then
                    '//PART ID:=             Lock
                    PartID = "Hdwr Sash Lock " & FirstBackEnd
                    ' One lock when a new construction or 4 9/16 inch replacement unit is under
                    ' 28.5625 wide, or a 3 1/4 inch replacement is under 29.671875; otherwise two.
                    ' A 3 1/4 inch replacement 29 inches wide gets 1, a new construction unit 29
                    ' inches wide gets 2. And binds tighter than Or, so each width test pairs with
                    ' its own model test.
                    If (wq_model = "New Construction" Or wq_model = "Replacement : 4 9/16"" Frame") And SashWidth < 28.5625 Or _
                        (wq_model = "Replacement : 3 1/4"" Frame" And SashWidth < 29.671875) Then
                        PartQuantity = 1
                    Else
                        PartQuantity = 2
                    End If
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Lock", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Sash Lock")
                    ' Groups the lock with the top sash keeper under "Sash Lock & Keeper".
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name 2", "Sash Lock & Keeper")

                    '//PART ID:=            Pull Handle
                    PartID = "Hdwr Sash Handle " & FirstBackEnd
                    ' No new count is set, so the lift handle count follows the lock count: two
                    ' locks give two handles.
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Handle", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Lift Handle")

                    '//PART ID:=            Pull Handle Plastic Washer
                    PartID = "Hdwr Handle Gasket " & ExteriorColor
                    ' The gasket also reuses the lock count and takes the exterior color, for
                    ' example "Hdwr Handle Gasket " plus ExteriorColor.
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Handle Gasket", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Handle Gasket")

                    '//PART ID:=             Pivot Pin
                    SashHardware = "Caldwell Pivot Pin"
                    ' SashHardware is overwritten with a fixed name here; the blocks that read
                    ' SashHardware require the second series, so this value never reaches them.
                    PartID = "Hdwr " & SashHardware
                    PartQuantity = 2
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Pivot Bar", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Pivot Pin")
                    ' The added part is flagged special order when its ID equals the string
                    ' tested; the check reads the ID as it stands after AddPartandInstructions.
                    If SashOB.Parts(SashOB.Parts.Count - 1).ID = "Hardware-Ashland" Then SashOB.Parts(SashOB.Parts.Count - 1).SpecialOrder = True

                    '//PART ID:=             Tilt Latch LH
                    PartID = "Hdwr Tilt Latch LH " & FirstBackEnd
                    ' Tilt latches are added as separate left and right parts, one each.
                    PartQuantity = 1
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Tilt Latch", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Tilt Latch LH")

                    '//PART ID:=             Tilt Latch RH
                    PartID = "Hdwr Tilt Latch RH " & FirstBackEnd
                    PartQuantity = 1
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Tilt Latch", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Tilt Latch RH")

                ElseIf SashOB.Name = "Sash - Top" Then
                    '//PART ID:=             Keeper
                    PartID = "Hdwr Sash Keeper " & FirstBackEnd
                    ' Keeper count uses exactly the same rule as the bottom sash lock so locks and
                    ' keepers pair up; change both together.
                    If (wq_model = "New Construction" Or wq_model = "Replacement : 4 9/16"" Frame") And SashWidth < 28.5625 Or _
                        (wq_model = "Replacement : 3 1/4"" Frame" And SashWidth < 29.671875) Then
                        PartQuantity = 1
                    Else
                        PartQuantity = 2
                    End If
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Keeper", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Sash Keeper")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name 2", "Sash Lock & Keeper")

                    ' Only the exact answer "Yes" adds a top sash handle; its count and the
                    ' gasket's follow the keeper count set above.
                    If strTopSashHandle = "Yes" Then
                        '//PART ID:=            Pull Handle
                        PartID = "Hdwr Sash Handle " & FirstBackEnd
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Handle", "-", "-", "-")
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Lift Handle")

                        '//PART ID:=            Pull Handle Plastic Washer
                        PartID = "Hdwr Handle Gasket " & ExteriorColor
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Handle Gasket", "-", "-", "-")
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Handle Gasket")
                    End If

                    '//PART ID:=             Pivot Pin
                    SashHardware = "Caldwell Pivot Pin"
                    PartID = "Hdwr " & SashHardware
                    ' Two pivot pins per sash, top and bottom alike.
                    PartQuantity = 2
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Pivot Bar", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Pivot Pin")
                    ' Same special-order check as on the bottom sash pivot pin.
                    If SashOB.Parts(SashOB.Parts.Count - 1).ID = "Hardware-Ashland" Then SashOB.Parts(SashOB.Parts.Count - 1).SpecialOrder = True

                    '//PART ID:=             Tilt Latch LH
                    PartID = "Hdwr Tilt Latch LH " & FirstBackEnd
                    PartQuantity = 1
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Tilt Latch", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Tilt Latch LH")

                    '//PART ID:=             Tilt Latch RH
                    PartID = "Hdwr Tilt Latch RH " & FirstBackEnd
                    PartQuantity = 1
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Tilt Latch", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Tilt Latch RH")

                    ' Two nite latches go on the top sash when the option is "Yes" or the order is
                    ' the nite latch component.
                    If NiteLatch = "Yes" Or ComponentPart = "Nite Latch" Then
                        '//PART ID:=           Nite Latch
                        PartID = "Hdwr Nite Latch " & FirstBackEnd
                        PartQuantity = 2
                        ' The color is passed as its own "Color" pair, and "Part Type" moves into
                        ' the third slot.
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Color", FirstBackEnd, "Part Type", "Nite Latch", "-")
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Nite Latch")
                    End If

                ElseIf SashOB.Name = "Frame" Then
                    ' The limiter goes on the frame in a pair.
                    If strSashLimiter.Contains("Yes") Then
                        '//PART ID:=            Sash Limiter
                        'NOTE This Sash Limiter Question eventually will be moved to the 'Hardware-Accessories' Question Tab as that is where it really belongs. In the meantime, catch it in both places.
                        PartID = "Hdwr Sash Limiter"
                        PartQuantity = 2
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Sash Limiter", "-", "-", "-")
                        ' The full answer text, not just "Yes", is recorded as the loose limiter
                        ' value.
                        Dim HardwareInstruction = New MultilevelBomInstruction("Loose Sash Limiter", strSashLimiter)
                        SashOB.Parts(SashOB.Parts.Count - 1).Instructions.Add(HardwareInstruction)
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Sash Limiter")
                        ' " Black" is appended to the description that AddPartandInstructions gave
                        ' the part, so this line has to follow the add and the instructions.
                        SashOB.Parts(SashOB.Parts.Count - 1).Description += " Black"
                    End If
                End If
            Next
        End If


        'SINGLE HUNG !!!
        If strSeriesName = "Latitude Series" And strProductType = "SingleHung" Then
            'Now we want to add ALL of the Parts to the Latitude Series SingleHung
            For Each SashOB As MultilevelBom In oMLB
                ' First-series single hung: only the bottom sash moves, so it carries the locks,
                ' pivot pins and tilt latches, and the frame carries the grommets and options.
                If SashOB.Name = "Sash - Bottom" Then
                    '//PART ID:=             Lock
                    PartID = "Hdwr Sash Lock " & FirstBackEnd
                    ' Non-standard performance switches the lock to a separate catalog ID by
                    ' suffix.
                    If Performance <> "Standard Performance" Then PartID += " - Hipro"
                    ' A width below 29.3125 gives one lock, otherwise two; a 30 inch unit gets 2.
                    If SashWidth < 29.3125 Then
                        PartQuantity = 1
                    Else
                        PartQuantity = 2
                    End If
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Lock", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Sash Lock")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name 2", "Sash Lock & Keeper")

                    ' Keepers go on the bottom sash here, and only for non-standard performance;
                    ' standard single hungs get none from this method.
                    If Performance <> "Standard Performance" Then
                        '//PART ID:=             Keeper
                        PartID = "Hdwr Sash Keeper " & FirstBackEnd
                        ' Keeper count mirrors the lock count so each lock has a keeper.
                        If SashWidth < 29.3125 Then
                            PartQuantity = 1
                        Else
                            PartQuantity = 2
                        End If
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Keeper", "-", "-", "-")
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Sash Keeper")
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name 2", "Sash Lock & Keeper")
                    End If

                    '//PART ID:=             Pivot Pin
                    SashHardware = "Caldwell Pivot Pin"
                    ' Two pivot pins on the single moving sash.
                    PartID = "Hdwr " & SashHardware
                    PartQuantity = 2
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Pivot Bar", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Pivot Pin")
                    ' Special order flag set by ID match, as in the double hung block.
                    If SashOB.Parts(SashOB.Parts.Count - 1).ID = "Hardware-Ashland" Then SashOB.Parts(SashOB.Parts.Count - 1).SpecialOrder = True

                    '//PART ID:=             Tilt Latch LH
                    PartID = "Hdwr Tilt Latch LH " & FirstBackEnd
                    PartQuantity = 1
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Tilt Latch", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Tilt Latch LH")

                    '//PART ID:=             Tilt Latch RH
                    PartID = "Hdwr Tilt Latch RH " & FirstBackEnd
                    PartQuantity = 1
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Tilt Latch", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Tilt Latch RH")
                End If

                ' A separate If rather than ElseIf; a child has one name, so at most one of the
                ' two tests matches.
                If SashOB.Name = "Frame" Then
                    '//PART ID:=			   Screen Grommet
                    PartID = "Hdwr Scrn Grommet " & ExteriorColor
                    ' Fixed two grommets regardless of size.
                    PartQuantity = 2
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Screen Grommet", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Screen Grommet")

                    If Performance <> "Standard Performance" Then
                        ' Two non-standard snubbers in the exterior color, with no component name
                        ' instruction after them.
                        PartID = "Hdwr Snubber Hipro " & ExteriorColor
                        PartQuantity = 2
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Snubber", "-", "-", "-")
                    End If

                    ' The limiter follows the double hung pattern: two parts, the loose value
                    ' copied from the answer, " Black" added to the description.
                    If strSashLimiter.Contains("Yes") Then
                        '//PART ID:=            Sash Limiter
                        'NOTE This Sash Limiter Question eventually will be moved to the 'Hardware-Accessories' Question Tab as that is where it really belongs. In the meantime, catch it in both places.
                        PartID = "Hdwr Sash Limiter"
                        PartQuantity = 2
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Sash Limiter", "-", "-", "-")
                        Dim HardwareInstruction = New MultilevelBomInstruction("Loose Sash Limiter", strSashLimiter)
                        SashOB.Parts(SashOB.Parts.Count - 1).Instructions.Add(HardwareInstruction)
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Sash Limiter")
                        SashOB.Parts(SashOB.Parts.Count - 1).Description += " Black"
                    End If

                    ' Nite latches go on the frame for single hungs, rather than the top sash as
                    ' in double hungs.
                    If NiteLatch = "Yes" Or ComponentPart = "Nite Latch" Then
                        '//PART ID:=           Nite Latch
                        PartID = "Hdwr Nite Latch " & FirstBackEnd
                        PartQuantity = 2
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Color", FirstBackEnd, "Part Type", "Nite Latch", "-")
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Nite Latch")
                    End If

                    ' Pass-thru option: two brackets in the exterior color, then two screw parts
                    ' made by CreatePartWithInstructionsFromList from literal part numbers.
                    If PassThruOption = "Yes" Or ComponentPart = "Pass Thru Kit" Then
                        '//PART ID:=		   Pass Thru assembly sub-product
                        PartID = "Hdwr Pass Thru Bracket " & ExteriorColor
                        PartQuantity = 2
                        ' The bracket is added with no Part Type; every pair slot is "-".
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "-", "-", "-", "-", "-")
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Pass Thru Kit")

                        ' Instructions for the screw part are collected in a list and handed over
                        ' in one call.
                        Dim oBomInstructionList As New MultilevelBomInstructionList()
                        oBomInstructionList.Add(New MultilevelBomInstruction("Quantity", 4))
                        oBomInstructionList.Add(New MultilevelBomInstruction("Component Part Name", "Pass Thru Kit"))
                        oBomInstructionList.Add(New MultilevelBomInstruction("Part Type", "Screw"))
                        ' The part number, description and quantity of 4 are passed literally; the
                        ' list carries the matching Quantity pair.
                        Dim oNewPart = CreatePartWithInstructionsFromList(SashOB, "930110", "Pass Thru Bracket", 4, oBomInstructionList)

                        oBomInstructionList.Add(New MultilevelBomInstruction("Quantity", 2))
                        oBomInstructionList.Add(New MultilevelBomInstruction("Component Part Name", "Pass Thru Kit"))
                        oBomInstructionList.Add(New MultilevelBomInstruction("Part Type", "Screw"))
                        ' The second screw part uses a quantity of 2 and the same description.
                        oNewPart = CreatePartWithInstructionsFromList(SashOB, "930100", "Pass Thru Bracket", 2, oBomInstructionList)
                    End If
                End If
            Next
        End If


        'Double Slider !!!
        If strSeriesName = "Latitude Series" And strProductType = "DoubleSlider" Then
            'Now we want to add ALL of the Parts to the Latitude Series DoubleSlider
            For Each SashOB As MultilevelBom In oMLB
                ' The sash that carries the lock depends on ReverseOperation: the left sash when
                ' it is "No", the right sash when it is "Yes".
                If (SashOB.Name = "Sash - Left" And ReverseOperation = "No") Or (SashOB.Name = "Sash - Right" And ReverseOperation = "Yes") Then
                    '//PART ID:=             Lock
                    PartID = "Hdwr Sash Lock " & FirstBackEnd
                    ' A new construction unit gets one lock below a height of 29.5; other models
                    ' get one below 30.90625; otherwise two. A 30 inch unit gets 2 as new
                    ' construction and 1 otherwise.
                    If wq_model = "New Construction" And SashLength < 29.5 Or _
                        (wq_model <> "New Construction" And SashLength < 30.90625) Then
                        PartQuantity = 1
                    Else
                        PartQuantity = 2
                    End If
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Lock", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Sash Lock")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name 2", "Sash Lock & Keeper")

                    '//PART ID:=            Pull Handle
                    PartID = "Hdwr Sash Handle " & FirstBackEnd
                    ' One lift handle on the lock sash.
                    PartQuantity = 1
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Handle", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Lift Handle")

                    '//PART ID:=             Sash Roller
                    PartID = "Hdwr Sash Roller Lo"
                    ' The lock sash takes the "Lo" rollers and the keeper sash the "Hi" rollers,
                    ' two each.
                    PartQuantity = 2
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Sash Roller", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Sash Roller")

                ElseIf (SashOB.Name = "Sash - Left" And ReverseOperation = "Yes") Or (SashOB.Name = "Sash - Right" And ReverseOperation = "No") Then
                    '//PART ID:=             Keeper
                    PartID = "Hdwr Sash Keeper " & FirstBackEnd
                    ' Keeper count mirrors the lock count on the other sash, so each lock has a
                    ' keeper.
                    If wq_model = "New Construction" And SashLength < 29.5 Or _
                        (wq_model <> "New Construction" And SashLength < 30.90625) Then
                        PartQuantity = 1
                    Else
                        PartQuantity = 2
                    End If
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Keeper", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Sash Keeper")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name 2", "Sash Lock & Keeper")

                    '//PART ID:=            Pull Handle
                    PartID = "Hdwr Sash Handle " & FirstBackEnd
                    PartQuantity = 1
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Handle", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Lift Handle")

                    '//PART ID:=             Sash Roller
                    PartID = "Hdwr Sash Roller Hi"
                    ' "Hi" rollers for the keeper sash.
                    PartQuantity = 2
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Sash Roller", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Sash Roller")

                ElseIf SashOB.Name = "Frame" Then
                    ' The frame limiter follows the same pattern as in the hung blocks.
                    If strSashLimiter.Contains("Yes") Then
                        '//PART ID:=            Sash Limiter
                        'NOTE This Sash Limiter Question eventually will be moved to the 'Hardware-Accessories' Question Tab as that is where it really belongs. In the meantime, catch it in both places.
                        PartID = "Hdwr Sash Limiter"
                        PartQuantity = 2
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Sash Limiter", "-", "-", "-")
                        Dim HardwareInstruction = New MultilevelBomInstruction("Loose Sash Limiter", strSashLimiter)
                        SashOB.Parts(SashOB.Parts.Count - 1).Instructions.Add(HardwareInstruction)
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Sash Limiter")
                        SashOB.Parts(SashOB.Parts.Count - 1).Description += " Black"
                    End If
                End If

            Next

        End If

        'SINGLE SLIDER !!!
        If strSeriesName = "Latitude Series" And strProductType = "SingleSlider" Then
            'Now we want to add ALL of the Parts to the Latitude Series SingleSlider
            For Each SashOB As MultilevelBom In oMLB
                '//PART DESC:=          Lock
                If (SashOB.Name = "Sash - Left" And ReverseOperation = "No") Or (SashOB.Name = "Sash - Right" And ReverseOperation = "Yes") Then
                    '//PART ID:=             Lock
                    PartID = "Hdwr Sash Lock " & FirstBackEnd
                    ' The single slider lock count uses height alone: below 29.5 one, otherwise
                    ' two.
                    If SashLength < 29.5 Then
                        PartQuantity = 1
                    Else
                        PartQuantity = 2
                    End If
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Lock", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Sash Lock")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name 2", "Sash Lock & Keeper")

                    '//PART ID:=             Sash Roller
                    PartID = "Hdwr Sash Roller Lo"
                    ' The moving sash gets two "Lo" rollers; no keeper sash exists in this block.
                    PartQuantity = 2
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Sash Roller", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Sash Roller")
                End If

                ' Frame parts: grommets, optional snubbers, limiter and pass-thru kit.
                If SashOB.Name = "Frame" Then
                    '//PART ID:=			   Screen Grommet
                    PartID = "Hdwr Scrn Grommet " & ExteriorColor
                    ' Below a height of 16 one grommet, otherwise two.
                    If SashLength < 16 Then
                        PartQuantity = 1 'for the Ventcraft
                    Else
                        PartQuantity = 2
                    End If
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Screen Grommet", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Screen Grommet")

                    If Performance <> "Standard Performance" Then
                        ' Non-standard performance adds two snubbers in the exterior color.
                        PartID = "Hdwr Snubber Hipro " & ExteriorColor
                        PartQuantity = 2
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Snubber", "-", "-", "-")
                    End If

                    ' Limiter parts follow the hung-block pattern.
                    If strSashLimiter.Contains("Yes") Then
                        '//PART ID:=            Sash Limiter
                        'NOTE This Sash Limiter Question eventually will be moved to the 'Hardware-Accessories' Question Tab as that is where it really belongs. In the meantime, catch it in both places.
                        PartID = "Hdwr Sash Limiter"
                        PartQuantity = 2
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Sash Limiter", "-", "-", "-")
                        Dim HardwareInstruction = New MultilevelBomInstruction("Loose Sash Limiter", strSashLimiter)
                        SashOB.Parts(SashOB.Parts.Count - 1).Instructions.Add(HardwareInstruction)
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Sash Limiter")
                        SashOB.Parts(SashOB.Parts.Count - 1).Description += " Black"
                    End If

                    ' Same pass-thru kit as the single hung: two brackets plus the two literal
                    ' screw parts.
                    If PassThruOption = "Yes" Or ComponentPart = "Pass Thru Kit" Then
                        '//PART ID:=		   Pass Thru assembly sub-product
                        PartID = "Hdwr Pass Thru Bracket " & ExteriorColor
                        PartQuantity = 2
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "-", "-", "-", "-", "-")
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Pass Thru Kit")

                        Dim oBomInstructionList As New MultilevelBomInstructionList()
                        oBomInstructionList.Add(New MultilevelBomInstruction("Quantity", 4))
                        oBomInstructionList.Add(New MultilevelBomInstruction("Component Part Name", "Pass Thru Kit"))
                        oBomInstructionList.Add(New MultilevelBomInstruction("Part Type", "Screw"))
                        Dim oNewPart = CreatePartWithInstructionsFromList(SashOB, "930110", "Pass Thru Bracket", 4, oBomInstructionList)

                        oBomInstructionList.Add(New MultilevelBomInstruction("Quantity", 2))
                        oBomInstructionList.Add(New MultilevelBomInstruction("Component Part Name", "Pass Thru Kit"))
                        oBomInstructionList.Add(New MultilevelBomInstruction("Part Type", "Screw"))
                        oNewPart = CreatePartWithInstructionsFromList(SashOB, "930100", "Pass Thru Bracket", 2, oBomInstructionList)
                    End If
                End If
            Next

        End If

        'TRIPLE or PICTURE Slider !!!
        If strSeriesName = "Latitude Series" And (strProductType = "TripleSlider" Or strProductType = "PictureSlider") Then
            'Now we want to add ALL of the Parts to the Latitude Series Triple or Picture Slider
            For Each SashOB As MultilevelBom In oMLB
                ' Triple and picture sliders: both outer sashes carry a lock and rollers, the
                ' center carries the keeper, and lift handles and limiters are added only for
                ' "TripleSlider".
                If SashOB.Name = "Sash - Left" Then
                    '//PART ID:=             Lock
                    PartID = "Hdwr Sash Lock " & FirstBackEnd
                    ' Same lock rule as the double slider: new construction below 29.5, other
                    ' models below 30.90625, give one lock; otherwise two.
                    If wq_model = "New Construction" And SashLength < 29.5 Or _
                        (wq_model <> "New Construction" And SashLength < 30.90625) Then
                        PartQuantity = 1
                    Else
                        PartQuantity = 2
                    End If
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Lock", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Sash Lock")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name 2", "Sash Lock & Keeper")

                    '//PART ID:=             Sash Roller
                    PartID = "Hdwr Sash Roller Lo"
                    ' Two "Lo" rollers on each outer sash.
                    PartQuantity = 2
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Sash Roller", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Sash Roller")

                    ' A picture slider gets no lift handles; only a triple slider does.
                    If strProductType = "TripleSlider" Then
                        '//PART ID:=            Pull Handle
                        PartID = "Hdwr Sash Handle " & FirstBackEnd
                        PartQuantity = 1
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Handle", "-", "-", "-")
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Lift Handle")
                    End If

                End If

                ' The right sash mirrors the left: same lock rule, rollers and optional handle.
                If SashOB.Name = "Sash - Right" Then
                    '//PART ID:=             Lock
                    PartID = "Hdwr Sash Lock " & FirstBackEnd
                    If wq_model = "New Construction" And SashLength < 29.5 Or _
                        (wq_model <> "New Construction" And SashLength < 30.90625) Then
                        PartQuantity = 1
                    Else
                        PartQuantity = 2
                    End If
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Lock", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Sash Lock")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name 2", "Sash Lock & Keeper")

                    '//PART ID:=             Sash Roller
                    PartID = "Hdwr Sash Roller Lo"
                    PartQuantity = 2
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Sash Roller", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Sash Roller")

                    If strProductType = "TripleSlider" Then
                        '//PART ID:=            Pull Handle
                        PartID = "Hdwr Sash Handle " & FirstBackEnd
                        PartQuantity = 1
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Handle", "-", "-", "-")
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Lift Handle")
                    End If

                End If

                ' The center sash takes keepers with the same count rule as the locks.
                If SashOB.Name = "Sash - Center" Then
                    '//PART ID:=             Keeper
                    PartID = "Hdwr Sash Keeper " & FirstBackEnd
                    If wq_model = "New Construction" And SashLength < 29.5 Or _
                        (wq_model <> "New Construction" And SashLength < 30.90625) Then
                        PartQuantity = 1
                    Else
                        PartQuantity = 2
                    End If
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Keeper", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Sash Keeper")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name 2", "Sash Lock & Keeper")
                End If

                ' Four grommets on the frame for these wider sliders.
                If SashOB.Name = "Frame" Then
                    '//PART ID:=			   Screen Grommet
                    PartID = "Hdwr Scrn Grommet " & ExteriorColor
                    PartQuantity = 4
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Screen Grommet", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Screen Grommet")

                    ' The inner series test repeats the block's own, so the real filter here is
                    ' the triple-slider type.
                    If strSeriesName = "Latitude Series" And strProductType = "TripleSlider" Then
                        If strSashLimiter.Contains("Yes") Then
                            '//PART ID:=            Sash Limiter
                            'NOTE This Sash Limiter Question eventually will be moved to the 'Hardware-Accessories' Question Tab as that is where it really belongs. In the meantime, catch it in both places.
                            PartID = "Hdwr Sash Limiter"
                            ' Four limiters for a triple slider, twice the two-sash count.
                            PartQuantity = 4
                            AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Sash Limiter", "-", "-", "-")
                            Dim HardwareInstruction = New MultilevelBomInstruction("Loose Sash Limiter", strSashLimiter)
                            SashOB.Parts(SashOB.Parts.Count - 1).Instructions.Add(HardwareInstruction)
                            AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Sash Limiter")
                            SashOB.Parts(SashOB.Parts.Count - 1).Description += " Black"
                        End If
                    End If

                    ' Same pass-thru kit as the other first-series sliders.
                    If PassThruOption = "Yes" Or ComponentPart = "Pass Thru Kit" Then
                        '//PART ID:=		   Pass Thru assembly sub-product
                        PartID = "Hdwr Pass Thru Bracket " & ExteriorColor
                        PartQuantity = 2
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "-", "-", "-", "-", "-")
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Pass Thru Kit")

                        Dim oBomInstructionList As New MultilevelBomInstructionList()
                        oBomInstructionList.Add(New MultilevelBomInstruction("Quantity", 4))
                        oBomInstructionList.Add(New MultilevelBomInstruction("Component Part Name", "Pass Thru Kit"))
                        oBomInstructionList.Add(New MultilevelBomInstruction("Part Type", "Screw"))
                        Dim oNewPart = CreatePartWithInstructionsFromList(SashOB, "930110", "Pass Thru Bracket", 4, oBomInstructionList)

                        oBomInstructionList.Add(New MultilevelBomInstruction("Quantity", 2))
                        oBomInstructionList.Add(New MultilevelBomInstruction("Component Part Name", "Pass Thru Kit"))
                        oBomInstructionList.Add(New MultilevelBomInstruction("Part Type", "Screw"))
                        oNewPart = CreatePartWithInstructionsFromList(SashOB, "930100", "Pass Thru Bracket", 2, oBomInstructionList)
                    End If
                End If
            Next

        End If

        'HOPPER
        If strSeriesName = "Latitude Series" And strProductType = "Hopper" Then
            ' First-series hopper: no hinging or With Hardware test, and every part count is
            ' fixed.
            For Each SashOB As MultilevelBom In oMLB
                ' The sash gets one handle cam in the hardware color and two pivot bars, both with
                ' Part Type "Lock".
                If SashOB.Name = "Sash" Then
                    '//PART ID:=           Special Parts for Hopper Sash
                    PartID = "Hdwr Handle Cam " & FirstBackEnd
                    PartQuantity = 1
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Lock", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Handle Cam")

                    PartID = "Hdwr Pivot Bar"
                    PartQuantity = 2
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Lock", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Pivot Bar")
                End If

                ' The frame gets one keeper, two hopper blocks and two hinges, again registered as
                ' Part Type "Lock".
                If SashOB.Name = "Frame" Then
                    '//PART ID:=			     Parts for Hopper Frame
                    PartID = "Hdwr Keeper " & FirstBackEnd
                    PartQuantity = 1
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Lock", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Sash Keeper")

                    PartID = "Hdwr Hopper Block"
                    PartQuantity = 2
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Lock", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Hopper Block")

                    PartID = "Hdwr Hinge"
                    PartQuantity = 2
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Lock", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Hinge")
                End If
            Next
        End If

        'Windquest CASEMENT AMESBURY HARDWARE QUESTIONS
        If strSeriesName = "Windquest Series" And strProductType = "Casement" And Hinging <> "S" And WithHardware <> "No" Then
            'Now we want to add ALL of the Parts to the Casement Windquest ProductTree
            For Each SashOB As MultilevelBom In oMLB
                ' Second-series casement: the sash gets optional 13 inch arms, keepers, operator
                ' track, stud bracket, limiter and window opening device; the frame gets operator,
                ' gasket, plate, handles, lock, tie bar, guides, tracks and ADA parts. Snubbers
                ' come from the separate block after this one.
                If SashOB.Name = "Sash" Then
                    '//PART DESC:=          Single Arm - 13"
                    If Not IsFenTechUnit Then
                        '//PART ID:=             Stationary Arm - 13"
                        PartID = "Hdwr Hinge Arm LL 13"
                        ' The same egress and coastal suffix order as in the first casement block.
                        If EgressHardware = "Yes" Then
                            PartID += " - Egress"
                        End If
                        If CoastalHardware = "Yes" Then
                            PartID += " - Coastal"
                        End If

                        '//PART DESC:=          Single Arm - 13"
                        PartModel = "13"
                        PartQuantity = 1
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Hinge Arm 1", "Part Model", PartModel, "-")
                        ' Both arms share "Hinge Arm Pair", as in the first casement block.
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Hinge Arm Pair")

                        '//PART ID:=             Sliding Arm - 13"
                        PartID = "Hdwr Hinge Arm UL 13"
                        If EgressHardware = "Yes" Then
                            PartID += " - Egress"
                        End If
                        If CoastalHardware = "Yes" Then
                            PartID += " - Coastal"
                        End If

                        '//PART DESC:=          Single Arm - 13"
                        PartModel = "13"
                        PartQuantity = 1
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Hinge Arm 2", "Part Model", PartModel, "-")
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Hinge Arm Pair")

                    End If

                    '//PART ID:=             Keeper
                    PartID = "Hdwr Keeper " & Hinging
                    ' Keeper ID carries the hinge side, for example "Hdwr Keeper L". Count steps
                    ' every 16 inches: below 19.44 one, below 35.44 two, below 51.44 three, below
                    ' 67.44 four, otherwise five; a 40 inch unit gets 3.
                    If SashLength < 19.44 Then
                        PartQuantity = 1
                    ElseIf SashLength < 35.44 Then
                        PartQuantity = 2
                    ElseIf SashLength < 51.44 Then
                        PartQuantity = 3
                    ElseIf SashLength < 67.44 Then
                        PartQuantity = 4
                    Else
                        PartQuantity = 5
                    End If
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Keeper", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Keeper")
                    ' Keepers here also join the "Sash Lock & Keeper" group, which the first
                    ' casement block does not do.
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name 2", "Sash Lock & Keeper")


                    ' Egress hardware forces the operator track even on units narrower than 23.5.
                    If EgressHardware = "Yes" Or SashWidth >= 23.5 Then
                        '//PART ID:=             Operator Track
                        PartID = "Hdwr Operator Track"
                        If CoastalHardware = "Yes" Then
                            PartID += " - Coastal"
                        End If

                        PartQuantity = 1
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Operator Track", "-", "-", "-")
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Operator Track")
                    End If

                    ' Side flip for the bracket and the window opening device, as in the first
                    ' casement block.
                    Dim strTempHandleSideChoice As Object = Hinging
                    'First set the Stud Bracket Flipper variable
                    '//PART ID:=             Stud Bracket
                    If Hinging = "L" Then
                        strTempHandleSideChoice = "R"
                    ElseIf Hinging = "R" Then
                        strTempHandleSideChoice = "L"
                    End If
                    ' For example "Hdwr Stud Bracket L" when Hinging is "R".
                    PartID = "Hdwr Stud Bracket " & strTempHandleSideChoice
                    If CoastalHardware = "Yes" Then
                        PartID += " - Coastal"
                    End If
                    '//PART DESC:=          Stud Bracket
                    PartQuantity = 1
                    ' Registered with Part Type "Bracket" here.
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Bracket", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Stud Bracket")

                    ' Limiter on the casement sash, shipped loose with a fixed "Yes".
                    If strSashLimiter.Contains("Yes") Or ComponentPart = "Sash Limiter" Then
                        'Windquest ONLY!!!
                        '//PART ID:=            Sash Limiter
                        'NOTE This Sash Limiter Question eventually will be moved to the 'Hardware-Accessories' Question Tab as that is where it really belongs. In the meantime, catch it in both places.
                        PartID = "Hdwr Sash Limiter"
                        PartQuantity = 1
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Sash Limiter", "-", "-", "-")
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Sash Limiter")
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Ship Loose Sash Limiter", "Yes")
                    End If

                    '****************************** Add Window Opening Control Device ******************************
                    If WindowOpeningControlDevice = "Yes, Sent Loose" Or ComponentPart = "Window Opening Control Device" Then
                        ' The window opening device takes the flipped side, matching the stud
                        ' bracket.
                        PartID = "Hdwr Window Opening Control Device " & strTempHandleSideChoice
                        PartQuantity = 1
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Window Opening Control Device", "-", "-", "-")
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Window Opening Control Device")
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Loose Window Opening Control Device", "Yes")
                    End If

                ElseIf SashOB.Name = "Frame" Then
                    ' This series has only two operator models: below a width of 23.5 "Dyad",
                    ' otherwise "DualArm"; IsFenTechUnit does not change the choice.
                    Dim OperatorModel As String = "-"
                    If SashWidth < 23.5 Then
                        OperatorModel = "Dyad"
                    Else
                        OperatorModel = "DualArm"
                    End If
                    ' For example "Hdwr Operator R DualArm" for a 30 inch right-hinged unit.
                    PartID = "Hdwr Operator " & Hinging & " " & OperatorModel
                    PartQuantity = 1
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Operator", "Part Model", OperatorModel, "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Operator")

                    '//PART ID:=             Operator Gasket
                    PartID = "Hdwr Operator Gasket"
                    PartQuantity = 1
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Operator Gasket", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Operator Gasket")

                    '//PART ID:=             Support Plate
                    PartID = "Hdwr Support Plate"
                    ' Registered as Part Type "Bracket" with component name "Support Bracket" in
                    ' this series.
                    PartQuantity = 1
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Bracket", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Support Bracket")

                    'First set the Stud Bracket Flipper variable
                    '//PART ID:=             Handle Right
                    Dim strTempHandleSideChoice As Object = Hinging
                    ' Handle side flips only for the Dyad operator, as in the first casement
                    ' frame.
                    If Hinging = "L" And OperatorModel = "Dyad" Then
                        strTempHandleSideChoice = "R"
                    ElseIf Hinging = "R" And OperatorModel = "Dyad" Then
                        strTempHandleSideChoice = "L"
                    End If

                    If WithHardware <> "No" Then
                        ' This series uses "Hdwr Handle/Cover" in place of the folding handle ID.
                        PartID = "Hdwr Handle/Cover " & strTempHandleSideChoice & " " & FirstBackEnd
                        PartQuantity = 1
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Handle", "-", "-", "-")
                        Dim HardwareInstruction = New MultilevelBomInstruction("Loose Crank Handle", CrankHandleLoose)
                        SashOB.Parts(SashOB.Parts.Count - 1).Instructions.Add(HardwareInstruction)
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Handle with Cover")
                    End If

                    '//PART ID:=             Crank 6"
                    PartID = "Hdwr Construction Handle"
                    ' One construction handle on every frame in this block.
                    PartQuantity = 1
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Handle", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Construction Handle")

                    ' The lock handle is gated by With Hardware again, like the handle above.
                    If WithHardware <> "No" Then
                        '//PART ID:=             Lock Handle
                        PartID = "Hdwr Lock Handle/Housing " & FirstBackEnd
                        PartQuantity = 1
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Lock", "-", "-", "-")
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Multi-Point Lock")
                    End If

                    ' A tie bar from a height of 17 upward, looked up against the unit height with
                    ' no short-side case.
                    If SashLength >= 17 Then
                        PartID = "Hdwr Tie Bar"
                        PartQuantity = 1
                        strCheckPart2 = "0"
                        TieBarLength = 999

                        TieBarGroupID = "218"
                        ' Same group "218" query as the first casement tie bar, keyed by this
                        ' series' strTempNumber.
                        strBOM = "SELECT AttrValue, Attr3 FROM Attributes WHERE GroupID = " & TieBarGroupID & " AND Attr1 = '" & strTempNumber.Replace("'", "''") & "' AND Attr2 = '" & PartID & "'"
                        dsLookups = Nothing

                        'Loop through each element in the FrameWidth Column in the attributes table stored in the dataset
                        FillAttributeDataset(strBOM, dsLookups)
                        ' Shortest stocked length not below the height: rows 20, 32 and 44 with a
                        ' 30 inch unit give 32; no qualifying row leaves 999.
                        For Each Row As DataRow In dsLookups.Rows
                            If Row IsNot Nothing Then
                                ParseString = CStr(Row.Item("Attr3"))
                                If CSng(ParseString) >= SashLength And CSng(ParseString) < TieBarLength Then
                                    TieBarLength = CSng(ParseString)
                                End If
                            End If
                        Next

                        ' The chosen length becomes text and then the cut length of the tie bar.
                        strCheckPart2 = CStr(TieBarLength)

                        'Set line variables for Part Cut Length Instruction
                        CuttingLength = strCheckPart2

                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Tie Bar", "-", "-", "-")
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Tie Bar")

                        ' Reset so the guides below are added with "-" as their cut length.
                        CuttingLength = "-"

                    End If

                    PartID = "Hdwr Tie Bar Guide"
                    ' Guide count: below 35.44 two, below 51.44 three, below 67.44 four, otherwise
                    ' five; a 40 inch unit gets 3.
                    If SashLength < 35.44 Then
                        PartQuantity = 2
                    ElseIf SashLength < 51.44 Then
                        PartQuantity = 3
                    ElseIf SashLength < 67.44 Then
                        PartQuantity = 4
                    Else
                        PartQuantity = 5
                    End If
                    ' Guides in this block are added with every pair slot set to "-", so no Part
                    ' Type is recorded.
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "-", "-", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Tie Bar Guide")

                    ' Hinge tracks only for units that are not IsFenTechUnit, matching the sash
                    ' arms.
                    If Not IsFenTechUnit Then
                        '//PART ID:=             Single Arm - 13"
                        PartID = "Hdwr Hinge Track LL 13"
                        PartModel = "13"
                        PartQuantity = 1
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Hinge Track 1", "Part Model", PartModel, "-")
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Hinge Track Pair")

                        '//PART ID:=             Double Arm Sliding - 13"
                        PartID = "Hdwr Hinge Track UL 13"
                        PartModel = "13"
                        PartQuantity = 1
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Hinge Track 2", "Part Model", PartModel, "-")
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Hinge Track Pair")
                    End If

                    ' ADA handle or cover for single-component orders, as in the first casement
                    ' frame.
                    If ComponentPart = "ADA Handle" Then
                        '//PART ID:=             Cam Handle
                        PartID = "Hdwr ADA Handle " & FirstBackEnd
                        PartQuantity = 1
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Handle", "-", "-", "-")
                        Dim AdaInstruction = New MultilevelBomInstruction("Loose Crank Handle", CrankHandleLoose)
                        SashOB.Parts(SashOB.Parts.Count - 1).Instructions.Add(AdaInstruction)
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "ADA Handle")
                    ElseIf ComponentPart = "ADA Cover" Then
                        '//PART ID:=             Cam Cover
                        PartID = "Hdwr ADA Cover " & FirstBackEnd
                        PartQuantity = 1
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Handle", "-", "-", "-")
                        Dim AdaInstruction = New MultilevelBomInstruction("Loose Crank Handle", CrankHandleLoose)
                        SashOB.Parts(SashOB.Parts.Count - 1).Instructions.Add(AdaInstruction)
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "ADA Cover")
                    End If

                End If
            Next

        End If


        'Windquest CASEMENT SNUBBERS
        If strSeriesName = "Windquest Series" And strProductType = "Casement" And Hinging <> "S" Then
            ' Snubber block for second-series casements; it has no With Hardware test, so snubbers
            ' are added even when hardware is declined.
            For Each SashOB As MultilevelBom In oMLB
                If SashOB.Name = "Sash" Then
                    ' The child's own name goes into the ID, giving "Hdwr Snubber Sash " or "Hdwr
                    ' Snubber Frame " followed by the exterior color.
                    PartID = "Hdwr Snubber " & SashOB.Name & " " & ExteriorColor
                    ' Snubber strip cut from height minus 4: a 40 inch unit gives 36.
                    Dim sngCutLength As Single = SashLength - 4
                    ' 183 is the stock length used to turn the cut into a share of one piece.
                    Dim sngPartLength As Single = 183
                    PartQuantity = 1
                    ' Share of stock consumed: 36 × 1 / 183 ≈ 0.197 for a 40 inch unit.
                    Dim sngPartNewCalcValue As Single = sngCutLength * PartQuantity / sngPartLength
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Snubber", "Color", ExteriorColor, "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Snubber")
                    ' Cut and stock lengths are recorded as text instructions next to the computed
                    ' value.
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Cut Length", CStr(sngCutLength))
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Part Length", CStr(sngPartLength))
                    ' Value is overwritten after the add, so the part carries the stock share
                    ' rather than whatever AddPartandInstructions set.
                    SashOB.Parts(SashOB.Parts.Count - 1).Value = sngPartNewCalcValue
                ElseIf SashOB.Name = "Frame" Then

                    PartID = "Hdwr Snubber " & SashOB.Name & " " & ExteriorColor

                    ' The frame strip is cut from height minus 2.3125: a 40 inch unit gives
                    ' 37.6875, a share of about 0.206.
                    Dim sngCutLength As Single = SashLength - 2.3125
                    Dim sngPartLength As Single = 183
                    PartQuantity = 1
                    Dim sngPartNewCalcValue As Single = sngCutLength * PartQuantity / sngPartLength

                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Snubber", "Color", ExteriorColor, "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Snubber")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Cut Length", CStr(sngCutLength))
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Part Length", CStr(sngPartLength))

                    SashOB.Parts(SashOB.Parts.Count - 1).Value = sngPartNewCalcValue
                End If
            Next
        End If

        'Windquest AWNING AMESBURY HARDWARE QUESTIONS
        If strSeriesName = "Windquest Series" And strProductType = "Awning" And Hinging <> "S" And WithHardware <> "No" Then
            'Now we want to add ALL of the Parts to the Awning Windquest ProductTree
            For Each SashOB As MultilevelBom In oMLB
                ' Second-series awning: the sash gets hinge arms, left and right keepers and the
                ' operator track; the frame gets operator, gasket, plates, handles, tracks,
                ' multi-point lock, tie bars, guides and ADA parts.
                If SashOB.Name = "Sash" Then
                    '//PART ID:=             Conventional Arm
                    Dim HingeArmModel As String = "-"

                    ' Arm model from height in this series: below 21 gives "14", below 25 "18",
                    ' otherwise "22"; there is no "13" size. A 23 inch unit gets "18".
                    If SashLength < 21 Then
                        HingeArmModel = "14"
                    ElseIf SashLength < 25 Then
                        HingeArmModel = "18"
                    ElseIf SashLength >= 25 Then
                        HingeArmModel = "22"
                    End If

                    ' For example "Hdwr Hinge Arm 22 LH - Coastal".
                    PartID = "Hdwr Hinge Arm " & HingeArmModel & " LH"
                    If CoastalHardware = "Yes" Then
                        PartID += " - Coastal"
                    End If
                    PartQuantity = 1
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Hinge Arm 1", "Part Model", HingeArmModel, "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Hinge Arm")

                    '//PART ID:=             Conventional Arm
                    PartID = "Hdwr Hinge Arm " & HingeArmModel & " RH"
                    If CoastalHardware = "Yes" Then
                        PartID += " - Coastal"
                    End If
                    PartQuantity = 1
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Hinge Arm 2", "Part Model", HingeArmModel, "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Hinge Arm")

                    '//PART ID:=             Keeper
                    PartID = "Hdwr Keeper"
                    ' Count from height: below 19.44 one, below 35.44 two, otherwise three. The
                    ' next line replaces "Hdwr Keeper" with the side-specific ID, and this count
                    ' is applied to both the left and right keeper, so a 30 inch unit gets 2 of
                    ' each.
                    If SashLength < 19.44 Then
                        PartQuantity = 1
                    ElseIf SashLength < 35.44 Then
                        PartQuantity = 2
                    Else
                        PartQuantity = 3
                    End If

                    '//PART ID:=             Keeper L
                    PartID = "Hdwr Keeper L"
                    ' Left keepers join the "Sash Lock & Keeper" group.
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Keeper", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Keeper")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name 2", "Sash Lock & Keeper")

                    '//PART ID:=             Keeper R
                    PartID = "Hdwr Keeper R"
                    ' Right keepers use the same count and group.
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Keeper", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Keeper")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name 2", "Sash Lock & Keeper")

                    '//PART ID:=             Operator Track
                    PartID = "Hdwr Operator Track"
                    If CoastalHardware = "Yes" Then
                        PartID += " - Coastal"
                    End If
                    PartQuantity = 1
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Operator Track", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Operator Track")

                ElseIf SashOB.Name = "Frame" Then

                    '//PART ID:=             Operator
                    PartID = "Hdwr Operator"
                    ' Awning operator without side or model in the ID.
                    PartQuantity = 1
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Operator", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Operator")

                    '//PART ID:=             Operator Gasket
                    PartID = "Hdwr Operator Gasket"
                    PartQuantity = 1
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Operator Gasket", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Operator Gasket")

                    '//PART ID:=             Support Plate
                    PartID = "Hdwr Support Plate"
                    ' Two plates, registered as "Bracket" with component name "Support Bracket".
                    PartQuantity = 2
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Bracket", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Support Bracket")

                    '//PART ID:=             Folding Handle with Cover - Left Hand Awning
                    PartID = "Hdwr Folding Handle/Cover LH " & FirstBackEnd
                    ' Left-hand folding handle in the hardware color, with no With Hardware test
                    ' inside the block.
                    PartQuantity = 1
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Handle", "-", "-", "-")
                    Dim HardwareInstruction = New MultilevelBomInstruction("Loose Crank Handle", CrankHandleLoose)
                    SashOB.Parts(SashOB.Parts.Count - 1).Instructions.Add(HardwareInstruction)
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Folding Handle with Cover")

                    '//PART ID:=             Crank 6"
                    PartID = "Hdwr Construction Handle"
                    ' One construction handle on the frame.
                    PartQuantity = 1
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Handle", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Construction Handle")

                    '//PART ID:=             Hinge Track Assmbly - Left Hand Awning
                    Dim HingeTrackModel As String = "-"
                    ' Track model uses the same three bands as the arms; keep them in step.
                    If SashLength < 21 Then
                        HingeTrackModel = "14"
                    ElseIf SashLength < 25 Then
                        HingeTrackModel = "18"
                    ElseIf SashLength >= 25 Then
                        HingeTrackModel = "22"
                    End If

                    '//PART ID:=             Hinge Track LH
                    PartID = "Hdwr Hinge Track " & HingeTrackModel & " LH"
                    If CoastalHardware = "Yes" Then
                        PartID += " - Coastal"
                    End If
                    PartQuantity = 1
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Hinge Track 1", "Part Model", HingeTrackModel, "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Hinge Track")

                    '//PART ID:=             Hinge Track RH
                    PartID = "Hdwr Hinge Track " & HingeTrackModel & " RH"
                    If CoastalHardware = "Yes" Then
                        PartID += " - Coastal"
                    End If
                    PartQuantity = 1
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Hinge Track 2", "Part Model", HingeTrackModel, "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Hinge Track")

                    '//PART ID:=             Multi-Point Lock Handle
                    PartID = "Hdwr Mpt Lock Handle " & FirstBackEnd
                    ' This series always uses the two multi-point lock handles here;
                    ' AwningMultiPointHardware is not consulted.
                    PartQuantity = 2
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Lock", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Multi-Point Lock")

                    ' From a height of 17 upward, two tie bars share one looked-up cut length.
                    If SashLength >= 17 Then
                        PartID = "Hdwr Tie Bar"
                        PartQuantity = 2
                        strCheckPart2 = "0"
                        TieBarLength = 999

                        TieBarGroupID = "218"
                        ' Same group "218" query as the casement tie bars.
                        strBOM = "SELECT AttrValue, Attr3 FROM Attributes WHERE GroupID = " & TieBarGroupID & " AND Attr1 = '" & strTempNumber.Replace("'", "''") & "' AND Attr2 = '" & PartID & "'"
                        dsLookups = Nothing

                        'Loop through each element in the FrameWidth Column in the attributes table stored in the dataset
                        FillAttributeDataset(strBOM, dsLookups)
                        ' Picks the shortest qualifying stocked length; with no qualifying row the
                        ' cut length becomes "999".
                        For Each Row As DataRow In dsLookups.Rows
                            If Row IsNot Nothing Then
                                ParseString = CStr(Row.Item("Attr3"))
                                If CSng(ParseString) >= SashLength And CSng(ParseString) < TieBarLength Then
                                    TieBarLength = CSng(ParseString)
                                End If
                            End If
                        Next

                        strCheckPart2 = CStr(TieBarLength)

                        'Set line variables for Part Cut Length Instruction
                        CuttingLength = strCheckPart2

                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Tie Bar", "-", "-", "-")
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Tie Bar")

                        ' Reset so the guides and ADA parts below get "-".
                        CuttingLength = "-"
                    End If

                    PartID = "Hdwr Tie Bar Guide"
                    ' Four guides, fixed, regardless of height.
                    PartQuantity = 4
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Tie Bar Guide", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Tie Bar Guide")

                    ' ADA handle or left cover for component orders, matching the first awning
                    ' block's names.
                    If ComponentPart = "ADA Handle" Then
                        '//PART ID:=             Cam Handle
                        PartID = "Hdwr ADA Handle " & FirstBackEnd
                        PartQuantity = 1
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Handle", "-", "-", "-")
                        Dim AdaInstruction = New MultilevelBomInstruction("Loose Crank Handle", CrankHandleLoose)
                        SashOB.Parts(SashOB.Parts.Count - 1).Instructions.Add(AdaInstruction)
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "ADA Handle")
                    ElseIf ComponentPart = "ADA Cover Left" Then
                        '//PART ID:=             Cam Cover
                        PartID = "Hdwr ADA Cover " & FirstBackEnd
                        PartQuantity = 1
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Handle", "-", "-", "-")
                        Dim AdaInstruction = New MultilevelBomInstruction("Loose Crank Handle", CrankHandleLoose)
                        SashOB.Parts(SashOB.Parts.Count - 1).Instructions.Add(AdaInstruction)
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "ADA Cover Left")
                    End If

                End If
            Next
        End If


        'Windquest AWNING SNUBBERS
        If strSeriesName = "Windquest Series" And strProductType = "Awning" And Hinging <> "S" Then
            ' Awning snubbers for the second series; like the casement version, this block ignores
            ' With Hardware.
            For Each SashOB As MultilevelBom In oMLB
                If SashOB.Name = "Sash" Then

                    PartID = "Hdwr Snubber " & SashOB.Name & " " & ExteriorColor

                    ' Awning snubbers run along the width: a 30 inch wide unit cuts 26, a stock
                    ' share of 26 / 183 ≈ 0.142.
                    Dim sngCutLength As Single = SashWidth - 4
                    Dim sngPartLength As Single = 183
                    PartQuantity = 1
                    Dim sngPartNewCalcValue As Single = sngCutLength * PartQuantity / sngPartLength

                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Snubber", "Color", ExteriorColor, "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Snubber")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Cut Length", CStr(sngCutLength))
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Part Length", CStr(sngPartLength))
                    ' Overwrites the part's Value with the stock share after the add.
                    SashOB.Parts(SashOB.Parts.Count - 1).Value = sngPartNewCalcValue

                ElseIf SashOB.Name = "Frame" Then
                    PartID = "Hdwr Snubber " & SashOB.Name & " " & ExteriorColor

                    ' The frame strip is the width minus 2.3125: 30 gives 27.6875, a share of
                    ' about 0.151.
                    Dim sngCutLength As Single = SashWidth - 2.3125
                    Dim sngPartLength As Single = 183
                    PartQuantity = 1
                    Dim sngPartNewCalcValue As Single = sngCutLength * PartQuantity / sngPartLength

                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Snubber", "Color", ExteriorColor, "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Snubber")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Cut Length", CStr(sngCutLength))
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Part Length", CStr(sngPartLength))
                    SashOB.Parts(SashOB.Parts.Count - 1).Value = sngPartNewCalcValue
                End If
            Next
        End If

        ' Second-series double hung: latch and pivot-pin groups come from the SashHardware text;
        ' the bottom sash carries locks, the top sash keepers, and the frame receptacles, limiter
        ' and nite latches. No hinging or With Hardware test applies.
        If strSeriesName = "Windquest Series" And strProductType = "DoubleHung" Then
            'Now we want to add ALL of the Parts to the Windquest DoubleHung
            For Each SashOB As MultilevelBom In oMLB
                If SashOB.Name = "Sash - Bottom" Then

                    '//PART ID:=             Lock
                    If SashHardware.Contains("PRO-Latch") Then
                        ' The lock group is chosen from the latch name found in SashHardware; an
                        ' empty answer falls back to the same group as the second latch name, and
                        ' an answer that matches none of these leaves GroupID unchanged.
                        GroupID = "PRO-Latch"
                    ElseIf SashHardware.Contains("TRU-Latch") Then
                        GroupID = "Cover TRU-Latch"
                    ElseIf SashHardware = "" Then
                        GroupID = "Cover TRU-Latch"
                    End If
                    ' For example "Hdwr Sash Lock " plus the group, a space and the hardware
                    ' color.
                    PartID = "Hdwr Sash Lock " & GroupID & " " & FirstBackEnd
                    ' Below a width of 29.5 one lock, otherwise two.
                    If SashWidth < 29.5 Then
                        PartQuantity = 1
                    Else
                        PartQuantity = 2
                    End If
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Lock", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Sash Lock")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name 2", "Sash Lock & Keeper")

                    ' For the second latch name or an empty answer a separate locking mechanism is
                    ' added, with the count carried over from the lock above.
                    If SashHardware.Contains("TRU-Latch") Or SashHardware = "" Then

                        PartID = "Hdwr Sash Locking Mechanism TRU-Latch"
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Lock", "-", "-", "-")
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Sash Lock")
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name 2", "Sash Lock & Keeper")

                    End If

                    If SashHardware.Contains("Unique Pivot Pin") Then
                        ' Pivot-pin group from SashHardware: either of the two pin names found, or
                        ' an empty answer falling back to the second; other text keeps the earlier
                        ' GroupID.
                        GroupID = "Unique Pivot Pin"
                    ElseIf SashHardware.Contains("Amesbury Pivot Pin") Then
                        GroupID = "Amesbury Pivot Pin"
                    ElseIf SashHardware = "" Then
                        GroupID = "Amesbury Pivot Pin"
                    End If
                    ' GroupID now holds the pin name, so the ID is "Hdwr " plus that name.
                    PartID = "Hdwr " & GroupID
                    PartQuantity = 2
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Pivot Pin", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Pivot Pin")

                    '//PART ID:=             Tilt Latch
                    PartID = "Hdwr Tilt Latch " & FirstBackEnd
                    ' A single tilt latch ID with a count of 2, where the first series adds
                    ' separate left and right parts.
                    PartQuantity = 2
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Tilt Latch", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Tilt Latch")

                ElseIf SashOB.Name = "Sash - Top" Then
                    '//PART ID:=             Keeper
                    If SashHardware.Contains("PRO-Latch") Then
                        ' Keeper group mirrors the lock group, except that the second latch group
                        ' has no "Cover " prefix on the keeper side.
                        GroupID = "PRO-Latch"
                    ElseIf SashHardware.Contains("TRU-Latch") Then
                        GroupID = "TRU-Latch"
                    ElseIf SashHardware = "" Then
                        GroupID = "TRU-Latch"
                    End If
                    PartID = "Hdwr Sash Keeper " & GroupID & " " & FirstBackEnd
                    ' Keeper count uses the same 29.5 width rule as the locks.
                    If SashWidth < 29.5 Then
                        PartQuantity = 1
                    Else
                        PartQuantity = 2
                    End If
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Keeper", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Sash Keeper")

                    ' Same pivot-pin selection as on the bottom sash.
                    If SashHardware.Contains("Unique Pivot Pin") Then
                        GroupID = "Unique Pivot Pin"
                    ElseIf SashHardware.Contains("Amesbury Pivot Pin") Then
                        GroupID = "Amesbury Pivot Pin"
                    ElseIf SashHardware = "" Then
                        GroupID = "Amesbury Pivot Pin"
                    End If
                    PartID = "Hdwr " & GroupID
                    PartQuantity = 2
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Pivot Pin", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Pivot Pin")

                    '//PART ID:=             Tilt Latch
                    PartID = "Hdwr Tilt Latch " & FirstBackEnd
                    PartQuantity = 2
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Tilt Latch", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Tilt Latch")

                ElseIf SashOB.Name = "Frame" Then
                    '//PART ID:=             Receptacle
                    PartID = "Hdwr Receptacle " & FirstBackEnd
                    ' Four receptacles in the hardware color, with no component name instruction
                    ' after them.
                    PartQuantity = 4
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Receptacle", "-", "-", "-")

                    ' The limiter here carries a computed cut length instead of a " Black"
                    ' description.
                    If strSashLimiter.Contains("Yes") Then
                        '//PART ID:=            Sash Limiter
                        'NOTE This Sash Limiter Question eventually will be moved to the 'Hardware-Accessories' Question Tab as that is where it really belongs. In the meantime, catch it in both places.
                        PartID = "Hdwr Sash Limiter " & FirstBackEnd
                        PartQuantity = 2
                        ' Cut length is half of (height + 0.5) minus 7.75: a 60 inch unit gives
                        ' 30.25 − 7.75 = 22.5.
                        Dim sngCutLength As Single = (SourceWindow.Height + 0.5) / 2 - 7.75
                        Dim sngPartLength As Single = 183
                        ' Stock share for the pair: 22.5 × 2 / 183 ≈ 0.246.
                        Dim sngPartNewCalcValue As Single = sngCutLength * PartQuantity / sngPartLength
                        ' Color and the numeric cut length travel as pairs; the last argument is
                        ' "Sash Limiter" instead of "-".
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Color", FirstBackEnd, "Cut Length", CStr(sngCutLength), "Sash Limiter")
                        ' Value is set from the stock share after the add, before the component
                        ' name.
                        SashOB.Parts(SashOB.Parts.Count - 1).Value = sngPartNewCalcValue
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Sash Limiter")
                    End If

                    ' Left and right nite latches are added by two separate tests with the same
                    ' condition, each as one loose part.
                    If NiteLatch = "Yes" Or ComponentPart = "Nite Latch" Then
                        '//PART ID:=           Nite Latch
                        PartID = "Hdwr Nite Latch LH " & FirstBackEnd
                        PartQuantity = 1
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Color", FirstBackEnd, "Loose Left Nite Latch", "Yes", "-")
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Nite Latch")
                    End If
                    ' Right-hand latch under the same condition, flagged "Loose Right Nite Latch".
                    If NiteLatch = "Yes" Or ComponentPart = "Nite Latch" Then
                        '//PART ID:=           Nite Latch
                        PartID = "Hdwr Nite Latch RH " & FirstBackEnd
                        PartQuantity = 1
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Color", FirstBackEnd, "Loose Right Nite Latch", "Yes", "-")
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Nite Latch")
                    End If

                End If
            Next
        End If

        'SINGLE HUNG !!!
        If strSeriesName = "Windquest Series" And strProductType = "SingleHung" Then
            'Now we want to add ALL of the Parts to the Windquest SingleHung
            For Each SashOB As MultilevelBom In oMLB
                ' Second-series single hung: the bottom sash carries locks, locking mechanism,
                ' pivot pins and tilt latches; the frame carries rail connectors, receptacles,
                ' keepers, limiter and nite latches.
                If SashOB.Name = "Sash - Bottom" Then
                    '//PART ID:=             Lock
                    If SashHardware.Contains("PRO-Latch") Then
                        ' Same lock group choice as the double hung bottom sash.
                        GroupID = "PRO-Latch"
                    ElseIf SashHardware.Contains("TRU-Latch") Then
                        GroupID = "Cover TRU-Latch"
                    ElseIf SashHardware = "" Then
                        GroupID = "Cover TRU-Latch"
                    End If
                    PartID = "Hdwr Sash Lock " & GroupID & " " & FirstBackEnd
                    ' Below a width of 29.5 one lock, otherwise two.
                    If SashWidth < 29.5 Then
                        PartQuantity = 1
                    Else
                        PartQuantity = 2
                    End If
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Lock", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Sash Lock")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name 2", "Sash Lock & Keeper")

                    ' The locking mechanism reuses the lock count, as in the double hung.
                    If SashHardware.Contains("TRU-Latch") Or SashHardware = "" Then

                        PartID = "Hdwr Sash Locking Mechanism TRU-Latch"
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Lock", "-", "-", "-")
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Sash Lock")
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name 2", "Sash Lock & Keeper")

                    End If

                    If SashHardware.Contains("Unique Pivot Pin") Then
                        GroupID = "Unique Pivot Pin"
                    ElseIf SashHardware.Contains("Amesbury Pivot Pin") Then
                        GroupID = "Amesbury Pivot Pin"
                    ElseIf SashHardware = "" Then
                        GroupID = "Amesbury Pivot Pin"
                    End If
                    PartID = "Hdwr " & GroupID
                    PartQuantity = 2
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Pivot Pin", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Pivot Pin")

                    '//PART ID:=             Tilt Latch
                    PartID = "Hdwr Tilt Latch " & FirstBackEnd
                    PartQuantity = 2
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Tilt Latch", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Tilt Latch")
                    ' A second component name pairs the tilt latches with the receptacles on the
                    ' frame.
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name 2", "Tilt Latch with Receptacle")

                End If

                If SashOB.Name = "Frame" Then
                    '//PART ID:=            Rail Connector
                    PartID = "Rail Connector"
                    ' Two rail connectors; this ID has no "Hdwr " prefix.
                    PartQuantity = 2
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Rail Connector", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Rail Connector")

                    '//PART ID:=             Receptacle
                    PartID = "Hdwr Receptacle " & FirstBackEnd
                    ' Two receptacles in the hardware color.
                    PartQuantity = 2
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Receptacle", "-", "-", "-")

                    'making sure that the sash keeper is listed in the product categories for the frame.
                    If SashHardware.Contains("PRO-Latch") Then
                        ' Keeper group mirrors the double hung keeper choice, without the "Cover "
                        ' prefix.
                        GroupID = "PRO-Latch"
                    ElseIf SashHardware.Contains("TRU-Latch") Then
                        GroupID = "TRU-Latch"
                    ElseIf SashHardware = "" Then
                        GroupID = "TRU-Latch"
                    End If
                    PartID = "Hdwr Sash Keeper " & GroupID & " " & FirstBackEnd
                    ' Keeper count matches the lock count so each lock has a keeper.
                    If SashWidth < 29.5 Then
                        PartQuantity = 1
                    Else
                        PartQuantity = 2
                    End If
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Keeper", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Sash Keeper")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name 2", "Sash Lock & Keeper")

                    If strSashLimiter.Contains("Yes") Then
                        '//PART ID:=            Sash Limiter
                        'NOTE This Sash Limiter Question eventually will be moved to the 'Hardware-Accessories' Question Tab as that is where it really belongs. In the meantime, catch it in both places.
                        PartID = "Hdwr Sash Limiter " & ExteriorColor
                        ' Two limiters in the exterior color.
                        PartQuantity = 2
                        ' Half of (height + 0.5) minus 8.375: a 60 inch unit gives 30.25 − 8.375 =
                        ' 21.875.
                        Dim sngCutLength As Single = (SourceWindow.Height + 0.5) / 2 - 8.375
                        ' Cut length converted to a fraction rounded up to the 1/64 inch step
                        ' given by 0.015625F, with an inch mark appended.
                        Dim strCutLengthFractional As String = GeneralMath.ConvertDecimalToFraction(sngCutLength, 0.015625F, GeneralMath.RoundDirection.Up) & """"
                        Dim sngPartLength As Single = 183
                        ' Stock share for the pair: 21.875 × 2 / 183 ≈ 0.239.
                        Dim sngPartNewCalcValue As Single = sngCutLength * PartQuantity / sngPartLength
                        ' The fractional-inch instruction is built now but only appended after the
                        ' part exists.
                        Dim oInstruction = New MultilevelBomInstruction("Cut Length (Fractional Inches)", strCutLengthFractional)
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Color", ExteriorColor, "Cut Length", CStr(sngCutLength), "Sash Limiter")
                        SashOB.Parts(SashOB.Parts.Count - 1).Value = sngPartNewCalcValue
                        ' Appended after Value is set and before the component name.
                        SashOB.Parts(SashOB.Parts.Count - 1).Instructions.Add(oInstruction)
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Sash Limiter")
                    End If

                    ' Left and right nite latches as in the double hung frame.
                    If NiteLatch = "Yes" Or ComponentPart = "Nite Latch" Then
                        '//PART ID:=           Nite Latch
                        PartID = "Hdwr Nite Latch LH " & FirstBackEnd
                        PartQuantity = 1
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Color", FirstBackEnd, "Loose Left Nite Latch", "Yes", "-")
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Nite Latch")
                    End If
                    If NiteLatch = "Yes" Or ComponentPart = "Nite Latch" Then
                        '//PART ID:=           Nite Latch
                        PartID = "Hdwr Nite Latch RH " & FirstBackEnd
                        PartQuantity = 1
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Color", FirstBackEnd, "Loose Right Nite Latch", "Yes", "-")
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Nite Latch")
                    End If
                End If
            Next
        End If

        'SINGLE SLIDER !!!
        If strSeriesName = "Windquest Series" And strProductType = "SingleSlider" Then
            'Now we want to add ALL of the Parts to the Windquest SingleSlider
            For Each SashOB As MultilevelBom In oMLB
                'Compare with same section in 'Frame2.vb'!
                If (SashOB.Name = "Sash - Left" And ReverseOperation = "No") Or (SashOB.Name = "Sash - Right" And ReverseOperation = "Yes") Then
                    '//PART ID:=             Lock
                    If SashHardware.Contains("PRO-Latch") Then
                        ' Lock group rule shared with the second-series hung sashes.
                        GroupID = "PRO-Latch"
                    ElseIf SashHardware.Contains("TRU-Latch") Then
                        GroupID = "Cover TRU-Latch"
                    ElseIf SashHardware = "" Then
                        GroupID = "Cover TRU-Latch"
                    End If
                    PartID = "Hdwr Sash Lock " & GroupID & " " & FirstBackEnd
                    ' The single slider lock count uses height: below 29.5 one, otherwise two.
                    If SashLength < 29.5 Then
                        PartQuantity = 1
                    Else
                        PartQuantity = 2
                    End If
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Lock", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Sash Lock")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name 2", "Sash Lock & Keeper")

                    ' Locking mechanism for the second latch name or an empty answer, count
                    ' carried from the lock.
                    If SashHardware.Contains("TRU-Latch") Or SashHardware = "" Then

                        PartID = "Hdwr Sash Locking Mechanism TRU-Latch"
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Lock", "-", "-", "-")
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Sash Lock")
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name 2", "Sash Lock & Keeper")

                    End If

                    '//PART ID:=             Sash Roller
                    PartID = "Hdwr Sash Roller Lo"
                    ' Two "Lo" rollers on the moving sash.
                    PartQuantity = 2
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Sash Roller", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Sash Roller")

                    'There is no keeper for the bottom pass of the Single Slider

                    '//PART ID:=             Tilt Latch
                    PartID = "Hdwr Tilt Latch " & FirstBackEnd
                    ' Two tilt latches on the moving sash.
                    PartQuantity = 2
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Tilt Latch", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Tilt Latch")

                End If

                If SashOB.Name = "Frame" Then
                    ' Keepers are placed on the frame with the keeper-side group names.
                    If SashHardware.Contains("PRO-Latch") Then
                        GroupID = "PRO-Latch"
                    ElseIf SashHardware.Contains("TRU-Latch") Then
                        GroupID = "TRU-Latch"
                    ElseIf SashHardware = "" Then
                        GroupID = "TRU-Latch"
                    End If
                    PartID = "Hdwr Sash Keeper " & GroupID & " " & FirstBackEnd
                    ' Keeper count follows the same 29.5 height rule as the lock.
                    If SashLength < 29.5 Then
                        PartQuantity = 1
                    Else
                        PartQuantity = 2
                    End If
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Keeper", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Sash Keeper")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name 2", "Sash Lock & Keeper")
                    '//PART ID:=             Screen Support
                    PartID = "Hdwr Screen Support"
                    ' One screen support on the frame.
                    PartQuantity = 1
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Screen Support", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Screen Support")

                    '//PART ID:=             Rail Connector
                    PartID = "Rail Connector"
                    ' Two rail connectors, again without the "Hdwr " prefix.
                    PartQuantity = 2
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Rail Connector", "-", "-", "-")
                    AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Rail Connector")

                    '//PART ID:=             Receptacle
                    PartID = "Hdwr Receptacle " & FirstBackEnd
                    ' Two receptacles in the hardware color.
                    PartQuantity = 2
                    AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Receptacle", "-", "-", "-")

                    ' A "Frame Only" unit adds two more receptacles in the exterior color, four in
                    ' all.
                    If ProductType = "Frame Only" Then
                        '//PART ID:=             Frame only in single slider with receptor on left and also on the right
                        PartID = "Hdwr Receptacle " & ExteriorColor
                        PartQuantity = 2
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Receptacle", "-", "-", "-")
                    End If


                    ' And binds tighter than Or: the left latch needs Nite Latch "Yes" with
                    ' ReverseOperation "Yes", or a nite latch component order.
                    If NiteLatch = "Yes" And ReverseOperation = "Yes" Or ComponentPart = "Nite Latch" Then
                        '//PART ID:=           Nite Latch  is a fall protection part!  Left pull side so the slider slides "left"
                        PartID = "Hdwr Nite Latch LH " & FirstBackEnd
                        PartQuantity = 1
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Color", FirstBackEnd, "Loose Left Nite Latch", "Yes", "-")
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Nite Latch")
                    End If
                    ' The right latch needs ReverseOperation "No"; a nite latch component order
                    ' adds both left and right.
                    If NiteLatch = "Yes" And ReverseOperation = "No" Or ComponentPart = "Nite Latch" Then
                        '//PART ID:=           Nite Latch  is a fall protection part! Right pull side so the slider slides "Right"
                        PartID = "Hdwr Nite Latch RH " & FirstBackEnd
                        PartQuantity = 1
                        AddPartandInstructions(SourceWindow, oMLB, SashOB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Color", FirstBackEnd, "Loose Right Nite Latch", "Yes", "-")
                        AddNewPartInstruction(SashOB.Parts(SashOB.Parts.Count - 1), "Component Part Name", "Nite Latch")
                    End If
                End If
            Next
        End If

        'Exterior Swinging Door
        If strSeriesName = "Latitude Series" And strProductTreeName = "Exterior Swinging Door" Then
            'AS OF THIS POINT THESE ARE THE ONLY DOOR HARDWARE CATALOG CHOICES AVAILABLE

            If (DoorHardware = "Multi-Point Lock" Or DoorHardware = "Multi-Point Lock w/ Dummy Set") And _
                FirstBackEnd <> "Custom Hardware Color" Then
                'Lever handle & lockset, extension spindle, screws & installation instructions.
                If DoorHandleType <> "" Then PartID += DoorHandleType
                ' Lockset for the two multi-point choices when the hardware color is not "Custom
                ' Hardware Color", for example "Hdwr Handle/Lockset " plus the handle type, a
                ' space and the color.
                PartID = "Hdwr Handle/Lockset " & DoorHandleType & " " & FirstBackEnd
                PartQuantity = 1
                ' oMLB is passed as both the root and the target, so the door handleset attaches
                ' to the top-level bom rather than to a Sash or Frame child.
                AddPartandInstructions(SourceWindow, oMLB, oMLB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Color", FirstBackEnd, "Handle Type", DoorHandleType, "-")
                ' In this branch an empty loose-handle answer becomes "Yes" before the instruction
                ' is built.
                If HandlesLoose = "" Then HandlesLoose = "Yes"
                Dim oInstruction = New MultilevelBomInstruction("Loose Handle", HandlesLoose)
                ' The instruction goes on the last part of oMLB.Parts, the lockset just added.
                oMLB.Parts(oMLB.Parts.Count - 1).Instructions.Add(oInstruction)
                AddNewPartInstruction(oMLB.Parts(oMLB.Parts.Count - 1), "Component Part Name", "Handleset")
                ' Two fixed warehouse location instructions are attached to the handleset.
                AddNewPartInstruction(oMLB.Parts(oMLB.Parts.Count - 1), "Warehouse Location Code", "M-PATIO")
                AddNewPartInstruction(oMLB.Parts(oMLB.Parts.Count - 1), "Warehouse Location Name", "Manawa Patio")

                'Lever handle only, screws & installation instructions.
                If DoorHardware = "Multi-Point Lock w/ Dummy Set" Then
                    ' The dummy set adds a handle with the same type and color as the lockset.
                    PartID = "Hdwr Dummy Handle " & DoorHandleType & " " & FirstBackEnd
                    PartQuantity = 1
                    AddPartandInstructions(SourceWindow, oMLB, oMLB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Color", FirstBackEnd, "Handle Type", DoorHandleType, "-")
                    ' The same loose-handle instruction built for the lockset is added to the
                    ' dummy handle too.
                    oMLB.Parts(oMLB.Parts.Count - 1).Instructions.Add(oInstruction)
                    AddNewPartInstruction(oMLB.Parts(oMLB.Parts.Count - 1), "Component Part Name", "Dummy Handle")
                    AddNewPartInstruction(oMLB.Parts(oMLB.Parts.Count - 1), "Warehouse Location Code", "M-PATIO")
                    AddNewPartInstruction(oMLB.Parts(oMLB.Parts.Count - 1), "Warehouse Location Name", "Manawa Patio")
                End If

            ElseIf DoorHardware = "Custom Lock" Then
                ' A custom lock adds a generic handleset flagged special order; HandlesLoose is
                ' copied here without the "Yes" default.
                PartID = "Hdwr Custom Handle/Lockset"
                PartQuantity = 1
                AddPartandInstructions(SourceWindow, oMLB, oMLB, PartID, PartQuantity, strTempNumber, PartID, CuttingLength, "Quantity", PartQuantity, "Color", FirstBackEnd, "-", "-", "-")
                Dim oInstruction = New MultilevelBomInstruction("Loose Handle", HandlesLoose)
                oMLB.Parts(oMLB.Parts.Count - 1).Instructions.Add(oInstruction)
                AddNewPartInstruction(oMLB.Parts(oMLB.Parts.Count - 1), "Component Part Name", "Handleset")
                AddNewPartInstruction(oMLB.Parts(oMLB.Parts.Count - 1), "Warehouse Location Code", "M-PATIO")
                AddNewPartInstruction(oMLB.Parts(oMLB.Parts.Count - 1), "Warehouse Location Name", "Manawa Patio")
                ' Special order is set after the instructions, on the same last part.
                oMLB.Parts(oMLB.Parts.Count - 1).SpecialOrder = True
            End If
        End If


        'Sliding Patio Door
        '*****************************
        If strSeriesName = "Latitude Series" And strProductTreeName = "Sliding Door" Then
            ' First-series sliding door: loops over the door's child boms and adds rollers,
            ' handles, locks, keepers, bumpers and component parts depending on panel count, child
            ' name and Hinging code.
            For Each oNewBomPart As MultilevelBom In oMLB
                ' Panel count from the glass collection; only 2 and 4 panels reach the roller,
                ' handle, lock and keeper branches, while other counts get frame bumpers and
                ' component parts.
                Dim iPanelCount As Single = SourceWindow.glass.Count

                '*********************************************************
                'Additional 'Panel Roller' hardware required to be included with each sash on NEW sliding doors
                'Roller assembly for second and third panels - common to sliding door.
                '*********************************************************
                If iPanelCount = 2 And (oNewBomPart.Name = "Sash - Left" And Hinging = "AF" Or oNewBomPart.Name = "Sash - Right" And Hinging = "FA") Or _
                    iPanelCount = 4 And (oNewBomPart.Name = "Sash - Center/Left" Or oNewBomPart.Name = "Sash - Center/Right") Then
                    '//PART ID:=             PanelRollers
                    PartID = "Hdwr Panel Rollers"
                    ' Two-panel doors get rollers on the one sash that matches its Hinging code;
                    ' four-panel doors get them on both center sashes whatever the code.
                    If CoastalHardware = "Yes" Then
                        PartID += " - Coastal"
                    End If
                    PartQuantity = 2
                    ' A fixed sliding-door key string stands in for strTempNumber in every
                    ' sliding-door add.
                    AddPartandInstructions(SourceWindow, oMLB, oNewBomPart, PartID, PartQuantity, "Latitude Series-SlidingDoor", PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Panel Rollers", "-", "-", "-")
                    AddNewPartInstruction(oNewBomPart.Parts(oNewBomPart.Parts.Count - 1), "Component Part Name", "Panel Rollers")
                End If

                'THIS "IF" WILL PRODUCE THE 'LOCK HANDLE' FOR THE 'MOVING PARTS'
                If (iPanelCount = 2 And (oNewBomPart.Name = "Sash - Left" And Hinging = "AF" Or oNewBomPart.Name = "Sash - Right" And Hinging = "FA") Or _
                    iPanelCount = 4 And (oNewBomPart.Name = "Sash - Center/Left" And Hinging = "FAAFL" Or oNewBomPart.Name = "Sash - Center/Right" And Hinging = "FAAFR")) And _
                    Not DoorHardware.Contains("Prep") Then
                    ' Lock handle on the operating sash chosen by panel count, child name and
                    ' Hinging code, skipped when DoorHardware contains "Prep".
                    PartQuantity = 1
                    ' The keyed-alike answer is read inside the loop, and a Contains test picks
                    ' the keyed-alike handle ID.
                    Dim KeyedAlike As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Keyed Alike", True)
                    If KeyedAlike.Contains("Keyed Alike") Then
                        PartID = "Hdwr Lock Handle Keyed Alike " & FirstBackEnd
                        AddPartandInstructions(SourceWindow, oMLB, oNewBomPart, PartID, PartQuantity, "Latitude Series-SlidingDoor", PartID, CuttingLength, "Quantity", PartQuantity, "Color", FirstBackEnd, "Part Type", "Handle", "-")
                    Else
                        PartID = "Hdwr Lock Handle " & FirstBackEnd
                        AddPartandInstructions(SourceWindow, oMLB, oNewBomPart, PartID, PartQuantity, "Latitude Series-SlidingDoor", PartID, CuttingLength, "Quantity", PartQuantity, "Color", FirstBackEnd, "Part Type", "Handle", "-")
                    End If
                    ' Loose-handle flag copied from the answer without a default.
                    Dim oInstruction = New MultilevelBomInstruction("Loose Handle", HandlesLoose)
                    oNewBomPart.Parts(oNewBomPart.Parts.Count - 1).Instructions.Add(oInstruction)
                    AddNewPartInstruction(oNewBomPart.Parts(oNewBomPart.Parts.Count - 1), "Component Part Name", "Lock Handle")

                End If
                ' On four-panel doors the center sash that does not get the lock handle gets a
                ' dummy handle in the hardware color.
                If iPanelCount = 4 And (oNewBomPart.Name = "Sash - Center/Left" And Hinging = "FAAFR" Or oNewBomPart.Name = "Sash - Center/Right" And Hinging = "FAAFL") And Not DoorHardware.Contains("Prep") Then
                    PartQuantity = 1
                    PartID = "Hdwr Dummy Handle " & FirstBackEnd
                    AddPartandInstructions(SourceWindow, oMLB, oNewBomPart, PartID, PartQuantity, "Latitude Series-SlidingDoor", PartID, CuttingLength, "Quantity", PartQuantity, "Color", FirstBackEnd, "Part Type", "Handle", "-")
                    Dim oInstruction = New MultilevelBomInstruction("Loose Handle", HandlesLoose)
                    oNewBomPart.Parts(oNewBomPart.Parts.Count - 1).Instructions.Add(oInstruction)
                    AddNewPartInstruction(oNewBomPart.Parts(oNewBomPart.Parts.Count - 1), "Component Part Name", "Dummy Handle")
                End If

                ' And binds tighter than Or, so the "Prep" test limits only the component-part
                ' case; a "Yes" bypass answer adds the handle even with prep hardware.
                If BypassHandle = "Yes" Or ComponentPart = "Bypass Handle" And Not DoorHardware.Contains("Prep") Then
                    ' The bypass handle goes on the same operating sash that receives the lock
                    ' handle.
                    If iPanelCount = 2 And (oNewBomPart.Name = "Sash - Left" And Hinging = "AF" Or oNewBomPart.Name = "Sash - Right" And Hinging = "FA") Or _
                        iPanelCount = 4 And (oNewBomPart.Name = "Sash - Center/Left" And Hinging = "FAAFL" Or oNewBomPart.Name = "Sash - Center/Right" And Hinging = "FAAFR") Then
                        PartQuantity = 1
                        ' A coated exterior ("Yes") uses the uncolored bypass handle ID; otherwise
                        ' the exterior color is appended.
                        If ExteriorCoating <> "Yes" Then
                            PartID = "Hdwr Bypass Handle " & ExteriorColor
                        Else
                            PartID = "Hdwr Bypass Handle"
                        End If
                        AddPartandInstructions(SourceWindow, oMLB, oNewBomPart, PartID, PartQuantity, "Latitude Series-SlidingDoor", PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Handle", "-", "-", "-")
                        Dim oInstruction = New MultilevelBomInstruction("Loose Handle", HandlesLoose)
                        oNewBomPart.Parts(oNewBomPart.Parts.Count - 1).Instructions.Add(oInstruction)
                        AddNewPartInstruction(oNewBomPart.Parts(oNewBomPart.Parts.Count - 1), "Component Part Name", "Bypass Handle")

                        ' Two post nuts in the exterior color go with the bypass handle and share
                        ' its component name.
                        PartID = "Hdwr Post Nuts " & ExteriorColor
                        PartQuantity = 2
                        AddPartandInstructions(SourceWindow, oMLB, oNewBomPart, PartID, PartQuantity, "Latitude Series-SlidingDoor", PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Post Nuts", "-", "-", "-")
                        Dim oPostNutsInstruction = New MultilevelBomInstruction("Loose Handle", HandlesLoose)
                        oNewBomPart.Parts(oNewBomPart.Parts.Count - 1).Instructions.Add(oPostNutsInstruction)
                        AddNewPartInstruction(oNewBomPart.Parts(oNewBomPart.Parts.Count - 1), "Component Part Name", "Bypass Handle")
                    End If
                End If

                'THIS "IF" CODE WILL PRODUCE THE 'LOCK' FOR THE 'MOVING PARTS' FOR THE 2 OR 4 SASH UNIT
                If iPanelCount = 2 And (oNewBomPart.Name = "Sash - Left" And Hinging = "AF" Or oNewBomPart.Name = "Sash - Right" And Hinging = "FA") Or _
                    iPanelCount = 4 And (oNewBomPart.Name = "Sash - Center/Left" And Hinging = "FAAFL" Or oNewBomPart.Name = "Sash - Center/Right" And Hinging = "FAAFR") Then
                    ' Lock type from DoorHardware: "Dual Point" is tested first, then "Single
                    ' Point", then an exact "Custom Lock".
                    If DoorHardware.Contains("Dual Point") Then
                        PartQuantity = 1
                        PartID = "Hdwr Lock Dual Point"
                        AddPartandInstructions(SourceWindow, oMLB, oNewBomPart, PartID, PartQuantity, "Latitude Series-SlidingDoor", PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Lock", "-", "-", "-")
                        AddNewPartInstruction(oNewBomPart.Parts(oNewBomPart.Parts.Count - 1), "Component Part Name", "Dual Point Lock")
                    ElseIf DoorHardware.Contains("Single Point") Then
                        PartQuantity = 1
                        PartID = "Hdwr Lock Single Point"
                        ' Only the single point lock has a coastal variant.
                        If CoastalHardware = "Yes" Then
                            PartID += " - Coastal"
                        End If
                        AddPartandInstructions(SourceWindow, oMLB, oNewBomPart, PartID, PartQuantity, "Latitude Series-SlidingDoor", PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Lock", "-", "-", "-")
                        AddNewPartInstruction(oNewBomPart.Parts(oNewBomPart.Parts.Count - 1), "Component Part Name", "Single Point Lock")
                    ElseIf DoorHardware = "Custom Lock" Then
                        PartID = "Hdwr Custom Lock"
                        PartQuantity = 1
                        ' The custom lock is added to oMLB itself rather than to the operating
                        ' sash child.
                        AddPartandInstructions(SourceWindow, oMLB, oMLB, PartID, PartQuantity, "Latitude Series-SlidingDoor", PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Lock", "-", "-", "-")
                    End If
                End If

                ' Keepers go on the frame of a two-panel door, or on the four-panel center sash
                ' that got the dummy handle.
                If iPanelCount = 2 And (oNewBomPart.Name = "Frame" And (Hinging = "FA" Or Hinging = "AF")) Or _
                    iPanelCount = 4 And (oNewBomPart.Name = "Sash - Center/Left" And Hinging = "FAAFR" Or oNewBomPart.Name = "Sash - Center/Right" And Hinging = "FAAFL") Then
                    '//PART ID:=             Keeper Dual Point
                    Dim CrossPiecePrice As Single = 0
                    ' CrossPiecePrice works as a flag: it receives the keeper count, so a value
                    ' above 0 means a keeper was added and a shim keeper follows.
                    If DoorHardware.Contains("Dual Point") Then
                        PartQuantity = 1
                        PartID = "Hdwr Keeper Dual Point"
                        AddPartandInstructions(SourceWindow, oMLB, oNewBomPart, PartID, PartQuantity, "Latitude Series-SlidingDoor", PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Keeper", "-", "-", "-")
                        AddNewPartInstruction(oNewBomPart.Parts(oNewBomPart.Parts.Count - 1), "Component Part Name", "Dual Point Keeper")
                        ' Four-panel keepers are flagged as shipped loose.
                        If iPanelCount = 4 Then
                            Dim oInstruction = New MultilevelBomInstruction("Loose Keepers", "Yes")
                            oNewBomPart.Parts(oNewBomPart.Parts.Count - 1).Instructions.Add(oInstruction)
                        End If
                        CrossPiecePrice = PartQuantity
                    ElseIf DoorHardware.Contains("Single Point") And (FirstBackEnd <> "White" And FirstBackEnd <> "Beige") Then
                        ' Single point keepers are skipped for White and Beige hardware; otherwise
                        ' 1 for two panels and 2 for four.
                        If iPanelCount = 2 Then
                            PartQuantity = 1
                        Else
                            PartQuantity = 2
                        End If
                        ' The keeper with screws takes the exterior color in its ID.
                        PartID = "Hdwr Keeper w/Screws " & ExteriorColor
                        AddPartandInstructions(SourceWindow, oMLB, oNewBomPart, PartID, PartQuantity, "Latitude Series-SlidingDoor", PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Keeper", "-", "-", "-")
                        AddNewPartInstruction(oNewBomPart.Parts(oNewBomPart.Parts.Count - 1), "Component Part Name", "Keeper")
                        CrossPiecePrice = PartQuantity
                    End If

                    ' One shim keeper follows either keeper kind, loose on four-panel doors.
                    If CrossPiecePrice > 0 Then
                        PartQuantity = 1
                        PartID = "Hdwr Shim Keeper"
                        AddPartandInstructions(SourceWindow, oMLB, oNewBomPart, PartID, PartQuantity, "Latitude Series-SlidingDoor", PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Shim Keeper", "-", "-", "-")
                        AddNewPartInstruction(oNewBomPart.Parts(oNewBomPart.Parts.Count - 1), "Component Part Name", "Dual Point Shim")
                        If iPanelCount = 4 Then
                            Dim oInstruction = New MultilevelBomInstruction("Loose Keepers", "Yes")
                            oNewBomPart.Parts(oNewBomPart.Parts.Count - 1).Instructions.Add(oInstruction)
                        End If
                    End If
                End If

                ' A screen stop is added to the frame of four-panel doors only.
                If iPanelCount = 4 And oNewBomPart.Name = "Frame" Then
                    '//PART ID:=             Screen Stop
                    PartQuantity = 1
                    PartID = "Hdwr Screen Stop"
                    AddPartandInstructions(SourceWindow, oMLB, oNewBomPart, PartID, PartQuantity, "Latitude Series-SlidingDoor", PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Screen Stop", "-", "-", "-")
                    AddNewPartInstruction(oNewBomPart.Parts(oNewBomPart.Parts.Count - 1), "Component Part Name", "Screen Stop")
                End If

                If oNewBomPart.Name = "Frame" Then
                    'Bumpers required as a matter of course but for retrofitting different styles of bumpers are available.
                    If iPanelCount <> 1 Then
                        ' Bumpers for every panel count except 1: two panels get one, anything
                        ' else two, so a three-panel door gets 2.
                        PartID = "Hdwr Bumper " & ExteriorColor
                        If iPanelCount = 2 Then
                            PartQuantity = 1
                        Else
                            PartQuantity = 2
                        End If
                        AddPartandInstructions(SourceWindow, oMLB, oNewBomPart, PartID, PartQuantity, "Latitude Series-SlidingDoor", PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Bumper", "-", "-", "-")
                        AddNewPartInstruction(oNewBomPart.Parts(oNewBomPart.Parts.Count - 1), "Component Part Name", "Bumper")
                    End If
                    ' Single-component orders for the frame, matched by exact name.
                    If ComponentPart = "Lock Strike" Then

                        PartID = "Hdwr Lock Strike"
                        PartQuantity = 1
                        AddPartandInstructions(SourceWindow, oMLB, oNewBomPart, PartID, PartQuantity, "Latitude Series-SlidingDoor", PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Lock Strike", "-", "-", "-")
                        AddNewPartInstruction(oNewBomPart.Parts(oNewBomPart.Parts.Count - 1), "Component Part Name", "Lock Strike")

                    ElseIf ComponentPart = "Lock Plate" Then

                        PartID = "Hdwr Lock Plate"
                        PartQuantity = 1
                        AddPartandInstructions(SourceWindow, oMLB, oNewBomPart, PartID, PartQuantity, "Latitude Series-SlidingDoor", PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Lock Plate", "-", "-", "-")
                        AddNewPartInstruction(oNewBomPart.Parts(oNewBomPart.Parts.Count - 1), "Component Part Name", "Lock Plate")

                    ElseIf ComponentPart = "Head Bolt" Then

                        PartID = "Hdwr Head Bolt"
                        PartQuantity = 1
                        AddPartandInstructions(SourceWindow, oMLB, oNewBomPart, PartID, PartQuantity, "Latitude Series-SlidingDoor", PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Head Bolt", "-", "-", "-")
                        AddNewPartInstruction(oNewBomPart.Parts(oNewBomPart.Parts.Count - 1), "Component Part Name", "Head Bolt")

                    ElseIf ComponentPart = "Keyed Lock" Or ComponentPart = "Lock Handle" Then

                        ' Both "Keyed Lock" and "Lock Handle" component orders add the keyed lock
                        ' part.
                        PartID = "Hdwr Keyed Lock"
                        PartQuantity = 1
                        AddPartandInstructions(SourceWindow, oMLB, oNewBomPart, PartID, PartQuantity, "Latitude Series-SlidingDoor", PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Keyed Lock", "-", "-", "-")
                        If ComponentPart = "Keyed Lock" Then
                            AddNewPartInstruction(oNewBomPart.Parts(oNewBomPart.Parts.Count - 1), "Component Part Name", "Keyed Lock")
                        ElseIf ComponentPart = "Lock Handle" And DoorHardware.Contains("w/ Keyed Cylinder") And (FirstBackEnd = "White" Or FirstBackEnd = "Beige") Then
                            AddNewPartInstruction(oNewBomPart.Parts(oNewBomPart.Parts.Count - 1), "Component Part Name", "Lock Handle")
                        End If
                    ElseIf ComponentPart = "Patio Door Weep Cover" Then
                        ' Weep cover in the exterior color.
                        PartID = "Hdwr Weep Cover " & ExteriorColor
                        PartQuantity = 1
                        AddPartandInstructions(SourceWindow, oMLB, oNewBomPart, PartID, PartQuantity, "Latitude Series-SlidingDoor", PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Keyed Lock", "-", "-", "-")
                        AddNewPartInstruction(oNewBomPart.Parts(oNewBomPart.Parts.Count - 1), "Component Part Name", "Patio Door Weep Cover")
                    End If
                End If

                If oNewBomPart.Name = "Frame" Then
                    'Add Screen Handleset & Screen Rollers if necessary
                    If ComponentPart = "Screen Handleset" Then
                        ' Screen handleset or screen rollers as exclusive component orders.
                        PartID = "Hdwr Screen Handleset"
                        PartQuantity = 1
                        AddPartandInstructions(SourceWindow, oMLB, oNewBomPart, PartID, PartQuantity, "Latitude Series-SlidingDoor", PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Screen Handleset", "-", "-", "-")
                        AddNewPartInstruction(oNewBomPart.Parts(oNewBomPart.Parts.Count - 1), "Component Part Name", "Screen Handleset")
                    ElseIf ComponentPart = "Screen Rollers" Then
                        PartID = "Hdwr Screen Rollers"
                        PartQuantity = 1
                        AddPartandInstructions(SourceWindow, oMLB, oNewBomPart, PartID, PartQuantity, "Latitude Series-SlidingDoor", PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Screen Rollers", "-", "-", "-")
                        AddNewPartInstruction(oNewBomPart.Parts(oNewBomPart.Parts.Count - 1), "Component Part Name", "Screen Rollers")
                    End If
                End If
            Next

        End If

        'We need to make sure and include a locking mechanism for the Windquest and Latitude patio/garden/sliding doors
        If strProductTreeName = "Sliding Door" Then

            ' Runs for sliding doors of either series, keyed on the tree name; it adds auxiliary
            ' locks and keyed cylinders to the operating sash chosen by the lock-handle rule.
            For Each oNewBomPart As MultilevelBom In oMLB
                ' Panel count read again for this loop.
                Dim iPanelCount As Single = SourceWindow.glass.Count

                ' Same operating-sash and "Prep" test as the lock handle block above.
                If (iPanelCount = 2 And (oNewBomPart.Name = "Sash - Left" And Hinging = "AF" Or oNewBomPart.Name = "Sash - Right" And Hinging = "FA") Or _
                    iPanelCount = 4 And (oNewBomPart.Name = "Sash - Center/Left" And Hinging = "FAAFL" Or oNewBomPart.Name = "Sash - Center/Right" And Hinging = "FAAFR")) And _
                    Not DoorHardware.Contains("Prep") Then

                    If strSeriesName = "Latitude Series" Then
                        'Add Locking Slidepost (Auxiliary Security Lock if necessary)
                        If AuxiliarySecurityLock <> "No" And AuxiliarySecurityLock <> "" Then
                            PartQuantity = 1
                            ' The auxiliary lock ID takes the answer (or the hardware color
                            ' fallback) as its suffix.
                            PartID = "Hdwr Auxiliary Security Lock " & AuxiliarySecurityLock 'footlock
                            AddPartandInstructions(SourceWindow, oMLB, oNewBomPart, PartID, PartQuantity, "Latitude Series-SlidingDoor", PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Lock", "-", "-", "-")
                            AddNewPartInstruction(oNewBomPart.Parts(oNewBomPart.Parts.Count - 1), "Component Part Name", "Footbolt with Keeper")
                            ' One loose instruction object is shared by the footbolt, keeper and
                            ' screws.
                            Dim oInstruction = New MultilevelBomInstruction("Loose Auxiliary Security Lock", "Yes")
                            oNewBomPart.Parts(oNewBomPart.Parts.Count - 1).Instructions.Add(oInstruction)

                            ' The slotted keeper uses the same suffix and count as the footbolt.
                            PartID = "Hdwr Slotted Keeper " & AuxiliarySecurityLock 'footkeeper
                            AddPartandInstructions(SourceWindow, oMLB, oNewBomPart, PartID, PartQuantity, "Latitude Series-SlidingDoor", PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Keeper", "-", "-", "-")
                            AddNewPartInstruction(oNewBomPart.Parts(oNewBomPart.Parts.Count - 1), "Component Part Name", "Footbolt with Keeper")
                            oNewBomPart.Parts(oNewBomPart.Parts.Count - 1).Instructions.Add(oInstruction)

                            'Create now if not already existing the needed four screws
                            PartID = "Hdwr Screw Auxiliary Security Lock " & AuxiliarySecurityLock 'footkeeper screws
                            ' Four screws complete the footbolt set, sharing its component name
                            ' and loose flag.
                            PartQuantity = 4
                            AddPartandInstructions(SourceWindow, oMLB, oNewBomPart, PartID, PartQuantity, "Latitude Series-SlidingDoor", PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Screws", "-", "-", "-")
                            AddNewPartInstruction(oNewBomPart.Parts(oNewBomPart.Parts.Count - 1), "Component Part Name", "Footbolt with Keeper")
                            oNewBomPart.Parts(oNewBomPart.Parts.Count - 1).Instructions.Add(oInstruction)
                        End If

                        'Now add our Windquest Specific locking slidepost designs...
                    ElseIf strSeriesName = "Windquest Series" And Performance = "Non-Impact" Then
                        ' The second series adds its auxiliary lock only for "Non-Impact"
                        ' performance and a real answer.
                        If AuxiliarySecurityLock <> "No" And AuxiliarySecurityLock <> "" Then

                            PartQuantity = 1
                            ' PartID is a fixed purchased-hardware text; the specific item is
                            ' named in the "PurchaseDescription" instruction.
                            PartID = "Hardware purchased from Royal Plast"
                            WQSlidePostColored = "Hdwr Auxiliary Security Lock " & AuxiliarySecurityLock 'footlock catalog
                            ' A White answer gets one catalog suffix and any other answer the
                            ' other.
                            If AuxiliarySecurityLock = "White" Then
                                WQSlidePostColored &= ", 713-0001"
                            Else 'almond, putty, clay
                                WQSlidePostColored &= ", 713-0008"
                            End If
                            AddPartandInstructions(SourceWindow, oMLB, oNewBomPart, PartID, PartQuantity, "Windquest Series-SlidingDoor", PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Lock", "-", "-", "-")
                            AddNewPartInstruction(oNewBomPart.Parts(oNewBomPart.Parts.Count - 1), "Component Part Name", "Footbolt")
                            AddNewPartInstruction(oNewBomPart.Parts(oNewBomPart.Parts.Count - 1), "PurchaseDescription", WQSlidePostColored)

                            Dim oInstruction = New MultilevelBomInstruction("Loose Auxiliary Security Lock", "Yes")
                            oNewBomPart.Parts(oNewBomPart.Parts.Count - 1).Instructions.Add(oInstruction)

                            ' The ID is replaced after the instructions and the part is flagged
                            ' special order, so it follows the purchased-part path.
                            oNewBomPart.Parts(oNewBomPart.Parts.Count - 1).ID = "Hardware-RoyalPlast"
                            oNewBomPart.Parts(oNewBomPart.Parts.Count - 1).SpecialOrder = True

                        End If
                    End If

                    ' A keyed cylinder needs "w/ Keyed Cylinder" in DoorHardware and either White
                    ' or Beige hardware or the second series.
                    If DoorHardware.Contains("w/ Keyed Cylinder") And (FirstBackEnd = "White" Or FirstBackEnd = "Beige" Or strSeriesName = "Windquest Series") Then
                        PartQuantity = 1

                        If strSeriesName = "Windquest Series" Then

                            ' The second series reads the keyed-alike answer here and puts it into
                            ' the purchase description.
                            Dim WQKeyAlike As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Keyed Alike", True)
                            PartQuantity = 1

                            PartID = "Hardware purchased from Royal Plast"
                            WQSlidePostColored = "Hdwr Key Lock Cylinder " & WQKeyAlike 'keyedcylinder catalog
                            ' The answer "Keyed As Pulled From Shelf" picks one catalog suffix;
                            ' any other answer picks the other.
                            If WQKeyAlike = "Keyed As Pulled From Shelf" Then
                                WQSlidePostColored &= ", 690-0226"
                            Else 'coastal black
                                WQSlidePostColored &= ", 690-0190"
                            End If
                            AddPartandInstructions(SourceWindow, oMLB, oNewBomPart, PartID, PartQuantity, "Windquest Series-SlidingDoor", PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Lock", "-", "-", "-")
                            AddNewPartInstruction(oNewBomPart.Parts(oNewBomPart.Parts.Count - 1), "Component Part Name", "Keyed Cylinder")
                            AddNewPartInstruction(oNewBomPart.Parts(oNewBomPart.Parts.Count - 1), "PurchaseDescription", WQSlidePostColored)

                            Dim oInstruction = New MultilevelBomInstruction("Loose Keyed Cylinder", "Yes")
                            oNewBomPart.Parts(oNewBomPart.Parts.Count - 1).Instructions.Add(oInstruction)

                            ' Same ID replacement and special-order flag as the auxiliary lock.
                            oNewBomPart.Parts(oNewBomPart.Parts.Count - 1).ID = "Hardware-RoyalPlast"
                            oNewBomPart.Parts(oNewBomPart.Parts.Count - 1).SpecialOrder = True

                        Else
                            ' The first series adds a plain key lock cylinder flagged as shipped
                            ' loose.
                            PartID = "Hdwr Key Lock Cylinder"
                            AddPartandInstructions(SourceWindow, oMLB, oNewBomPart, PartID, PartQuantity, "Latitude Series-SlidingDoor", PartID, CuttingLength, "Quantity", PartQuantity, "Part Type", "Key Cylinder", "-", "-", "-")
                            AddNewPartInstruction(oNewBomPart.Parts(oNewBomPart.Parts.Count - 1), "Component Part Name", "Key Lock Cylinder")
                            Dim oInstruction = New MultilevelBomInstruction("Loose Keyed Cylinder", "Yes")
                            oNewBomPart.Parts(oNewBomPart.Parts.Count - 1).Instructions.Add(oInstruction)
                        End If
                    End If
                End If
            Next
        End If


        'This code is similar to the Keeper code except that it adds the Screen Plunger and Screen Plunger Cover up to the Screen Plunger Kit all at once
        If strSeriesName = "Latitude Series" Or strSeriesName = "Windquest Series" Then
            ' Screen plunger kit for either series, added to the frame child when the order is the
            ' "Screen Plunger Kit" component.
            For Each oPart As MultilevelBom In oMLB
                If oPart.Name = "Frame" AndAlso ComponentPart = "Screen Plunger Kit" Then
                    Dim oBomInstructionList As MultilevelBomInstructionList
                    ' Two plungers for casements and awnings under a height of 21.125 and for
                    ' single hungs and single sliders; four otherwise. A 24 inch casement gets 4,
                    ' and so does a unit whose type was replaced by a tree name.
                    If ((strProductType = "Casement" Or strProductType = "Awning") And SashLength < 21.125) Or (strProductType = "SingleHung" Or strProductType = "SingleSlider") Then
                        PartQuantity = 2
                    Else
                        PartQuantity = 4
                    End If
                    ' A fresh instruction list is made for each frame child that qualifies.
                    oBomInstructionList = New MultilevelBomInstructionList()

                    'Add the Screen Plunger Kit, the Screen Plunger Cover and the Screen Plunger Spring into the multilevel instruction list
                    oBomInstructionList.Add(New MultilevelBomInstruction("Quantity", CStr(PartQuantity)))
                    oBomInstructionList.Add(New MultilevelBomInstruction("Component Part Name", "Screen Plunger Kit"))
                    oBomInstructionList.Add(New MultilevelBomInstruction("Part Type", "Screen Plunger"))
                    Dim strPartNumber As String
                    strPartNumber = ""

                    'Set variable strPartNumber according to conditions
                    If IsCasement Or IsAwning Then
                        ' The part number depends on IsCasement or IsAwning; the literal values
                        ' are passed through unchanged.
                        strPartNumber = "401734"
                    Else
                        strPartNumber = "401373"
                    End If

                    'Add the parts to the multilevel parts list
                    Dim oNewPart = CreatePartWithInstructionsFromList(oPart, strPartNumber, "Screen Plunger", PartQuantity, oBomInstructionList)

                    'Screen Plunger Cap is added after creating the Screen Plunger Kit
                    oBomInstructionList.Add(New MultilevelBomInstruction("Quantity", CStr(PartQuantity)))
                    oBomInstructionList.Add(New MultilevelBomInstruction("Component Part Name", "Screen Plunger Kit"))
                    oBomInstructionList.Add(New MultilevelBomInstruction("Part Type", "Screen Plunger Cap"))
                    ' The cap is added with the same count as the plunger.
                    oNewPart = CreatePartWithInstructionsFromList(oPart, "401355", "Screen Plunger Cap", PartQuantity, oBomInstructionList)

                    'Screen Plunger Spring is added after creating the Screen Plunger Kit and the Screen Plunger Cap
                    oBomInstructionList.Add(New MultilevelBomInstruction("Quantity", CStr(PartQuantity)))
                    oBomInstructionList.Add(New MultilevelBomInstruction("Component Part Name", "Screen Plunger Kit"))
                    oBomInstructionList.Add(New MultilevelBomInstruction("Part Type", "Screen Plunger Spring"))
                    ' The spring completes the kit with the same count.
                    oNewPart = CreatePartWithInstructionsFromList(oPart, "401359", "Screen Plunger Spring", PartQuantity, oBomInstructionList)

                End If
            Next
        End If

    End Sub

#End Region

End Class
