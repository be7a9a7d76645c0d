' Builds the bill of materials for one combination storm window unit. It adds aluminium extrusions
' with their cut, slot and brace instructions, and hardware, weatherstrip, glazing boot, mesh and
' spline lookups, under each assembly component. The sub first reads the window's answers, glass
' sizes and colour data. It then walks the assembly in order and dispatches on component name,
' product type and segment orientation. Every extrusion goes through
' CreatePartGeoBOM_GetCompSettings and then CreatePartGeoBOM_CreatePart on the shared CompSetting,
' so those two calls must stay paired. Glass allowances, counters and instruction lists are shared
' across components, so component order changes the output.
Imports WeltaRia
Imports ZALDETIA.CommonConstants
Imports TormeVex

'**************************************************************************
'*
'*      File:           BillOfMaterials_Screens.vb
'*      
'*      Abstract:       Used to house functions used to calculate or generate values for 
'*                      the Bill of Materials special functions used in S.F. Lookups, B.O.M. Lookups.
'*
'*      STARTED:        2013
'*
'*************************************************************************

Partial Public Class BillOfMaterials_Screens
    Inherits VSAPKLibrary
    '****************************************************************************************************

#Region "Combos"
    ''' <summary>
    ''' Adds the combination storm window parts for one unit to the assembly. Each frame, insert
    ''' and screen component gets its aluminium extrusions with cut and slot instructions, then
    ''' the hardware, weatherstrip, glazing boot, mesh and spline lookups. Which branch runs
    ''' depends on BaseProductType, the series name and the "Unit Type" answer.
    ''' </summary>
    Private Sub CreateBOMParts_StormWindowCombination(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)

        ' One CompSettings object serves the whole call. Each extrusion block fills it through
        ' GetCompSettings and then hands it to CreatePart, and the segment length helpers receive
        ' it too. Nothing here resets it between parts. Each length calculation is therefore given
        ' whatever the last GetCompSettings call left, and on the first frame pass that is the
        ' freshly constructed object.
        Dim CompSetting As New CompSettings

        Dim instructions As New MultilevelBomInstructionList
        ' instructions_UG carries colour, profile, part orientation and mesh cut-length entries
        ' for the hardware and mesh lookups. instructions_WS carries part name and cut-length
        ' entries for the pile, boot and spline lookups. Both are created once per call, and this
        ' method only ever appends to them. At each lookup the list therefore also holds every
        ' entry added before it in this call, across all components.
        Dim instructions_UG As New MultilevelBomInstructionList
        Dim instructions_WS As New MultilevelBomInstructionList

        Dim ParentWidth, ParentHeight As Dimension
        Dim instructions_FrameMeeting As New MultilevelBomInstructionList()

        Dim transomXCompSegs() As CompSegment

        Dim oColor As CSSharedFunctions.MilenixSpeciesFinishColorInfo
        Dim oColor_Interior As CSSharedFunctions.MilenixSpeciesFinishColorInfo

        Dim GWBreakAllowance, BraceAllowance As Single
        Dim ParentWidth_GWidth1 As Single, ParentWidth_GWidth2 As Single, ParentWidth_GWidth3 As Single
        Dim ParentHeight_GHeight1 As Single, ParentHeight_GHeight2 As Single, ParentHeight_GHeight3 As Single
        Dim Transom_GWidth1 As Single, Transom_GWidth2 As Single, Transom_GWidth3 As Single
        Dim Meeting_GHeight1 As Single, Meeting_GHeight2 As Single, Meeting_GHeight3 As Single
        Dim PG_FramingMember As String = ""
        Dim PG_MeetingRail As String = ""
        Dim PG_TransomRail As String = ""
        Dim JoinSize As Single = 0.0
        Dim ComboLengths_SillStile As Single = 0
        Dim ComboLengths_RailTBrace As Single = 0
        ' The four slant values are method-level and shared by every insert and screen channel, so
        ' they persist between components and segments. That is why each component case, and most
        ' product branches, zero them before choosing a set. A series and unit-type pair with no
        ' listed set passes those zeros into the settings call.
        Dim SlantAmt As Single
        Dim SlantAmt_LR As Single
        Dim SillSlantQty As Single
        Dim SillSlanting As Single

        ' PartNumber, PartName and PartDescription are reused by every part in the call, and
        ' nothing clears them. Each block assigns all three just before its CreatePart or lookup
        ' call. A new block that left one out would pass the value from the previous part.
        Dim PartNumber As String = ""
        Dim PartName As String = ""
        Dim PartDescription As String = ""
        ' ExtraInstructions is the one instruction list handed to every CreatePart call, across
        ' all components and segments. It is created here and afterwards only appended to; no line
        ' in this method removes entries. At each CreatePart call it therefore also holds the
        ' entries added for earlier extrusions, such as earlier Finish Type, Color, slot and
        ' saw-type instructions.
        Dim ExtraInstructions As New MultilevelBomInstructionList()
        ' Single locals start at zero in VB, so Slot1, Slot2, SlotA, SlotB and SlotD read 0 until
        ' a branch assigns them. They are declared at method level and never cleared. A value set
        ' for one frame segment is still present on later segments and on later frame components.
        Dim Slot1, Slot2, SlotA, SlotB, SlotD As Single
        Dim CalledOutWidth As String = ""
        Dim Meeting_Center_Brace_Location As Single
        Dim LeftCenterBrace, RightCenterBrace As Single
        Dim RigidSplineSpace As Single

        'Variables for Parent's base Product
        Dim ParentWindowXComps() As CompSegment

        Dim ParentCallWidth, ParentCallHeight As Dimension
        Dim BaseProductType As String = ""
        Dim BaseUnit As String = ""
        Dim Line_SeriesName As String = ""

        Dim index As Integer

        Dim xSegs() As CompSegment

        ' Both counters start at zero on each call and only ever rise. The triple-slider branches
        ' compare them with 1 and 2, so the first matching component handles the left glass and
        ' the second handles the right. StationaryInsert_Count is raised by Combination Screen
        ' components, not by Stationary Insert ones.
        Dim ActiveInsert_Count As Integer = 0
        Dim StationaryInsert_Count As Integer = 0

        ' A one-element array lets the single window be wrapped in a WindowList for the
        ' segment lookups.
        Dim oWindows(0) As AWindow
        oWindows(0) = oWindow

        ' These first reads are repeated further down before anything uses them. glass(0) and
        ' glass(1) are indexed with no count check, and the triple-slider branches later index
        ' glass(2) the same way. The window's glass list must hold those entries for each branch
        ' that reads them.
        GWBreakAllowance = oWindow.glass(0).Width
        BraceAllowance = oWindow.glass(1).Width
        Transom_GWidth2 = oWindow.Width


        ' Frame segments for the whole unit. The frame loop walks these by index and cuts one
        ' member per segment.
        transomXCompSegs = CSSharedFunctions.GetConfigurationsCompSegs_ADPTempWorkaround(New WindowList(oWindows), False, False, True)

        ' SeriesName and BaseProductType are compared as text throughout the method. Every branch
        ' test depends on the exact string that ToString returns for them, including casing and
        ' spacing.
        Line_SeriesName = oWindow.SeriesName.ToString
        BaseProductType = oWindow.BaseProductType.ToString
        ' BaseUnit, the Model answer, is used only in the gate that decides whether any part is
        ' added. Line_UnitType, the Unit Type answer, chooses between the "Traditional" and
        ' "Sterling" sets of length additions and slants. It also chooses between the slide-lock
        ' hardware and the foam-pad hardware for the frame.
        BaseUnit = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model")
        Dim Line_UnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type")
        Dim Line_FrameFinish As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Frame Finish")
        ' The Combination Color answer is a separate source from the colour object read next. The
        ' finish type and the three colour entries in instructions_UG all come from that object,
        ' not from this answer.
        Dim Line_StormFinish As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Combination Color")

        ' Exterior colour data feeds the finish, colour code and QA colour instructions on
        ' every extrusion. Line_StormFinish goes on as the "Color" instruction.
        oColor = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Combination", "Exterior")
        oColor_Interior = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Combination", "Interior")
        ' The names cross over here: Color_QA takes the object's ColorCode, and ColorForQA takes
        ' the object's Color_QA. Color_QA is written as the colour-code entry in instructions_UG.
        ' ColorForQA is written as that list's Color_QA entry.
        Dim Color_QA As String = oColor.ColorCode
        Dim ColorAbbreviation As String = oColor.ColorAbbreviation
        Dim ColorForQA As String = oColor.Color_QA
        Dim ColorFinish As String = oColor.ColorFinish
        ' FinishType is appended as the Finish Type instruction before every CreatePart call in
        ' the method, for frame members and channels alike.
        Dim FinishType As String = oColor.Finish

        Dim WSTPPart_Instructions As New MultilevelBomInstructionList
        ' GWBreakAllowance and BraceAllowance feed every screen, pile and boot length below.
        ' GWBreakAllowance is the first glass width; BraceAllowance is the second glass width
        ' until a triple-slider branch replaces it.
        GWBreakAllowance = oWindow.glass(0).Width
        BraceAllowance = oWindow.glass(1).Width
        Transom_GWidth1 = oWindow.glass(0).Height
        ' Meeting_GHeight1 keeps the second glass height for the rest of the call. It is the base
        ' that the hung stile slot positions are measured from.
        Meeting_GHeight1 = oWindow.glass(1).Height
        ' ParentCallWidth is the Call Width dimension itself. The non-Ultra double-slider
        ' crossbrace reads its BackendName. The Ultra branches instead read
        ' oWindow.Dimensions("Call Width").CurrentAnswer.DisplayName afresh each time.
        ParentCallWidth = oWindow.Dimensions("Call Width")
        ParentCallHeight = oWindow.Dimensions("Call Height")
        PG_MeetingRail = ""
        Transom_GWidth1 = 0
        Transom_GWidth2 = 0
        Transom_GWidth3 = 0
        Meeting_GHeight2 = 0
        ' Every lookup part below is tagged with this frame sequence code.
        Dim FrameSequenceCode As String = CSSharedFunctions.CustomString("ReturnProductSequenceCodeFrame", oWindow.ParentCommon, oWindow)

        ' The strike test below reads this value. It holds the first glass width.
        ParentWidth_GWidth1 = oWindow.glass(0).Width
        ParentHeight_GHeight1 = oWindow.glass(0).Height

        Dim sashInstructions As New MultilevelBomInstructionList()
        Dim ConfigCS As String = ""
        Dim GlassSeatPosition As CompSettings
        Dim GBInstructions As New MultilevelBomInstructionList()
        Dim ConfigCS_SashFraming As CompSettings
        Dim SeriesOverride As Integer
        Dim RailTBrace As String = ""
        Dim PG_RailTBrace As String = ""
        Dim StileSill As String = ""
        Dim slantoffset As Double = 0.31258
        Dim SlantFinish_Interior As String = ""
        SlantAmt = 0
        Dim SillSlantDimension As Single


        ' Nothing is added unless the product type contains "Combination" or the Model answer
        ' is "Complete Unit".
        If BaseProductType.Contains("Combination") Or BaseUnit = "Complete Unit" Then

            Dim StormPartCount As Integer = 0
            Dim FramePartCount As Integer = 0

            'Calculate the bottom of the inserts for double hung and single hung product types
            Dim InsertBottomEdge As Double
            Dim InsertBottomEdgeWidth As Double
            Dim GlassSizingInfo As TemplateSizingInfo
            ' oComponent is the loop variable over oAssembly, and it is the parent argument of
            ' every CreatePart and CreatePartByLookup call. Each part lands under the component
            ' currently being handled. After the frame's segment loop, the hardware lookups still
            ' attach to that same frame component.
            Dim oComponent As MultilevelBom

            ' Components are handled in assembly order, and that order matters. The insert
            ' counters below choose which triple-slider side gets channels. BraceAllowance is
            ' replaced with glass(2).Width inside the triple-slider branches, and every later
            ' length in this call uses the new value.
            For Each oComponent In oAssembly

                ' Names are compared exactly, including case and spacing. A component named
                ' anything other than the three cases falls through and adds no parts. A name that
                ' appears twice in the assembly runs its case twice, and the triple-slider
                ' counters depend on exactly that to split the left and right panels.
                Select Case oComponent.Name

                    Case "Combination Frame"
                        ' One pass per frame segment. Part numbers and slot data depend on the
                        ' segment's orientation and on BaseProductType.
                        For CompIndex As Integer = 0 To transomXCompSegs.Length - 1
                            Dim xSeg As CompSegment = transomXCompSegs(CompIndex)

                            ' The branches compare this text with "Sill", "Head", "LeftSide" and
                            ' "RightSide". A segment with any other orientation text sets no
                            ' angle, matches no part case and adds nothing. The length calculation
                            ' below still runs for it.
                            Dim Orientation As String = xSeg.Orientation.ToString

                            ' Neighbours wrap around, so the segments are treated as a closed
                            ' ring. Example: with four segments, segment 0 has left neighbour 3
                            ' and right neighbour 1, and segment 3 has right neighbour 0. With a
                            ' single segment, both neighbours are that segment. An empty array
                            ' never enters the loop.
                            Dim LeftIndex As Integer = CompIndex - 1
                            If LeftIndex < 0 Then LeftIndex = transomXCompSegs.Length - 1
                            Dim LeftComp As CompSegment = transomXCompSegs(LeftIndex)
                            Dim LeftOrientation As String = LeftComp.Orientation.ToString

                            Dim RightIndex As Integer = CompIndex + 1
                            If RightIndex > transomXCompSegs.Length - 1 Then RightIndex = 0
                            Dim RightComp As CompSegment = transomXCompSegs(RightIndex)
                            Dim RightOrientation As String = RightComp.Orientation.ToString

                            ' TransomAngle is a Double, and the two angles are Single; 14 converts
                            ' without loss. The stile, head and crossbrace cases later set
                            ' TransomAngle to 0, but by then the angles have already been copied
                            ' from it.
                            Dim TransomAngle As Double = 14
                            Dim BevelAngle As Single
                            Dim EndCutAngle As Single
                            ' A VB local declared inside a loop body keeps its last value between
                            ' iterations unless it has an initializer. This explicit reset is what
                            ' stops one segment's angles carrying into the next. TransomAngle has
                            ' an initializer, so it is back at 14 on each pass.
                            BevelAngle = 0.0 : EndCutAngle = 0.0

                            ' Only a LeftSide segment gets the bevel, and only a RightSide
                            ' segment gets the end cut. Both use the same angle of 14. Every
                            ' other orientation gets zero for both.
                            If Orientation = "LeftSide" Then
                                BevelAngle = TransomAngle
                                EndCutAngle = 0.0
                            ElseIf Orientation = "RightSide" Then
                                BevelAngle = 0.0
                                EndCutAngle = TransomAngle
                            Else
                                BevelAngle = 0.0
                                EndCutAngle = 0.0
                            End If

                            Dim TransomAddition As Single = 0
                            Dim TransomAddtition_DHorSH As Single
                            Dim Addition_TransomRailLengths As Single
                            Dim Addition_TransomStileLength As Single

                            Dim Addition_Transom_Sill_StileLength As Single
                            Dim Addition_Transom_MeetingRailLength As Single

                            Dim Distance_RailLengths As Single
                            Dim Distance_StileLength As Single

                            ' The same loop-local rule applies here. These additions are zeroed
                            ' for each segment, so a series pair with no listed set passes zeros
                            ' to GetCompSettings rather than values from the previous segment. The
                            ' slider branch zeroes the first four again before its own
                            ' assignments.
                            TransomAddtition_DHorSH = 0 : Addition_TransomRailLengths = 0 : Addition_TransomStileLength = 0
                            Addition_Transom_Sill_StileLength = 0 : Addition_Transom_MeetingRailLength = 0
                            Distance_RailLengths = 0 : Distance_StileLength = 0

                            'Create B1302 
                            Dim transomXCompSegs_withADPs() As CompSegment = CSSharedFunctions.GetConfigurationsCompSegs_ADPTempWorkaround(New WindowList(oWindows), False, False, True)

                            'Get Face font for the ADP holes
                            Dim TransomXComponents() As CompSegment = SharedLibrary.CalcComLengthHelpers.CalcCompLengths(transomXCompSegs_withADPs, CompSetting)

                            ' TransomXComponents, the rotated array, is what CreatePart receives
                            ' as the whole frame. The single xSeg passed beside it comes from
                            ' transomXCompSegs, the array fetched before the loop, not from this
                            ' rotated one.
                            TransomXComponents = CSSharedFunctions.RotateCompSegments(TransomXComponents)

                            ' These additions apply to hung units only. Ultra or Classic
                            ' Traditional takes the first set. Heritage Traditional, Ultra
                            ' Sterling and Heritage Sterling take the second. Any other
                            ' combination keeps the zeros set above.
                            Select Case BaseProductType
                                Case "DoubleHung", "SingleHung"
                                    ' Example: a "DoubleHung" unit in the "Classic Series" with
                                    ' unit type "Traditional" takes this set. That is -2.0659 for
                                    ' the unit term and -0.7935 for rails, stiles and the sill
                                    ' stile. A "Classic Series" unit with "Sterling" matches
                                    ' neither test and keeps all zeros.
                                    If (Line_SeriesName = "Ultra Series" Or Line_SeriesName = "Classic Series") And Line_UnitType = "Traditional" Then
                                        TransomAddtition_DHorSH = -2.0659
                                        Addition_TransomRailLengths = -0.7935
                                        Addition_TransomStileLength = -0.7935
                                        Addition_Transom_Sill_StileLength = -0.7935
                                        Addition_Transom_MeetingRailLength = -1.6172

                                    ElseIf (Line_SeriesName = "Heritage Series" And Line_UnitType = "Traditional") Or ((Line_SeriesName = "Ultra Series" Or Line_SeriesName = "Heritage Series") And Line_UnitType = "Sterling") Then
                                        TransomAddtition_DHorSH = -2.09715
                                        Addition_TransomRailLengths = -0.82475
                                        Addition_TransomStileLength = -0.82475
                                        Addition_Transom_Sill_StileLength = -0.82475
                                        Addition_Transom_MeetingRailLength = -1.64845
                                    End If
                            End Select

                            ' Only the four product-type strings named here cut frame members. Any
                            ' other product type falls into Case Else and adds no extrusion for
                            ' any segment. The hardware block after the segment loop still runs
                            ' for it, and the strike test runs for any product type containing
                            ' "Slider".
                            Select Case BaseProductType

                                Case "DoubleHung", "SingleHung"

                                    ' For hung units, each sill segment yields two extrusions, and
                                    ' each stile and head segment yields one. A frame with one
                                    ' segment per side therefore gives five members.
                                    Select Case Orientation

                                        Case "Sill"

                                            PartNumber = "B1302"
                                            PartName = "Frame Bottom Rail"
                                            PartDescription = BOM_CreatePartDescription(PartName, "", "", Orientation)


                                            ExtraInstructions.Add(New MultilevelBomInstruction("Finish Type", FinishType))
                                            ExtraInstructions.Add(New MultilevelBomInstruction("Color", Line_StormFinish))

                                            ' The three colour entries go into instructions_UG,
                                            ' which CreatePart never receives. They reach the BOM
                                            ' only through the hardware and mesh lookups made
                                            ' later with that list. Each frame member adds another
                                            ' copy of all three.
                                            instructions_UG.Add(New MultilevelBomInstruction("Milenix Color Code", Color_QA))
                                            instructions_UG.Add(New MultilevelBomInstruction("Color Abbreviation", ColorAbbreviation))
                                            instructions_UG.Add(New MultilevelBomInstruction("Color_QA", ColorForQA))

                                            ' Saw Part Type separates rail cuts from stile cuts.
                                            ' Hung rails and sills use "DH Rail" and hung stiles
                                            ' "DH Stile"; the slider members use "Slider Rail" and
                                            ' "Slider Stile".
                                            ExtraInstructions.Add(New MultilevelBomInstruction("Saw Part Type", "DH Rail"))
                                            ' The 5th to 8th arguments carry the series
                                            ' additions for the unit, rails, stiles and sill
                                            ' stile. "SL" in the 19th string position marks the
                                            ' sill member.
                                            CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, TransomAddtition_DHorSH, Addition_TransomRailLengths, Addition_TransomStileLength, Addition_Transom_Sill_StileLength, "", "", "", "", "", "", "", "", "", "", "SL", "", "", "", CompSetting)
                                            ' CompSetting must be filled by the GetCompSettings
                                            ' call just above. CreatePart reads whatever
                                            ' CompSetting holds at that moment.
                                            CreatePartGeoBOM_CreatePart(PartDescription, PartNumber, "Aluminum Extrusion", PartName, 0.0F, CompSetting, oWindow, oComponent, TransomXComponents, xSeg, ExtraInstructions)

                                            ' Each sill segment produces two parts: the bottom
                                            ' rail and a B1311 sill extender cut from the same
                                            ' segment. The extender also passes "SD" in the 12th
                                            ' string position.
                                            PartNumber = "B1311"
                                            PartName = "Sill Extender"
                                            PartDescription = BOM_CreatePartDescription(PartName, "", "", Orientation)

                                            ' Finish Type and Color are appended a second time
                                            ' here, not replaced. At the extender's CreatePart
                                            ' call the list holds the bottom rail's entries as
                                            ' well as these.
                                            ExtraInstructions.Add(New MultilevelBomInstruction("Finish Type", FinishType))
                                            ExtraInstructions.Add(New MultilevelBomInstruction("Color", Line_StormFinish))

                                            instructions_UG.Add(New MultilevelBomInstruction("Milenix Color Code", Color_QA))
                                            instructions_UG.Add(New MultilevelBomInstruction("Color Abbreviation", ColorAbbreviation))
                                            instructions_UG.Add(New MultilevelBomInstruction("Color_QA", ColorForQA))
                                            ' Apart from its codes, the extender passes exactly
                                            ' the bottom rail's four additions. In the 19th string
                                            ' position it passes "SD" where the bottom rail passed
                                            ' "SL".
                                            CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, TransomAddtition_DHorSH, Addition_TransomRailLengths, Addition_TransomStileLength, Addition_Transom_Sill_StileLength, "", "", "", "SD", "", "", "", "", "", "", "SD", "", "", "", CompSetting)
                                            CreatePartGeoBOM_CreatePart(PartDescription, PartNumber, "Aluminum Extrusion", PartName, 0.0F, CompSetting, oWindow, oComponent, TransomXComponents, xSeg, ExtraInstructions)

                                            'CreateTransom Meeting Cross Brace
                                            PartNumber = "B1305"
                                            PartName = "Cross Brace"
                                            PartDescription = BOM_CreatePartDescription(PartName)
                                            ' ComboLengths_RailTBrace takes the custom cross-brace
                                            ' value here. Every later use in this call first sets
                                            ' it to 0 and then recomputes it, so this value never
                                            ' reaches a pile, boot, mesh or spline cut length.
                                            ComboLengths_RailTBrace = CSSharedFunctions.CustomValue("CalcCombo_CrossBrace", oWindow.ParentCommon, oWindow)


                                        Case "LeftSide", "RightSide"

                                            PartNumber = "B1301"
                                            PartName = "Frame Stile"
                                            TransomAngle = 0.0
                                            ' BevelAngle is cleared here but EndCutAngle is not.
                                            ' A right-hand hung stile therefore still carries
                                            ' the 14 end-cut instruction, and a left-hand one
                                            ' carries none.
                                            BevelAngle = 0.0
                                            PartDescription = BOM_CreatePartDescription(PartName, "", "", Orientation)
                                            ' Meeting_GHeight1 holds the glass(1) height, so
                                            ' SlotADistance is that height plus 0.3125. With a zero
                                            ' height that gives SlotA = 0.3125 / 2 + 0.3906 = 0.54685,
                                            ' SlotB = 0.3125 + 1.953 = 2.2655 and SlotD = 1.25.
                                            Dim SlotADistance As Single = Meeting_GHeight1 + 0.3125
                                            ' Slot values are assigned only for DoubleHung units
                                            ' in Ultra or Classic series. Every other case
                                            ' writes whatever the slot variables already hold
                                            ' into the instructions below.
                                            If (BaseProductType = "DoubleHung" And (Line_SeriesName = "Ultra Series" Or Line_SeriesName = "Classic Series")) Then
                                                ' Slot 1 and Slot 2 are fixed constants, while Slot
                                                ' A, B and D move with the upper glass height.
                                                ' Example: a glass(1) height of 30 gives
                                                ' SlotADistance 30.3125. That makes SlotA 30.3125 /
                                                ' 2 + 0.3906 = 15.54685, SlotB 32.2655 and SlotD
                                                ' 31.25.
                                                Slot1 = 0.328
                                                Slot2 = 1.875
                                                SlotA = SlotADistance / 2.0 + 0.3906
                                                SlotB = SlotADistance + 1.953
                                                SlotD = SlotADistance + 0.9375
                                            Else

                                            End If

                                            ' All five slot instructions are written for every
                                            ' hung stile, LeftSide and RightSide alike. Both
                                            ' stiles of a unit therefore get the same notch set.
                                            ExtraInstructions.Add(New MultilevelBomInstruction("Slot 1 Location", CType(Slot1, String)))
                                            ExtraInstructions.Add(New MultilevelBomInstruction("Slot 2 Location", CType(Slot2, String)))
                                            ExtraInstructions.Add(New MultilevelBomInstruction("Slot A Location", CType(SlotA, String)))
                                            ExtraInstructions.Add(New MultilevelBomInstruction("Slot B Location", CType(SlotB, String)))
                                            ExtraInstructions.Add(New MultilevelBomInstruction("Slot D Location", CType(SlotD, String)))
                                            ' The notch list is pipe-delimited in slot order.
                                            ' Example: "| 0.328 | 1.875 | 0.54685 | 2.2655 |
                                            ' 1.25 |".
                                            ExtraInstructions.Add(New MultilevelBomInstruction("Notch Locations", "| " & Slot1 & " | " & Slot2 & " | " & SlotA & " | " & SlotB & " | " & SlotD & " |"))
                                            ' Among hung members, only the stiles add angle
                                            ' instructions. The hung bottom rail, sill extender
                                            ' and head add none.
                                            ExtraInstructions.AddRange(AddBevelAndEdgeAngleInstructions(BevelAngle, EndCutAngle))
                                            ExtraInstructions.Add(New MultilevelBomInstruction("Finish Type", FinishType))
                                            ExtraInstructions.Add(New MultilevelBomInstruction("Color", Line_StormFinish))

                                            instructions_UG.Add(New MultilevelBomInstruction("Milenix Color Code", Color_QA))
                                            instructions_UG.Add(New MultilevelBomInstruction("Color Abbreviation", ColorAbbreviation))
                                            instructions_UG.Add(New MultilevelBomInstruction("Color_QA", ColorForQA))

                                            ExtraInstructions.Add(New MultilevelBomInstruction("Saw Part Type", "DH Stile"))
                                            ' Hung stiles and heads pass an empty string in every
                                            ' code position. Only the hung sill members carry "SL"
                                            ' or "SD".
                                            CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, TransomAddtition_DHorSH, Addition_TransomRailLengths, Addition_TransomStileLength, Addition_Transom_Sill_StileLength, "", "", "", "", "", "", "", "", "", "", "", "", "", "", CompSetting)
                                            CreatePartGeoBOM_CreatePart(PartDescription, PartNumber, "Aluminum Extrusion", PartName, 0.0F, CompSetting, oWindow, oComponent, TransomXComponents, xSeg, ExtraInstructions)

                                        Case "Head"

                                            PartNumber = "B1300"
                                            PartName = "Frame Top Rail"
                                            PartDescription = BOM_CreatePartDescription(PartName, "", "", Orientation)

                                            ExtraInstructions.Add(New MultilevelBomInstruction("Finish Type", FinishType))
                                            ExtraInstructions.Add(New MultilevelBomInstruction("Color", Line_StormFinish))

                                            instructions_UG.Add(New MultilevelBomInstruction("Milenix Color Code", Color_QA))
                                            instructions_UG.Add(New MultilevelBomInstruction("Color Abbreviation", ColorAbbreviation))
                                            instructions_UG.Add(New MultilevelBomInstruction("Color_QA", ColorForQA))

                                            ' The hung head repeats the bottom rail's instructions
                                            ' and additions. It differs only in its part number,
                                            ' its orientation and its empty code positions.
                                            ExtraInstructions.Add(New MultilevelBomInstruction("Saw Part Type", "DH Rail"))
                                            CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, TransomAddtition_DHorSH, Addition_TransomRailLengths, Addition_TransomStileLength, Addition_Transom_Sill_StileLength, "", "", "", "", "", "", "", "", "", "", "", "", "", "", CompSetting)
                                            CreatePartGeoBOM_CreatePart(PartDescription, PartNumber, "Aluminum Extrusion", PartName, 0.0F, CompSetting, oWindow, oComponent, TransomXComponents, xSeg, ExtraInstructions)

                                    End Select

                                Case "DoubleSlider", "TripleSlider"
                                    ' The slider additions replace the hung ones. Stile and
                                    ' rail additions differ here, while the hung branch uses
                                    ' one value for both. Series combinations not listed keep
                                    ' zero, and the meeting-rail addition keeps the zero set
                                    ' at the top of the loop.
                                    TransomAddtition_DHorSH = 0 : Addition_TransomRailLengths = 0 : Addition_TransomStileLength = 0 : Addition_Transom_Sill_StileLength = 0
                                    ' Example for a "DoubleSlider" in the "Ultra Series" with
                                    ' "Traditional": rails and sill stile -0.7895, stiles -0.8965,
                                    ' unit term -2.0659, crossbrace -2.30345.
                                    If (Line_SeriesName = "Ultra Series" Or Line_SeriesName = "Classic Series") And Line_UnitType = "Traditional" Then
                                        TransomAddtition_DHorSH = -2.0659
                                        Addition_TransomRailLengths = -0.7895
                                        Addition_TransomStileLength = -0.8965
                                        Addition_Transom_Sill_StileLength = -0.7895
                                        Addition_Transom_MeetingRailLength = -2.30345

                                    ElseIf (Line_SeriesName = "Heritage Series" And Line_UnitType = "Traditional") Or ((Line_SeriesName = "Ultra Series" Or Line_SeriesName = "Heritage Series") And Line_UnitType = "Sterling") Then
                                        TransomAddtition_DHorSH = -2.0972
                                        Addition_TransomRailLengths = -0.82075
                                        Addition_TransomStileLength = -0.9272
                                        Addition_Transom_Sill_StileLength = -0.82075
                                        Addition_Transom_MeetingRailLength = -2.3356
                                    End If
                                    'Get Face font for the ADP holes
                                    transomXCompSegs_withADPs = CSSharedFunctions.GetConfigurationsCompSegs_ADPTempWorkaround(New WindowList(oWindows), False, False, True)

                                    ' The slider branch rotates the raw segments without
                                    ' running CalcCompLengths on them, unlike the hung
                                    ' components built above.
                                    TransomXComponents = CSSharedFunctions.RotateCompSegments(transomXCompSegs_withADPs)

                                    ' Slider frames get one member per side, plus the extender on
                                    ' the sill and the crossbrace on the left side. Part numbers
                                    ' differ from the hung ones: bottom rail B1304, left stile
                                    ' B1303, head B1301, right stile B1300.
                                    Select Case Orientation
                                        Case "Sill"
                                            PartNumber = "B1304"
                                            PartName = "Frame Bottom Rail"
                                            PartDescription = BOM_CreatePartDescription(PartName, "", "", Orientation)
                                            Dim SlotADistance As Single
                                            ' DoubleSlider Slot A is BraceAllowance + 1.7656 for
                                            ' Ultra and + 1.734 for Heritage. Example: with 20,
                                            ' that gives 21.7656 or 21.734. Other series and
                                            ' triple sliders add no Slot A.
                                            If Line_SeriesName = "Ultra Series" And BaseProductType = "DoubleSlider" Then
                                                SlotADistance = BraceAllowance + 1.7656
                                                Slot1 = 0.328
                                                SlotA = SlotADistance

                                                If (CalledOutWidth = oWindow.Dimensions("Call Width").CurrentAnswer.DisplayName And CalledOutWidth.Contains("(Remod)")) Then
                                                    SlotADistance = BraceAllowance + 1.7656
                                                    SlotA = SlotADistance
                                                Else

                                                End If

                                                ' Example of the Ultra double-slider sill notch
                                                ' string with BraceAllowance 20: "| 0.328 | 21.7656
                                                ' |". Sliders write only Slot 1 and Slot A; Slot 2,
                                                ' B and D appear only on hung stiles.
                                                ExtraInstructions.Add(New MultilevelBomInstruction("Slot 1 Location", CType(Slot1, String)))
                                                ExtraInstructions.Add(New MultilevelBomInstruction("Slot A Location", CType(SlotA, String)))
                                                ExtraInstructions.Add(New MultilevelBomInstruction("Notch Locations", "| " & Slot1 & " | " & SlotA & " |"))

                                            ElseIf Line_SeriesName = "Heritage Series" And BaseProductType = "DoubleSlider" Then
                                                SlotADistance = BraceAllowance + 1.734
                                                Slot1 = 0.328
                                                SlotA = SlotADistance

                                                If (CalledOutWidth = oWindow.Dimensions("Call Width").CurrentAnswer.DisplayName) Then
                                                    If (CalledOutWidth.Contains("(Remod)")) Then
                                                        SlotADistance = BraceAllowance + 1.734
                                                        SlotA = SlotADistance
                                                    End If
                                                End If
                                                ' For Heritage the sill slot instructions are added
                                                ' unconditionally, as in the head case.
                                                ExtraInstructions.Add(New MultilevelBomInstruction("Slot 1 Location", CType(Slot1, String)))
                                                ExtraInstructions.Add(New MultilevelBomInstruction("Slot A Location", CType(SlotA, String)))
                                                ' Example of the Heritage double-slider sill notch
                                                ' string with BraceAllowance 20: "| 0.328 | 21.734
                                                ' |".
                                                ExtraInstructions.Add(New MultilevelBomInstruction("Notch Locations", "| " & Slot1 & " | " & SlotA & " |"))
                                            Else

                                            End If

                                            ' Triple sliders get a fixed 0.328 slot at each end,
                                            ' written as separate left and right instructions.
                                            If BaseProductType = "TripleSlider" Then
                                                Slot1 = 0.328
                                                ExtraInstructions.Add(New MultilevelBomInstruction("Slot 1 Left Location", CType(Slot1, String)))
                                                ExtraInstructions.Add(New MultilevelBomInstruction("Slot 1 Right Location", CType(Slot1, String)))
                                                ' The triple-slider string repeats its one value: "|
                                                ' 0.328 | 0.328 |". A DoubleSlider in any series
                                                ' other than the two tested above gets no slot or
                                                ' notch instruction on its sill.
                                                ExtraInstructions.Add(New MultilevelBomInstruction("Notch Locations", "| " & Slot1 & " | " & Slot1 & " |"))
                                            End If

                                            ExtraInstructions.Add(New MultilevelBomInstruction("Finish Type", FinishType))
                                            ExtraInstructions.Add(New MultilevelBomInstruction("Color", Line_StormFinish))

                                            instructions_UG.Add(New MultilevelBomInstruction("Milenix Color Code", Color_QA))
                                            instructions_UG.Add(New MultilevelBomInstruction("Color Abbreviation", ColorAbbreviation))
                                            instructions_UG.Add(New MultilevelBomInstruction("Color_QA", ColorForQA))


                                            ' The slider crossbrace and extender add no saw part
                                            ' type of their own.
                                            ExtraInstructions.Add(New MultilevelBomInstruction("Saw Part Type", "Slider Rail"))

                                            CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, TransomAddtition_DHorSH, Addition_TransomRailLengths, Addition_TransomStileLength, Addition_Transom_Sill_StileLength, "", "", "", "", "", "", "", "", "", "", "SL", "", "", "", CompSetting)
                                            CreatePartGeoBOM_CreatePart(PartDescription, PartNumber, "Aluminum Extrusion", PartName, 0.0F, CompSetting, oWindow, oComponent, TransomXComponents, xSeg, ExtraInstructions)


                                            PartNumber = "B1311"
                                            PartName = "Sill Extender"
                                            PartDescription = BOM_CreatePartDescription(PartName, "", "", Orientation)

                                            ExtraInstructions.Add(New MultilevelBomInstruction("Finish Type", FinishType))
                                            ExtraInstructions.Add(New MultilevelBomInstruction("Color", Line_StormFinish))

                                            instructions_UG.Add(New MultilevelBomInstruction("Milenix Color Code", Color_QA))
                                            instructions_UG.Add(New MultilevelBomInstruction("Color Abbreviation", ColorAbbreviation))
                                            instructions_UG.Add(New MultilevelBomInstruction("Color_QA", ColorForQA))


                                            ' The slider extender repeats the bottom rail's
                                            ' settings exactly: "SL" in the 19th position and
                                            ' nothing in the 12th. The hung extender passes "SD"
                                            ' in both positions.
                                            CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, TransomAddtition_DHorSH, Addition_TransomRailLengths, Addition_TransomStileLength, Addition_Transom_Sill_StileLength, "", "", "", "", "", "", "", "", "", "", "SL", "", "", "", CompSetting)
                                            CreatePartGeoBOM_CreatePart(PartDescription, PartNumber, "Aluminum Extrusion", PartName, 0.0F, CompSetting, oWindow, oComponent, TransomXComponents, xSeg, ExtraInstructions)

                                        ' On sliders the crossbrace is attached to the
                                        ' LeftSide segment. One frame pass therefore adds it
                                        ' once, with a Quantity instruction of 1 for
                                        ' DoubleSlider or 2 for TripleSlider.
                                        Case "LeftSide"
                                            PartNumber = "B1303"
                                            PartName = "Frame Stile" 'FrameStile'
                                            TransomAngle = 0.0
                                            BevelAngle = 0.0
                                            PartDescription = BOM_CreatePartDescription(PartName, "", "", Orientation)

                                            ' Component Part Name is added for the slider stiles,
                                            ' crossbrace and head. The slider sill pair and all
                                            ' hung members never add it.
                                            ExtraInstructions.Add(New MultilevelBomInstruction("Component Part Name", "Aluminum Extrusion"))

                                            ' For a LeftSide segment, the orientation test set the
                                            ' bevel to 14 and the end cut to 0. The bevel is
                                            ' cleared just above, so both of the left stile's
                                            ' angle instructions are zero.
                                            ExtraInstructions.AddRange(AddBevelAndEdgeAngleInstructions(BevelAngle, EndCutAngle))
                                            ExtraInstructions.Add(New MultilevelBomInstruction("Finish Type", FinishType))
                                            ExtraInstructions.Add(New MultilevelBomInstruction("Color", Line_StormFinish))

                                            instructions_UG.Add(New MultilevelBomInstruction("Milenix Color Code", Color_QA))
                                            instructions_UG.Add(New MultilevelBomInstruction("Color Abbreviation", ColorAbbreviation))
                                            instructions_UG.Add(New MultilevelBomInstruction("Color_QA", ColorForQA))
                                            ExtraInstructions.Add(New MultilevelBomInstruction("Saw Part Type", "Slider Stile"))
                                            CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, TransomAddtition_DHorSH, Addition_TransomRailLengths, Addition_TransomStileLength, Addition_Transom_Sill_StileLength, "", "", "", "", "", "", "", "", "", "", "", "", "", "", CompSetting)
                                            CreatePartGeoBOM_CreatePart(PartDescription, PartNumber, "Aluminum Extrusion", PartName, 0.0F, CompSetting, oWindow, oComponent, TransomXComponents, xSeg, ExtraInstructions)

                                            ' The crossbrace is created in the same pass as the
                                            ' left stile, so one crossbrace is created for each
                                            ' LeftSide segment of a slider frame.
                                            PartNumber = "B1305"
                                            PartName = "Crossbrace"
                                            TransomAngle = 0.0
                                            BevelAngle = 0.0
                                            ' The crossbrace description is built from its name
                                            ' alone, without the orientation that the frame
                                            ' members pass.
                                            PartDescription = BOM_CreatePartDescription(PartName)

                                            ExtraInstructions.Add(New MultilevelBomInstruction("Component Part Name", "Aluminum Extrusion"))

                                            ' For a DoubleSlider the brace sits at the glass(1)
                                            ' width plus a series allowance. Ultra uses
                                            ' BraceAllowance + 2.031, or + 1.906 for a "(Remod)"
                                            ' call width. Example: with 20, that is 22.031 or
                                            ' 21.906. Other series use + 2.0, or + 1.875.
                                            If BaseProductType = "DoubleSlider" Then
                                                Meeting_Center_Brace_Location = 0
                                                If Line_SeriesName = "Ultra Series" Then
                                                    Meeting_Center_Brace_Location = BraceAllowance + 2.031
                                                    ' CalledOutWidth is set only here. The slot tests in
                                                    ' the sill and head cases compare against it, so
                                                    ' their result depends on whether a left-side
                                                    ' segment of an Ultra DoubleSlider came earlier in
                                                    ' this frame loop.
                                                    CalledOutWidth = oWindow.Dimensions("Call Width").CurrentAnswer.DisplayName

                                                    If CalledOutWidth.Contains("(Remod)") Then
                                                        Meeting_Center_Brace_Location = BraceAllowance + 1.906
                                                    End If
                                                Else
                                                    ' Example outside the "Ultra Series" with
                                                    ' BraceAllowance 20: the brace is at 22.0, or at
                                                    ' 21.875 when the dimension's back-end name contains
                                                    ' "(Remod)".
                                                    Meeting_Center_Brace_Location = BraceAllowance + 2.0

                                                    ' Non-Ultra series test the back-end name of the
                                                    ' Call Width dimension. The Ultra branch tests the
                                                    ' display name of its current answer.
                                                    If ParentCallWidth.BackendName.Contains("(Remod)") Then
                                                        Meeting_Center_Brace_Location = BraceAllowance + 1.875
                                                    End If
                                                End If

                                                ' Center Brace Location and a Quantity of 1 go on
                                                ' the crossbrace only for double sliders. Triple
                                                ' sliders write the from-left and from-right pair
                                                ' and a Quantity of 2 instead.
                                                ExtraInstructions.Add(New MultilevelBomInstruction("Center Brace Location", CType(Meeting_Center_Brace_Location, String)))
                                                ExtraInstructions.Add(New MultilevelBomInstruction("Quantity", CType(1, String)))

                                            End If

                                            If BaseProductType = "TripleSlider" Then
                                                LeftCenterBrace = 0
                                                RightCenterBrace = 0

                                                ' From here to the end of the call, BraceAllowance
                                                ' holds the width of the third glass instead of
                                                ' glass(1).Width. This covers the pile, boot, mesh
                                                ' and spline lengths worked out for the insert and
                                                ' screen components that follow.
                                                BraceAllowance = oWindow.glass(2).Width

                                                ' Triple sliders place two braces, measured from
                                                ' opposite edges. Example for Ultra with both glass
                                                ' widths at 18: 20.406 from the left and 20.406 from
                                                ' the right. Other series use 2.375 in place of
                                                ' 2.406.
                                                If Line_SeriesName = "Ultra Series" Then
                                                    LeftCenterBrace = BraceAllowance + 2.406
                                                    ' RightCenterBrace is measured from
                                                    ' GWBreakAllowance, the first glass width, while
                                                    ' LeftCenterBrace uses the third glass width
                                                    ' assigned just above. The middle glass width enters
                                                    ' neither. Example for a non-Ultra unit with first
                                                    ' glass 20 and third glass 22: left 24.375, right
                                                    ' 22.375.
                                                    RightCenterBrace = GWBreakAllowance + 2.406
                                                Else
                                                    LeftCenterBrace = BraceAllowance + 2.375
                                                    RightCenterBrace = GWBreakAllowance + 2.375
                                                End If

                                                ExtraInstructions.Add(New MultilevelBomInstruction("Center Brace Location From Left Edge", CType(LeftCenterBrace, String)))
                                                ExtraInstructions.Add(New MultilevelBomInstruction("Center Brace Location From Right Edge", CType(RightCenterBrace, String)))
                                                ExtraInstructions.Add(New MultilevelBomInstruction("Quantity", CType(2, String)))
                                            End If

                                            ' The crossbrace shares the left stile's angles. On
                                            ' this path BevelAngle and EndCutAngle are both
                                            ' zero.
                                            ExtraInstructions.AddRange(AddBevelAndEdgeAngleInstructions(BevelAngle, EndCutAngle))
                                            ExtraInstructions.Add(New MultilevelBomInstruction("Finish Type", FinishType))
                                            ExtraInstructions.Add(New MultilevelBomInstruction("Color", Line_StormFinish))

                                            instructions_UG.Add(New MultilevelBomInstruction("Milenix Color Code", Color_QA))
                                            instructions_UG.Add(New MultilevelBomInstruction("Color Abbreviation", ColorAbbreviation))
                                            instructions_UG.Add(New MultilevelBomInstruction("Color_QA", ColorForQA))

                                            ' The crossbrace passes the meeting-rail addition in
                                            ' the 5th and 7th arguments and zeros in the 6th and
                                            ' 8th. The frame members pass four separate
                                            ' additions. "SD" goes in the 12th and 19th string
                                            ' positions.
                                            CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, Addition_Transom_MeetingRailLength, 0, Addition_Transom_MeetingRailLength, 0, "", "", "", "SD", "", "", "", "", "", "", "SD", "", "", "", CompSetting)
                                            ' xSeg is still the LeftSide segment, so CreatePart
                                            ' receives the left stile's segment for the crossbrace
                                            ' as well. It comes with the meeting-rail additions
                                            ' passed in the settings call just above.
                                            CreatePartGeoBOM_CreatePart(PartDescription, PartNumber, "Aluminum Extrusion", PartName, 0.0F, CompSetting, oWindow, oComponent, TransomXComponents, xSeg, ExtraInstructions)


                                        Case "Head"
                                            ' On sliders B1301 is the head rail, while on hung
                                            ' units it is the stile. B1300 is the hung head but
                                            ' the slider right stile.
                                            PartNumber = "B1301"
                                            PartName = "Frame Top Rail"
                                            TransomAngle = 0.0
                                            BevelAngle = 0.0
                                            PartDescription = BOM_CreatePartDescription(PartName, "", "", Orientation)

                                            ExtraInstructions.Add(New MultilevelBomInstruction("Component Part Name", "Aluminum Extrusion"))

                                            Dim SlotADistance As Single
                                            ' The head's slot logic repeats the sill case line for
                                            ' line. A change to slot positions or notch text must
                                            ' be made in both places to keep the head and sill
                                            ' notches matching.
                                            If Line_SeriesName = "Ultra Series" And BaseProductType = "DoubleSlider" Then
                                                SlotADistance = BraceAllowance + 1.7656
                                                Slot1 = 0.328
                                                SlotA = SlotADistance

                                                If (CalledOutWidth = oWindow.Dimensions("Call Width").CurrentAnswer.DisplayName And CalledOutWidth.Contains("(Remod)")) Then
                                                    SlotADistance = BraceAllowance + 1.7656
                                                    SlotA = SlotADistance
                                                Else

                                                End If

                                                ExtraInstructions.Add(New MultilevelBomInstruction("Slot 1 Location", CType(Slot1, String)))
                                                ExtraInstructions.Add(New MultilevelBomInstruction("Slot A Location", CType(SlotA, String)))
                                                ExtraInstructions.Add(New MultilevelBomInstruction("Notch Locations", "| " & Slot1 & " | " & SlotA & " |"))

                                            ElseIf Line_SeriesName = "Heritage Series" And BaseProductType = "DoubleSlider" Then
                                                SlotADistance = BraceAllowance + 1.734
                                                Slot1 = 0.328
                                                SlotA = SlotADistance

                                                If (CalledOutWidth = oWindow.Dimensions("Call Width").CurrentAnswer.DisplayName And CalledOutWidth.Contains("(Remod)")) Then

                                                    SlotADistance = BraceAllowance + 1.734
                                                    SlotA = SlotADistance
                                                Else

                                                End If

                                                ExtraInstructions.Add(New MultilevelBomInstruction("Slot 1 Location", CType(Slot1, String)))
                                                ExtraInstructions.Add(New MultilevelBomInstruction("Slot A Location", CType(SlotA, String)))
                                                ExtraInstructions.Add(New MultilevelBomInstruction("Notch Locations", "| " & Slot1 & " | " & SlotA & " |"))

                                            Else

                                            End If


                                            If BaseProductType = "TripleSlider" Then
                                                Slot1 = 0.328
                                                ExtraInstructions.Add(New MultilevelBomInstruction("Slot 1 Left Location", CType(Slot1, String)))
                                                ExtraInstructions.Add(New MultilevelBomInstruction("Slot 1 Right Location", CType(Slot1, String)))
                                                ExtraInstructions.Add(New MultilevelBomInstruction("Notch Locations", "| " & Slot1 & " | " & Slot1 & " |"))
                                            End If

                                            ' For the head, the orientation test left both angles
                                            ' at zero, so its angle instructions are zero.
                                            ExtraInstructions.AddRange(AddBevelAndEdgeAngleInstructions(BevelAngle, EndCutAngle))
                                            ExtraInstructions.Add(New MultilevelBomInstruction("Finish Type", FinishType))
                                            ExtraInstructions.Add(New MultilevelBomInstruction("Color", Line_StormFinish))

                                            instructions_UG.Add(New MultilevelBomInstruction("Milenix Color Code", Color_QA))
                                            instructions_UG.Add(New MultilevelBomInstruction("Color Abbreviation", ColorAbbreviation))
                                            instructions_UG.Add(New MultilevelBomInstruction("Color_QA", ColorForQA))

                                            ExtraInstructions.Add(New MultilevelBomInstruction("Saw Part Type", "Slider Rail"))
                                            ' Slider heads and stiles pass empty strings in every
                                            ' code position. Among slider members, only the sill,
                                            ' the extender and the crossbrace carry codes.
                                            CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, TransomAddtition_DHorSH, Addition_TransomRailLengths, Addition_TransomStileLength, Addition_Transom_Sill_StileLength, "", "", "", "", "", "", "", "", "", "", "", "", "", "", CompSetting)
                                            CreatePartGeoBOM_CreatePart(PartDescription, PartNumber, "Aluminum Extrusion", PartName, 0.0F, CompSetting, oWindow, oComponent, TransomXComponents, xSeg, ExtraInstructions)

                                        Case "RightSide"
                                            PartNumber = "B1300"
                                            PartName = "Frame Stile"
                                            TransomAngle = 0.0
                                            BevelAngle = 0.0
                                            PartDescription = BOM_CreatePartDescription(PartName, "", "", Orientation)

                                            ExtraInstructions.Add(New MultilevelBomInstruction("Component Part Name", "Aluminum Extrusion"))

                                            ' For a RightSide segment, the orientation test set
                                            ' the end cut to 14, and only the bevel is cleared
                                            ' above. The slider right stile therefore carries a 14
                                            ' end cut and a zero bevel, unlike the left stile.
                                            ExtraInstructions.AddRange(AddBevelAndEdgeAngleInstructions(BevelAngle, EndCutAngle))
                                            ExtraInstructions.Add(New MultilevelBomInstruction("Finish Type", FinishType))
                                            ExtraInstructions.Add(New MultilevelBomInstruction("Color", Line_StormFinish))

                                            instructions_UG.Add(New MultilevelBomInstruction("Milenix Color Code", Color_QA))
                                            instructions_UG.Add(New MultilevelBomInstruction("Color Abbreviation", ColorAbbreviation))
                                            instructions_UG.Add(New MultilevelBomInstruction("Color_QA", ColorForQA))

                                            ExtraInstructions.Add(New MultilevelBomInstruction("Saw Part Type", "Slider Stile"))
                                            CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, TransomAddtition_DHorSH, Addition_TransomRailLengths, Addition_TransomStileLength, Addition_Transom_Sill_StileLength, "", "", "", "", "", "", "", "", "", "", "", "", "", "", CompSetting)
                                            CreatePartGeoBOM_CreatePart(PartDescription, PartNumber, "Aluminum Extrusion", PartName, 0.0F, CompSetting, oWindow, oComponent, TransomXComponents, xSeg, ExtraInstructions)
                                    End Select
                                Case Else

                            End Select
                        Next

                        ' Sterling units take the slide-lock set plus rivets and a clip, two
                        ' of each. All other unit types take eight foam corner pads, four
                        ' levers, four washers and two screws.
                        If Line_UnitType = "Sterling" Then
                            ' This hardware sits after the segment loop. It is added once per
                            ' Combination Frame component, not once per segment, and whether or
                            ' not any frame member matched.
                            PartName = "BASE-SLIDE LOCK STR XCB"
                            PartNumber = "BHDCB"
                            PartDescription = BOM_CreatePartDescription(PartName, , , , )
                            instructions_UG.Add(New MultilevelBomInstruction("Profile", PartNumber))
                            instructions_UG.Add(New MultilevelBomInstruction("Part Orientation", ConfigCS))
                            ' The sixth argument is the quantity, 2.0 for each slide-lock item.
                            ' The second argument is the lookup category and the fourth is the
                            ' code string. FrameSequenceCode tags every part, and the same growing
                            ' instructions_UG list goes with each call.
                            CreatePartByLookup(oComponent, "HARDWARE COMBINATIONS", PartNumber, "5113330", PartDescription, 2.0, , PartName, FrameSequenceCode, instructions_UG)

                            PartName = "SLIDE-SLIDE LOCK STR XCB"
                            PartNumber = "BHDCB"
                            PartDescription = BOM_CreatePartDescription(PartName, , , , )
                            instructions_UG.Add(New MultilevelBomInstruction("Profile", PartNumber))
                            instructions_UG.Add(New MultilevelBomInstruction("Part Orientation", ConfigCS))
                            CreatePartByLookup(oComponent, "HARDWARE COMBINATIONS", PartNumber, "5113570", PartDescription, 2.0, , PartName, FrameSequenceCode, instructions_UG)

                            PartName = "CAP-SLIDE LOCK XCB"
                            PartNumber = "BHDCB"
                            PartDescription = BOM_CreatePartDescription(PartName, , , , )
                            instructions_UG.Add(New MultilevelBomInstruction("Profile", PartNumber))
                            instructions_UG.Add(New MultilevelBomInstruction("Part Orientation", ConfigCS))
                            CreatePartByLookup(oComponent, "HARDWARE COMBINATIONS", PartNumber, "5118530", PartDescription, 2.0, , PartName, FrameSequenceCode, instructions_UG)

                            ' Chr(34) is the double-quote character, so the rivet name carries
                            ' inch marks after 1/8 and 1/4.
                            PartName = "RIVET 1/8" & Chr(34) & "X 1/4" & Chr(34) & " ALUM"
                            PartNumber = "BFS"
                            PartDescription = BOM_CreatePartDescription(PartName, , , , )
                            instructions_UG.Add(New MultilevelBomInstruction("Profile", PartNumber))
                            instructions_UG.Add(New MultilevelBomInstruction("Part Orientation", ConfigCS))
                            CreatePartByLookup(oComponent, "HARDWARE COMBINATIONS", PartNumber, "5115890", PartDescription, 2.0, , PartName, FrameSequenceCode, instructions_UG)

                            PartName = "SPRING STABLIZER CLIP"
                            PartNumber = "BHDCB"
                            PartDescription = BOM_CreatePartDescription(PartName, , , , )
                            instructions_UG.Add(New MultilevelBomInstruction("Profile", PartNumber))
                            instructions_UG.Add(New MultilevelBomInstruction("Part Orientation", ConfigCS))
                            CreatePartByLookup(oComponent, "HARDWARE COMBINATIONS", PartNumber, "5152520", PartDescription, 2.0, , PartName, FrameSequenceCode, instructions_UG)

                        Else
                            PartName = "FOAM PAD CORNER XCB"
                            PartNumber = "BFMMS"
                            PartDescription = BOM_CreatePartDescription(PartName, , , , )
                            instructions_UG.Add(New MultilevelBomInstruction("Profile", PartNumber))
                            ' The foam pad adds only a Profile entry, with no Part Orientation,
                            ' and its quantity is 8.0.
                            CreatePartByLookup(oComponent, "FOAM, RUBBER-MISC ", PartNumber, "5084980", PartDescription, 8.0, , PartName, FrameSequenceCode, instructions_UG)

                            PartName = "FLAT LEVER SS XCB DH/SL"
                            PartNumber = "BHDCB"
                            PartDescription = BOM_CreatePartDescription(PartName, , , , )
                            instructions_UG.Add(New MultilevelBomInstruction("Profile", PartNumber))
                            instructions_UG.Add(New MultilevelBomInstruction("Part Orientation", ConfigCS))
                            ' The levers and washers take 4.0 each, and the screws take 2.0.
                            CreatePartByLookup(oComponent, "HARDWARE COMBINATIONS", PartNumber, "5067480", PartDescription, 4.0, , PartName, FrameSequenceCode, instructions_UG)

                            PartName = "WASHER #6 NYLON LOCK"
                            PartNumber = "BFS"
                            PartDescription = BOM_CreatePartDescription(PartName, , , , )
                            instructions_UG.Add(New MultilevelBomInstruction("Profile", PartNumber))
                            instructions_UG.Add(New MultilevelBomInstruction("Part Orientation", ConfigCS))
                            CreatePartByLookup(oComponent, "FASTNERS,SCREWS,STAPLES", PartNumber, "5075460", PartDescription, 4.0, , PartName, FrameSequenceCode, instructions_UG)

                            PartName = "SCR 6-32X1/4 PPHMS SS"
                            PartNumber = "BFS"
                            PartDescription = BOM_CreatePartDescription(PartName, , , , )
                            instructions_UG.Add(New MultilevelBomInstruction("Profile", PartNumber))
                            instructions_UG.Add(New MultilevelBomInstruction("Part Orientation", ConfigCS))
                            CreatePartByLookup(oComponent, "FASTENERS,SCREWS,STAPLES", PartNumber, "5075410", PartDescription, 2.0, , PartName, FrameSequenceCode, instructions_UG)

                        End If

                        If BaseProductType.Contains("Slider") Then

                            ' Only sliders whose first glass is at least 24 wide get a strike.
                            ' ParentWidth_GWidth1 is glass(0).Width.
                            If ParentWidth_GWidth1 >= 24.0 Then

                                PartName = "STRIKE ALUM COMB SL 20DEG"
                                PartNumber = "BHDCB"
                                PartDescription = BOM_CreatePartDescription(PartName, , , , )
                                instructions_UG.Add(New MultilevelBomInstruction("Profile", PartNumber))
                                instructions_UG.Add(New MultilevelBomInstruction("Part Orientation", ConfigCS))
                                ' Each frame component gets one strike, quantity 1.0, for double
                                ' and triple sliders alike. Example: a first glass 23.9 wide gets
                                ' none, and one 24.0 wide gets one.
                                CreatePartByLookup(oComponent, "HARDWARE COMBINATIONS", PartNumber, "5014490", PartDescription, 1.0, , PartName, FrameSequenceCode, instructions_UG)

                            End If

                        End If

                    Case "Active Insert"

                        ' Counts Active Insert components processed so far. The triple-slider
                        ' branch below gives left-hand channels only on the first active
                        ' insert and right-hand channels only on the second. A third active
                        ' insert gets no channels.
                        ActiveInsert_Count += 1

                        'initial these slanted primary variables so they don't propogate.
                        SlantAmt = 0 : SlantAmt_LR = 0 : SillSlantQty = 0 : SillSlanting = 0 : SillSlantDimension = 0

                        ' FindSubUnits returns every glass subunit of the window for each
                        ' insert component. The SubUnitName tests below pick which ones give
                        ' channels.
                        For Each subcomponent In FindSubUnits(oWindow, "Glass")

                            ' Channel lengths come from the first glass of each subunit,
                            ' measured around its glass segments.
                            xSegs = SharedLibrary.CalcComLengthHelpers.CalcCompLengths(SharedLibrary.CalcComLengthHelpers.GetCompSegments(subcomponent.glass(0).GlassSegments, subcomponent.WindowType, subcomponent.Facing), CompSetting)
                            Dim xSegs_withADPs() As CompSegment

                            ' This runs the length calculation a second time over the already
                            ' calculated xSegs. Channels are created against this second array,
                            ' while the loop below walks the first one and passes each of its
                            ' segments as xSeg.
                            xSegs_withADPs = SharedLibrary.CalcComLengthHelpers.CalcCompLengths(xSegs, CompSetting)

                            For Each xSeg In xSegs


                                ' For each Active Insert component, every segment of every glass
                                ' subunit is visited. The product branch and the subunit-name test
                                ' decide which visits become channels, so most visits add nothing.
                                Dim Orientation As String = xSeg.Orientation.ToString

                                If Not xSegs Is Nothing Then

                                    Dim TransomAngle As Double = 14
                                    Dim BevelAngle As Single

                                    Select Case BaseProductType
                                        Case "DoubleHung", "SingleHung"
                                            Dim BottomGlassEndY As Single = 0
                                            ' On hung units only the lower glass gets
                                            ' active-insert channels. The sill takes the B1308
                                            ' latch channel and every other side takes B1306.
                                            If subcomponent.SubUnitName.Contains("Lower") Then

                                                'Create Meeting Sloped geometry.
                                                For Each bottomsubcomp In FindSubUnits(oWindow, "Bottom Glass")
                                                    BottomGlassEndY = bottomsubcomp.EndY
                                                    Exit For
                                                Next

                                                SlantAmt = 0
                                                SlantAmt_LR = 0
                                                SillSlantQty = 0
                                                SillSlanting = 0


                                                ' Ultra or Classic Traditional takes the first slant
                                                ' set. Heritage Traditional, Ultra Sterling and
                                                ' Heritage Sterling take the second. Any other
                                                ' combination keeps the zeros set just above.
                                                If (Line_SeriesName = "Ultra Series" Or Line_SeriesName = "Classic Series") And Line_UnitType = "Traditional" Then
                                                    ' Example: an "Ultra Series" "Traditional" lower
                                                    ' channel passes 0.636, 1.13525, 0.636 and 0.63625
                                                    ' as the 5th to 8th settings arguments.
                                                    SlantAmt = 1.13525
                                                    SlantAmt_LR = 0.636
                                                    SillSlantQty = 0.63625
                                                    SillSlanting = 0.636

                                                ElseIf (Line_SeriesName = "Heritage Series" And Line_UnitType = "Traditional") Or ((Line_SeriesName = "Ultra Series" Or Line_SeriesName = "Heritage Series") And Line_UnitType = "Sterling") Then
                                                    ' Example: the second set passes 0.60425, 1.10425,
                                                    ' 0.60425 and 0.60425 as the 5th to 8th settings
                                                    ' arguments.
                                                    SlantAmt = 1.10425
                                                    SlantAmt_LR = 0.60425
                                                    SillSlantQty = 0.60425
                                                    SillSlanting = 0.60425

                                                End If

                                                'stores variables for BOM subs & part processing.
                                                If Orientation = "Sill" Then
                                                    'Area Variables
                                                    StileSill = "SL"
                                                Else
                                                    ' StileSill is method-level, but every channel
                                                    ' branch assigns it before its settings call, so no
                                                    ' code carries over from an earlier segment.
                                                    StileSill = ""
                                                End If

                                                ' The sill carries "SL" in the 19th string position
                                                ' of the settings call. Other sides pass an empty
                                                ' code.
                                                If Orientation = "Sill" Then
                                                    PartNumber = "B1308" 'Sill Insert Frame'
                                                    ExtraInstructions.Add(New MultilevelBomInstruction("Saw Part Type", "Latch Channel"))

                                                ElseIf Orientation = "Head" Then
                                                    ' The head and the remaining sides take the same
                                                    ' part number and saw type; on the lower glass, only
                                                    ' the sill differs.
                                                    PartNumber = "B1306" 'Head Insert Frame'
                                                    ExtraInstructions.Add(New MultilevelBomInstruction("Saw Part Type", "Combo Channel"))
                                                Else
                                                    PartNumber = "B1306" 'Insert Frame'
                                                    ExtraInstructions.Add(New MultilevelBomInstruction("Saw Part Type", "Combo Channel"))
                                                End If

                                                'Create part parameters
                                                PartName = "Glass Insert Channel"
                                                PartDescription = BOM_CreatePartDescription(PartName, "", "", Orientation, False)

                                                'Add Comp settings and standard instructions to the part
                                                ExtraInstructions.Add(New MultilevelBomInstruction("Finish Type", FinishType))
                                                ExtraInstructions.Add(New MultilevelBomInstruction("Color", Line_StormFinish))

                                                instructions_UG.Add(New MultilevelBomInstruction("Milenix Color Code", Color_QA))
                                                instructions_UG.Add(New MultilevelBomInstruction("Color Abbreviation", ColorAbbreviation))
                                                instructions_UG.Add(New MultilevelBomInstruction("Color_QA", ColorForQA))

                                                ' The four slant values go in the 5th to 8th
                                                ' arguments, in the order SlantAmt_LR, SlantAmt,
                                                ' SillSlanting, SillSlantQty.
                                                CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, SlantAmt_LR, SlantAmt, SillSlanting, SillSlantQty, "", "", "", "", "", "", "", "", "", "", StileSill, "", "", "", CompSetting)
                                                'Create part with the part creation sub and all the pertinent parameters
                                                CreatePartGeoBOM_CreatePart(PartDescription, PartNumber, "Aluminum Extrusion", PartName, 0.0F, CompSetting, oWindow, oComponent, xSegs_withADPs, xSeg, ExtraInstructions)
                                            End If

                                        Case "DoubleSlider"

                                            ' This reset runs for every glass subunit and segment.
                                            ' A subunit without "Left" in its name therefore
                                            ' leaves the slants at zero and adds nothing.
                                            SlantAmt = 0 : SlantAmt_LR = 0 : SillSlantQty = 0 : SillSlanting = 0

                                            ' On double sliders only the left glass gets
                                            ' active-insert channels. The left stile takes the
                                            ' B1308 latch channel with "SD"; the others take
                                            ' B1306.
                                            If subcomponent.SubUnitName.Contains("Left") Then

                                                'Create Meeting Sloped geometry.
                                                If (Line_SeriesName = "Ultra Series" Or Line_SeriesName = "Classic Series") And Line_UnitType = "Traditional" Then
                                                    SlantAmt = 0.464
                                                    SlantAmt_LR = 1.1045
                                                    SillSlantQty = 0.463
                                                    SillSlanting = 0.6045
                                                Else
                                                    SlantAmt = 0.448
                                                    SlantAmt_LR = 1.217
                                                    SillSlantQty = 0.448
                                                    SillSlanting = 0.429
                                                End If

                                                'stores variables for BOM subs & part processing.
                                                If Orientation = "LeftSide" Then
                                                    StileSill = "SD"
                                                Else
                                                    StileSill = ""
                                                End If

                                                If Orientation = "LeftSide" Then
                                                    PartNumber = "B1308" 'Sill Insert Frame'
                                                    ExtraInstructions.Add(New MultilevelBomInstruction("Saw Part Type", "Latch Channel"))
                                                ElseIf Orientation = "RightSide" Then
                                                    PartNumber = "B1306" 'Head Insert Frame'
                                                    ExtraInstructions.Add(New MultilevelBomInstruction("Saw Part Type", "Combo Channel"))
                                                Else
                                                    PartNumber = "B1306" 'Insert Frame'
                                                    ExtraInstructions.Add(New MultilevelBomInstruction("Saw Part Type", "Combo Channel"))
                                                End If

                                                'Create part parameters
                                                PartName = "Glass Insert Channel"
                                                PartDescription = BOM_CreatePartDescription(PartName, "", "", Orientation, False)

                                                'Add Comp settings and standard instructions to the part
                                                ExtraInstructions.Add(New MultilevelBomInstruction("Finish Type", FinishType))
                                                ExtraInstructions.Add(New MultilevelBomInstruction("Color", Line_StormFinish))

                                                instructions_UG.Add(New MultilevelBomInstruction("Milenix Color Code", Color_QA))
                                                instructions_UG.Add(New MultilevelBomInstruction("Color Abbreviation", ColorAbbreviation))
                                                instructions_UG.Add(New MultilevelBomInstruction("Color_QA", ColorForQA))

                                                ' Example for a non-Traditional left stile: 1.217,
                                                ' 0.448, 0.429 and 0.448, with "SD" in both code
                                                ' positions. The other sides pass the same numbers
                                                ' with empty codes.
                                                CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, SlantAmt_LR, SlantAmt, SillSlanting, SillSlantQty, "", "", "", StileSill, "", "", "", "", "", "", StileSill, "", "", "", CompSetting)
                                                'Create part with the part creation sub and all the pertinent parameters
                                                CreatePartGeoBOM_CreatePart(PartDescription, PartNumber, "Aluminum Extrusion", PartName, 0.0F, CompSetting, oWindow, oComponent, xSegs_withADPs, xSeg, ExtraInstructions)


                                            End If

                                        Case "TripleSlider"

                                            ' On triple sliders this runs once for every glass
                                            ' subunit and segment. So the weatherstrip and boot
                                            ' lengths at the end of this Active Insert use
                                            ' glass(2).Width as the height term, not
                                            ' glass(1).Width.
                                            BraceAllowance = oWindow.glass(2).Width
                                            SlantAmt = 0 : SlantAmt_LR = 0 : SillSlantQty = 0 : SillSlanting = 0


                                            ' The left glass subunit gets channels only while
                                            ' ActiveInsert_Count is 1, and the right one only
                                            ' while it is 2. Each of the two Active Insert
                                            ' components therefore produces one side, even
                                            ' though FindSubUnits returns every glass subunit
                                            ' each time.
                                            If subcomponent.SubUnitName.Contains("Left") And ActiveInsert_Count = 1 Then

                                                'Create Meeting Sloped geometry.
                                                If (Line_SeriesName = "Ultra Series" Or Line_SeriesName = "Classic Series") And Line_UnitType = "Traditional" Then
                                                    SlantAmt = 0.464
                                                    SlantAmt_LR = 1.1045
                                                    SillSlantQty = 0.463
                                                    SillSlanting = 0.6045
                                                Else
                                                    SlantAmt = 0.448
                                                    SlantAmt_LR = 1.217
                                                    SillSlantQty = 0.448
                                                    SillSlanting = 0.429
                                                End If


                                                'stores variables for BOM subs & part processing.
                                                If Orientation = "LeftSide" Then
                                                    StileSill = "SD"
                                                Else
                                                    StileSill = ""
                                                End If

                                                If Orientation = "LeftSide" Then
                                                    PartNumber = "B1308" 'Sill Insert Frame'
                                                    ExtraInstructions.Add(New MultilevelBomInstruction("Saw Part Type", "Latch Channel"))
                                                ElseIf Orientation = "RightSide" Then
                                                    PartNumber = "B1306" 'Head Insert Frame'
                                                    ExtraInstructions.Add(New MultilevelBomInstruction("Saw Part Type", "Combo Channel"))
                                                Else
                                                    PartNumber = "B1306" 'Insert Frame'
                                                    ExtraInstructions.Add(New MultilevelBomInstruction("Saw Part Type", "Combo Channel"))
                                                End If

                                                'Create part parameters
                                                PartName = "Glass Insert Channel"
                                                PartDescription = BOM_CreatePartDescription(PartName, "", "", Orientation, False)

                                                'Add Comp settings and standard instructions to the part
                                                ExtraInstructions.Add(New MultilevelBomInstruction("Finish Type", FinishType))
                                                ExtraInstructions.Add(New MultilevelBomInstruction("Color", Line_StormFinish))

                                                instructions_UG.Add(New MultilevelBomInstruction("Milenix Color Code", Color_QA))
                                                instructions_UG.Add(New MultilevelBomInstruction("Color Abbreviation", ColorAbbreviation))
                                                instructions_UG.Add(New MultilevelBomInstruction("Color_QA", ColorForQA))

                                                CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, SlantAmt_LR, SlantAmt, SillSlanting, SillSlantQty, "", "", "", StileSill, "", "", "", "", "", "", StileSill, "", "", "", CompSetting)
                                                'Create part with the part creation sub and all the pertinent parameters
                                                CreatePartGeoBOM_CreatePart(PartDescription, PartNumber, "Aluminum Extrusion", PartName, 0.0F, CompSetting, oWindow, oComponent, xSegs_withADPs, xSeg, ExtraInstructions)


                                            ElseIf subcomponent.SubUnitName.Contains("Right") And ActiveInsert_Count = 2 Then

                                                ' The right panel uses the same two slant sets as
                                                ' the left panel.
                                                If (Line_SeriesName = "Ultra Series" Or Line_SeriesName = "Classic Series") And Line_UnitType = "Traditional" Then
                                                    SlantAmt = 0.464
                                                    SlantAmt_LR = 1.1045
                                                    SillSlantQty = 0.463
                                                    SillSlanting = 0.6045
                                                Else
                                                    SlantAmt = 0.448
                                                    SlantAmt_LR = 1.217
                                                    SillSlantQty = 0.448
                                                    SillSlanting = 0.429
                                                End If

                                                'stores variables for BOM subs & part processing.
                                                If Orientation = "RightSide" Then
                                                    StileSill = "SD"
                                                Else
                                                    StileSill = ""
                                                End If

                                                If Orientation = "RightSide" Then
                                                    PartNumber = "B1308" 'Sill Insert Frame'
                                                    ExtraInstructions.Add(New MultilevelBomInstruction("Saw Part Type", "Latch Channel"))
                                                ElseIf Orientation = "LeftSide" Then
                                                    PartNumber = "B1306" 'Head Insert Frame'
                                                    ExtraInstructions.Add(New MultilevelBomInstruction("Saw Part Type", "Combo Channel"))
                                                Else
                                                    PartNumber = "B1306" 'Insert Frame'
                                                    ExtraInstructions.Add(New MultilevelBomInstruction("Saw Part Type", "Combo Channel"))
                                                End If

                                                'Create part parameters
                                                PartName = "Glass Insert Channel"
                                                PartDescription = BOM_CreatePartDescription(PartName, "", "", Orientation, False)

                                                'Add Comp settings and standard instructions to the part
                                                ExtraInstructions.Add(New MultilevelBomInstruction("Finish Type", FinishType))
                                                ExtraInstructions.Add(New MultilevelBomInstruction("Color", Line_StormFinish))

                                                instructions_UG.Add(New MultilevelBomInstruction("Milenix Color Code", Color_QA))
                                                instructions_UG.Add(New MultilevelBomInstruction("Color Abbreviation", ColorAbbreviation))
                                                instructions_UG.Add(New MultilevelBomInstruction("Color_QA", ColorForQA))

                                                CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, SlantAmt_LR, SlantAmt, SillSlanting, SillSlantQty, "", "", "", StileSill, "", "", "", "", "", "", StileSill, "", "", "", CompSetting)
                                                'Create part with the part creation sub and all the pertinent parameters
                                                CreatePartGeoBOM_CreatePart(PartDescription, PartNumber, "Aluminum Extrusion", PartName, 0.0F, CompSetting, oWindow, oComponent, xSegs_withADPs, xSeg, ExtraInstructions)


                                            End If
                                    End Select

                                End If

                            Next

                        Next

                        'Next Ugly Parts for an active insert
                        PartName = "Corner Key L XCBZ6 DH/SL"
                        ' The active insert, stationary insert and screen all add this same
                        ' set of keys, bolts and springs. Every item is one apiece except two
                        ' springs.
                        PartNumber = "BHDCB"
                        ' These lookups follow the glass loops. Each Active Insert component
                        ' therefore adds one full set even when its loops produced no channel, as
                        ' with a third Active Insert on a triple slider.
                        PartDescription = BOM_CreatePartDescription(PartName, , , , )
                        instructions_UG.Add(New MultilevelBomInstruction("Profile", PartNumber))
                        ' The first corner key adds only a Profile entry, while the other six
                        ' items add both Profile and Part Orientation. The same pattern repeats
                        ' for the stationary insert and the screen.
                        CreatePartByLookup(oComponent, "HARDWARE COMBINATIONS", PartNumber, "5036390", PartDescription, 1.0, , PartName, FrameSequenceCode, instructions_UG)

                        PartName = "Corner Key R XCBZ6 DH/SL"
                        PartNumber = "BHDCB"
                        PartDescription = BOM_CreatePartDescription(PartName, , , , )
                        instructions_UG.Add(New MultilevelBomInstruction("Profile", PartNumber))
                        instructions_UG.Add(New MultilevelBomInstruction("Part Orientation", ConfigCS))
                        CreatePartByLookup(oComponent, "HARDWARE COMBINATIONS", PartNumber, "5036720", PartDescription, 1.0, , PartName, FrameSequenceCode, instructions_UG)

                        PartName = "Slide Bolt L XCBZ6 DH/SL"
                        PartNumber = "BHDCB"
                        PartDescription = BOM_CreatePartDescription(PartName, , , , )
                        instructions_UG.Add(New MultilevelBomInstruction("Profile", PartNumber))
                        instructions_UG.Add(New MultilevelBomInstruction("Part Orientation", ConfigCS))
                        CreatePartByLookup(oComponent, "HARDWARE COMBINATIONS", PartNumber, "5037040", PartDescription, 1.0, , PartName, FrameSequenceCode, instructions_UG)

                        PartName = "Slide Bolt R XCBZ6 DH/SL"
                        PartNumber = "BHDCB"
                        PartDescription = BOM_CreatePartDescription(PartName, , , , )
                        instructions_UG.Add(New MultilevelBomInstruction("Profile", PartNumber))
                        instructions_UG.Add(New MultilevelBomInstruction("Part Orientation", ConfigCS))
                        CreatePartByLookup(oComponent, "HARDWARE COMBINATIONS", PartNumber, "5038750", PartDescription, 1.0, , PartName, FrameSequenceCode, instructions_UG)

                        PartName = "Swivel Key L XCB DH/SL"
                        PartNumber = "BHDCB"
                        PartDescription = BOM_CreatePartDescription(PartName, , , , )
                        instructions_UG.Add(New MultilevelBomInstruction("Profile", PartNumber))
                        instructions_UG.Add(New MultilevelBomInstruction("Part Orientation", ConfigCS))
                        CreatePartByLookup(oComponent, "HARDWARE COMBINATIONS", PartNumber, "5067390", PartDescription, 1.0, , PartName, FrameSequenceCode, instructions_UG)

                        PartName = "Swivel Key R XCB DH/SL"
                        PartNumber = "BHDCB"
                        PartDescription = BOM_CreatePartDescription(PartName, , , , )
                        instructions_UG.Add(New MultilevelBomInstruction("Profile", PartNumber))
                        instructions_UG.Add(New MultilevelBomInstruction("Part Orientation", ConfigCS))
                        CreatePartByLookup(oComponent, "HARDWARE COMBINATIONS", PartNumber, "5067900", PartDescription, 1.0, , PartName, FrameSequenceCode, instructions_UG)

                        PartName = "Spring .160 DIA XCB"
                        PartNumber = "BHDCB"
                        PartDescription = BOM_CreatePartDescription(PartName, , , , )
                        instructions_UG.Add(New MultilevelBomInstruction("Profile", PartNumber))
                        instructions_UG.Add(New MultilevelBomInstruction("Part Orientation", ConfigCS))
                        CreatePartByLookup(oComponent, "HARDWARE COMBINATIONS", PartNumber, "5034990", PartDescription, 2.0, , PartName, FrameSequenceCode, instructions_UG)

                        ' B5300 is the pile part for every component type; only its cut length
                        ' changes with the glass sizes.
                        PartNumber = "B5300"
                        ' The pile lookup is made once per Active Insert component, not once
                        ' per glass subunit.
                        PartName = "WSTP PILE XCB DH/SL"
                        ' The pile description takes Color_QA, the colour code, in the fourth
                        ' position, where the channel descriptions take the orientation.
                        PartDescription = BOM_CreatePartDescription(PartName, , , Color_QA, )
                        instructions_WS.Add(New MultilevelBomInstruction("Component Part Name", "WSTP PILE XCB DH/SL"))

                        ComboLengths_RailTBrace = 0.0
                        ' Pile length is one screen width plus two screen heights, with the
                        ' same offsets as ScreenWidth and ScreenHeight in the screen branch.
                        ' Example: GWBreakAllowance 30 and BraceAllowance 40 give 31.772 + 2 x
                        ' 41.739 = 115.25.
                        ComboLengths_RailTBrace = ((GWBreakAllowance + 1.772) * 1 + (BraceAllowance + 1.739) * 2)
                        ' Triple-slider example: once a triple branch has set BraceAllowance to a
                        ' third glass of 36, a first glass of 30 gives 31.772 + 2 x 37.739 =
                        ' 107.25.
                        instructions_WS.Add(New MultilevelBomInstruction("Cut Length", CType(ComboLengths_RailTBrace, String)))
                        CreatePartByLookup(oComponent, "Weatherstrip", PartNumber, "5068350", PartDescription, 1.0, , PartName, FrameSequenceCode, instructions_WS)

                        Dim PartSquareFeet As Single

                        ' Glass area in square feet from the two glass sizes, taken as inches.
                        ' Example: 30 x 40 = 1200, and 1200 / 144 = 8.33, which takes the
                        ' B5018 boot. A 36 x 40 insert gives 10.0 and takes B5017. Exactly 9.0
                        ' still counts as the smaller boot.
                        PartSquareFeet = ((GWBreakAllowance * BraceAllowance) / 144)

                        ' Boot cut length is the glass perimeter. Example: 2 x 30 + 2 x 40 =
                        ' 140.
                        ComboLengths_RailTBrace = ((GWBreakAllowance * 2) + (BraceAllowance * 2))

                        If PartSquareFeet <= 9.0 Then
                            ' The colour test reads ColorForQA, which holds oColor.Color_QA.
                            ' The local Color_QA holds oColor.ColorCode and only goes into the
                            ' description. Only these four names choose the WH boot; every
                            ' other colour takes the BK boot.
                            If ColorForQA = "Abalone" Or ColorForQA = "Alabaster" Or ColorForQA = "White" Or ColorForQA = "Ultra Pure White" Then
                                ' Example of a white small boot: a ColorForQA of "White" with
                                ' glass 20 x 30 gives 600 / 144 = 4.17 square feet and a cut
                                ' length of 100.
                                PartNumber = "B5018"
                                PartName = "GLZ BOOT SS WH VF-234"
                                PartDescription = BOM_CreatePartDescription(PartName, "", "", Color_QA, False)
                                instructions_WS.Add(New MultilevelBomInstruction("Component Part Name", "GLZ BOOT SS WH VF-234"))
                                instructions_WS.Add(New MultilevelBomInstruction("Cut Length", CType(ComboLengths_RailTBrace, String)))
                                ' The small white boot passes "" explicitly as the seventh
                                ' argument, which the other three boot calls leave out.
                                CreatePartByLookup(oComponent, "Weatherstrip", PartNumber, "5008583", PartDescription, 1.0, "", PartName, FrameSequenceCode, instructions_WS)
                            Else
                                PartNumber = "B5018"
                                PartName = "GLZ BOOT SS BK VF-234"
                                PartDescription = BOM_CreatePartDescription(PartName, "", "", Color_QA, False)
                                instructions_WS.Add(New MultilevelBomInstruction("Component Part Name", "GLZ BOOT SS BK VF-234"))
                                instructions_WS.Add(New MultilevelBomInstruction("Cut Length", CType(ComboLengths_RailTBrace, String)))
                                CreatePartByLookup(oComponent, "Weatherstrip", PartNumber, "5008584", PartDescription, 1.0, , PartName, FrameSequenceCode, instructions_WS)
                            End If
                        Else
                            If ColorForQA = "Abalone" Or ColorForQA = "Alabaster" Or ColorForQA = "White" Or ColorForQA = "Ultra Pure White" Then
                                ' Example of a large boot: glass 36 x 40 gives 1440 / 144 = 10
                                ' square feet and a cut length of 2 x 36 + 2 x 40 = 152.
                                PartNumber = "B5017"
                                PartName = "GLZ BOOT DS WH VF-817"
                                PartDescription = BOM_CreatePartDescription(PartName, "", "", Color_QA, False)
                                instructions_WS.Add(New MultilevelBomInstruction("Component Part Name", "GLZ BOOT DS WH VF-817"))
                                instructions_WS.Add(New MultilevelBomInstruction("Cut Length", CType(ComboLengths_RailTBrace, String)))
                                CreatePartByLookup(oComponent, "Weatherstrip", PartNumber, "5042593", PartDescription, 1.0, , PartName, FrameSequenceCode, instructions_WS)
                            Else
                                PartNumber = "B5017"
                                PartName = "GLZ BOOT DS BK VF-817"
                                PartDescription = BOM_CreatePartDescription(PartName, "", "", Color_QA, False)
                                instructions_WS.Add(New MultilevelBomInstruction("Component Part Name", "GLZ BOOT DS BK VF-817"))
                                instructions_WS.Add(New MultilevelBomInstruction("Cut Length", CType(ComboLengths_RailTBrace, String)))

                                CreatePartByLookup(oComponent, "Weatherstrip", PartNumber, "5042594", PartDescription, 1.0, , PartName, FrameSequenceCode, instructions_WS)
                            End If
                        End If

                    ' Stationary inserts take the same channel layout, hardware set, pile and
                    ' boot rules as active inserts. They use the opposite glass and their own
                    ' latch side.
                    Case "Stationary Insert"
                        'initial these slanted primary variables so they don't propogate.
                        SlantAmt = 0 : SlantAmt_LR = 0 : SillSlantQty = 0 : SillSlanting = 0 : SillSlantDimension = 0

                        ' Stationary Insert touches neither counter. Its triple-slider channels
                        ' depend only on the "Center" subunit name and repeat for every Stationary
                        ' Insert component.
                        For Each subcomponent In FindSubUnits(oWindow, "Glass")

                            xSegs = SharedLibrary.CalcComLengthHelpers.CalcCompLengths(SharedLibrary.CalcComLengthHelpers.GetCompSegments(subcomponent.glass(0).GlassSegments, subcomponent.WindowType, subcomponent.Facing), CompSetting)
                            Dim xSegs_withADPs() As CompSegment

                            xSegs_withADPs = SharedLibrary.CalcComLengthHelpers.CalcCompLengths(xSegs, CompSetting)

                            For Each xSeg In xSegs
                                ' Slant values are reset for every segment, so a segment that
                                ' matches no branch gets no slant from the one before it.
                                SlantAmt = 0 : SlantAmt_LR = 0 : SillSlantQty = 0 : SillSlanting = 0
                                Dim Orientation As String = xSeg.Orientation.ToString

                                Select Case BaseProductType
                                    Case "DoubleHung", "SingleHung"

                                        ' On hung units only the upper glass gets stationary
                                        ' channels. Its head is the latch side: B1307 with
                                        ' "HD" in the 12th string position.
                                        If subcomponent.SubUnitName.Contains("Upper") Then
                                            Dim TopGlassEndY As Single = 0
                                            If subcomponent.SubUnitName.Contains("Upper") Then
                                                For Each Topsubcomp In FindSubUnits(oWindow, "Top Glass")
                                                    TopGlassEndY = Topsubcomp.EndY
                                                    Exit For
                                                Next

                                                SlantAmt = 0 : SlantAmt_LR = 0 : SillSlantQty = 0 : SillSlanting = 0
                                                ' These values mirror the lower active insert:
                                                ' SlantAmt and SillSlantQty swap. Example: for Ultra
                                                ' Traditional, 0.63625 and 1.13525 here against
                                                ' 1.13525 and 0.63625 there.
                                                If (Line_SeriesName = "Ultra Series" Or Line_SeriesName = "Classic Series") And Line_UnitType = "Traditional" Then
                                                    SlantAmt = 0.63625
                                                    SlantAmt_LR = 0.636
                                                    SillSlantQty = 1.13525
                                                    SillSlanting = 0.636

                                                ElseIf (Line_SeriesName = "Heritage Series" And Line_UnitType = "Traditional") Or ((Line_SeriesName = "Ultra Series" Or Line_SeriesName = "Heritage Series") And Line_UnitType = "Sterling") Then
                                                    SlantAmt = 0.60425
                                                    SlantAmt_LR = 0.60425
                                                    SillSlantQty = 1.10425
                                                    SillSlanting = 0.60425
                                                End If

                                                'stores variables for BOM subs & part processing.
                                                If Orientation = "Head" Then
                                                    'Area Variables
                                                    StileSill = "HD"
                                                Else
                                                    StileSill = ""
                                                End If

                                                ' On the upper glass, the head is the latch channel
                                                ' B1307, and the sill and sides take B1306.
                                                If Orientation = "Head" Then
                                                    PartNumber = "B1307" 'Sill Insert Frame'
                                                    ExtraInstructions.Add(New MultilevelBomInstruction("Saw Part Type", "Latch Channel"))

                                                ElseIf Orientation = "Sill" Then
                                                    PartNumber = "B1306" 'Head Insert Frame'
                                                    ExtraInstructions.Add(New MultilevelBomInstruction("Saw Part Type", "Combo Channel"))
                                                Else
                                                    PartNumber = "B1306" 'Insert Frame'
                                                    ExtraInstructions.Add(New MultilevelBomInstruction("Saw Part Type", "Combo Channel"))
                                                End If

                                                'Create part parameters
                                                PartName = "Glass Insert Channel"
                                                PartDescription = BOM_CreatePartDescription(PartName, "", "", Orientation, False)

                                                'Add Comp settings and standard instructions to the part
                                                ExtraInstructions.Add(New MultilevelBomInstruction("Finish Type", FinishType))
                                                ExtraInstructions.Add(New MultilevelBomInstruction("Color", Line_StormFinish))

                                                instructions_UG.Add(New MultilevelBomInstruction("Milenix Color Code", Color_QA))
                                                instructions_UG.Add(New MultilevelBomInstruction("Color Abbreviation", ColorAbbreviation))
                                                instructions_UG.Add(New MultilevelBomInstruction("Color_QA", ColorForQA))

                                                ' The hung stationary channel passes StileSill only
                                                ' in the 12th position. That is the reverse of the
                                                ' lower active channel, which passes its code only
                                                ' in the 19th.
                                                CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, SlantAmt_LR, SlantAmt, SillSlanting, SillSlantQty, "", "", "", StileSill, "", "", "", "", "", "", "", "", "", "", CompSetting)
                                                'Create part with the part creation sub and all the pertinent parameters
                                                CreatePartGeoBOM_CreatePart(PartDescription, PartNumber, "Aluminum Extrusion", PartName, 0.0F, CompSetting, oWindow, oComponent, xSegs_withADPs, xSeg, ExtraInstructions)

                                            End If
                                        End If

                                    Case "DoubleSlider"

                                        SlantAmt = 0 : SlantAmt_LR = 0 : SillSlantQty = 0 : SillSlanting = 0

                                        ' On double sliders the stationary channels come from
                                        ' the right glass. Its left stile is the B1307 latch
                                        ' channel.
                                        If subcomponent.SubUnitName.Contains("Right") Then

                                            ' These are the same two slant sets as the active left
                                            ' panel; unlisted pairs take the second set.
                                            If (Line_SeriesName = "Ultra Series" Or Line_SeriesName = "Classic Series") And Line_UnitType = "Traditional" Then
                                                SlantAmt = 0.464
                                                SlantAmt_LR = 1.1045
                                                SillSlantQty = 0.463
                                                SillSlanting = 0.6045
                                            Else
                                                SlantAmt = 0.448
                                                SlantAmt_LR = 1.217
                                                SillSlantQty = 0.448
                                                SillSlanting = 0.429
                                            End If

                                            ' Here "SD" marks the LeftSide, the same stile that
                                            ' becomes B1307, so the latch code and the latch part
                                            ' fall on one side.
                                            If Orientation = "LeftSide" Then
                                                StileSill = "SD"
                                            Else
                                                StileSill = ""
                                            End If

                                            If Orientation = "RightSide" Then
                                                PartNumber = "B1306" 'Sill Insert Frame'
                                                ExtraInstructions.Add(New MultilevelBomInstruction("Saw Part Type", "Combo Channel"))
                                            ElseIf Orientation = "LeftSide" Then
                                                PartNumber = "B1307" 'Head Insert Frame'
                                                ExtraInstructions.Add(New MultilevelBomInstruction("Saw Part Type", "Latch Channel"))
                                            Else
                                                PartNumber = "B1306" 'Insert Frame'
                                                ExtraInstructions.Add(New MultilevelBomInstruction("Saw Part Type", "Combo Channel"))
                                            End If

                                            'Create part parameters
                                            PartName = "Glass Insert Channel"
                                            PartDescription = BOM_CreatePartDescription(PartName, "", "", Orientation, False)

                                            'Add Comp settings and standard instructions to the part
                                            ExtraInstructions.Add(New MultilevelBomInstruction("Finish Type", FinishType))
                                            ExtraInstructions.Add(New MultilevelBomInstruction("Color", Line_StormFinish))

                                            instructions_UG.Add(New MultilevelBomInstruction("Milenix Color Code", Color_QA))
                                            instructions_UG.Add(New MultilevelBomInstruction("Color Abbreviation", ColorAbbreviation))
                                            instructions_UG.Add(New MultilevelBomInstruction("Color_QA", ColorForQA))

                                            CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, SlantAmt_LR, SlantAmt, SillSlanting, SillSlantQty, "", "", "", StileSill, "", "", "", "", "", "", StileSill, "", "", "", CompSetting)
                                            'Create part with the part creation sub and all the pertinent parameters
                                            CreatePartGeoBOM_CreatePart(PartDescription, PartNumber, "Aluminum Extrusion", PartName, 0.0F, CompSetting, oWindow, oComponent, xSegs_withADPs, xSeg, ExtraInstructions)

                                        End If

                                    Case "TripleSlider"
                                        ' The centre glass of a triple slider is the
                                        ' stationary panel. Both stiles take the B1307 latch
                                        ' channel with "SD", and head and sill take B1309.
                                        If subcomponent.SubUnitName.Contains("Center") Then

                                            SlantAmt = 0 : SlantAmt_LR = 0 : SillSlantQty = 0 : SillSlanting = 0

                                            If (Line_SeriesName = "Ultra Series" Or Line_SeriesName = "Classic Series") And Line_UnitType = "Traditional" Then
                                                ' The centre panel uses small negative values for
                                                ' SlantAmt and SillSlantQty where the side panels
                                                ' use positive ones. Its stile and sill values match
                                                ' the side panels.
                                                SlantAmt = -0.0365
                                                SlantAmt_LR = 1.1045
                                                SillSlantQty = -0.0365
                                                SillSlanting = 0.6045
                                            Else
                                                SlantAmt = -0.052
                                                SlantAmt_LR = 1.217
                                                SillSlantQty = -0.052
                                                SillSlanting = 0.429
                                            End If

                                            'stores variables for BOM subs & part processing.
                                            If Orientation = "LeftSide" Or Orientation = "RightSide" Then
                                                StileSill = "SD"
                                            Else
                                                StileSill = ""
                                            End If

                                            ' The head and sill of the centre panel take B1309,
                                            ' the part number the screen branches use for their
                                            ' non-latch sides.
                                            If Orientation = "LeftSide" Or Orientation = "RightSide" Then
                                                PartNumber = "B1307" 'Sill Insert Frame'
                                                ExtraInstructions.Add(New MultilevelBomInstruction("Saw Part Type", "Latch Channel"))
                                            Else
                                                PartNumber = "B1309" 'Insert Frame'
                                                ExtraInstructions.Add(New MultilevelBomInstruction("Saw Part Type", "Combo Channel"))
                                            End If

                                            'Create part parameters
                                            PartName = "Glass Insert Channel"
                                            PartDescription = BOM_CreatePartDescription(PartName, "", "", Orientation, False)

                                            'Add Comp settings and standard instructions to the part
                                            ExtraInstructions.Add(New MultilevelBomInstruction("Finish Type", FinishType))
                                            ExtraInstructions.Add(New MultilevelBomInstruction("Color", Line_StormFinish))

                                            instructions_UG.Add(New MultilevelBomInstruction("Milenix Color Code", Color_QA))
                                            instructions_UG.Add(New MultilevelBomInstruction("Color Abbreviation", ColorAbbreviation))
                                            instructions_UG.Add(New MultilevelBomInstruction("Color_QA", ColorForQA))

                                            ' Example for "Ultra Series" "Traditional": 1.1045,
                                            ' -0.0365, 0.6045 and -0.0365 as the 5th to 8th
                                            ' arguments, with "SD" on both stiles.
                                            CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, SlantAmt_LR, SlantAmt, SillSlanting, SillSlantQty, "", "", "", StileSill, "", "", "", "", "", "", StileSill, "", "", "", CompSetting)
                                            'Create part with the part creation sub and all the pertinent parameters
                                            CreatePartGeoBOM_CreatePart(PartDescription, PartNumber, "Aluminum Extrusion", PartName, 0.0F, CompSetting, oWindow, oComponent, xSegs_withADPs, xSeg, ExtraInstructions)


                                        End If

                                End Select

                            Next
                        Next

                        ' The stationary hardware, pile and boot follow the glass loops. They are
                        ' added once per Stationary Insert component, whether or not any channel
                        ' matched.
                        PartName = "Corner Key L XCBZ6 DH/SL"
                        PartNumber = "BHDCB"
                        PartDescription = BOM_CreatePartDescription(PartName, , , , )
                        instructions_UG.Add(New MultilevelBomInstruction("Profile", PartNumber))

                        CreatePartByLookup(oComponent, "HARDWARE COMBINATIONS", PartNumber, "5036390", PartDescription, 1.0, , PartName, FrameSequenceCode, instructions_UG)

                        PartName = "Corner Key R XCBZ6 DH/SL"
                        PartNumber = "BHDCB"
                        PartDescription = BOM_CreatePartDescription(PartName, , , , )
                        instructions_UG.Add(New MultilevelBomInstruction("Profile", PartNumber))
                        instructions_UG.Add(New MultilevelBomInstruction("Part Orientation", ConfigCS))
                        CreatePartByLookup(oComponent, "HARDWARE COMBINATIONS", PartNumber, "5036720", PartDescription, 1.0, , PartName, FrameSequenceCode, instructions_UG)

                        PartName = "Slide Bolt L XCBZ6 DH/SL"
                        PartNumber = "BHDCB"
                        PartDescription = BOM_CreatePartDescription(PartName, , , , )
                        instructions_UG.Add(New MultilevelBomInstruction("Profile", PartNumber))
                        instructions_UG.Add(New MultilevelBomInstruction("Part Orientation", ConfigCS))
                        CreatePartByLookup(oComponent, "HARDWARE COMBINATIONS", PartNumber, "5037040", PartDescription, 1.0, , PartName, FrameSequenceCode, instructions_UG)

                        PartName = "Slide Bolt R XCBZ6 DH/SL"
                        PartNumber = "BHDCB"
                        PartDescription = BOM_CreatePartDescription(PartName, , , , )
                        instructions_UG.Add(New MultilevelBomInstruction("Profile", PartNumber))
                        instructions_UG.Add(New MultilevelBomInstruction("Part Orientation", ConfigCS))
                        CreatePartByLookup(oComponent, "HARDWARE COMBINATIONS", PartNumber, "5038750", PartDescription, 1.0, , PartName, FrameSequenceCode, instructions_UG)

                        PartName = "Swivel Key L XCB DH/SL"
                        PartNumber = "BHDCB"
                        PartDescription = BOM_CreatePartDescription(PartName, , , , )
                        instructions_UG.Add(New MultilevelBomInstruction("Profile", PartNumber))
                        instructions_UG.Add(New MultilevelBomInstruction("Part Orientation", ConfigCS))
                        CreatePartByLookup(oComponent, "HARDWARE COMBINATIONS", PartNumber, "5067390", PartDescription, 1.0, , PartName, FrameSequenceCode, instructions_UG)

                        PartName = "Swivel Key R XCB DH/SL"
                        PartNumber = "BHDCB"
                        PartDescription = BOM_CreatePartDescription(PartName, , , , )
                        instructions_UG.Add(New MultilevelBomInstruction("Profile", PartNumber))
                        instructions_UG.Add(New MultilevelBomInstruction("Part Orientation", ConfigCS))
                        CreatePartByLookup(oComponent, "HARDWARE COMBINATIONS", PartNumber, "5067900", PartDescription, 1.0, , PartName, FrameSequenceCode, instructions_UG)

                        PartName = "Spring .160 DIA XCB"
                        PartNumber = "BHDCB"
                        PartDescription = BOM_CreatePartDescription(PartName, , , , )
                        instructions_UG.Add(New MultilevelBomInstruction("Profile", PartNumber))
                        instructions_UG.Add(New MultilevelBomInstruction("Part Orientation", ConfigCS))
                        CreatePartByLookup(oComponent, "HARDWARE COMBINATIONS", PartNumber, "5034990", PartDescription, 2.0, , PartName, FrameSequenceCode, instructions_UG)

                        PartNumber = "B5300"
                        PartName = "WSTP PILE XCB DH/SL"
                        PartDescription = BOM_CreatePartDescription(PartName, , , Color_QA, )
                        instructions_WS.Add(New MultilevelBomInstruction("Component Part Name", "WSTP PILE XCB DH/SL"))

                        ComboLengths_RailTBrace = 0.0
                        ' Same pile length as for the active insert: (GWBreakAllowance +
                        ' 1.772) + 2 x (BraceAllowance + 1.739).
                        ComboLengths_RailTBrace = ((GWBreakAllowance + 1.772) * 1 + (BraceAllowance + 1.739) * 2)
                        instructions_WS.Add(New MultilevelBomInstruction("Cut Length", CType(ComboLengths_RailTBrace, String)))
                        CreatePartByLookup(oComponent, "Weatherstrip", PartNumber, "5068350", PartDescription, 1.0, , PartName, FrameSequenceCode, instructions_WS)

                        Dim PartSquareFeet As Single

                        ' Same area rule as the active insert. At or below 9.0 square feet
                        ' takes B5018, above it takes B5017.
                        PartSquareFeet = ((GWBreakAllowance * BraceAllowance) / 144)

                        ' The boot length uses the same BraceAllowance as the area test. Example:
                        ' glass 24 x 30 gives 720 / 144 = 5 square feet, a B5018 boot and a cut
                        ' length of 108.
                        ComboLengths_RailTBrace = ((GWBreakAllowance * 2) + (BraceAllowance * 2))

                        If PartSquareFeet <= 9.0 Then
                            If ColorForQA = "Abalone" Or ColorForQA = "Alabaster" Or ColorForQA = "White" Or ColorForQA = "Ultra Pure White" Then
                                PartNumber = "B5018"
                                PartName = "GLZ BOOT SS WH VF-234"
                                PartDescription = BOM_CreatePartDescription(PartName, "", "", Color_QA, False)
                                instructions_WS.Add(New MultilevelBomInstruction("Component Part Name", "GLZ BOOT SS WH VF-234"))
                                instructions_WS.Add(New MultilevelBomInstruction("Cut Length", CType(ComboLengths_RailTBrace, String)))
                                CreatePartByLookup(oComponent, "Weatherstrip", PartNumber, "5008583", PartDescription, 1.0, "", PartName, FrameSequenceCode, instructions_WS)
                            Else
                                PartNumber = "B5018"
                                PartName = "GLZ BOOT SS BK VF-234"
                                PartDescription = BOM_CreatePartDescription(PartName, "", "", Color_QA, False)
                                instructions_WS.Add(New MultilevelBomInstruction("Component Part Name", "GLZ BOOT SS BK VF-234"))
                                instructions_WS.Add(New MultilevelBomInstruction("Cut Length", CType(ComboLengths_RailTBrace, String)))
                                CreatePartByLookup(oComponent, "Weatherstrip", PartNumber, "5008584", PartDescription, 1.0, , PartName, FrameSequenceCode, instructions_WS)
                            End If
                        Else
                            If ColorForQA = "Abalone" Or ColorForQA = "Alabaster" Or ColorForQA = "White" Or ColorForQA = "Ultra Pure White" Then
                                PartNumber = "B5017"
                                PartName = "GLZ BOOT DS WH VF-817"
                                PartDescription = BOM_CreatePartDescription(PartName, "", "", Color_QA, False)
                                instructions_WS.Add(New MultilevelBomInstruction("Component Part Name", "GLZ BOOT DS WH VF-817"))
                                instructions_WS.Add(New MultilevelBomInstruction("Cut Length", CType(ComboLengths_RailTBrace, String)))
                                CreatePartByLookup(oComponent, "Weatherstrip", PartNumber, "5042593", PartDescription, 1.0, , PartName, FrameSequenceCode, instructions_WS)
                            Else
                                PartNumber = "B5017"
                                PartName = "GLZ BOOT DS BK VF-817"
                                PartDescription = BOM_CreatePartDescription(PartName, "", "", Color_QA, False)
                                instructions_WS.Add(New MultilevelBomInstruction("Component Part Name", "GLZ BOOT DS BK VF-817"))
                                instructions_WS.Add(New MultilevelBomInstruction("Cut Length", CType(ComboLengths_RailTBrace, String)))

                                CreatePartByLookup(oComponent, "Weatherstrip", PartNumber, "5042594", PartDescription, 1.0, , PartName, FrameSequenceCode, instructions_WS)
                            End If
                        End If

                    ' Screens take channels, the same corner hardware set and pile as the
                    ' inserts, plus mesh and spline in place of glazing boot.
                    Case "Combination Screen"

                        ' Incremented once per Combination Screen component. The triple-slider
                        ' screen branch uses it the same way the active insert uses
                        ' ActiveInsert_Count: left on the first screen, right on the second.
                        StationaryInsert_Count += 1

                        'initial these slanted primary variables so they don't propogate.
                        SlantAmt = 0 : SlantAmt_LR = 0 : SillSlantQty = 0 : SillSlanting = 0 : SillSlantDimension = 0

                        ' Each Combination Screen walks every glass subunit again. Which subunits
                        ' become channels depends on the product type, the subunit name and, for
                        ' triple sliders, StationaryInsert_Count.
                        For Each subcomponent In FindSubUnits(oWindow, "Glass")

                            xSegs = SharedLibrary.CalcComLengthHelpers.CalcCompLengths(SharedLibrary.CalcComLengthHelpers.GetCompSegments(subcomponent.glass(0).GlassSegments, subcomponent.WindowType, subcomponent.Facing), CompSetting)
                            Dim xSegs_withADPs() As CompSegment

                            xSegs_withADPs = SharedLibrary.CalcComLengthHelpers.CalcCompLengths(xSegs, CompSetting)

                            For Each xSeg In xSegs
                                ' As in the stationary case, the slants are zeroed for every
                                ' segment before any branch runs.
                                SlantAmt = 0 : SlantAmt_LR = 0 : SillSlantQty = 0 : SillSlanting = 0
                                Dim Orientation As String = xSeg.Orientation.ToString
                                Select Case BaseProductType
                                    Case "DoubleHung", "SingleHung"

                                        If Not xSegs Is Nothing Then
                                            ' On hung units the screen channels are cut from the
                                            ' lower glass. The sill takes the B1310 latch
                                            ' channel and the other sides take B1309.
                                            If subcomponent.SubUnitName.Contains("Lower") Then
                                                Dim BottomGlassEndY As Single = 0
                                                If subcomponent.SubUnitName.Contains("Lower") Then
                                                    For Each bottomsubcomp In FindSubUnits(oWindow, "Bottom Glass")
                                                        BottomGlassEndY = bottomsubcomp.EndY
                                                        Exit For
                                                    Next

                                                    SlantAmt = 0 : SlantAmt_LR = 0 : SillSlantQty = 0 : SillSlanting = 0

                                                    ' Screen slant values differ from the glass insert
                                                    ' values for the same series. Unlisted series and
                                                    ' unit type combinations keep zero.
                                                    If (Line_SeriesName = "Ultra Series" Or Line_SeriesName = "Classic Series") And Line_UnitType = "Traditional" Then
                                                        ' Example: "Ultra Series" "Traditional" screens pass
                                                        ' 0.62, 1.0475, 0.62 and 0.724 as the 5th to 8th
                                                        ' settings arguments.
                                                        SlantAmt = 1.0475
                                                        SlantAmt_LR = 0.62
                                                        SillSlantQty = 0.724
                                                        SillSlanting = 0.62

                                                    ElseIf (Line_SeriesName = "Heritage Series" And Line_UnitType = "Traditional") Or ((Line_SeriesName = "Ultra Series" Or Line_SeriesName = "Heritage Series") And Line_UnitType = "Sterling") Then
                                                        ' Example: the second screen set passes 0.60425,
                                                        ' 1.042, 0.60425 and 0.667 as the 5th to 8th
                                                        ' settings arguments.
                                                        SlantAmt = 1.042
                                                        SlantAmt_LR = 0.60425
                                                        SillSlantQty = 0.667
                                                        SillSlanting = 0.60425
                                                    End If


                                                    'stores variables for BOM subs & part processing.
                                                    If Orientation = "Sill" Then
                                                        'Area Variables
                                                        StileSill = "SL"
                                                    Else
                                                        StileSill = ""
                                                    End If

                                                    If Orientation = "Sill" Then
                                                        PartNumber = "B1310" 'Sill Insert Frame'
                                                        ExtraInstructions.Add(New MultilevelBomInstruction("Saw Part Type", "Latch Channel"))

                                                    ElseIf Orientation = "Head" Then
                                                        PartNumber = "B1309" 'Head Insert Frame'
                                                        ExtraInstructions.Add(New MultilevelBomInstruction("Saw Part Type", "Combo Channel"))
                                                    Else
                                                        PartNumber = "B1309" 'Insert Frame'
                                                        ExtraInstructions.Add(New MultilevelBomInstruction("Saw Part Type", "Combo Channel"))
                                                    End If

                                                    'Create part parameters
                                                    PartName = "Screen Insert Channel"
                                                    ' Hung screens name the part "Screen Insert Channel"
                                                    ' and slider screens name it "Screen Channel". That
                                                    ' name also feeds the description built here.
                                                    PartDescription = BOM_CreatePartDescription(PartName, "", "", Orientation, False)

                                                    'Add Comp settings and standard instructions to the part
                                                    ExtraInstructions.Add(New MultilevelBomInstruction("Finish Type", FinishType))
                                                    ExtraInstructions.Add(New MultilevelBomInstruction("Color", Line_StormFinish))

                                                    instructions_UG.Add(New MultilevelBomInstruction("Milenix Color Code", Color_QA))
                                                    instructions_UG.Add(New MultilevelBomInstruction("Color Abbreviation", ColorAbbreviation))
                                                    instructions_UG.Add(New MultilevelBomInstruction("Color_QA", ColorForQA))
                                                    'CompSetting, SlantHeadAmt,  HeadHorz,  HeadVert, SlantHeadBeginning, SlantSillAmount, SillHorz, SillVert,SlantStileAmount, SlantSillEndingPosition,  SillSlanting, SlantStileCutAmt, SlantStileVert, SlantStileHorz, SlantRailCutAmt, SlantRailVert, SlantRailHorz, SPLHORZ, ByRef CompSetting As CompSettings
                                                    CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, SlantAmt_LR, SlantAmt, SillSlanting, SillSlantQty, "", "", "", "", "", "", "", "", "", "", StileSill, "", "", "", CompSetting)
                                                    'Create part with the part creation sub and all the pertinent parameters
                                                    CreatePartGeoBOM_CreatePart(PartDescription, PartNumber, "Aluminum Extrusion", PartName, 0.0F, CompSetting, oWindow, oComponent, xSegs_withADPs, xSeg, ExtraInstructions)

                                                End If
                                            End If
                                        End If

                                    Case "DoubleSlider"

                                        SlantAmt = 0 : SlantAmt_LR = 0 : SillSlantQty = 0 : SillSlanting = 0


                                        If Not xSegs Is Nothing Then
                                            ' On double sliders the screen uses the left glass.
                                            ' The left stile is the B1310 latch channel with
                                            ' "SD".
                                            If subcomponent.SubUnitName.Contains("Left") Then

                                                ' Only "Ultra Series" or "Classic Series" with
                                                ' "Traditional" take the first set; every other pair
                                                ' takes the second.
                                                If (Line_SeriesName = "Ultra Series" Or Line_SeriesName = "Classic Series") And Line_UnitType = "Traditional" Then
                                                    SlantAmt = 0.464
                                                    SlantAmt_LR = 1.1045
                                                    SillSlantQty = 0.463
                                                    SillSlanting = 0.6045
                                                Else
                                                    SlantAmt = 0.448
                                                    SlantAmt_LR = 1.217
                                                    SillSlantQty = 0.448
                                                    SillSlanting = 0.429
                                                End If

                                                If Orientation = "LeftSide" Then
                                                    StileSill = "SD"
                                                Else
                                                    StileSill = ""
                                                End If

                                                If Orientation = "LeftSide" Then
                                                    PartNumber = "B1310" 'Sill Insert Frame'
                                                    ExtraInstructions.Add(New MultilevelBomInstruction("Saw Part Type", "Latch Channel"))
                                                ElseIf Orientation = "RightSide" Then
                                                    PartNumber = "B1309" 'Head Insert Frame'
                                                    ExtraInstructions.Add(New MultilevelBomInstruction("Saw Part Type", "Combo Channel"))
                                                Else
                                                    PartNumber = "B1309" 'Insert Frame'
                                                    ExtraInstructions.Add(New MultilevelBomInstruction("Saw Part Type", "Combo Channel"))
                                                End If

                                                'Create part parameters
                                                PartName = "Screen Channel"
                                                PartDescription = BOM_CreatePartDescription(PartName, "", "", Orientation, False)

                                                'Add Comp settings and standard instructions to the part
                                                ExtraInstructions.Add(New MultilevelBomInstruction("Finish Type", FinishType))
                                                ExtraInstructions.Add(New MultilevelBomInstruction("Color", Line_StormFinish))

                                                instructions_UG.Add(New MultilevelBomInstruction("Milenix Color Code", Color_QA))
                                                instructions_UG.Add(New MultilevelBomInstruction("Color Abbreviation", ColorAbbreviation))
                                                instructions_UG.Add(New MultilevelBomInstruction("Color_QA", ColorForQA))
                                                'CompSetting, SlantHeadAmt,  HeadHorz,  HeadVert, SlantHeadBeginning, SlantSillAmount, SillHorz, SillVert,SlantStileAmount, SlantSillEndingPosition,  SillSlanting, SlantStileCutAmt, SlantStileVert, SlantStileHorz, SlantRailCutAmt, SlantRailVert, SlantRailHorz, SPLHORZ, ByRef CompSetting As CompSettings
                                                CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, SlantAmt_LR, SlantAmt, SillSlanting, SillSlantQty, "", "", "", StileSill, "", "", "", "", "", "", StileSill, "", "", "", CompSetting)
                                                'Create part with the part creation sub and all the pertinent parameters
                                                CreatePartGeoBOM_CreatePart(PartDescription, PartNumber, "Aluminum Extrusion", PartName, 0.0F, CompSetting, oWindow, oComponent, xSegs_withADPs, xSeg, ExtraInstructions)
                                            End If
                                        End If

                                    Case "TripleSlider"

                                        RigidSplineSpace = 1.25
                                        RigidSplineSpace = oWindow.glass(1).Width - 1.25

                                        ' For triple sliders this reassignment is in place
                                        ' before ScreenHeight, the mesh cut length and the
                                        ' spline length below. Those three use glass(2).Width.
                                        BraceAllowance = oWindow.glass(2).Width

                                        SlantAmt = 0 : SlantAmt_LR = 0 : SillSlantQty = 0 : SillSlanting = 0
                                        If Not xSegs Is Nothing Then
                                            ' Left screen channels come only from the first
                                            ' Combination Screen component, and right ones only
                                            ' from the second.
                                            If subcomponent.SubUnitName.Contains("Left") And StationaryInsert_Count = 1 Then

                                                If (Line_SeriesName = "Ultra Series" Or Line_SeriesName = "Classic Series") And Line_UnitType = "Traditional" Then
                                                    SlantAmt = 0.464
                                                    SlantAmt_LR = 1.1045
                                                    SillSlantQty = 0.463
                                                    SillSlanting = 0.6045
                                                Else
                                                    SlantAmt = 0.448
                                                    SlantAmt_LR = 1.217
                                                    SillSlantQty = 0.448
                                                    SillSlanting = 0.429
                                                End If

                                                If Orientation = "LeftSide" Then
                                                    StileSill = "SD"
                                                Else
                                                    StileSill = ""
                                                End If

                                                If Orientation = "LeftSide" Then
                                                    PartNumber = "B1310" 'Sill Insert Frame'
                                                    ExtraInstructions.Add(New MultilevelBomInstruction("Saw Part Type", "Latch Channel"))
                                                ElseIf Orientation = "RightSide" Then
                                                    PartNumber = "B1309" 'Head Insert Frame'
                                                    ExtraInstructions.Add(New MultilevelBomInstruction("Saw Part Type", "Combo Channel"))
                                                Else
                                                    PartNumber = "B1309" 'Insert Frame'
                                                    ExtraInstructions.Add(New MultilevelBomInstruction("Saw Part Type", "Combo Channel"))
                                                End If

                                                'Create part parameters
                                                PartName = "Screen Channel"
                                                PartDescription = BOM_CreatePartDescription(PartName, "", "", Orientation, False)

                                                'Add Comp settings and standard instructions to the part
                                                ExtraInstructions.Add(New MultilevelBomInstruction("Finish Type", FinishType))
                                                ExtraInstructions.Add(New MultilevelBomInstruction("Color", Line_StormFinish))

                                                instructions_UG.Add(New MultilevelBomInstruction("Milenix Color Code", Color_QA))
                                                instructions_UG.Add(New MultilevelBomInstruction("Color Abbreviation", ColorAbbreviation))
                                                instructions_UG.Add(New MultilevelBomInstruction("Color_QA", ColorForQA))
                                                'CompSetting, SlantHeadAmt,  HeadHorz,  HeadVert, SlantHeadBeginning, SlantSillAmount, SillHorz, SillVert,SlantStileAmount, SlantSillEndingPosition,  SillSlanting, SlantStileCutAmt, SlantStileVert, SlantStileHorz, SlantRailCutAmt, SlantRailVert, SlantRailHorz, SPLHORZ, ByRef CompSetting As CompSettings
                                                CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, SlantAmt_LR, SlantAmt, SillSlanting, SillSlantQty, "", "", "", StileSill, "", "", "", "", "", "", StileSill, "", "", "", CompSetting)
                                                'Create part with the part creation sub and all the pertinent parameters
                                                CreatePartGeoBOM_CreatePart(PartDescription, PartNumber, "Aluminum Extrusion", PartName, 0.0F, CompSetting, oWindow, oComponent, xSegs_withADPs, xSeg, ExtraInstructions)

                                            ElseIf subcomponent.SubUnitName.Contains("Right") And StationaryInsert_Count = 2 Then

                                                If (Line_SeriesName = "Ultra Series" Or Line_SeriesName = "Classic Series") And Line_UnitType = "Traditional" Then
                                                    SlantAmt = 0.464
                                                    SlantAmt_LR = 1.1045
                                                    SillSlantQty = 0.463
                                                    SillSlanting = 0.6045
                                                Else
                                                    SlantAmt = 0.448
                                                    SlantAmt_LR = 1.217
                                                    SillSlantQty = 0.448
                                                    SillSlanting = 0.429
                                                End If

                                                ' The right screen mirrors the left: its RightSide
                                                ' stile becomes the B1310 latch channel with "SD",
                                                ' and the other sides take B1309.
                                                If Orientation = "RightSide" Then
                                                    StileSill = "SD"
                                                Else
                                                    StileSill = ""
                                                End If

                                                If Orientation = "RightSide" Then
                                                    PartNumber = "B1310" 'Sill Insert Frame'
                                                    ExtraInstructions.Add(New MultilevelBomInstruction("Saw Part Type", "Latch Channel"))
                                                ElseIf Orientation = "LeftSide" Then
                                                    PartNumber = "B1309" 'Head Insert Frame'
                                                    ExtraInstructions.Add(New MultilevelBomInstruction("Saw Part Type", "Combo Channel"))
                                                Else
                                                    PartNumber = "B1309" 'Insert Frame'
                                                    ExtraInstructions.Add(New MultilevelBomInstruction("Saw Part Type", "Combo Channel"))
                                                End If

                                                'Create part parameters
                                                PartName = "Screen Channel"
                                                PartDescription = BOM_CreatePartDescription(PartName, "", "", Orientation, False)

                                                'Add Comp settings and standard instructions to the part
                                                ExtraInstructions.Add(New MultilevelBomInstruction("Finish Type", FinishType))
                                                ExtraInstructions.Add(New MultilevelBomInstruction("Color", Line_StormFinish))

                                                instructions_UG.Add(New MultilevelBomInstruction("Milenix Color Code", Color_QA))
                                                instructions_UG.Add(New MultilevelBomInstruction("Color Abbreviation", ColorAbbreviation))
                                                instructions_UG.Add(New MultilevelBomInstruction("Color_QA", ColorForQA))
                                                'CompSetting, SlantHeadAmt,  HeadHorz,  HeadVert, SlantHeadBeginning, SlantSillAmount, SillHorz, SillVert,SlantStileAmount, SlantSillEndingPosition,  SillSlanting, SlantStileCutAmt, SlantStileVert, SlantStileHorz, SlantRailCutAmt, SlantRailVert, SlantRailHorz, SPLHORZ, ByRef CompSetting As CompSettings
                                                CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, SlantAmt_LR, SlantAmt, SillSlanting, SillSlantQty, "", "", "", StileSill, "", "", "", "", "", "", StileSill, "", "", "", CompSetting)

                                                'Create part with the part creation sub and all the pertinent parameters
                                                CreatePartGeoBOM_CreatePart(PartDescription, PartNumber, "Aluminum Extrusion", PartName, 0.0F, CompSetting, oWindow, oComponent, xSegs_withADPs, xSeg, ExtraInstructions)

                                            End If
                                        End If

                                End Select

                            Next
                        Next

                        ' The back-end value of this answer chooses the mesh bands, the part
                        ' name and the spline below.
                        Dim ScreenMeshType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Storm Window Mesh Type")

                        Dim ScreenHeight As Single
                        Dim ScreenWidth As Single
                        ' Screen size is the glass size plus fixed allowances. Example: glass
                        ' 30 x 40 gives a screen of 31.772 x 41.739.
                        ScreenWidth = GWBreakAllowance + 1.772
                        ' For a triple slider, ScreenHeight uses the third glass width. Example: a
                        ' third glass of 36 gives a ScreenHeight of 37.739 and a mesh cut length
                        ' of 36.939.
                        ScreenHeight = BraceAllowance + 1.739

                        Dim MeshSize As Single
                        MeshSize = 0.0
                        ' Mesh roll width is 0.8 less than the screen width. Example: 31.772 -
                        ' 0.8 = 30.972, which is in the BetterVue band up to 36.
                        MeshSize = ScreenWidth - 0.8

                        Dim ScreenMesh As String = ""

                        ' Only one of these four blocks can match, since each tests a
                        ' different mesh type. Two things leave ScreenMesh as the empty string
                        ' it was declared with: a mesh type outside the four, or a MeshSize
                        ' above the last band of its type (72 for the fiberglass types, 60 for
                        ' the aluminium types). The lookup below is still made with that
                        ' value.
                        If ScreenMeshType = "BetterVue Fiberglass" Then
                            ScreenMesh = ""
                            ' The bands are upper limits tested in ascending order, so a size
                            ' that sits exactly on a limit takes the narrower roll.
                            If MeshSize <= 18 Then
                                ScreenMesh = "5143100"
                            ElseIf MeshSize <= 24 Then
                                ScreenMesh = "5143730"
                            ElseIf MeshSize <= 28 Then
                                ScreenMesh = "5144310"
                            ElseIf MeshSize <= 36 Then
                                ScreenMesh = "5144770"
                            ElseIf MeshSize <= 42 Then
                                ScreenMesh = "5144870"
                            ElseIf MeshSize <= 60 Then
                                ScreenMesh = "5145050"
                            ElseIf MeshSize <= 72 Then
                                ScreenMesh = "5145100"
                            End If
                        End If

                        If ScreenMeshType = "UltraVue Fiberglass" Then
                            ScreenMesh = ""
                            ' The second fiberglass type's bands end at 24, 36, 48 and 72.
                            ' Example: a glass width of 40 gives a MeshSize of 40.972, which takes
                            ' the 48 band.
                            If MeshSize <= 24 Then
                                ScreenMesh = "5144860"
                            ElseIf MeshSize <= 36 Then
                                ScreenMesh = "5145140"
                            ElseIf MeshSize <= 48 Then
                                ScreenMesh = "5145190"
                            ElseIf MeshSize <= 72 Then
                                ScreenMesh = "5148260"
                            End If
                        End If

                        If ScreenMeshType = "Charcoal Aluminum" Then
                            ScreenMesh = ""
                            ' The charcoal aluminium bands end at 24, 28, 32, 42, 54 and 60.
                            ' Example: a MeshSize of 30.972 takes the 32 band.
                            If MeshSize <= 24 Then
                                ScreenMesh = "5111190"
                            ElseIf MeshSize <= 28 Then
                                ScreenMesh = "5014450"
                            ElseIf MeshSize <= 32 Then
                                ScreenMesh = "5015020"
                            ElseIf MeshSize <= 42 Then
                                ScreenMesh = "5023780"
                            ElseIf MeshSize <= 54 Then
                                ScreenMesh = "5033490"
                            ElseIf MeshSize <= 60 Then
                                ScreenMesh = "5042990"
                            End If
                        End If

                        If ScreenMeshType = "Brite Coat Aluminum" Then
                            ScreenMesh = ""
                            ' The last aluminium type's bands end at 24, 32, 36, 42, 48 and 60.
                            ' Its 60 band passes the same code string as the charcoal type's 60
                            ' band.
                            If MeshSize <= 24 Then
                                ScreenMesh = "5007410"
                            ElseIf MeshSize <= 32 Then
                                ScreenMesh = "5007840"
                            ElseIf MeshSize <= 36 Then
                                ScreenMesh = "5008070"
                            ElseIf MeshSize <= 42 Then
                                ScreenMesh = "5008290"
                            ElseIf MeshSize <= 48 Then
                                ScreenMesh = "5035260"
                            ElseIf MeshSize <= 60 Then
                                ScreenMesh = "5042990"
                            End If
                        End If

                        ' B1051 is the mesh part number for every mesh type; the type is carried
                        ' by the lookup code and the part name.
                        PartNumber = "B1051"
                        ' The mesh part name is the raw "Storm Window Mesh Type" answer, so
                        ' the description follows whatever back-end value that question
                        ' returns.
                        PartName = ScreenMeshType
                        PartDescription = BOM_CreatePartDescription(PartName, , , , )

                        ComboLengths_RailTBrace = 0.0
                        ' Mesh cut length is the screen height less 0.8. Example: 41.739 - 0.8
                        ' = 40.939.
                        ComboLengths_RailTBrace = (ScreenHeight - 0.8)
                        ' The mesh cut length goes into instructions_UG rather than
                        ' instructions_WS, so that list holds it when the hardware lookups below
                        ' are made.
                        instructions_UG.Add(New MultilevelBomInstruction("Cut Length", CType(ComboLengths_RailTBrace, String)))

                        CreatePartByLookup(oComponent, "Screens", PartNumber, ScreenMesh, PartDescription, 1.0, , PartName, FrameSequenceCode, instructions_UG)

                        ' Screens take the same seven-item corner hardware set as the inserts,
                        ' added once per Combination Screen component after its channels and mesh.
                        PartName = "Corner Key L XCBZ6 DH/SL"
                        PartNumber = "BHDCB"
                        PartDescription = BOM_CreatePartDescription(PartName, , , , )
                        instructions_UG.Add(New MultilevelBomInstruction("Profile", PartNumber))
                        CreatePartByLookup(oComponent, "HARDWARE COMBINATIONS", PartNumber, "5036390", PartDescription, 1.0, , PartName, FrameSequenceCode, instructions_UG)

                        PartName = "Corner Key R XCBZ6 DH/SL"
                        PartNumber = "BHDCB"
                        PartDescription = BOM_CreatePartDescription(PartName, , , , )
                        instructions_UG.Add(New MultilevelBomInstruction("Profile", PartNumber))
                        instructions_UG.Add(New MultilevelBomInstruction("Part Orientation", ConfigCS))
                        CreatePartByLookup(oComponent, "HARDWARE COMBINATIONS", PartNumber, "5036720", PartDescription, 1.0, , PartName, FrameSequenceCode, instructions_UG)

                        PartName = "Slide Bolt L XCBZ6 DH/SL"
                        PartNumber = "BHDCB"
                        PartDescription = BOM_CreatePartDescription(PartName, , , , )
                        instructions_UG.Add(New MultilevelBomInstruction("Profile", PartNumber))
                        instructions_UG.Add(New MultilevelBomInstruction("Part Orientation", ConfigCS))
                        CreatePartByLookup(oComponent, "HARDWARE COMBINATIONS", PartNumber, "5037040", PartDescription, 1.0, , PartName, FrameSequenceCode, instructions_UG)

                        PartName = "Slide Bolt R XCBZ6 DH/SL"
                        PartNumber = "BHDCB"
                        PartDescription = BOM_CreatePartDescription(PartName, , , , )
                        instructions_UG.Add(New MultilevelBomInstruction("Profile", PartNumber))
                        instructions_UG.Add(New MultilevelBomInstruction("Part Orientation", ConfigCS))
                        CreatePartByLookup(oComponent, "HARDWARE COMBINATIONS", PartNumber, "5038750", PartDescription, 1.0, , PartName, FrameSequenceCode, instructions_UG)

                        PartName = "Swivel Key L XCB DH/SL"
                        PartNumber = "BHDCB"
                        PartDescription = BOM_CreatePartDescription(PartName, , , , )
                        instructions_UG.Add(New MultilevelBomInstruction("Profile", PartNumber))
                        instructions_UG.Add(New MultilevelBomInstruction("Part Orientation", ConfigCS))
                        CreatePartByLookup(oComponent, "HARDWARE COMBINATIONS", PartNumber, "5067390", PartDescription, 1.0, , PartName, FrameSequenceCode, instructions_UG)

                        PartName = "Swivel Key R XCB DH/SL"
                        PartNumber = "BHDCB"
                        PartDescription = BOM_CreatePartDescription(PartName, , , , )
                        instructions_UG.Add(New MultilevelBomInstruction("Profile", PartNumber))
                        instructions_UG.Add(New MultilevelBomInstruction("Part Orientation", ConfigCS))
                        CreatePartByLookup(oComponent, "HARDWARE COMBINATIONS", PartNumber, "5067900", PartDescription, 1.0, , PartName, FrameSequenceCode, instructions_UG)

                        PartName = "Spring .160 DIA XCB"
                        PartNumber = "BHDCB"
                        PartDescription = BOM_CreatePartDescription(PartName, , , , )
                        instructions_UG.Add(New MultilevelBomInstruction("Profile", PartNumber))
                        instructions_UG.Add(New MultilevelBomInstruction("Part Orientation", ConfigCS))
                        CreatePartByLookup(oComponent, "HARDWARE COMBINATIONS", PartNumber, "5034990", PartDescription, 2.0, , PartName, FrameSequenceCode, instructions_UG)

                        PartNumber = "B5300"
                        PartName = "WSTP PILE XCB DH/SL"
                        PartDescription = BOM_CreatePartDescription(PartName, , , Color_QA, )
                        instructions_WS.Add(New MultilevelBomInstruction("Component Part Name", "WSTP PILE XCB DH/SL"))

                        ComboLengths_RailTBrace = 0.0
                        ' Using the screen sizes computed above, this is ScreenWidth + 2 x
                        ' ScreenHeight. Example: glass 24 x 36 gives 25.772 + 2 x 37.739 = 101.25.
                        ComboLengths_RailTBrace = ((GWBreakAllowance + 1.772) * 1 + (BraceAllowance + 1.739) * 2)
                        instructions_WS.Add(New MultilevelBomInstruction("Cut Length", CType(ComboLengths_RailTBrace, String)))
                        CreatePartByLookup(oComponent, "Weatherstrip", PartNumber, "5068350", PartDescription, 1.0, , PartName, FrameSequenceCode, instructions_WS)

                        Dim ScreenSpline As String

                        ' Both BetterVue and UltraVue contain "Fiberglass" and take the B9003
                        ' spline. The aluminium mesh types, and any other value, take B9001.
                        If ScreenMeshType.Contains("Fiberglass") Then
                            ' The Contains test is case-sensitive. A back-end value spelled
                            ' "fiberglass" in lower case would take B9001.
                            ScreenSpline = "5150520"
                            PartNumber = "B9003"
                        Else
                            ScreenSpline = "5095940"
                            PartNumber = "B9001"
                        End If

                        PartName = "Screen Spline"
                        ' The spline description takes the colour code in the fourth position,
                        ' like the pile.
                        PartDescription = BOM_CreatePartDescription(PartName, , , Color_QA, )
                        instructions_WS.Add(New MultilevelBomInstruction("Component Part Name", "Screen Spline"))
                        ComboLengths_RailTBrace = 0.0
                        ' Spline length is the glass perimeter, the same as the boot cut
                        ' length. Example: 2 x 30 + 2 x 40 = 140.
                        ComboLengths_RailTBrace = ((GWBreakAllowance * 2) + (BraceAllowance * 2))
                        instructions_WS.Add(New MultilevelBomInstruction("Cut Length", CType(ComboLengths_RailTBrace, String)))
                        ' The spline is looked up under "Weatherstrip" like the pile and the boot,
                        ' not under "Screens" like the mesh.
                        CreatePartByLookup(oComponent, "Weatherstrip", PartNumber, CType(ScreenSpline, String), PartDescription, 1.0, , PartName, FrameSequenceCode, instructions_WS)

                End Select

            Next
        End If

    End Sub

#End Region
End Class
