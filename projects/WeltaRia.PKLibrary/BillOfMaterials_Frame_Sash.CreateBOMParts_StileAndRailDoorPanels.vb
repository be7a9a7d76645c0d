' Builds the bill-of-materials parts for one stile-and-rail door panel assembly. It first reads
' the unit's configurator answers, sash and margin cover colors and the slab dimensions. It then
' either adds a single construction panel, or walks the window's slab sub units to find the one
' slab whose panel label matches the assembly. For that slab it adds a rail, stile or wood panel
' part per recognised sub unit and leaves profile, extrusion and cladding detail to sibling
' helpers. It then adds weatherstrip, interlock, sill and margin cover parts through one branch
' chosen by door type: pivot, folding, multi-slide, Luxe exterior, sliding or other exterior door.
' Every result is appended to the passed assembly, and the branch parts for a slab share one
' instruction list object handed to each CreatePartByLookup call.
Imports WeltaRia
Imports TormeVex

Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary

#Region "Functions"

#Region "Door Panels"


    ''' <summary>
    ''' Fills oPanelAssembly for the door described by oWindow and returns nothing; every result is
    ''' a part or instruction added to the assembly. Several branches leave early through Return or
    ''' Exit Sub once their parts are added, so code placed after them at the end of the slab loop
    ''' never runs for those branches.
    ''' </summary>
    Private Sub CreateBOMParts_StileAndRailDoorPanels(ByVal oWindow As AWindow, ByVal oPanelAssembly As MultilevelBom)
        Dim slabSubUnit As Window
        Dim sProductSequenceCode_Sash, sProductSequenceCode_Vinyl, sDoorHardware, sAstragalMarginCover As String
        Dim sPanelType, sPanelPocket, sPrimaryPanel, sProfile, sSideliteOperation As String
        Dim sMullionThickness, sPanelFilling, sPanelEnd As String
        Dim bIsMultiSlide, bIsSlidingDoor, bIsFoldingDoorOrWindow, bIsPivotDoor, bIsExteriorDoor, bIsLuxe, bIsComplementaryProducts, bIsCornerSection As Boolean
        Dim oExtSpeciesFinishColor, oIntSpeciesFinishColor, oMarginCoverSpeciesFinishColor, oTempExtFinishColor As CSSharedFunctions.MilenixSpeciesFinishColorInfo
        Dim dSlabWidth, dSlabHeight, dSlabCount As Single
        Dim sColorCode_Sash, sColorAbbreviation_Sash, sColor_QA_Sash, sColor_Sash, sFinish_Sash As String
        Dim sColorCode_MarginCover, sColorAbbreviation_MarginCover, sColor_QA_MarginCover, sFinish_MarginCover, sColor_MarginCover As String
        Dim sDoorSillHeight, sDoorSillLength, sDoorSillFinishType, sDoorSillColor As String
        Dim sPanelTypeHinging, sInstructionList_Finish, sInstructionList_Type As String
        Dim sMullExt As String
        Dim sTempValue, sTempValue1, sTempText As String
        Dim sAssemblyName, sArchitecturalModel, sPanelStyle, sGrilleAppBackEndValue, sPanelAssemblyName As String
        Dim dPanelCount, dCreateSubUnitPart As Integer
        Dim AllSlabSubUnits As WindowList
        Dim oPanelSubunit, oPanelPart As Window
        Dim bCreateSubUnitPart, bIsDoubleManual, bIsPocket, bIsWeatherstrip, bIsApprovedSidelite As Boolean
        Dim oSubUnitPart, oBomInstance As MultilevelBomPart
        Dim oBomInstanceInfo As MultilevelBomInstruction
        Dim dTempCounter, dTempSingle, dLength_Head_Foot_Piece As Single
        Dim sInstruction, sPartNumber, sPartNumber_TempValue, sPartNumberHolder, sPartDescription, sKitString_Temp As String
        Dim sValue_HingeLocation, sInterlockColor, sWeatherstripProfile, sInstruction_InterlockLocation, sInteriorExterior As String
        Dim dNumberOfLeftPanels, dNumberOfRightPanels, dCutLength_Interlock, dCutLengthTemp, dSidelitePocketWidth, dCutLength_Interlock_PartSize As Single
        Dim sColor, sFinishType, sPanelSpecies, sInteriorSpecies, sExteriorSpecies As String

        ' Answers are read as back-end strings and are only ever compared as text below;
        ' sPanelType decides between the extrusion helper and the cladding helper for each stile
        ' and rail.
        sPanelType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material")
        ' Despite its name this holds the Weatherstrip Color answer; it becomes the color and kit
        ' string of weatherstrip parts and selects the Beige, Black or Rustic part numbers further
        ' down.
        sProductSequenceCode_Vinyl = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Weatherstrip Color")
        ' The sash product sequence code comes from a named custom rule and is passed as the last
        ' positional value to the CreatePartByLookup calls below, except the two margin cover
        ' weatherstrip calls, which pass an empty string instead.
        sProductSequenceCode_Sash = CustomString("ReturnProductSequenceCodeSash",
                                                     DirectCast(oWindow.ParentCommon, WeltaRia.VSACommon),
                                                     DirectCast(oWindow, WeltaRia.Window))
        sDoorHardware = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Door Hardware")
        sAstragalMarginCover = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Astragal Margin Cover")
        sPanelTypeHinging = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging")
        sPrimaryPanel = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Primary Panel")
        ' The Panel Thickness answer lands in sMullionThickness; values such as 1 3/4, 2 1/8 and 2
        ' 1/4 inch, each ending in a literal inch quote, pick alternate part numbers and profiles
        ' later.
        sMullionThickness = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Thickness")
        ' The Operation answer is held in sPanelFilling and compared with Inswing and Outswing to
        ' choose rail cap, sill filler, bumper and weatherstrip parts for exterior doors.
        sPanelFilling = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation")
        ' Sill answers come from the window's wrapping, not the window itself. sDoorSillHeight
        ' holds the Door Sill choice (the aluminum, adjustable, ADA, No Sill and wood sill names
        ' tested below), and sDoorSillLength holds the Door Sill Color answer.
        sDoorSillHeight = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill")
        sDoorSillLength = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill Color")

        ' The sidelite operation both changes the lookup key used to find panel ends and decides
        ' direct-set cut lengths; the panel profile turns wood panel descriptions into flat or
        ' raised ones.
        sSideliteOperation = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sidelite Operation")
        sProfile = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Profile")

        '' format values and set up defaults
        sDoorSillColor = GetDoorSillColor_Color(sDoorSillLength)
        ' The sill color answer is split by two helpers into a color and a finish type, used for
        ' stationary sill fillers, exterior trim and panel door drips.
        sDoorSillFinishType = GetDoorSillColor_FinishType(sDoorSillLength)
        ' dSlabCount starts at 0 and changes only when the window set's layout question exists;
        ' left at 0, tests such as dPanelCount = dSlabCount never match, because dPanelCount
        ' starts at 1.
        dSlabCount = 0

        '' setup boolean checks
        bIsMultiSlide = CC_IsMultiSlide(oWindow)
        ' These flags pick the hardware branch used after the stile and rail loop. Pivot is tested
        ' first and returns; then folding, multi-slide, Luxe exterior, sliding and other exterior
        ' are tried in that order, so a unit matching several takes the first.
        bIsSlidingDoor = CC_IsSlidingDoor(oWindow)
        bIsFoldingDoorOrWindow = CC_IsFoldingDoorOrWindow(oWindow)
        bIsPivotDoor = CC_IsPivotDoor(oWindow)
        bIsExteriorDoor = CC_IsExteriorDoor(oWindow)
        ' The Luxe flag is a plain series name comparison; the Luxe exterior door branch repeats
        ' the same comparison, so inside that branch bIsLuxe is always True.
        bIsLuxe = oWindow.SeriesName = "VistaLuxe Collection"
        bIsComplementaryProducts = CC_IsComplementaryProducts(oWindow)
        bIsCornerSection = CC_IsCornerSection(oWindow)

        ' The Pocket answer is only used by the multi-slide branch, where it adds sash
        ' weatherstrip decisions and lengthens the bottom fin.
        sPanelPocket = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Pocket")

        sAssemblyName = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Assembly")
        sArchitecturalModel = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model")
        ' A Panel Style starting with Custom Panel Style skips all stile, rail and panel parts,
        ' and 1 Lite Over Pet Portal skips only its wood panel part.
        sPanelStyle = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Style")
        sGrilleAppBackEndValue = CommonConstants.GetGrilleAppBackEndValue(oWindow.Grilleapp)

        oExtSpeciesFinishColor = GetSpeciesFinishColorDescription(
            DirectCast(oWindow, WeltaRia.Window), "Sash", "Exterior")
        oIntSpeciesFinishColor = GetSpeciesFinishColorDescription(
           DirectCast(oWindow, WeltaRia.Window), "Sash", "Interior")

        ' Code, abbreviation and QA color come from the exterior sash record, while sColor_Sash
        ' takes the interior record's color finish and sFinish_Sash the exterior one; the meeting
        ' stile cover can later overwrite the first three.
        sColorCode_Sash = oExtSpeciesFinishColor.ColorCode
        sColorAbbreviation_Sash = oExtSpeciesFinishColor.ColorAbbreviation
        sColor_QA_Sash = oExtSpeciesFinishColor.Color_QA
        sColor_Sash = oIntSpeciesFinishColor.ColorFinish
        sFinish_Sash = oExtSpeciesFinishColor.ColorFinish

        'Get the margin Cover finish 
        oMarginCoverSpeciesFinishColor = GetSpeciesFinishColorDescription(
           DirectCast(oWindow, WeltaRia.Window), "Astragal Margin Cover", "Exterior")

        ' Margin cover color fields come from their own species, finish and color record and are
        ' used only by the two astragal margin cover blocks.
        sColorCode_MarginCover = oMarginCoverSpeciesFinishColor.ColorCode
        sColorAbbreviation_MarginCover = oMarginCoverSpeciesFinishColor.ColorAbbreviation
        sColor_QA_MarginCover = oMarginCoverSpeciesFinishColor.Color_QA
        sFinish_MarginCover = oMarginCoverSpeciesFinishColor.Finish
        sColor_MarginCover = oMarginCoverSpeciesFinishColor.Color

        ' A Luxe exterior door whose Operation is Inswing but whose sidelite is Fixed - Direct Set
        ' is treated as Outswing for everything that follows, so it receives the outswing rail
        ' cap, bumper and weatherstrip parts.
        If bIsLuxe = True And bIsExteriorDoor = True And sPanelFilling = "Inswing" And sSideliteOperation = "Fixed - Direct Set" Then sPanelFilling = "Outswing"

        '' get the number of slab sub units
        If oWindow.ParentWindowset IsNot Nothing Then
            ' Both Nothing checks are needed because either the window set or its layout question
            ' can be absent; in either case dSlabCount stays 0. The count is read as a float
            ' value.
            If oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing Then
                dSlabCount = oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
            End If
        End If

        '' get the basic slab TO dimensions
        dSlabWidth = CustomValue("CalculateSashOSMWidth",
                                     DirectCast(oWindow.ParentCommon, WeltaRia.VSACommon),
                                     DirectCast(oWindow, WeltaRia.Window))

        ' Slab width and height come from the sash OSM custom values and only size-check
        ' construction panels; the per-slab branches use each slab sub unit's own Width and Height
        ' instead.
        dSlabHeight = CustomValue("CalculateSashOSMHeight",
                                      DirectCast(oWindow.ParentCommon, WeltaRia.VSACommon),
                                      DirectCast(oWindow, WeltaRia.Window))

        '' if we are constructing this panel then we are done
        If oPanelAssembly.Name.Contains("Construction") Then
            ' A construction assembly gets one construction panel part and nothing else. Slabs up
            ' to 36 wide and 96 high qualify, and height picks between two part numbers: 36 by 82
            ' fails the 80 limit and takes the second part, while 38 by 80 fails the width limit
            ' and adds no part.
            If dSlabWidth <= 36 And dSlabHeight <= 96 Then
                If dSlabHeight <= 80 Then
                    CreatePartByLookup(oPanelAssembly, "Wood Panel", "IDFLS", "5095780", "Construction Panel", 1, "", "Construction Panel", sProductSequenceCode_Sash)
                Else
                    CreatePartByLookup(oPanelAssembly, "Wood Panel", "IDFLS", "5121830", "Construction Panel", 1, "", "Construction Panel", sProductSequenceCode_Sash)
                End If
            Else

                ' Oversized construction slabs leave without any part; because all slab processing
                ' sits in the Else branch, reaching the end of this If block ends the method as
                ' well.
                Return
            End If
        Else

            '' verify slab for sliding door calls
            If oWindow.ProductType.ToString.Contains("StileAndRailDoor") = False And bIsFoldingDoorOrWindow = False And bIsMultiSlide = False Then Return

            '' get the panel assembly name
            sPanelAssemblyName = oPanelAssembly.Name

            ' dPanelCount counts every slab visited, including slabs skipped by the label check,
            ' so it is the one-based position of the slab among the window's slab sub units; the P
            ' designation and the multi-slide left and right tests rely on that position.
            dPanelCount = 0

            '' iterate through the seperate slab sub units
            For Each slabSubUnit In oWindow.SubUnits.GetByType(SubUnitTypes.Slab)

                '' increment slab counter
                dPanelCount += 1

                '' add panel label for the individual Panels
                AddPanelLabelInstruction(oWindow, slabSubUnit, oPanelAssembly)

                '' break out if we are on the wrong slab sub unit
                If oPanelAssembly.Instructions("Panel Label") Is Nothing Then Continue For
                ' AddPanelLabelInstruction runs for every slab, and only the slab whose computed
                ' label equals the assembly's Panel Label value is built; every other slab is
                ' skipped, and an assembly with no Panel Label instruction builds nothing.
                If oPanelAssembly.Instructions("Panel Label").Value <> GetPanelLabelValueForSlabSubUnits(oWindow, slabSubUnit, oPanelAssembly) Then Continue For

                '' we are constructing this panel so add relevant information

                '' add any slab assembly information
                AddSlabAssemblyInstructions(slabSubUnit, oPanelAssembly)

                '' add finish type and color information for the panels if no assembly instructions exist
                AddSpeciesFinishAssemblyInstructions_DoorPanels(slabSubUnit, oPanelAssembly)

                '' addd virual label for the slab sub unit
                AddNewAssembyInstruction(oPanelAssembly, "Panel Designation", "P" & dPanelCount)
                '' iterate through the sub units and create the different extrusion parts for the slab
                If sPanelStyle.StartsWith("Custom Panel Style") = False Then

                    ' Multi-sliding door slabs are handed whole to
                    ' CreateBOMParts_MultiSlidingDoorPanels_OLD; any other slab is broken into its
                    ' stile, rail and panel sub units here. Custom panel styles skip both paths
                    ' and receive only the hardware parts below.
                    If slabSubUnit.ProductType <> ProductTypes.MultiSlidingDoor Then

                        ' The same list is walked again inside the loop to number wood panels, so
                        ' its order decides each panel's number.
                        AllSlabSubUnits = GetAllSlabSubUnits(slabSubUnit)

                        For Each oPanelSubunit In AllSlabSubUnits
                            ' Only sub unit names in this Case list become parts; any other name
                            ' in the slab is passed over without a part, so a new rail or stile
                            ' name must be added here to appear in the BOM.
                            Select Case oPanelSubunit.SubUnitName
                                Case "Head Rail",
                                   "Sill Rail",
                                   "Left Stile",
                                   "Right Stile",
                                   "Intermediate Rail 1",
                                   "Intermediate Rail 2",
                                   "Intermediate Rail 3",
                                   "Intermediate Stile 1",
                                   "Intermediate Stile 2",
                                   "Intermediate Stile 3",
                                   "Intermediate Stile 4",
                                   "Wood Panel"

                                    '' need this only for LS units that have the panel direction to the left
                                    bCreateSubUnitPart = True
                                    ' On a multi-slide corner section the second slab's Right
                                    ' Stile gets no part: clearing the flag before the Do While
                                    ' means the loop body never runs for it.
                                    If bIsMultiSlide And bIsCornerSection And oPanelSubunit.SubUnitName = "Right Stile" And dPanelCount = 2 Then bCreateSubUnitPart = False

                                    '' exception for 1 Lite over Pet Portal
                                    If sPanelStyle = "1 Lite Over Pet Portal" And oPanelSubunit.SubUnitName = "Wood Panel" Then
                                        'Do nothing, these parts are not needed
                                    Else

                                        '' create 2 parts so we can handle different multislide conditions
                                        dCreateSubUnitPart = 0

                                        ' Each pass builds one part for the sub unit. A pass ends
                                        ' with the flag cleared, and it is set again only when the
                                        ' part just built has Profile 6914 or 6915; the pass
                                        ' number goes to the WoodStilesRails helper so the next
                                        ' part can be built differently.
                                        Do While bCreateSubUnitPart

                                            '' increment part counter
                                            dCreateSubUnitPart += 1

                                            '' create Part 
                                            oSubUnitPart = New MultilevelBomPart(oPanelSubunit.SubUnitName, 1.0)

                                            '' create description value
                                            sTempValue = oPanelSubunit.SubUnitName
                                            ' Head and Sill rails are described as Top and Bottom
                                            ' rails, while the part name given to the constructor
                                            ' keeps the original sub unit name.
                                            If sTempValue = "Head Rail" Then sTempValue = "Top Rail"
                                            If sTempValue = "Sill Rail" Then sTempValue = "Bottom Rail"
                                            '' handle any custom designations for the wood panels
                                            If sTempValue.Contains("Wood Panel") Then

                                                '' create a sub parts list for the panels
                                                dTempCounter = 0
                                                ' Wood panels are numbered by counting Panel-type
                                                ' sub units in list order up to and including this
                                                ' one, so for the third panel sub unit the
                                                ' description becomes Wood Panel 3.
                                                For Each oPanelPart In AllSlabSubUnits
                                                    If oPanelPart.SubUnitType = SubUnitTypes.Panel Then
                                                        dTempCounter += 1
                                                        ' Is compares object identity, so the count stops at
                                                        ' this exact sub unit even when several panels share
                                                        ' a name.
                                                        If oPanelPart Is oPanelSubunit Then Exit For
                                                    End If
                                                Next

                                                '' insert the appopriate designation
                                                If sTempValue = "Wood Panel" Then
                                                    sTempValue = sTempValue & " " & dTempCounter
                                                End If

                                                '' check for Flat/ Raised stiles and rails
                                                If sProfile.Contains("Flat") Then
                                                    ' The profile wording replaces Wood in the
                                                    ' description, so Wood Panel 3 becomes Flat Panel 3
                                                    ' or Raised Panel 3; a profile containing neither
                                                    ' word keeps Wood.
                                                    sTempValue = Replace(sTempValue, "Wood", "Flat")
                                                ElseIf sProfile.Contains("Raised") Then
                                                    sTempValue = Replace(sTempValue, "Wood", "Raised")
                                                End If

                                            End If
                                            ' The description is stored both on the part itself
                                            ' and as a Part Description instruction, and stile
                                            ' parts are later matched on this description for kerf
                                            ' sides.
                                            oSubUnitPart.Description = sTempValue
                                            '' add the description instruction to the part
                                            AddNewPartInstruction(oSubUnitPart, "Part Description", sTempValue)
                                            '' add inheritable instructions
                                            If oPanelAssembly.Instructions("Panel Species") IsNot Nothing Then
                                                ' Species, color and finish instructions already set
                                                ' on the assembly are copied onto each part; absent
                                                ' ones are skipped, so a part carries only what the
                                                ' assembly held when this loop ran.
                                                AddNewPartInstruction(oSubUnitPart, "Panel Species", oPanelAssembly.Instructions("Panel Species").Value)
                                            End If
                                            If oPanelAssembly.Instructions("Interior Species") IsNot Nothing Then
                                                AddNewPartInstruction(oSubUnitPart, "Interior Species", oPanelAssembly.Instructions("Interior Species").Value)
                                            End If
                                            If oPanelAssembly.Instructions("Exterior Species") IsNot Nothing Then
                                                AddNewPartInstruction(oSubUnitPart, "Exterior Species", oPanelAssembly.Instructions("Exterior Species").Value)
                                            End If
                                            If oPanelAssembly.Instructions("Exterior Color") IsNot Nothing Then
                                                AddNewPartInstruction(oSubUnitPart, "Exterior Color", oPanelAssembly.Instructions("Exterior Color").Value)

                                            End If
                                            If oPanelAssembly.Instructions("Interior Finish") IsNot Nothing Then
                                                AddNewPartInstruction(oSubUnitPart, "Interior Finish", oPanelAssembly.Instructions("Interior Finish").Value)
                                            End If

                                            '' create the BOM parts and instructions for the sub unit
                                            CreateBOMParts_StileAndRailDoorPanels_WoodStilesRails(oWindow, oPanelSubunit, oPanelAssembly, oSubUnitPart, slabSubUnit, dCreateSubUnitPart)

                                            '' add the part to the panel assembly
                                            oPanelAssembly.Parts.Add(oSubUnitPart)

                                            ' Extrusion and cladding parts and the intermediate
                                            ' rail location are added only on the first pass, so a
                                            ' sub unit that loops for a second glazing part does
                                            ' not duplicate them. Cladding is never added for
                                            ' sliding doors.
                                            If dCreateSubUnitPart = 1 Then

                                                '' add any extruded vinyl pockets
                                                If sPanelType = "Extruded" Then
                                                    CreateBOMParts_DoorPanels_Extrusions(oWindow, slabSubUnit, oPanelAssembly, oPanelSubunit, oPanelSubunit.SubUnitName)
                                                ElseIf sPanelType = "Clad" And bIsSlidingDoor = False Then
                                                    CreateBOMParts_DoorPanels_Cladding(oWindow, slabSubUnit, oPanelAssembly, oPanelSubunit.SubUnitName)
                                                End If

                                                '' add height parts
                                                Dim dRailHeight As Single
                                                Select Case oPanelSubunit.SubUnitName
                                                    Case "Intermediate Rail 1", "Intermediate Rail 2", "Intermediate Rail 3"
                                                        ' Intermediate rails get a Locate at instruction
                                                        ' giving their distance from the slab bottom as
                                                        ' fraction text followed by an inch mark; a distance
                                                        ' of 0 or less adds nothing.
                                                        dRailHeight = GetSubunitDimensionFloatValue(oPanelSubunit, "Intermediate Rail Location from Bottom of Slab")
                                                        If dRailHeight > 0 Then
                                                            sInstruction = GeneralMath.ConvertDecimalToFraction(dRailHeight) & """"
                                                            AddNewPartInstruction(oSubUnitPart, "Locate at ", sInstruction)
                                                        End If
                                                End Select

                                            End If

                                            '' turn off the loop
                                            bCreateSubUnitPart = False
                                            ' Profile 6914 or 6915 marks the part's glazing as
                                            ' Exterior and asks for another pass; 6920 or 6922
                                            ' marks it Interior and ends the loop; any other
                                            ' profile, or no Profile instruction, ends it without
                                            ' a glazing location.
                                            If oSubUnitPart.Instructions("Profile") IsNot Nothing Then
                                                Select Case oSubUnitPart.Instructions("Profile").Value
                                                    Case "6914", "6915"
                                                        bCreateSubUnitPart = True
                                                        oSubUnitPart.Instructions.Add(New MultilevelBomInstruction("Glazing Location", "Exterior"))
                                                    Case "6920", "6922"
                                                        oSubUnitPart.Instructions.Add(New MultilevelBomInstruction("Glazing Location", "Interior"))
                                                End Select
                                            End If

                                        Loop


                                    End If
                            End Select

                        Next

                    ElseIf slabSubUnit.ProductType = ProductTypes.MultiSlidingDoor Then
                        '' check for LS - TOA assemblies

                        CreateBOMParts_MultiSlidingDoorPanels_OLD(oWindow, slabSubUnit, oPanelAssembly)

                    End If 'If slabSubUnit.ProductType <> ProductTypes.MultiSlidingDoor Then

                End If 'If sPanelStyle.StartsWith("Custom Panel Style") = False Then

                '' add any panel hinging instructions
                Dim oPartInstructions As New MultilevelBomInstructionList
                ' These start as empty strings so the equality tests below compare text rather
                ' than Nothing when the assembly lacks an instruction.
                Dim sStileLock As String = ""
                Dim sStileMullion As String = ""
                Dim sStileLocation_Lock As String = ""
                Dim sExteriorColors As String = ""
                Dim sFinishTypes As String = ""

                ' Panel Hinging feeds sStileLock (values such as Left, Right, Stationary or
                ' Fixed), Astragal Location feeds sStileMullion and Lock Stile Location feeds
                ' sStileLocation_Lock; the folding, multi-slide, sliding and exterior branches all
                ' key off these three.
                If oPanelAssembly.Instructions("Panel Hinging") IsNot Nothing Then sStileLock = oPanelAssembly.Instructions("Panel Hinging").Value
                If oPanelAssembly.Instructions("Astragal Location") IsNot Nothing Then sStileMullion = oPanelAssembly.Instructions("Astragal Location").Value
                If oPanelAssembly.Instructions("Lock Stile Location") IsNot Nothing Then sStileLocation_Lock = oPanelAssembly.Instructions("Lock Stile Location").Value
                ' Exterior Color and Finish Type values are collected once here and reused by the
                ' margin cover, meeting stile cover and door drip parts.
                sExteriorColors = GetInstructionValues(oPanelAssembly.Instructions("Exterior Color"))
                sFinishTypes = GetInstructionValues(oPanelAssembly.Instructions("Finish Type"))

                ' Pivot doors get a fixed set of five weatherstrip parts, each with quantity 2,
                ' and then Return ends the whole method.
                If bIsPivotDoor Then
                    ' An empty weatherstrip color defaults to Black for pivot doors; the
                    ' method-level variable changes, but the Return below keeps any other branch
                    ' from seeing it.
                    If sProductSequenceCode_Vinyl = "" Then sProductSequenceCode_Vinyl = "Black"
                    ' Side weatherstrips are cut to the slab height and head and sill pieces to
                    ' the slab width; each new Profile, Cut Length and Part Length goes into the
                    ' same instruction list before each call.
                    dTempSingle = slabSubUnit.Height
                    oPartInstructions.Add(New MultilevelBomInstruction("Profile", "B5091"))
                    oPartInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dTempSingle)))
                    oPartInstructions.Add(New MultilevelBomInstruction("Part Length", CStr(dTempSingle)))
                    oPartInstructions.Add(New MultilevelBomInstruction("Weatherstrip Color", sProductSequenceCode_Vinyl))
                    CreatePartByLookup(oPanelAssembly, "Weatherstrip", "B5091", "B5091", "Panel Side Bulb Weatherstrip " & sProductSequenceCode_Vinyl, 2, sProductSequenceCode_Vinyl, "Panel Side Bulb Weatherstrip " & sProductSequenceCode_Vinyl, sProductSequenceCode_Sash, oPartInstructions)

                    oPartInstructions.Add(New MultilevelBomInstruction("Profile", "B5325"))
                    oPartInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dTempSingle)))
                    oPartInstructions.Add(New MultilevelBomInstruction("Part Length", CStr(dTempSingle)))
                    CreatePartByLookup(oPanelAssembly, "Weatherstrip", "B5325", "B5325", "Panel Side Pile Weatherstrip", 2, "", "Panel Side Pile Weatherstrip", sProductSequenceCode_Sash, oPartInstructions)

                    ' From here the cut length is the slab width, used for the head bulb
                    ' weatherstrip, the sill weatherstrip and its holder.
                    dTempSingle = slabSubUnit.Width
                    oPartInstructions.Add(New MultilevelBomInstruction("Profile", "B5091"))
                    oPartInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dTempSingle)))
                    oPartInstructions.Add(New MultilevelBomInstruction("Part Length", CStr(dTempSingle)))
                    oPartInstructions.Add(New MultilevelBomInstruction("Weatherstrip Color", sProductSequenceCode_Vinyl))
                    CreatePartByLookup(oPanelAssembly, "Weatherstrip", "B5091", "B5091", "Panel Head Bulb Weatherstrip " & sProductSequenceCode_Vinyl, 2, sProductSequenceCode_Vinyl, "Panel Head Bulb Weatherstrip " & sProductSequenceCode_Vinyl, sProductSequenceCode_Sash, oPartInstructions)

                    dTempSingle = slabSubUnit.Width
                    oPartInstructions.Add(New MultilevelBomInstruction("Profile", "B5246"))
                    oPartInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dTempSingle)))
                    oPartInstructions.Add(New MultilevelBomInstruction("Part Length", CStr(dTempSingle)))
                    oPartInstructions.Add(New MultilevelBomInstruction("Weatherstrip Color", sProductSequenceCode_Vinyl))
                    CreatePartByLookup(oPanelAssembly, "Weatherstrip", "B5246", "B5246", "Panel Sill Weatherstrip " & sProductSequenceCode_Vinyl, 2, sProductSequenceCode_Vinyl, "Panel Sill Weatherstrip " & sProductSequenceCode_Vinyl, sProductSequenceCode_Sash, oPartInstructions)

                    oPartInstructions.Add(New MultilevelBomInstruction("Profile", "B5259"))
                    oPartInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dTempSingle)))
                    oPartInstructions.Add(New MultilevelBomInstruction("Part Length", CStr(dTempSingle)))
                    oPartInstructions.Add(New MultilevelBomInstruction("Weatherstrip Color", sProductSequenceCode_Vinyl))
                    CreatePartByLookup(oPanelAssembly, "Weatherstrip", "B5259", "B5259", "Panel Sill Weatherstrip Holder " & sProductSequenceCode_Vinyl, 2, sProductSequenceCode_Vinyl, "Panel Sill Weatherstrip Holder " & sProductSequenceCode_Vinyl, sProductSequenceCode_Sash, oPartInstructions)

                    ' Returning here skips the folding, multi-slide and exterior door branches as
                    ' well as the rest of the slab loop.
                    Return
                End If


                ' Folding units decide which panel edges need frame or panel-to-panel
                ' weatherstrip. The window's first and last sub units are the end panels against
                ' the frame; a middle panel only gets panel-to-panel weatherstrip when it is fixed
                ' against a neighbour.
                If bIsFoldingDoorOrWindow Then
                    Dim bCreateLeftSubunit As Boolean = False
                    Dim bCreateRightSubunit As Boolean = False
                    Dim bFixedLeft As Boolean = False
                    Dim bFixedRight As Boolean = False
                    Dim dSubunitPartSize_Left As Single = 0
                    Dim dSubunitPartSize_Right As Single = 0

                    ' End panels start at quantity 2 and drop to 1 when the lock stile is on that
                    ' side with multi-point or single hardware. Example: first panel, lock at Left
                    ' Stile with multi-point hardware, Astragal Location N/A and hinging Left
                    ' gives left size 1, bFixedLeft and, since the lock is not on the Right Stile,
                    ' right size 2.
                    If oWindow.SubUnits(0) Is slabSubUnit Then

                        bCreateLeftSubunit = True
                        dSubunitPartSize_Left = 2

                        If sStileLocation_Lock = "Left Stile" And (sDoorHardware.Contains("Multi-Point") Or sDoorHardware.Contains("Single")) Then dSubunitPartSize_Left = 1
                        If sStileMullion = "N/A" And sStileLock = "Left" Then
                            bFixedLeft = True
                            If sStileLocation_Lock = "Right Stile" Then dSubunitPartSize_Right = 1 Else dSubunitPartSize_Right = 2
                        End If

                    ElseIf oWindow.SubUnits(oWindow.SubUnits.Count - 1) Is slabSubUnit Then

                        ' The last sub unit is the right end panel and mirrors the left case,
                        ' except that here any hardware text containing Multi counts toward the
                        ' single-piece quantity.
                        bCreateRightSubunit = True
                        dSubunitPartSize_Right = 2
                        If sStileLocation_Lock = "Right Stile" And (sDoorHardware.Contains("Multi") Or sDoorHardware.Contains("Single")) Then dSubunitPartSize_Right = 1
                        If sStileMullion = "N/A" And sStileLock = "Right" Then
                            bFixedRight = True
                            If sStileLocation_Lock = "Left Stile" Then dSubunitPartSize_Left = 1 Else dSubunitPartSize_Left = 2
                        End If
                    Else
                        ' Middle panels are fixed only when Astragal Location is N/A and the lock
                        ' stile is N/A or on the side away from the hinging; the opposite size is
                        ' 2 with no lock stile and 1 with one. Other combinations leave both flags
                        ' False and both sizes 0.
                        If sStileLock = "Left" Then
                            If sStileMullion = "N/A" And sStileLocation_Lock = "N/A" Then
                                bFixedLeft = True
                                dSubunitPartSize_Right = 2
                            ElseIf sStileMullion = "N/A" And sStileLocation_Lock = "Right Stile" Then
                                bFixedLeft = True
                                dSubunitPartSize_Right = 1
                            End If

                        ElseIf sStileLock = "Right" Then
                            If sStileMullion = "N/A" And sStileLocation_Lock = "N/A" Then
                                bFixedRight = True
                                dSubunitPartSize_Left = 2

                            ElseIf sStileMullion = "N/A" And sStileLocation_Lock = "Left Stile" Then
                                bFixedRight = True
                                dSubunitPartSize_Left = 1

                            End If
                        End If
                    End If

                    ' Every weatherstrip in the folding branch, and the stile kerf logic below,
                    ' works from this slab; all weatherstrip cut and part lengths equal the slab
                    ' height.
                    dTempSingle = slabSubUnit.Height

                    ' A panel fixed on the right gets panel-to-panel weatherstrip with the left
                    ' quantity, and one fixed on the left gets it with the right quantity. The
                    ' part number has a default value and is swapped for Beige or Black
                    ' weatherstrip colors.
                    If bFixedRight = True Then
                        dLength_Head_Foot_Piece = 12 * 12
                        sPartNumber = "5148480"
                        If sProductSequenceCode_Vinyl = "Beige" Then
                            sPartNumber = "5148420"
                        ElseIf sProductSequenceCode_Vinyl = "Black" Then
                            sPartNumber = "5148400"
                        End If

                        oPartInstructions.Add(New MultilevelBomInstruction("Profile", "B5186"))
                        oPartInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dTempSingle)))
                        oPartInstructions.Add(New MultilevelBomInstruction("Part Length", CStr(dTempSingle)))
                        oPartInstructions.Add(New MultilevelBomInstruction("Weatherstrip Color", sProductSequenceCode_Vinyl))
                        CreatePartByLookup(oPanelAssembly, "Weatherstrip", "B5186", sPartNumber, "Weatherstrip Panel to Panel " & sProductSequenceCode_Vinyl, dSubunitPartSize_Left, sProductSequenceCode_Vinyl, "Panel Weatherstrip " & sProductSequenceCode_Vinyl, sProductSequenceCode_Sash, oPartInstructions)
                    End If

                    '' add the right weatherstrip
                    If bFixedLeft = True Then
                        dLength_Head_Foot_Piece = 12 * 12
                        sPartNumber = "5148480"
                        If sProductSequenceCode_Vinyl = "Beige" Then
                            sPartNumber = "5148420"
                        ElseIf sProductSequenceCode_Vinyl = "Black" Then
                            sPartNumber = "5148400"
                        End If

                        oPartInstructions.Add(New MultilevelBomInstruction("Profile", "B5186"))
                        oPartInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dTempSingle)))
                        oPartInstructions.Add(New MultilevelBomInstruction("Part Length", CStr(dTempSingle)))
                        oPartInstructions.Add(New MultilevelBomInstruction("Weatherstrip Color", sProductSequenceCode_Vinyl))
                        CreatePartByLookup(oPanelAssembly, "Weatherstrip", "B5186", sPartNumber, "Weatherstrip Panel to Panel " & sProductSequenceCode_Vinyl, dSubunitPartSize_Right, sProductSequenceCode_Vinyl, "Panel Weatherstrip " & sProductSequenceCode_Vinyl, sProductSequenceCode_Sash, oPartInstructions)
                    End If

                    '' add the left weatherstrip
                    If bCreateLeftSubunit Then
                        dLength_Head_Foot_Piece = 12 * 12

                        ' Panel-to-frame weatherstrip is only for the end panels; its part number
                        ' follows the same color rule with its own three values, and its quantity
                        ' is that end's size.
                        sPartNumber = "5148280"
                        If sProductSequenceCode_Vinyl = "Beige" Then
                            sPartNumber = "5148120"
                        ElseIf sProductSequenceCode_Vinyl = "Black" Then
                            sPartNumber = "5160490"
                        End If

                        oPartInstructions.Add(New MultilevelBomInstruction("Profile", "B5187"))
                        oPartInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dTempSingle)))
                        oPartInstructions.Add(New MultilevelBomInstruction("Part Length", CStr(dTempSingle)))
                        oPartInstructions.Add(New MultilevelBomInstruction("Weatherstrip Color", sProductSequenceCode_Vinyl))
                        CreatePartByLookup(oPanelAssembly, "Weatherstrip", "B5187", sPartNumber, "Weatherstrip Panel to Frame " & sProductSequenceCode_Vinyl, dSubunitPartSize_Left, sProductSequenceCode_Vinyl, "Panel Weatherstrip " & sProductSequenceCode_Vinyl, sProductSequenceCode_Sash, oPartInstructions)

                    End If

                    '' add the right weatherstrip
                    If bCreateRightSubunit Then
                        dLength_Head_Foot_Piece = 12 * 12

                        sPartNumber = "5148280"
                        If sProductSequenceCode_Vinyl = "Beige" Then
                            sPartNumber = "5148120"
                        ElseIf sProductSequenceCode_Vinyl = "Black" Then
                            sPartNumber = "5160490"
                        End If

                        oPartInstructions.Add(New MultilevelBomInstruction("Profile", "B5187"))
                        oPartInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dTempSingle)))
                        oPartInstructions.Add(New MultilevelBomInstruction("Part Length", CStr(dTempSingle)))
                        oPartInstructions.Add(New MultilevelBomInstruction("Weatherstrip Color", sProductSequenceCode_Vinyl))
                        CreatePartByLookup(oPanelAssembly, "Weatherstrip", "B5187", sPartNumber, "Weatherstrip Panel to Frame " & sProductSequenceCode_Vinyl, dSubunitPartSize_Right, sProductSequenceCode_Vinyl, "Panel Weatherstrip " & sProductSequenceCode_Vinyl, sProductSequenceCode_Sash, oPartInstructions)
                    End If

                    '' add stationary panel filler for stationary panels
                    If sStileLock = "Stationary" And dSlabCount = 1 Then
                        ' A stationary panel in a one-panel layout gets one filler cut to the
                        ' Individual Panel Width instruction when that value is numeric, otherwise
                        ' to the whole window width.
                        dTempSingle = oWindow.Width
                        If oPanelAssembly.Instructions("Individual Panel Width") IsNot Nothing Then
                            If IsNumeric(oPanelAssembly.Instructions("Individual Panel Width").Value) = True Then
                                dTempSingle = CSng(oPanelAssembly.Instructions("Individual Panel Width").Value)
                            End If
                        End If

                        oPartInstructions.Add(New MultilevelBomInstruction("Profile", "B5619"))
                        oPartInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dTempSingle)))
                        CreatePartByLookup(oPanelAssembly, "PVC Component", "B5619", "B5619", "Stationary Sash Filler", CSng("1"), "", "Stationary Sash Filler", sProductSequenceCode_Sash, oPartInstructions)
                    End If

                    '' add margin cover assembly
                    bIsDoubleManual = CC_IsDoubleManual(slabSubUnit.ParentWindow)
                    ' Margin cover parts need a double manual unit, Astragal Margin Cover set to
                    ' Yes and the lock on the left or right stile. Unfinished, empty or primed
                    ' exterior colors fall back to the Exterior Frame Color answer when that is
                    ' not empty, a trailing finish suffix is stripped, and any remaining primed
                    ' value collapses to Primed.
                    If bIsDoubleManual And sAstragalMarginCover = "Yes" And (sStileLocation_Lock = "Left Stile" Or sStileLocation_Lock = "Right Stile") Then
                        sTempValue = sExteriorColors
                        If sExteriorColors = "Unfinished" Or sExteriorColors = "" Or sExteriorColors.Contains("Primed") Then
                            sTempValue1 = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Frame Color")
                            If sTempValue1 <> "" Then sTempValue = sTempValue1
                        ElseIf sTempValue.EndsWith(" K-Kron2") Then
                            sTempValue = sTempValue.Replace(" K-Kron2", "")
                        End If
                        If sTempValue.Contains("Primed") Then
                            sTempValue = "Primed"
                        End If

                        ' The margin cover is a vertical piece cut to the slab height with 90
                        ' degree cuts at both ends; the Luxe series swaps in the other profile.
                        dTempSingle = slabSubUnit.Height

                        sPartNumber_TempValue = "B1603"
                        If bIsLuxe Then sPartNumber_TempValue = "B1604"

                        AddPartsAndInstructions(oWindow, oPanelAssembly, oPanelAssembly, "",
                                                "Astragal Margin Cover", 1, sPartNumber_TempValue, "Astragal Margin Cover", "-",
                                                "Quantity", "1",
                                                "Profile", sPartNumber_TempValue,
                                                "Cut Length", CStr(dTempSingle),
                                                "Finish Type", sFinish_MarginCover,
                                                "Color", sColor_MarginCover,
                                                "Cut Angle 1", "90",
                                                "Cut Angle 2", "90",
                                                "Part Orientation", "Vertical",
                                                "Part Class", "Aluminum Extrusion",
                                                "Part Type", "Astragal Margin Cover"
                        )
                        Dim oPartLine As MultilevelBomPart
                        ' The last entry in Parts is taken as the margin cover just added by
                        ' AddPartsAndInstructions, so adding any part between that call and this
                        ' line would attach these instructions to the wrong line.
                        oPartLine = oPanelAssembly.Parts(oPanelAssembly.Parts.Count - 1)
                        ' Finish and color code instructions are added only when the part has no
                        ' Exterior Finish yet. An empty finish falls back to the Exterior Sash
                        ' Finish answer, a primed color or the suffix finish becomes the
                        ' fluoropolymer finish, and only fluoropolymer or anodized finishes
                        ' receive the margin cover color code, abbreviation and QA color.
                        If oPartLine.Instructions("Exterior Finish") Is Nothing Then
                            sInstructionList_Finish = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Sash Finish")
                            If sFinishTypes = "" Then sFinishTypes = sInstructionList_Finish
                            If sTempValue.Contains("Primed") Or sFinishTypes = "K-Kron2" Then
                                sFinishTypes = "70% Fluoropolymer"
                            End If

                            If (sFinishTypes.Contains("70% Fluoropolymer")) Or (sFinishTypes = "Anodized") Then
                                AddNewPartInstruction(oPartLine, "Finish Type", sFinishTypes)
                                AddNewPartInstruction(oPartLine, "Milenix Color Code", sColorCode_MarginCover)
                                AddNewPartInstruction(oPartLine, "Color Abbreviation", sColorAbbreviation_MarginCover)
                                AddNewPartInstruction(oPartLine, "Color_QA", sColor_QA_MarginCover)

                            End If
                        End If
                        ' The margin cover also gets its own weatherstrip cut to the slab height;
                        ' Beige weatherstrip selects the alternate part number and every other
                        ' color keeps the default.
                        oPartInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dTempSingle)))
                        oPartInstructions.Add(New MultilevelBomInstruction("Weatherstrip Color", sProductSequenceCode_Vinyl))

                        sPartNumber_TempValue = "5157340"
                        If sProductSequenceCode_Vinyl = "Beige" Then sPartNumber_TempValue = "5066980"
                        CreatePartByLookup(oPanelAssembly, "Weatherstrip", "B5099", sPartNumber_TempValue, "Margin Cover Weatherstrip " & sProductSequenceCode_Vinyl, 1, "", "Astragal Weatherstrip " & sProductSequenceCode_Vinyl, "", oPartInstructions)
                    End If

                    '' add Kerf parts
                    For Each oBomInstance In oPanelAssembly.Parts
                        If oBomInstance.Instructions("Part Type") IsNot Nothing Then
                            If oBomInstance.Instructions("Part Type").Value = "Stile" Then

                                oBomInstanceInfo = New MultilevelBomInstruction("Kerf Quantity", "No Kerf")
                                If dSubunitPartSize_Left > 0 And oBomInstance.Description.Contains("Left") Then
                                    oBomInstanceInfo.Value = CStr(dSubunitPartSize_Left)
                                ElseIf dSubunitPartSize_Right > 0 And oBomInstance.Description.Contains("Right") Then
                                    oBomInstanceInfo.Value = CStr(dSubunitPartSize_Right)
                                End If

                                oBomInstance.Instructions.Add(oBomInstanceInfo)
                            End If
                        End If
                    Next
                ElseIf bIsMultiSlide Then

                    '' add the Panel Interlock and Sweep
                    sValue_HingeLocation = CustomString("ReturnLSUnitHinging", DirectCast(oWindow.ParentCommon, WeltaRia.VSACommon), DirectCast(oWindow, WeltaRia.Window))

                    ' Left and right panel counts come from custom values on the slab's parent
                    ' window; from them, the first right panel is position dNumberOfLeftPanels + 1
                    ' and the last left panel is position dNumberOfLeftPanels.
                    dNumberOfLeftPanels = CustomValue("ReturnMultiSlideDoor_NumberOfLeftPanels", DirectCast(slabSubUnit.ParentWindow.ParentCommon, WeltaRia.VSACommon), DirectCast(slabSubUnit.ParentWindow, WeltaRia.Window))
                    dNumberOfRightPanels = CustomValue("ReturnMultiSlideDoor_NumberOfRightPanels", DirectCast(slabSubUnit.ParentWindow.ParentCommon, WeltaRia.VSACommon), DirectCast(slabSubUnit.ParentWindow, WeltaRia.Window))

                    ' The Vintage answer decides the interlock style: empty or #220 gives split
                    ' top and bottom interlocks with ramps, anything else one full-length
                    ' interlock.
                    sInstructionList_Type = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Vintage")
                    sInterlockColor = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interlock and Weatherstrip Color")
                    ' Interlock and sash weatherstrip colors default to Beige when the color
                    ' answer is empty.
                    If sInterlockColor = "" Then sInterlockColor = "Beige"
                    '' hoist values into minimum scope
                    sWeatherstripProfile = ""
                    dCutLength_Interlock = 0
                    ' A hinge location of exactly S gets only a bottom stat filler cut to the slab
                    ' width. Here dCutLength_Interlock carries the price returned by the costing
                    ' helper, written as both Price and Cost, not a length.
                    If sValue_HingeLocation = "S" Then

                        '' add the Bottom Stat Filler
                        dTempSingle = slabSubUnit.Width
                        dCutLength_Interlock = GetSlideWorksCutToLengthPartCosting(oWindow, "Stat Filler", dTempSingle)
                        oPartInstructions.Add(New MultilevelBomInstruction("Vendor", "SlideWorks"))
                        oPartInstructions.Add(New MultilevelBomInstruction("PurchaseDescription", "Multi Slide Bottom Stat Filler, Cut Length " & CStr(dTempSingle) & """"))
                        oPartInstructions.Add(New MultilevelBomInstruction("Price", ConvertPriceFromSingleToString(dCutLength_Interlock)))
                        oPartInstructions.Add(New MultilevelBomInstruction("Cost", ConvertPriceFromSingleToString(dCutLength_Interlock)))
                        oPartInstructions.Add(New MultilevelBomInstruction("Purchased Leadtime", CStr(15)))
                        oPartInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dTempSingle)))
                        CreatePartByLookup(oPanelAssembly, "DoorComponent", "BHDMS", "DoorComponent-SlideWorks", "Bottom Stat Filler", 1, "", "Bottom Stat Filler", sProductSequenceCode_Sash, oPartInstructions)

                    Else
                        dCutLength_Interlock = 0
                        bIsPocket = False
                        ' A left pocket applies to the first slab and a right pocket to the slab
                        ' whose position equals dSlabCount; Pocket on Both Sides matches both
                        ' ends. A pocket panel's bottom fin is later lengthened by 1.5.
                        If sPanelPocket.Length > 0 And sPanelPocket <> "No Pocket(s)" Then
                            If sPanelPocket = "Pocket on Left - OSV" Or sPanelPocket = "Pocket on Both Sides" Then
                                If dPanelCount = 1 Then bIsPocket = True
                            End If
                            If sPanelPocket = "Pocket on Right - OSV" Or sPanelPocket = "Pocket on Both Sides" Then
                                If dPanelCount = dSlabCount Then bIsPocket = True
                            End If
                        End If

                        ' dTempCounter counts the panel's interlocking edges. The left edge counts
                        ' unless the panel is first or the first right panel; the right edge
                        ' counts unless it is last or the last left panel. With 4 slabs split 2
                        ' and 2 every panel gets 1; with 3 slabs all on the left, the middle panel
                        ' gets 2.
                        dTempCounter = 0
                        If dPanelCount <> 1 And dPanelCount <> (dNumberOfLeftPanels + 1) Then
                            dTempCounter = dTempCounter + 1
                        End If
                        If dPanelCount <> dSlabCount And dPanelCount <> dNumberOfLeftPanels Then
                            dTempCounter = dTempCounter + 1
                        End If

                        ' Panels with no interlocking edge skip interlocks and interlock
                        ' weatherstrip but still get the sash weatherstrip, meeting stile cover
                        ' and bottom fin below.
                        If dTempCounter > 0 Then

                            '' add the interlock
                            If sInstructionList_Type = "" Or sInstructionList_Type = "#220" Then
                                '' add the sash interlock location here
                                sInstruction_InterlockLocation = ""
                                ' Tried in order: one edge on a Left-locked panel that is not the
                                ' last left panel is Active Right; one edge on a Right-locked
                                ' panel whose position differs from the right panel count is
                                ' Active Left; other single edges are Inactive on the locked side;
                                ' two edges give Active/Inactive. Any other lock value leaves the
                                ' location empty.
                                If dTempCounter = 1 And sStileLock = "Left" And dPanelCount <> dNumberOfLeftPanels Then
                                    sInstruction_InterlockLocation = "Active Right"
                                ElseIf dTempCounter = 1 And sStileLock = "Right" And dPanelCount <> dNumberOfRightPanels Then
                                    sInstruction_InterlockLocation = "Active Left"
                                ElseIf dTempCounter = 1 And sStileLock = "Left" Then
                                    sInstruction_InterlockLocation = "Inactive Left"
                                ElseIf dTempCounter = 1 And sStileLock = "Right" Then
                                    sInstruction_InterlockLocation = "Inactive Right"
                                ElseIf sStileLock = "Left" Then
                                    sInstruction_InterlockLocation = "Active/Inactive Right"
                                ElseIf sStileLock = "Right" Then
                                    sInstruction_InterlockLocation = "Active/Inactive Left"
                                End If
                                ' Split interlocks share half of the slab height less 3.6875, with
                                ' 0.125 moved between top and bottom by side. An 80 inch slab
                                ' gives a half of 38.15625, so the interior top is 38.03125 and
                                ' bottom 38.28125, the exterior pair is reversed, and each pair
                                ' totals 76.3125.
                                dCutLength_Interlock = (slabSubUnit.Height - 3.6875) / 2
                                dCutLengthTemp = dCutLength_Interlock

                                '' add the parts
                                If sInstruction_InterlockLocation = "Active Right" Or sInstruction_InterlockLocation = "Active/Inactive Right" Or sInstruction_InterlockLocation = "Active/Inactive Left" Or sInstruction_InterlockLocation = "Inactive Right" Then
                                    sInteriorExterior = "Interior"
                                    oPartInstructions.Add(New MultilevelBomInstruction("Component Part Name", "Sash Interlock Top"))
                                    oPartInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dCutLength_Interlock - 0.125)))
                                    CreatePartByLookup(oPanelAssembly, "Vinyl Component", "B5715", "B5715", sInterlockColor & " | Active Sash Interlock Top | " & sInteriorExterior, 1, sInterlockColor, "Interlock", sProductSequenceCode_Sash, oPartInstructions)

                                    oPartInstructions.Add(New MultilevelBomInstruction("Component Part Name", "Sash Interlock Bottom"))
                                    oPartInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dCutLengthTemp + 0.125)))
                                    CreatePartByLookup(oPanelAssembly, "Vinyl Component", "B5715", "B5715", sInterlockColor & " | Active Sash Interlock Bottom | " & sInteriorExterior, 1, sInterlockColor, "Interlock", sProductSequenceCode_Sash, oPartInstructions)

                                End If

                                If sInstruction_InterlockLocation = "Active Left" Or sInstruction_InterlockLocation = "Active/Inactive Left" Or sInstruction_InterlockLocation = "Active/Inactive Right" Or sInstruction_InterlockLocation = "Inactive Left" Then
                                    sInteriorExterior = "Exterior"
                                    oPartInstructions.Add(New MultilevelBomInstruction("Component Part Name", "Sash Interlock Top"))
                                    oPartInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dCutLength_Interlock + 0.125)))
                                    CreatePartByLookup(oPanelAssembly, "Vinyl Component", "B5715", "B5715", sInterlockColor & " | Active Sash Interlock Top | " & sInteriorExterior, 1, sInterlockColor, "Interlock", sProductSequenceCode_Sash, oPartInstructions)

                                    oPartInstructions.Add(New MultilevelBomInstruction("Component Part Name", "Sash Interlock Bottom"))
                                    oPartInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dCutLengthTemp - 0.125)))
                                    CreatePartByLookup(oPanelAssembly, "Vinyl Component", "B5715", "B5715", sInterlockColor & " | Active Sash Interlock Bottom | " & sInteriorExterior, 1, sInterlockColor, "Interlock", sProductSequenceCode_Sash, oPartInstructions)
                                End If

                                '' add the interlock ramp
                                If sInstruction_InterlockLocation = "Active/Inactive Left" Or sInstruction_InterlockLocation = "Active/Inactive Right" Or sInstruction_InterlockLocation = "Inactive Left" Or sInstruction_InterlockLocation = "Inactive Right" Then
                                    ' Inactive and Active/Inactive locations get the inactive
                                    ' ramp, and Active and Active/Inactive locations the active
                                    ' ramp, so Active/Inactive panels receive one ramp of each
                                    ' kind.
                                    CreatePartByLookup(oPanelAssembly, "Hardware", "BHDGP", "5174420", "Inactive Interlock Ramp", 1, "", "Interlock Ramp", sProductSequenceCode_Sash, oPartInstructions)
                                End If
                                If sInstruction_InterlockLocation = "Active Left" Or sInstruction_InterlockLocation = "Active Right" Or sInstruction_InterlockLocation = "Active/Inactive Left" Or sInstruction_InterlockLocation = "Active/Inactive Right" Then
                                    CreatePartByLookup(oPanelAssembly, "Hardware", "BHDGP", "5176130", "Active Interlock Ramp", 1, "", "Interlock Ramp", sProductSequenceCode_Sash, oPartInstructions)
                                End If
                            Else
                                ' Other vintages use one interlock cut 1.375 shorter than the
                                ' slab, with its quantity equal to the number of interlocking
                                ' edges.
                                oPartInstructions.Add(New MultilevelBomInstruction("Component Part Name", "Sash Interlock"))
                                oPartInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(slabSubUnit.Height - 1.375)))
                                CreatePartByLookup(oPanelAssembly, "Vinyl Component", "B5715", "B5715", sInterlockColor & " | Active Sash Interlock", dTempCounter, sInterlockColor, "Interlock", sProductSequenceCode_Sash, oPartInstructions)
                            End If

                            '' add the weatherstrip
                            If (dTempCounter = 1 And ((dPanelCount = 1 And sValue_HingeLocation.StartsWith("S")) Or (dPanelCount = dSlabCount And sValue_HingeLocation.EndsWith("S")))) Or dTempCounter > 1 Then
                                ' With one interlocking edge, the B5253 weatherstrip goes on the
                                ' first panel when hinge location starts with S or on the last
                                ' panel when it ends with S, and the B5175 trapper weatherstrip
                                ' goes on every other one-edge panel; two-edge panels get both.
                                oPartInstructions.Add(New MultilevelBomInstruction("Component Part Name", "Interlock Weatherstrip"))
                                oPartInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(slabSubUnit.Height)))
                                CreatePartByLookup(oPanelAssembly, "Weatherstrip", "B5253", "5165570", "Interlock Weatherstrip", 1, "Black", "Interlock Weatherstrip", sProductSequenceCode_Sash, oPartInstructions)
                            End If

                            '' add the trapper weatherstrip
                            If (dTempCounter = 1 And (dPanelCount = 1 And sValue_HingeLocation.StartsWith("S")) = False And (dPanelCount = dSlabCount And sValue_HingeLocation.EndsWith("S")) = False) Or dTempCounter > 1 Then
                                oPartInstructions.Add(New MultilevelBomInstruction("Component Part Name", "Interlock Weatherstrip"))
                                oPartInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(slabSubUnit.Height)))
                                CreatePartByLookup(oPanelAssembly, "Weatherstrip", "B5175", "5145330", "Interlock Weatherstrip", 1, "Black", "Interlock Weatherstrip", sProductSequenceCode_Sash, oPartInstructions)
                            End If

                        End If

                        '' add the weatherstrip
                        sWeatherstripProfile = "B5091"

                        ' B5091 sash weatherstrip runs the slab height on the first panel unless a
                        ' left pocket is set and on the last panel unless a right pocket is set,
                        ' so a single-slab unit can receive both.
                        If Not ((sPanelPocket = "Pocket on Left - OSV") Or (sPanelPocket = "Pocket on Both Sides")) And dPanelCount = 1 Then
                            oPartInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(slabSubUnit.Height)))
                            CreatePartByLookup(oPanelAssembly, "Weatherstrip", sWeatherstripProfile, sWeatherstripProfile, "Sash Weatherstrip", 1, sInterlockColor, "Sash Weatherstrip", sProductSequenceCode_Sash, oPartInstructions)
                        End If

                        If Not ((sPanelPocket = "Pocket on Right - OSV") Or (sPanelPocket = "Pocket on Both Sides")) And dPanelCount = dSlabCount Then
                            oPartInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(slabSubUnit.Height)))
                            CreatePartByLookup(oPanelAssembly, "Weatherstrip", sWeatherstripProfile, sWeatherstripProfile, "Sash Weatherstrip", 1, sInterlockColor, "Sash Weatherstrip", sProductSequenceCode_Sash, oPartInstructions)
                        End If

                        '' add the weatherstrip and backger rod
                        If (sPrimaryPanel = "Left Panel - OSV" And dPanelCount = dNumberOfLeftPanels) Or (sPrimaryPanel = "Right Panel - OSV" And dPanelCount = (dNumberOfLeftPanels + 1)) Then
                            ' The primary panel's meeting edge, the last left panel for a left
                            ' primary or the first right panel for a right primary, gets another
                            ' sash weatherstrip plus a 1.5 inch backer rod.
                            oPartInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(slabSubUnit.Height)))
                            CreatePartByLookup(oPanelAssembly, "Weatherstrip", sWeatherstripProfile, sWeatherstripProfile, "Sash Weatherstrip", 1, sInterlockColor, "Sash Weatherstrip", sProductSequenceCode_Sash, oPartInstructions)
                            oPartInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(1.5)))
                            CreatePartByLookup(oPanelAssembly, "Weatherstrip", "B5112", "5153510", "Backer Rod", 1, "", "Backer Rod", sProductSequenceCode_Sash, oPartInstructions)
                        End If

                        '' add the trapper weatherstrip
                        bIsWeatherstrip = False
                        ' Comparing a Single with Nothing compares it with 0, so this tests
                        ' whether either side has no panels while hinge location is not exactly S.
                        ' Then Left-locked panels other than the last left one and Right-locked
                        ' panels other than the last slab get a meeting stile cover; otherwise
                        ' Right-locked panels skip the first right position instead, and a hinging
                        ' answer of S adds none.
                        If (dNumberOfLeftPanels = Nothing Or dNumberOfLeftPanels = 0 Or dNumberOfRightPanels = Nothing Or dNumberOfRightPanels = 0) And sValue_HingeLocation <> "S" Then
                            If sStileLock = "Left" And dPanelCount <> dNumberOfLeftPanels Then
                                bIsWeatherstrip = True
                            End If
                            If sStileLock = "Right" And dPanelCount <> dSlabCount Then
                                bIsWeatherstrip = True
                            End If
                        Else
                            If sPanelTypeHinging <> "S" Then
                                If sStileLock = "Left" And dPanelCount <> dNumberOfLeftPanels Then
                                    bIsWeatherstrip = True
                                End If
                                If sStileLock = "Right" And dPanelCount <> (dNumberOfLeftPanels + 1) Then
                                    bIsWeatherstrip = True
                                End If
                            End If
                        End If
                        If bIsWeatherstrip = True Then
                            With oPartInstructions
                                ' The cover profile switches to the 2 1/4 inch variant for thicker
                                ' panels. Unfinished, empty or primed exterior colors are replaced
                                ' by the frame's exterior color record, which also overwrites the
                                ' sash color code, abbreviation and QA values held by the method.
                                sWeatherstripProfile = "BU130"
                                If sMullionThickness = "2 1/4""" Then sWeatherstripProfile = "BU129"
                                .Add(New MultilevelBomInstruction("Profile", sWeatherstripProfile))
                                .Add(New MultilevelBomInstruction("Component Part Name", "Meeting Stile Cover"))
                                .Add(New MultilevelBomInstruction("Cut Length", CStr(slabSubUnit.Height)))
                                sColor = sExteriorColors
                                sFinishType = sFinishTypes
                                If sExteriorColors = "Unfinished" Or sExteriorColors = "" Or sExteriorColors.Contains("Primed") Then
                                    oTempExtFinishColor = GetSpeciesFinishColorDescription(DirectCast(oWindow, WeltaRia.Window), "Frame", "Exterior")
                                    sTempText = oTempExtFinishColor.Color
                                    sColor = sTempText
                                    sFinishType = oTempExtFinishColor.Finish
                                    sColorCode_Sash = oTempExtFinishColor.ColorCode
                                    sColorAbbreviation_Sash = oTempExtFinishColor.ColorAbbreviation
                                    sColor_QA_Sash = oTempExtFinishColor.Color_QA
                                ElseIf sColor.EndsWith(" K-Kron2") Then
                                    sColor = sColor.Replace(" K-Kron2", "")
                                End If
                                .Add(New MultilevelBomInstruction("Color", sColor))
                                .Add(New MultilevelBomInstruction("Finish Type", sFinishType))
                                .Add(New MultilevelBomInstruction("Milenix Color Code", sColorCode_Sash))
                                .Add(New MultilevelBomInstruction("Color Abbreviation", sColorAbbreviation_Sash))
                                .Add(New MultilevelBomInstruction("Color_QA", sColor_QA_Sash))

                                CreatePartByLookup(oPanelAssembly, "Aluminum Extrusion", sWeatherstripProfile, sWeatherstripProfile, "Extruded Meeting Stile Cover", 1, "", "Extruded Meeting Stile Cover", sProductSequenceCode_Sash, oPartInstructions)


                                ' Pads are added through the same instruction list with fixed
                                ' quantities: 2 bottom pads, 1 top pad and 3 track end pads, and
                                ' corner sections get no top pad.
                                .Add(New MultilevelBomInstruction("Component Part Name", "Bottom of Interlock Pad"))
                                CreatePartByLookup(oPanelAssembly, "Weatherstrip", "B5208", "5154080", "Bottom of Interlock Pad", 2, "Black", "Bottom of Interlock Pad", sProductSequenceCode_Sash, oPartInstructions)


                                If bIsCornerSection = False Then
                                    .Add(New MultilevelBomInstruction("Component Part Name", "Top of Interlock Pad"))
                                    CreatePartByLookup(oPanelAssembly, "Weatherstrip", "B5207", "5153900", "Top of Interlock Pad", 1, "Black", "Top of Interlock Pad", sProductSequenceCode_Sash, oPartInstructions)
                                End If


                                .Add(New MultilevelBomInstruction("Component Part Name", "Bottom Rail Track End Pad"))
                                CreatePartByLookup(oPanelAssembly, "Weatherstrip", "B5209", "5153670", "Bottom Rail Track End Pad", 3, "Black", "Bottom Rail Track End Pad", sProductSequenceCode_Sash, oPartInstructions)
                            End With
                        End If

                        '' add the Bottom Fin
                        dCutLength_Interlock = slabSubUnit.Width
                        ' The bottom fin starts at the slab width, grows 0.875 when the astragal
                        ' location names a stile and 1.5 for a pocket panel; a 36 inch slab with
                        ' both is cut at 38.375.
                        If sStileMullion.Contains("Stile") Then dCutLength_Interlock = dCutLength_Interlock + 0.875
                        If bIsPocket = True Then dCutLength_Interlock = dCutLength_Interlock + 1.5
                        ' The second slab of a corner section ignores those additions and takes
                        ' the slab width less the offset minus 1.0625: a 36 inch slab gives
                        ' 32.953125, or 33.125 for the Luxe series.
                        If bIsCornerSection = True And dPanelCount = 2 Then
                            dCutLength_Interlock = 4.109375
                            If oWindow.SeriesName = "VistaLuxe Collection" Then dCutLength_Interlock = 3.9375
                            dCutLength_Interlock = slabSubUnit.Width - (dCutLength_Interlock - 1.0625)
                        End If
                        sWeatherstripProfile = "B1699"

                        oPartInstructions.Add(New MultilevelBomInstruction("Color", "Black"))
                        oPartInstructions.Add(New MultilevelBomInstruction("Finish Type", "Anodized"))
                        oPartInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dCutLength_Interlock)))
                        CreatePartByLookup(oPanelAssembly, "Aluminum Extrusion", sWeatherstripProfile, sWeatherstripProfile, "Bottom Fin", 1, "", "Bottom Fin", sProductSequenceCode_Sash, oPartInstructions)
                    End If

                ElseIf bIsExteriorDoor And oWindow.SeriesName = "VistaLuxe Collection" Then

                    ' Luxe exterior doors size most parts from the nominal panel width rather than
                    ' the slab width, and end the method early through Return or Exit Sub when the
                    ' sill is ADA or No Sill.
                    dCutLength_Interlock = 0
                    sPartNumber = ""
                    sPartDescription = ""

                    '' add the TOP RAIL CAP WEATHERSTRIP AND PROFILE
                    sInstructionList_Type = sPanelTypeHinging


                    ' Venting sidelites append -L or -R to the hinging code before the lookup, so
                    ' one hinging code can yield different panel ends for left and right venting.
                    Select Case sSideliteOperation
                        Case "Venting - Hinge Left" : sInstructionList_Type = sInstructionList_Type & "-L"
                        Case "Venting - Hinge Right" : sInstructionList_Type = sInstructionList_Type & "-R"
                    End Select

                    ' The lookup returns the panel end for this slab's sub unit name and
                    ' operation; S marks the stationary end, and L or R a side used in the
                    ' approved sidelite test.
                    sPanelEnd = CommonConstants.PK_LookupAttribute(oWindow, "202", sInstructionList_Type, slabSubUnit.SubUnitName, sPanelFilling)
                    bIsApprovedSidelite = False
                    ' A sidelite counts as approved when the hinging code contains AA or is AL or
                    ' AR and its last letter is opposite the panel end, for example AL with panel
                    ' end R; approved panels get longer cut lengths below.
                    If (sPanelTypeHinging.Contains("AA") Or sPanelTypeHinging = "AL" Or sPanelTypeHinging = "AR") Then
                        If (sPanelTypeHinging.EndsWith("L") And sPanelEnd = "R") Or (sPanelTypeHinging.EndsWith("R") And sPanelEnd = "L") Then bIsApprovedSidelite = True
                    End If

                    ' Here the pocket width is the nominal panel width derived from the slab, not
                    ' the slab width itself.
                    dSidelitePocketWidth = GetVistaLuxeNominalPanelWidthFromSlab(slabSubUnit)

                    sPanelSpecies = GetInstructionValues(oPanelAssembly.Instructions("Panel Species"))
                    sInteriorSpecies = GetInstructionValues(oPanelAssembly.Instructions("Interior Species"))
                    sExteriorSpecies = GetInstructionValues(oPanelAssembly.Instructions("Exterior Species"))

                    '' add the cut bottom top rail cap
                    If sPanelFilling = "Outswing" And sPanelEnd <> "S" Then
                        ' The top rail cap is for outswing non-stationary panels. Complementary
                        ' products cut it to the slab width, plus 0.6875 if approved; others use
                        ' nominal width less 0.0625, or plus 0.65625 if approved, so nominal 36
                        ' gives 35.9375 or 36.65625.
                        sPartNumber = "B5609"
                        If bIsComplementaryProducts = True Then
                            dCutLength_Interlock = slabSubUnit.Width

                        Else
                            dCutLength_Interlock = dSidelitePocketWidth - 0.0625
                        End If
                        If bIsApprovedSidelite = True Then
                            If bIsComplementaryProducts = True Then
                                dCutLength_Interlock = slabSubUnit.Width + 0.6875
                            Else
                                dCutLength_Interlock = dSidelitePocketWidth + 0.65625
                            End If
                        End If
                        oPartInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dCutLength_Interlock)))
                        CreatePartByLookup(oPanelAssembly, "Vinyl Component", sPartNumber, sPartNumber, "Top Rail Cap", 1, "", "Top Rail Cap", sProductSequenceCode_Sash, oPartInstructions)
                    End If


                    ' Fir, pine or oak interior species, or an oak sill, make the filler's
                    ' interior species Oak; anything else keeps the interior species as read.
                    sInstructionList_Finish = sInteriorSpecies

                    If (sInteriorSpecies.Contains("Fir") Or sInteriorSpecies.Contains("Pine") Or sInteriorSpecies = "Oak" Or sDoorSillHeight.Contains("Oak")) Then sInstructionList_Finish = "Oak"
                    '' add the Interior, Exterior and Panel BumperT
                    If sDoorSillHeight = "ADA-compliant w/ Thermal Break" Or sDoorSillHeight = "ADA-compliant w/o Thermal Break" Or sDoorSillHeight = "No Sill" Then
                        '' add the Stationary Panel Sill Filler
                        If sPanelEnd = "S" Then

                            ' On ADA and No Sill doors a stationary end gets a wood sill filler,
                            ' whose number depends on complementary products and is overridden for
                            ' 2 1/8 inch panels, plus an aluminum exterior trim, both cut to the
                            ' slab width.
                            If bIsComplementaryProducts = True Then
                                sPartNumber = "2893"
                            Else
                                sPartNumber = "2635"
                            End If
                            If sMullionThickness = "2 1/8""" Then sPartNumber = "2613"

                            dCutLength_Interlock = slabSubUnit.Width
                            oPartInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dCutLength_Interlock)))
                            oPartInstructions.Add(New MultilevelBomInstruction("Panel Species", sPanelSpecies))
                            oPartInstructions.Add(New MultilevelBomInstruction("Interior Species", sInstructionList_Finish))
                            oPartInstructions.Add(New MultilevelBomInstruction("Exterior Species", "-"))
                            oPartInstructions.Add(New MultilevelBomInstruction("Color", sColor_Sash))
                            CreatePartByLookup(oPanelAssembly, "Wood Part", sPartNumber, sPartNumber, "Stationary Panel Sill Filler", 1, "", "Stationary Panel Sill Filler", sProductSequenceCode_Sash, oPartInstructions)

                            '' add the commonAluminum Exterior Trim
                            sPartNumber = "B1019"
                            dCutLength_Interlock = slabSubUnit.Width
                            oPartInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dCutLength_Interlock)))
                            oPartInstructions.Add(New MultilevelBomInstruction("Finish Type", sDoorSillFinishType))
                            CreatePartByLookup(oPanelAssembly, "Aluminum Extrusion", sPartNumber, sPartNumber, "Exterior Trim", 1, sDoorSillColor, "Exterior Trim", sProductSequenceCode_Sash, oPartInstructions)

                            ' Returning here ends the method, so a stationary ADA or No Sill Luxe
                            ' panel never reaches the aluminum sill parts below.
                            Return
                        Else
                            '' add the Panel Bumper Weatherstrip
                            sPartNumber = "B5259"
                            ' Non-stationary ADA or No Sill panels get a bumper and a paired
                            ' threshold weatherstrip, each cut like the non-complementary top rail
                            ' cap; Rustic weatherstrip color is sent as Black in the kit string.
                            dCutLength_Interlock = dSidelitePocketWidth - 0.0625
                            If bIsApprovedSidelite = True Then
                                dCutLength_Interlock = dSidelitePocketWidth + 0.65625
                            End If
                            oPartInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dCutLength_Interlock)))
                            CreatePartByLookup(oPanelAssembly, "Vinyl Component", sPartNumber, sPartNumber, "Panel Bumper", 1, "", "Panel Bumper", sProductSequenceCode_Sash, oPartInstructions)

                            '' add the Threshold Weatherstrip and two corner (vertical) weatherstrips
                            sPartNumber = "B5246"
                            dCutLength_Interlock = dSidelitePocketWidth - 0.0625
                            If bIsApprovedSidelite = True Then
                                dCutLength_Interlock = dSidelitePocketWidth + 0.65625
                            End If
                            ' The weatherstrip quantity is the cut length divided by 144, doubled
                            ' to match the Quantity instruction of 2. Example: 35.9375 / 144 × 2 ≈ 0.4991.
                            dTempSingle = dCutLength_Interlock / 144 * 2
                            sKitString_Temp = sProductSequenceCode_Vinyl
                            If sProductSequenceCode_Vinyl = "Rustic" Then
                                sKitString_Temp = "Black"
                            End If

                            oPartInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dCutLength_Interlock)))
                            oPartInstructions.Add(New MultilevelBomInstruction("Quantity", CStr(2)))
                            CreatePartByLookup(oPanelAssembly, "Weatherstrip", sPartNumber, sPartNumber, "Panel Weatherstrip", dTempSingle, sKitString_Temp, "Panel Weatherstrip", sProductSequenceCode_Sash, oPartInstructions)

                            ' Exit Sub ends the method here as well, so only Luxe doors whose sill
                            ' is neither ADA nor No Sill continue to the aluminum sill block.
                            Exit Sub
                        End If
                    End If

                    '' add the Exterior and Panel Bumper parts
                    If sDoorSillHeight.StartsWith("Aluminum") Then

                        ' Inswing on an aluminum sill adds a door drip, a drip extender seal of
                        ' equal length, an exterior sweep and, off the stationary end, a panel
                        ' sweep. The drip is nominal width less 1.15625, or less 1.25 with two
                        ' slabs: nominal 36 gives 34.84375 or 34.75.
                        If sPanelFilling = "Inswing" Then

                            sPartNumber = "BU661"
                            ' bIsLuxe is always True in this branch, so only the complementary
                            ' products flag decides; complementary drips subtract 1.125, or 1.1875
                            ' with two slabs, from the slab width.
                            If bIsLuxe = True AndAlso bIsComplementaryProducts = True Then
                                dCutLength_Interlock = slabSubUnit.Width - 1.125
                                If dSlabCount = 2 Then
                                    dCutLength_Interlock = slabSubUnit.Width - 1.1875
                                End If
                            Else
                                dCutLength_Interlock = dSidelitePocketWidth - 1.15625
                                If dSlabCount = 2 Then
                                    dCutLength_Interlock = dSidelitePocketWidth - 1.25
                                End If
                            End If
                            oPartInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dCutLength_Interlock)))
                            ' The drip carries the sash finish types and sash color code fields,
                            ' and its color argument is the assembly's exterior colors.
                            oPartInstructions.Add(New MultilevelBomInstruction("Finish Type", sFinishTypes))
                            oPartInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", sColorCode_Sash))
                            oPartInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", sColorAbbreviation_Sash))
                            oPartInstructions.Add(New MultilevelBomInstruction("Color_QA", sColor_QA_Sash))
                            CreatePartByLookup(oPanelAssembly, "Aluminum Extrusion", sPartNumber, sPartNumber, "Panel Door Drip", 1, sExteriorColors, "Panel Door Drip", sProductSequenceCode_Sash, oPartInstructions)

                            sPartNumber = "B5238"
                            oPartInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dCutLength_Interlock)))
                            CreatePartByLookup(oPanelAssembly, "Weatherstrip", sPartNumber, sPartNumber, "Drip Extender Seal", 1, "", "Drip Extender Seal", sProductSequenceCode_Sash, oPartInstructions)

                            '' add the Exterior Sweep
                            sPartNumber = "B5198"
                            ' The exterior sweep uses nominal width less 0.0625, but an approved
                            ' sidelite adds 0.84375 instead of the 0.65625 used by the other
                            ' parts.
                            dCutLength_Interlock = dSidelitePocketWidth - 0.0625
                            If bIsApprovedSidelite = True Then
                                dCutLength_Interlock = dSidelitePocketWidth + 0.84375
                            End If
                            oPartInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dCutLength_Interlock)))
                            CreatePartByLookup(oPanelAssembly, "Weatherstrip", sPartNumber, sPartNumber, "Sill Weatherstrip", 1, "", "Sill Weatherstrip", sProductSequenceCode_Sash, oPartInstructions)

                            ' Complementary Luxe panels pick the sweep profile by thickness, 1 3/4
                            ' or 2 1/4 inch, and cut it to the slab width less 0.1875; all other
                            ' cases use the default profile and nominal width.
                            If sPanelEnd <> "S" Then
                                If bIsLuxe AndAlso bIsComplementaryProducts = True AndAlso sMullionThickness = "1 3/4""" Then
                                    sPartNumber = "B5343"

                                ElseIf bIsLuxe AndAlso bIsComplementaryProducts = True AndAlso sMullionThickness = "2 1/4""" Then
                                    sPartNumber = "B5344"

                                Else

                                    sPartNumber = "B5197"

                                End If

                                If bIsLuxe AndAlso bIsComplementaryProducts = True Then
                                    dCutLength_Interlock = slabSubUnit.Width - 0.1875
                                Else
                                    dCutLength_Interlock = dSidelitePocketWidth - 0.0625
                                    If bIsApprovedSidelite = True Then
                                        dCutLength_Interlock = dSidelitePocketWidth + 0.65625
                                    End If
                                End If
                                oPartInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dCutLength_Interlock)))
                                CreatePartByLookup(oPanelAssembly, "Weatherstrip", sPartNumber, sPartNumber, "Panel Sweep", 1, "", "Panel Sweep", sProductSequenceCode_Sash, oPartInstructions)
                            End If

                        ElseIf sPanelFilling = "Outswing" Then

                            ' Outswing stationary ends get only an aluminum sill filler: BU605 for
                            ' two 1 3/4 inch slabs, otherwise BU663, cut to the slab width plus
                            ' 0.25 unless the sidelite is Fixed - Direct Set.
                            If sPanelEnd = "S" Then
                                sPartNumber = "BU663"
                                If dSlabCount = 2 And sMullionThickness = "1 3/4""" Then sPartNumber = "BU605"
                                If sSideliteOperation = "Fixed - Direct Set" Then
                                    dCutLength_Interlock = slabSubUnit.Width
                                Else
                                    dCutLength_Interlock = slabSubUnit.Width + 0.25
                                End If
                                oPartInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dCutLength_Interlock)))
                                oPartInstructions.Add(New MultilevelBomInstruction("Finish Type", sDoorSillFinishType))
                                CreatePartByLookup(oPanelAssembly, "Aluminum Extrusion", sPartNumber, sPartNumber, "Stationary Panel Sill Filler", 1, sDoorSillColor, "Stationary Panel Sill Filler", sProductSequenceCode_Sash, oPartInstructions)
                            Else
                                '' add the Panel Bumper Weatherstrip
                                sPartNumber = "B5259"
                                ' bIsExteriorDoor is always True inside this branch, so
                                ' complementary products alone switch the bumper and weatherstrip
                                ' to the slab width basis.
                                If bIsComplementaryProducts AndAlso bIsExteriorDoor Then
                                    dCutLength_Interlock = slabSubUnit.Width

                                    If bIsApprovedSidelite = True Then
                                        dCutLength_Interlock = slabSubUnit.Width + 0.6875

                                    End If
                                Else
                                    dCutLength_Interlock = dSidelitePocketWidth - 0.0625
                                    If bIsApprovedSidelite = True Then
                                        dCutLength_Interlock = dSidelitePocketWidth + 0.65625
                                    End If
                                End If

                                oPartInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dCutLength_Interlock)))
                                CreatePartByLookup(oPanelAssembly, "Vinyl Component", sPartNumber, sPartNumber, "Panel Bumper", 1, "", "Panel Bumper", sProductSequenceCode_Sash, oPartInstructions)

                                '' add the Threshold Weatherstrip and two corner (vertical) weatherstrips
                                sPartNumber = "B5246"
                                If bIsComplementaryProducts AndAlso bIsExteriorDoor Then
                                    dCutLength_Interlock = slabSubUnit.Width

                                    If bIsApprovedSidelite = True Then
                                        dCutLength_Interlock = slabSubUnit.Width + 0.6875
                                    End If
                                Else
                                    dCutLength_Interlock = dSidelitePocketWidth - 0.0625
                                    If bIsApprovedSidelite = True Then
                                        dCutLength_Interlock = dSidelitePocketWidth + 0.65625
                                    End If
                                End If

                                ' Quantity here is the cut length over 144 with Quantity 1, half
                                ' the factor used in the ADA branch; nominal 36 gives 35.9375 /
                                ' 144 ≈ 0.2496.
                                dTempSingle = dCutLength_Interlock / 144
                                sKitString_Temp = sProductSequenceCode_Vinyl
                                If sProductSequenceCode_Vinyl = "Rustic" Then
                                    sKitString_Temp = "Black"
                                End If
                                oPartInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dCutLength_Interlock)))
                                oPartInstructions.Add(New MultilevelBomInstruction("Quantity", CStr(1)))
                                CreatePartByLookup(oPanelAssembly, "Weatherstrip", sPartNumber, sPartNumber, "Panel Weatherstrip", dTempSingle, sKitString_Temp, "Panel Weatherstrip", sProductSequenceCode_Sash, oPartInstructions)

                            End If
                        End If
                    End If

                ElseIf bIsSlidingDoor Then
                    ' Sliding doors delegate their panel parts to
                    ' CreateBOMParts_SlidingPatioDoorMiscPanelParts; a Fixed or Stationary panel
                    ' is also flagged as installed when the Frame Assembly answer is the frame
                    ' setup with stationary panels installed.
                    CreateBOMParts_SlidingPatioDoorMiscPanelParts(oWindow, slabSubUnit, oPanelAssembly)
                    If sStileLock = "Fixed" Or sStileLock = "Stationary" Then
                        If sAssemblyName = "Frame Setup and Stationary Panel(s) Installed" Then
                            AddNewAssembyInstruction(oPanelAssembly, "Stationary Panel Installed", "True")
                        End If
                    End If

                ElseIf bIsExteriorDoor Then
                    ' Part numbers start empty and the part size at 1; unlike the Luxe branch, the
                    ' pocket width here is the slab's own width.
                    dCutLength_Interlock = 0
                    sPartNumberHolder = ""
                    sPartNumber = ""
                    dCutLength_Interlock_PartSize = 1

                    '' add the TOP RAIL CAP WEATHERSTRIP AND PROFILE
                    sInstructionList_Type = sPanelTypeHinging
                    Select Case sSideliteOperation
                        Case "Venting - Hinge Left" : sInstructionList_Type = sInstructionList_Type & "-L"
                        Case "Venting - Hinge Right" : sInstructionList_Type = sInstructionList_Type & "-R"
                    End Select

                    sPanelEnd = CommonConstants.PK_LookupAttribute(oWindow, "202", sInstructionList_Type, slabSubUnit.SubUnitName, sPanelFilling)
                    bIsApprovedSidelite = False
                    If (sPanelTypeHinging.Contains("AA") Or sPanelTypeHinging = "AL" Or sPanelTypeHinging = "AR") Then
                        If (sPanelTypeHinging.EndsWith("L") And sPanelEnd = "R") Or (sPanelTypeHinging.EndsWith("R") And sPanelEnd = "L") Then bIsApprovedSidelite = True
                    End If

                    dSidelitePocketWidth = slabSubUnit.Width

                    sPanelSpecies = GetInstructionValues(oPanelAssembly.Instructions("Panel Species"))
                    sInteriorSpecies = GetInstructionValues(oPanelAssembly.Instructions("Interior Species"))
                    sExteriorSpecies = GetInstructionValues(oPanelAssembly.Instructions("Exterior Species"))

                    '' add the cut bottom top rail cap
                    If sPanelFilling = "Outswing" And sPanelEnd <> "S" Then
                        sPartNumber = "B5609"
                        dCutLength_Interlock = dSidelitePocketWidth - 0.0625
                        If bIsApprovedSidelite = True Then
                            dCutLength_Interlock = dSidelitePocketWidth + 0.65625
                        End If
                        oPartInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dCutLength_Interlock)))
                        CreatePartByLookup(oPanelAssembly, "Vinyl Component", sPartNumber, sPartNumber, "Top Rail Cap", 1, "", "Top Rail Cap", sProductSequenceCode_Sash, oPartInstructions)
                    End If

                    sInstructionList_Finish = sInteriorSpecies
                    ' Unlike the Luxe branch, an empty interior species also maps to Oak here.
                    If (sInteriorSpecies.Contains("Fir") Or sInteriorSpecies.Contains("Pine") Or sInteriorSpecies = "Oak" Or sDoorSillHeight.Contains("Oak") Or sInteriorSpecies = "") Then sInstructionList_Finish = "Oak"

                    '' add the SweeT on bottom 
                    If sPanelFilling = "Inswing" Then
                        ' Inswing stationary ends on any sill but No Sill get a wood filler chosen
                        ' by sill type: aluminum adds 0.203125 to the slab width and forces Oak,
                        ' adjustable and the ADA thermal break default add 1/16, edge glue and
                        ' custom wood use the width. A sill matching none keeps the empty part
                        ' number and zero length set above.
                        If sPanelEnd = "S" And (sDoorSillHeight <> "No Sill") Then
                            If sDoorSillHeight.StartsWith("Aluminum") Then

                                sPartNumber = "2767"
                                dCutLength_Interlock = slabSubUnit.Width + 0.203125
                                sInstructionList_Finish = "Oak"
                            ElseIf sDoorSillHeight.Contains("Adjustable") Then
                                sPartNumber = "2863"
                                dCutLength_Interlock = slabSubUnit.Width + 1 / 16
                            ElseIf sDoorSillHeight.Contains("Edge Glue") Or sDoorSillHeight = "Custom Species Wood Sill" Then
                                sPartNumber = "2691"
                                If sMullionThickness = "2 1/4""" Then sPartNumber = "2531"
                                dCutLength_Interlock = slabSubUnit.Width

                            ElseIf sDoorSillHeight = "ADA-compliant w/ Thermal Break" Then
                                If sMullionThickness = "2 1/4""" AndAlso sSideliteOperation = "Fixed - Direct Set" Then
                                    sPartNumber = "2548"
                                    ' Thick panels with a direct set sidelite cut this filler from
                                    ' the whole window width, so a 72 inch window gives 70.453125.
                                    dCutLength_Interlock = oWindow.Width - 1.546875
                                Else
                                    sPartNumber = "2616"
                                    dCutLength_Interlock = slabSubUnit.Width + 1 / 16
                                End If
                            End If

                            oPartInstructions.Add(New MultilevelBomInstruction("Species", sInstructionList_Finish))
                            oPartInstructions.Add(New MultilevelBomInstruction("Color", sColor_Sash))
                            oPartInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dCutLength_Interlock)))

                            CreatePartByLookup(oPanelAssembly, "Wood Part", sPartNumber, sPartNumber, "Stationary Panel Sill Filler", 1, sColor_Sash, "Sill Filler", sProductSequenceCode_Sash, oPartInstructions)

                            ' Part 2767 also gets a trim piece in the actual interior species
                            ' whenever that species is not fir, pine or oak; a 36 inch slab gives
                            ' a 36.203125 trim.
                            If (sPartNumber = "2767" Or sPartNumber = "2795") And Not (sInteriorSpecies.Contains("Fir") Or sInteriorSpecies.Contains("Pine") Or sInteriorSpecies = "Oak") Then

                                sPartNumber = "1067"
                                dCutLength_Interlock = slabSubUnit.Width + 0.203125

                                oPartInstructions.Add(New MultilevelBomInstruction("Species", sInteriorSpecies))
                                oPartInstructions.Add(New MultilevelBomInstruction("Color", sColor_Sash))
                                oPartInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dCutLength_Interlock)))

                                CreatePartByLookup(oPanelAssembly, "Wood Part", sPartNumber, sPartNumber, "Stationary Panel Sill Filler Trim", 1, sColor_Sash, "Sill Filler Trim", sProductSequenceCode_Sash, oPartInstructions)
                            End If

                            ' Aluminum sills add a panel weatherstrip of quantity 1 cut to the
                            ' pocket width, with the weatherstrip color as kit string.
                            If sDoorSillHeight.StartsWith("Aluminum") Then
                                sPartNumber = "B5049"
                                dCutLength_Interlock = dSidelitePocketWidth
                                oPartInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dCutLength_Interlock)))
                                sKitString_Temp = sProductSequenceCode_Vinyl
                                CreatePartByLookup(oPanelAssembly, "Weatherstrip", sPartNumber, sPartNumber, "Panel Weatherstrip", 1, sKitString_Temp, "Panel Weatherstrip", sProductSequenceCode_Sash, oPartInstructions)
                            End If

                        ElseIf sDoorSillHeight.StartsWith("Aluminum") Or sDoorSillHeight.Contains("Adjustable") Or sDoorSillHeight.Contains("ADA") Then
                            ' Non-stationary inswing panels on aluminum, adjustable or ADA sills
                            ' get a bumper, with profile and holder number switched for 2 1/4 inch
                            ' panels, and a sill weatherstrip. A 36 inch width gives 36 / 144 =
                            ' 0.25 for the bumper and twice that, 0.5, with Quantity 2 for the
                            ' sill weatherstrip.
                            sPartNumber = "B5259" ''  bumper weatherstrip
                            sPartNumberHolder = "5171110"
                            If sMullionThickness = "2 1/4""" Then
                                sPartNumber = "B5267"
                                sPartNumberHolder = "5171610"
                            End If

                            dCutLength_Interlock = dSidelitePocketWidth
                            If bIsApprovedSidelite = True Then
                                dCutLength_Interlock = dSidelitePocketWidth + 0.6875
                            End If
                            dCutLength_Interlock_PartSize = dCutLength_Interlock / 144
                            oPartInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dCutLength_Interlock)))
                            oPartInstructions.Add(New MultilevelBomInstruction("Quantity", CStr(1)))
                            CreatePartByLookup(oPanelAssembly, "Weatherstrip", sPartNumber, sPartNumberHolder, "Sill Weatherstrip", dCutLength_Interlock_PartSize, "", "Sill Weatherstrip", sProductSequenceCode_Sash, oPartInstructions)

                            sPartNumber = "B5246" '' sill Weatherstrip
                            sPartNumberHolder = sPartNumber
                            ' Black and Rustic share a part number. A color that is none of these
                            ' uses the profile as the part number.
                            If sProductSequenceCode_Vinyl = "Beige" Then
                                sPartNumberHolder = "5160930"
                            ElseIf sProductSequenceCode_Vinyl = "Black" Or sProductSequenceCode_Vinyl = "Rustic" Then
                                sPartNumberHolder = "5161870"
                            End If

                            dCutLength_Interlock = dSidelitePocketWidth
                            If bIsApprovedSidelite = True Then
                                dCutLength_Interlock = dSidelitePocketWidth + 0.6875
                            End If

                            dCutLength_Interlock_PartSize = dCutLength_Interlock / 144
                            dCutLength_Interlock_PartSize = dCutLength_Interlock_PartSize * 2
                            oPartInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dCutLength_Interlock)))
                            oPartInstructions.Add(New MultilevelBomInstruction("Quantity", CStr(2)))
                            oPartInstructions.Add(New MultilevelBomInstruction("Weatherstrip Color", sProductSequenceCode_Vinyl))
                            CreatePartByLookup(oPanelAssembly, "Weatherstrip", sPartNumber, sPartNumberHolder, "Sill Weatherstrip", dCutLength_Interlock_PartSize, sProductSequenceCode_Vinyl, "Sill Weatherstrip", sProductSequenceCode_Sash, oPartInstructions)

                        ElseIf sDoorSillHeight.Contains("Edge Glue") Or sDoorSillHeight = "Custom Species Wood Sill" Or sDoorSillHeight = "ADA-compliant w/ Thermal Break" Then

                            '' Custom Species Wood Sill
                            sPartNumber = "B5025"
                            ' Wood sills get a bumper, panel weatherstrip and panel sweep, each of
                            ' quantity 1 cut to the pocket width, or 0.6875 longer for an approved
                            ' sidelite.
                            dCutLength_Interlock = dSidelitePocketWidth
                            If bIsApprovedSidelite = True Then
                                dCutLength_Interlock = dSidelitePocketWidth + 0.6875
                            End If
                            oPartInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dCutLength_Interlock)))
                            CreatePartByLookup(oPanelAssembly, "Vinyl Component", sPartNumber, sPartNumber, "Panel Bumper", 1, "", "Panel Bumper", sProductSequenceCode_Sash, oPartInstructions)

                            sPartNumber = "B5049"
                            dCutLength_Interlock = dSidelitePocketWidth
                            If bIsApprovedSidelite = True Then
                                dCutLength_Interlock = dSidelitePocketWidth + 0.6875
                            End If
                            oPartInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dCutLength_Interlock)))
                            sKitString_Temp = sProductSequenceCode_Vinyl
                            CreatePartByLookup(oPanelAssembly, "Weatherstrip", sPartNumber, sPartNumber, "Panel Weatherstrip", 1, sKitString_Temp, "Panel Weatherstrip", sProductSequenceCode_Sash, oPartInstructions)

                            sPartNumber = "B5035"
                            dCutLength_Interlock = dSidelitePocketWidth

                            If bIsApprovedSidelite = True Then
                                dCutLength_Interlock = dSidelitePocketWidth + 0.6875
                            End If
                            oPartInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dCutLength_Interlock)))
                            CreatePartByLookup(oPanelAssembly, "Weatherstrip", sPartNumber, sPartNumber, "Panel Sweep", 1, "", "Panel Sweep", sProductSequenceCode_Sash, oPartInstructions)
                        End If
                    ElseIf sPanelFilling = "Outswing" Then
                        ' Outswing stationary ends on ADA sills get a wood filler, switched for 2
                        ' 1/4 inch panels, and aluminum exterior trim, both at the slab width;
                        ' other stationary ends get only the aluminum filler.
                        If sPanelEnd = "S" And (sDoorSillHeight = "ADA-compliant w/ Thermal Break" Or sDoorSillHeight = "ADA-compliant w/o Thermal Break") Then
                            sPartNumber = "2635" '' stationary panel

                            If sMullionThickness = "2 1/4""" Then sPartNumber = "2800"

                            dCutLength_Interlock = slabSubUnit.Width
                            oPartInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dCutLength_Interlock)))
                            oPartInstructions.Add(New MultilevelBomInstruction("Panel Species", sPanelSpecies))
                            oPartInstructions.Add(New MultilevelBomInstruction("Interior Species", sInstructionList_Finish))
                            oPartInstructions.Add(New MultilevelBomInstruction("Exterior Species", "-"))
                            oPartInstructions.Add(New MultilevelBomInstruction("Color", sColor_Sash))
                            CreatePartByLookup(oPanelAssembly, "Wood Part", sPartNumber, sPartNumber, "Stationary Panel Sill Filler", 1, "", "Stationary Panel Sill Filler", sProductSequenceCode_Sash, oPartInstructions)

                            '' Aluminum Exterior Trim
                            sPartNumber = "B1019"
                            dCutLength_Interlock = slabSubUnit.Width
                            oPartInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dCutLength_Interlock)))
                            oPartInstructions.Add(New MultilevelBomInstruction("Finish Type", sDoorSillFinishType))
                            CreatePartByLookup(oPanelAssembly, "Aluminum Extrusion", sPartNumber, sPartNumber, "Exterior Trim", 1, sDoorSillColor, "Exterior Trim", sProductSequenceCode_Sash, oPartInstructions)
                        ElseIf sPanelEnd = "S" Then
                            sPartNumber = "BU605"
                            dCutLength_Interlock = slabSubUnit.Width
                            oPartInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dCutLength_Interlock)))
                            oPartInstructions.Add(New MultilevelBomInstruction("Finish Type", sDoorSillFinishType))
                            CreatePartByLookup(oPanelAssembly, "Aluminum Extrusion", sPartNumber, sPartNumber, "Stationary Panel Sill Filler", 1, sDoorSillColor, "Stationary Panel Sill Filler", sProductSequenceCode_Sash, oPartInstructions)
                        ElseIf sDoorSillHeight = "Oak" Or sDoorSillHeight = "Mahogany" Then
                            ' Oak and mahogany sills on non-stationary outswing panels use the
                            ' same bumper and weatherstrip pair as the inswing wood sills.
                            sPartNumber = "B5025"
                            dCutLength_Interlock = dSidelitePocketWidth
                            If bIsApprovedSidelite = True Then
                                dCutLength_Interlock = dSidelitePocketWidth + 0.6875
                            End If
                            oPartInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dCutLength_Interlock)))
                            CreatePartByLookup(oPanelAssembly, "Vinyl Component", sPartNumber, sPartNumber, "Panel Bumper", 1, "", "Panel Bumper", sProductSequenceCode_Sash, oPartInstructions)

                            sPartNumber = "B5049"
                            dCutLength_Interlock = dSidelitePocketWidth
                            If bIsApprovedSidelite = True Then
                                dCutLength_Interlock = dSidelitePocketWidth + 0.6875
                            End If
                            oPartInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dCutLength_Interlock)))
                            sKitString_Temp = sProductSequenceCode_Vinyl
                            CreatePartByLookup(oPanelAssembly, "Weatherstrip", sPartNumber, sPartNumber, "Panel Weatherstrip", 1, sKitString_Temp, "Panel Weatherstrip", sProductSequenceCode_Sash, oPartInstructions)
                        Else

                            ' Every other outswing sill gets the length-based bumper and a sill
                            ' weatherstrip with Quantity 1, each sized at cut length over 144.
                            sPartNumber = "B5259" ''  bumper weatherstrip
                            sPartNumberHolder = "5171110"
                            If sMullionThickness = "2 1/4""" Then
                                sPartNumber = "B5267"
                                sPartNumberHolder = "5171610"
                            End If

                            dCutLength_Interlock = dSidelitePocketWidth
                            If bIsApprovedSidelite = True Then
                                dCutLength_Interlock = dSidelitePocketWidth + 0.6875
                            End If
                            dCutLength_Interlock_PartSize = dCutLength_Interlock / 144

                            oPartInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dCutLength_Interlock)))
                            oPartInstructions.Add(New MultilevelBomInstruction("Quantity", CStr(1)))
                            CreatePartByLookup(oPanelAssembly, "Vinyl Component", sPartNumber, sPartNumberHolder, "Panel Bumper", dCutLength_Interlock_PartSize, "", "Panel Bumper", sProductSequenceCode_Sash, oPartInstructions)


                            '' sill 3/8 weatherstrip
                            sPartNumber = "B5246"
                            sPartNumberHolder = sPartNumber
                            If sProductSequenceCode_Vinyl = "Beige" Then
                                sPartNumberHolder = "5160930"
                            ElseIf sProductSequenceCode_Vinyl = "Black" Or sProductSequenceCode_Vinyl = "Rustic" Then
                                sPartNumberHolder = "5161870"
                            End If

                            dCutLength_Interlock = dSidelitePocketWidth
                            If bIsApprovedSidelite = True Then
                                dCutLength_Interlock = dSidelitePocketWidth + 0.6875
                            End If

                            dCutLength_Interlock_PartSize = dCutLength_Interlock / 144
                            oPartInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dCutLength_Interlock)))
                            oPartInstructions.Add(New MultilevelBomInstruction("Quantity", CStr(1)))
                            oPartInstructions.Add(New MultilevelBomInstruction("Weatherstrip Color", sProductSequenceCode_Vinyl))
                            '' sill Weatherstrip
                            CreatePartByLookup(oPanelAssembly, "Weatherstrip", sPartNumber, sPartNumberHolder, "Sill Weatherstrip", dCutLength_Interlock_PartSize, sProductSequenceCode_Vinyl, "Sill Weatherstrip", sProductSequenceCode_Sash, oPartInstructions)


                            ' ADA sills repeat the same sill weatherstrip part, color and length,
                            ' so those panels end up with two lines for it.
                            If sDoorSillHeight.Contains("ADA") Then
                                sPartNumber = "B5246"  ' sill 3/8 weatherstrip
                                If sProductSequenceCode_Vinyl = "Beige" Then
                                    sPartNumberHolder = "5160930"
                                ElseIf sProductSequenceCode_Vinyl = "Black" Or sProductSequenceCode_Vinyl = "Rustic" Then
                                    sPartNumberHolder = "5161870"
                                End If

                                dCutLength_Interlock = dSidelitePocketWidth
                                If bIsApprovedSidelite = True Then
                                    dCutLength_Interlock = dSidelitePocketWidth + 0.6875
                                End If
                                dCutLength_Interlock_PartSize = dCutLength_Interlock / 144
                                oPartInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dCutLength_Interlock)))
                                oPartInstructions.Add(New MultilevelBomInstruction("Quantity", CStr(1)))
                                oPartInstructions.Add(New MultilevelBomInstruction("Weatherstrip Color", sProductSequenceCode_Vinyl))
                                CreatePartByLookup(oPanelAssembly, "Weatherstrip", sPartNumber, sPartNumberHolder, "Sill Weatherstrip", dCutLength_Interlock_PartSize, sProductSequenceCode_Vinyl, "Sill Weatherstrip", sProductSequenceCode_Sash, oPartInstructions)
                            End If
                        End If
                    End If

                    ' Adjustable wood cap sills on inswing doors also get a panel door drip one
                    ' inch shorter than the slab, with a different profile for the stationary end;
                    ' it is added after the sill parts above.
                    If sPanelFilling = "Inswing" And sDoorSillHeight = "Adjustable Wood Cap" Then

                        If sPanelEnd = "S" Then
                            sPartNumber = "B1111"
                            dCutLength_Interlock = slabSubUnit.Width - 1
                            oPartInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dCutLength_Interlock)))
                            oPartInstructions.Add(New MultilevelBomInstruction("Color", sDoorSillColor))
                            oPartInstructions.Add(New MultilevelBomInstruction("Finish Type", sDoorSillFinishType))
                            CreatePartByLookup(oPanelAssembly, "Aluminum Extrusion", sPartNumber, sPartNumber, "Panel Door Drip", 1, sDoorSillColor, "Panel Door Drip", sProductSequenceCode_Sash, oPartInstructions)
                        Else
                            sPartNumber = "B1109"
                            dCutLength_Interlock = slabSubUnit.Width - 1
                            oPartInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dCutLength_Interlock)))
                            oPartInstructions.Add(New MultilevelBomInstruction("Color", sDoorSillColor))
                            oPartInstructions.Add(New MultilevelBomInstruction("Finish Type", sDoorSillFinishType))
                            CreatePartByLookup(oPanelAssembly, "Aluminum Extrusion", sPartNumber, sPartNumber, "Panel Door Drip", 1, sDoorSillColor, "Panel Door Drip", sProductSequenceCode_Sash, oPartInstructions)
                        End If
                    End If


                    ' Lookup 418 is keyed by hinging code and panel position; an empty result
                    ' counts as No, and only Yes together with margin cover Yes and Outswing adds
                    ' the margin cover.
                    sMullExt = CommonConstants.PK_LookupAttribute(oWindow, "418", sPanelTypeHinging, CStr(dPanelCount), "-")
                    If sMullExt = "" Then sMullExt = "No"

                    If sAstragalMarginCover = "Yes" And sMullExt = "Yes" And sPanelFilling = "Outswing" Then
                        ' The suffix is stripped only when the exterior colors are not unfinished,
                        ' empty or primed; an Unfinished or primed color then becomes Primed.
                        sColor = sColor_MarginCover
                        If sExteriorColors = "Unfinished" Or sExteriorColors = "" Or sExteriorColors.Contains("Primed") Then
                        ElseIf sColor.EndsWith(" K-Kron2") Then
                            sColor = sColor.Replace(" K-Kron2", "")
                        End If

                        If sColor = "Unfinished" Then sColor = "Primed"
                        If sColor.Contains("Primed") Then
                            sColor = "Primed"
                        End If

                        ' The cover runs the slab height; the Luxe series uses the other profile.
                        dCutLength_Interlock = slabSubUnit.Height
                        sPartNumber = "B1603"
                        If bIsLuxe Then
                            sPartNumber = "B1604"
                        End If

                        AddPartsAndInstructions(oWindow, oPanelAssembly, oPanelAssembly, "",
                                                "Astragal Margin Cover", 1, sPartNumber, "Astragal Margin Cover", "-",
                                                "Quantity", "1",
                                                "Profile", sPartNumber,
                                                "Cut Length", CStr(dCutLength_Interlock),
                                                "Exterior Color", sColor_MarginCover,
                                                "Color", sColor_MarginCover,
                                                "Cut Angle 1", "90",
                                                "Cut Angle 2", "90",
                                                "Part Orientation", "Vertical",
                                                "Part Class", "Aluminum Extrusion",
                                                "Part Type", "Astragal Margin Cover"
                        )
                        Dim oPartLine As MultilevelBomPart
                        ' As in the folding branch, the last part in the list is taken as the
                        ' margin cover just added.
                        oPartLine = oPanelAssembly.Parts(oPanelAssembly.Parts.Count - 1)
                        If oPartLine.Instructions("Exterior Finish") Is Nothing Then
                            Dim sTempFinish As String
                            sTempFinish = GetSpeciesFinishColorDescription(DirectCast(oWindow, WeltaRia.Window), "Sash", "Exterior").Finish

                            ' An empty finish falls back to the margin cover finish; primed
                            ' colors, the suffix finish or Unfinished become the fluoropolymer
                            ' finish, which like anodized is written as Finish Type.
                            If sFinishTypes = "" Then sFinishTypes = sFinish_MarginCover
                            If sColor.Contains("Primed") Or sFinishTypes = "K-Kron2" Or sFinishTypes = "Unfinished" Then
                                sFinishTypes = "70% Fluoropolymer"
                            End If

                            If (sFinishTypes.Contains("70% Fluoropolymer")) Or (sFinishTypes = "Anodized") Then
                                AddNewPartInstruction(oPartLine, "Finish Type", sFinishTypes)
                            End If
                            ' Color code, abbreviation, QA color, finish (when none is set yet) and
                            ' part class are only added when the color is not primed.
                            If sColor <> "Primed" Then
                                AddNewPartInstruction(oPartLine, "Milenix Color Code", sColorCode_MarginCover)
                                AddNewPartInstruction(oPartLine, "Color Abbreviation", sColorAbbreviation_MarginCover)
                                AddNewPartInstruction(oPartLine, "Color_QA", sColor_QA_MarginCover)
                                If oPartLine.Instructions("Finish Type") Is Nothing Then AddNewPartInstruction(oPartLine, "Finish Type", sFinish_MarginCover)
                                AddNewPartInstruction(oPartLine, "Part Class", "Aluminum Extrusion")
                            End If
                        End If

                        ' The margin cover weatherstrip follows the folding branch's rule: cut to
                        ' the slab height, with Beige selecting the alternate part number.
                        oPartInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(dCutLength_Interlock)))
                        oPartInstructions.Add(New MultilevelBomInstruction("Weatherstrip Color", sProductSequenceCode_Vinyl))

                        sPartNumber_TempValue = "5157340"
                        If sProductSequenceCode_Vinyl = "Beige" Then sPartNumber_TempValue = "5066980"
                        CreatePartByLookup(oPanelAssembly, "Weatherstrip", "B5099", sPartNumber_TempValue, "Margin Cover Weatherstrip " & sProductSequenceCode_Vinyl, 1, "", "Astragal Weatherstrip " & sProductSequenceCode_Vinyl, "", oPartInstructions)

                    End If

                End If

                ' Only the first slab whose label matches is built; this Return leaves both the
                ' loop and the method after it.
                Return
            Next

        End If
    End Sub

#End Region

#End Region

End Class
