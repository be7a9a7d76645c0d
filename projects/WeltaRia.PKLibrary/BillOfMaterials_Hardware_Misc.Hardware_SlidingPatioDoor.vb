' Builds the hardware part of one sliding patio door's multilevel bill of materials by walking the
' unit's child bills and adding parts to each through CreatePartByLookup. Answers from the Unit,
' Hardware-Accessories and Glass question groups are read once before the loop, and the glass
' count and Hinging code then steer every branch. Panel nodes get their moving hardware, every
' node is checked for flush bolt rods and multi-point strikes, and the Frame node collects handle
' sets, keepers, the security lock and the small loose parts. All lookups share one instruction
' list, so the order of the steps decides what each part receives.
Imports WeltaRia.VSACommon
Imports WeltaRia

Partial Public Class BillOfMaterials_Hardware_Misc
    Inherits WeltaRia.VSAPKLibrary

#Region " Hardware_Anuvia "
    ''' <summary>
    ''' Adds the hardware parts for one sliding patio door to the child bills of oMLB. Child
    ''' nodes whose name contains "Panel" get rollers, locks, meeting stile brackets and
    ''' astragal parts. Every child is then checked for flush bolt and multi-point strike parts.
    ''' Only the node named exactly "Frame" gets frame brackets, keepers, handle sets, the
    ''' security lock and the small loose parts. Part choice rests on exact string matches
    ''' against answers read once before the loop. No Select Case here has a Case Else, so a
    ''' value that matches no listed answer adds no part and raises no error.
    ''' </summary>
    Private Sub Hardware_SlidingPatioDoor(ByVal SourceWindow As Window, ByVal oMLB As TormeVex.MultilevelBom)
        ' The series name is compared with the exact text "Classic Series" in two places: the
        ' mortise latch choice for single point locks, and the first handle set branch, which
        ' catches every single point name on that series. Any other series name falls through to
        ' the non-Classic latch pair and to the exact-name handle set lists further down. That
        ' includes a name differing only in case or spacing.
        Dim strSeriesName As String = SourceWindow.SeriesName.ToString
        ' This one instruction list is shared by every CreatePartByLookup call in the method,
        ' across all loop passes. It is cleared only in the auxiliary lock step. Each call
        ' therefore receives every Quantity, Component Part Name, Cut Length, Keyed Alike and
        ' Loose Handle entry added before it, in the order added. Moving a block, or adding
        ' entries earlier, changes what every later part receives.
        Dim LegacyMultilevelBom_Instructions As TormeVex.MultilevelBomInstructionList = New CommonLibrary.MultilevelBomInstructionList
        Dim oInstructionGroup As QuestionGroup
        ' Panel-level parts, rods, strikes, keepers and standard handle sets pass Nothing in the
        ' question slot of their lookups. Only lookups inside the Frame block ever pass this list.
        ' It is built once before the loop, so the same object reaches each of those lookups in
        ' every pass.
        Dim oUnitQuestions As QuestionList
        Dim dblTotalUnitWidth As Single
        Dim dblTotalUnitHeight As Single

        Dim dblDPWindowQty As Single
        Dim dblGlassQuantity As Single
        Dim intAWindowQty As Single
        Dim intPanelWheelQty As Single


        Dim strAppear As String
        Dim strFrameThickness As String
        Dim strHardware As String
        Dim strHardwareFinish As String
        Dim strCoastal As String
        Dim strPanelThickness As String
        Dim strVintage As String
        Dim strLockType As String
        Dim strGlassThickness As String
        Dim strGlass As String
        Dim strMeetingStile As String
        Dim strVintageESPlate As String
        Dim strLockHeight As String
        Dim strUnitType As String
        Dim strKeyedAlike As String
        Dim strPartsVintage As String
        Dim strPanelAutomation As String

        Dim dblPanelWheelCutlength As Single
        Dim strBackendString As String
        ' Reused for two names: the handle set name and later the dummy handle set name. Each use
        ' is preceded by its own assignment in the same pass, so a lookup never receives a name
        ' left over from an earlier node.
        Dim strPartName As String
        ' Holds an item code in the astragal step and a part number from
        ' Hardware_2PointFlushBolt_GetShootBoltPartID in the flush bolt step. Every lookup that
        ' passes it runs after an assignment in the same block, so a value from a previous node or
        ' step is never what that lookup sees.
        Dim strPartID As String

        Dim dblMeeetingStileQty As Single
        Dim oAWindowindows As WindowList

        ' These are the outer sizes of the whole unit, not of any panel. The width decides only
        ' whether sill end keys are added, and the height decides only which multi-point extension
        ' is used. Panel sizes are read separately, from each panel node's own instructions for
        ' the astragal channel and from the first Panel sub-unit for the rods.
        dblTotalUnitWidth = SourceWindow.Width
        dblTotalUnitHeight = SourceWindow.Height

        ' The Hinging answer is the layout code used throughout. Each "A" sits at the position
        ' of a panel that gets rollers. For example, "SFA" puts them on Panel 3 and "AFA" on
        ' Panels 1 and 3. The four-panel codes are "FAAFL" and "FAAFR", and their last letter
        ' decides which of the two middle panels takes the lock. Comparisons are exact and
        ' case-sensitive.
        strAppear = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True, "")
        ' Thickness answers are compared with the exact strings "2 1/4"" and "1 3/4"",
        ' including the inch mark.
        strPanelThickness = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Thickness", True, "")
        ' Frame thickness is consulted in one place only, the flush bolt test. There either it or
        ' the panel thickness being exactly 2 1/4" is enough. Every other thickness choice in the
        ' method reads the panel answer.
        strFrameThickness = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Frame Thickness", True, "")
        ' The Door Hardware answer is used in two ways: exact matches pick the handle set list,
        ' while substring tests pick lock bodies, keepers, rod lengths, strikes and dummy sets.
        ' Those substrings include "Single Point", "Dual Point", "Multi-Point Lock", "Pre-#404",
        ' "Prep" and "Dallas". One answer can therefore switch on parts in several blocks at once,
        ' and renaming an answer can silently move it between branches.
        strHardware = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Hardware", True, "")
        ' The finish text is matched exactly in every Select Case on handle sets, dummy sets and
        ' screws. Each hardware family has its own finish list, so a finish valid for one family
        ' can add nothing for another. For example, "Matte Black" adds nothing in the Allure list,
        ' which uses "Black". The finish also forms the tail of the handle set, dummy set and
        ' screw part names.
        strHardwareFinish = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hardware Color", True, "")
        ' The escutcheon plate answer only matters for multi-point handle sets and multi-point
        ' dummy sets, where it chooses between the Arch Top and Bell Top lists. Other hardware
        ' families ignore it entirely.
        strVintageESPlate = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Escutcheon Plate", True, "")
        ' Keyed Alike is not tested anywhere; it only travels into the shared list as an
        ' instruction entry when a handle set is processed on the frame.
        strKeyedAlike = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Keyed Alike", True, "")
        ' The meeting stile answer does two jobs: an empty answer skips both the panel brackets
        ' and the frame brackets, and a non-empty answer is also the color in the Select Case. It
        ' is appended to the bracket part names and passed as their color argument.
        strMeetingStile = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Meeting Stile Brackets", True, "")
        ' "No" and an empty answer both mean no security lock. The first character and the
        ' color word of any other answer decide the kit and its count.
        strLockType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Auxiliary Security Lock", True, "")
        ' Lock height is compared only with the exact texts "54" Lock Height" and "16" Lock
        ' Height" when rod lengths are worked out. Any other answer, including empty, keeps the
        ' default or Dallas lengths.
        strLockHeight = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Lock Height", True, "")
        ' Only the exact answer "Yes" counts as coastal. It changes the roller part for panels
        ' that are not 2 1/4" and the mortise latch part, and nothing else in the method.
        strCoastal = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Coastal Hardware", True, "")

        ' The Vintage answer is read for two decisions: which dual point lock body a panel gets,
        ' and whether the flush bolt rods are turned on. Both compare it with exact texts such as
        ' "#918", "#220" and "#418".
        strVintage = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Vintage", True, "")
        strPartsVintage = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Vintage", True, "")
        strPartsVintage = "#407"

        ' Unit type matters in two places. "Complete Unit" turns the flush bolt rods on whatever
        ' the panel size, and "Component Part Kit" adds both keeper sets on the frame whatever the
        ' hardware name.
        strUnitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
        strGlassThickness = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Glass Thickness", True, "")
        strGlass = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Glass", True, "")
        ' Panel automation answered "No" or left empty means none throughout. Any other answer
        ' removes the head meeting stile brackets, the flush bolt step, the extra frame
        ' brackets and the four-panel strikes.
        strPanelAutomation = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Panel Automation", True, "")

        dblDPWindowQty = 1
        ' The layout tests below compare the glass count with exactly 2, 3 or 4. Any other
        ' count gets no rollers, locks, astragal, flush bolts, dummy handle set or rail plugs.
        ' Frame parts such as keepers, handle sets and dust blocks are still added.
        dblGlassQuantity = SourceWindow.glass.Count
        ' Computed once per unit and passed unchanged to every part lookup.
        strBackendString = CSSharedFunctions.CustomString("ReturnProductSequenceCodeFrame", SourceWindow.ParentCommon, SourceWindow)

        oInstructionGroup = SourceWindow.QuestionGroups("Hardware-Accessories")
        ' These are the custom color questions from the Hardware-Accessories group. They are
        ' passed with every custom handle set and with most of the small parts below; standard
        ' handle sets pass Nothing.
        oUnitQuestions = CreateCustomQuestionList("Custom Hardware Color", oInstructionGroup)

        dblPanelWheelCutlength = 0
        strPartName = ""
        ' Child nodes are handled in the order oMLB yields them. Entries left in the shared
        ' list by earlier nodes carry into later ones.
        For Each oPanelAssemblyMLB As TormeVex.MultilevelBom In oMLB
            ' The match uses Contains, so any node name holding "Panel" enters this block. The
            ' roller, lock and astragal tests inside then compare the full name exactly with
            ' "Panel 1", "Panel 2" or "Panel 3". A node named "Frame" never enters here, and a
            ' name such as "Panel 4" enters but matches none of those tests.
            If oPanelAssemblyMLB.Name.Contains("Panel") Then
                ' The panel OSM height is used only for the astragal channel cut length.
                Dim dblPanelWidth As Single = GetInstructionValues_Numeric(oPanelAssemblyMLB.Instructions("Panel OSM Width"))
                Dim dblPanelHeight As Single = GetInstructionValues_Numeric(oPanelAssemblyMLB.Instructions("Panel OSM Height"))
                ' The node name is copied so the number can be stripped out for the sub-unit
                ' search. The roller, lock, astragal and rod tests use oPanelAssemblyMLB.Name
                ' directly, so this parsed number only steers which sub-unit is looked up.
                Dim strPanelNumber As String = oPanelAssemblyMLB.Name
                Dim intPanelNumber As Integer = 0

                ' The panel number comes from the node name, so "Panel 3" gives 3. A name that
                ' leaves no number after removing "Panel " keeps 0. Because the counters below
                ' start matching at 1, such a node finds no sub-unit.
                strPanelNumber = Replace(strPanelNumber, "Panel ", "")
                ' IsNumeric guards the CType conversion. A node named just "Panel", or "Panel A",
                ' leaves a remainder that is not numeric, and the conversion is skipped instead of
                ' raising an error.
                If IsNumeric(strPanelNumber) Then
                    intPanelNumber = CType(strPanelNumber, Integer)
                End If

                ' oPanel stays Nothing when the unit has fewer Panel sub-units than the node
                ' number, or when the number is 0. In that case the fallback search over AWindow
                ' sub-units runs instead.
                Dim oPanel As AWindow = Nothing
                Dim intPanelCount As Integer = 0
                ' Panel n is the nth Panel-type sub-unit in the order GetByType returns them.
                ' The loop stops at the match.
                For Each oAUnit As AWindow In SourceWindow.SubUnits.GetByType(SubUnitTypes.Panel)
                    intPanelCount = intPanelCount + 1
                    ' The counter increases once per Panel sub-unit, so the match is purely by
                    ' position. For example, node "Panel 2" on a unit with three Panel sub-units
                    ' stops on the second one, and the third is never visited.
                    If intPanelCount = intPanelNumber Then
                        oPanel = oAUnit
                        Exit For
                    End If
                Next

                oAWindowindows = New WindowList
                ' Without a matching Panel sub-unit, the nth AWindow-type sub-unit is used
                ' instead. The list then holds either what FindSubUnits returns for "Glass"
                ' under that panel, or that single window.
                If Not oPanel Is Nothing Then
                    ' AddRange keeps the sub-units in whatever order FindSubUnits returns them for
                    ' "Glass" under the matched panel. Nothing here sorts or filters them further.
                    oAWindowindows.AddRange(FindSubUnits(oPanel, "Glass"))
                Else
                    ' The counter is reset before the fallback search so the AWindow sub-units are
                    ' counted from 1 on their own terms. Otherwise they would continue from the
                    ' number of Panel sub-units already counted, and the match could never be
                    ' reached.
                    intPanelCount = 0
                    For Each oAUnit As AWindow In SourceWindow.SubUnits.GetByType(SubUnitTypes.AWindow)
                        intPanelCount = intPanelCount + 1
                        If intPanelCount = intPanelNumber Then
                            oAWindowindows.Add(oAUnit)
                            Exit For
                        End If
                    Next
                End If

                'Panel Rollers
                If (dblGlassQuantity = 2 And ((oPanelAssemblyMLB.Name = "Panel 1" And strAppear = "AF") Or _
                    (oPanelAssemblyMLB.Name = "Panel 2" And strAppear = "FA"))) Or _
                    (dblGlassQuantity = 3 And ((oPanelAssemblyMLB.Name = "Panel 1" And strAppear = "AFS") Or _
                    (oPanelAssemblyMLB.Name = "Panel 3" And strAppear = "SFA") Or _
                    (oPanelAssemblyMLB.Name = "Panel 2" And (strAppear = "FAS" Or strAppear = "SAF")) Or _
                    (strAppear = "AFA" And (oPanelAssemblyMLB.Name = "Panel 1" Or oPanelAssemblyMLB.Name = "Panel 3")))) Or _
                       (dblGlassQuantity = 4 And ((oPanelAssemblyMLB.Name = "Panel 2") Or oPanelAssemblyMLB.Name = "Panel 3")) Then
                    ' Rollers go on each panel whose position holds an "A" in the Hinging
                    ' code. On two panels, AF gives Panel 1 and FA gives Panel 2. On three
                    ' panels, AFS gives Panel 1, SFA gives Panel 3, FAS or SAF gives Panel 2,
                    ' and AFA gives Panels 1 and 3. Four-panel units get rollers on Panels 2
                    ' and 3 whatever the code. Any other pairing of count and code gets none.
                    ' Each qualifying panel gets one pair.
                    LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", 2))
                    LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Panel Rollers"))

                    ' A 2 1/4" panel always takes the multi-slide roller, so the Coastal
                    ' answer only matters for other panel thicknesses.
                    If strPanelThickness = "2 1/4""" Then
                        ' The thickness test comes first, so Coastal is never read for 2 1/4"
                        ' panels. For example, a two-panel AF unit with 2 1/4" panels and Coastal
                        ' "Yes" still takes the multi-slide roller on Panel 1. The same unit with
                        ' 1 3/4" panels and Coastal "Yes" takes the coastal roller part instead.
                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "", "5163210", "Panel Roller Multi Slide 2 1/4"" SS", 2, "", "Panel Rollers", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                    Else
                        If strCoastal = "Yes" Then
                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "", "5031200", "Panel Rollers", 2, "", "Panel Rollers", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                        Else
                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "", "5137170", "Panel Rollers", 2, "", "Panel Rollers", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                        End If
                    End If
                End If

                'Locks
                If ((dblGlassQuantity = 2 And ((oPanelAssemblyMLB.Name = "Panel 1" And strAppear = "AF") Or _
                    (oPanelAssemblyMLB.Name = "Panel 2" And strAppear = "FA"))) Or _
                    (dblGlassQuantity = 3 And ((oPanelAssemblyMLB.Name = "Panel 1" And strAppear = "AFS") Or _
                    (oPanelAssemblyMLB.Name = "Panel 3" And strAppear = "SFA") Or _
                    (oPanelAssemblyMLB.Name = "Panel 2" And (strAppear = "FAS" Or strAppear = "SAF")) Or _
                    (strAppear = "AFA" And (oPanelAssemblyMLB.Name = "Panel 1" Or oPanelAssemblyMLB.Name = "Panel 3")))) Or _
                       (dblGlassQuantity = 4 And ((oPanelAssemblyMLB.Name = "Panel 2" And strAppear = "FAAFL") Or _
                       (oPanelAssemblyMLB.Name = "Panel 3" And strAppear = "FAAFR")))) _
                           And Not strHardware.Contains("Prep") Then

                    ' The lock goes on the same panels as the rollers, except on four-panel
                    ' units, where only Panel 2 for FAAFL or Panel 3 for FAAFR gets it.
                    ' Hardware names containing "Prep" get no lock body. Names are tested for
                    ' "Single Point Lock", then "Dual Point", then "Multi-Point Lock", and the
                    ' first match wins. A name with none of these adds nothing here.
                    If strHardware.Contains("Single Point Lock") Then
                        ' Trace: two panels, Hinging "FA", hardware "Single Point Lock w/ Keyed
                        ' Cylinder". Only Panel 2 passes the placement test, "Prep" is absent, and
                        ' Contains finds "Single Point Lock". One Quantity 1 entry and one name
                        ' entry are added, then one mortise latch follows from the series and
                        ' Coastal answers.
                        LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", 1))
                        LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Mortise Latch"))
                        ' Series and Coastal together pick one of four mortise latches. Only
                        ' the exact text "Classic Series" takes the first pair.
                        If strSeriesName = "Classic Series" Then
                            ' The four latches follow from two yes/no choices. Classic Series with
                            ' Coastal "Yes" takes the first and Classic Series otherwise the
                            ' second. Any other series takes the third when coastal and the fourth
                            ' when not.
                            If strCoastal = "Yes" Then
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "", "5023220", "Mortise Latch", 1, "", "Mortise Latch", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Else
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "", "5133560", "Mortise Latch", 1, "", "Mortise Latch", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            End If
                        Else
                            If strCoastal = "Yes" Then
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "", "5132810", "Mortise Latch", 1, "", "Mortise Latch", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Else
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "", "5142800", "Mortise Latch", 1, "", "Mortise Latch", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            End If
                        End If
                    ElseIf strHardware.Contains("Dual Point") Then
                        LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", 1))
                        ' Vintages "#918" and "#220", and an empty vintage, take the
                        ' extended-reach lock plus a printed strike cup. Every other vintage
                        ' takes a single 2-point lock with recessed plate. Only one Quantity
                        ' entry is added even when two parts follow.
                        If strVintage = "#918" Or strVintage = "" Or strVintage = "#220" Then
                            ' Each of the two parts gets its own name entry just before its
                            ' lookup. The strike cup lookup therefore sees both name entries, the
                            ' lock's first, and shares the one Quantity entry added above.
                            LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "LOCK NEXUS EXT REACH GP"))
                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "", "5167810", "LOCK NEXUS EXT REACH GP", 1, "", "LOCK NEXUS EXT REACH GP", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "PRINTED STRIKE CUP GP"))
                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "", "5164790", "PRINTED STRIKE CUP GP", 1, "", "PRINTED STRIKE CUP GP", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                        Else
                            LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Lock 2PT Nexus SS GP"))
                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "", "5161340", "2pt Lock w/Rcsd Plt SS GP", 1, "", "2pt Lock w/Rcsd Plt SS GP", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                        End If
                    ElseIf strHardware.Contains("Multi-Point Lock") Then
                        ' The ElseIf order matters here: a hardware name holding both "Dual Point"
                        ' and "Multi-Point Lock" would take the dual point branch and never reach
                        ' this gear. The same is true of a name holding "Single Point Lock" as
                        ' well.
                        LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", 1))
                        LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Multi Point Center Gear"))
                        ' "Pre-#404" in the hardware name picks the older gear. It is also the
                        ' only case that adds an extension below; newer hardware gets the gear
                        ' alone.
                        If strHardware.Contains("Pre-#404") Then
                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "", "5019520", "Multi Point Center Gear", 1, "", "Multi Point Center Gear", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                        Else
                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "", "5114010", "Multi Point Center Gear", 1, "", "Multi Point Center Gear", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                        End If
                        ' The extension is chosen by total unit height, not panel height.
                        If strHardware.Contains("Pre-#404") Then
                            ' The gear step already added a Quantity 1 and a gear name entry. The
                            ' extension lookup therefore sees two Quantity entries and two name
                            ' entries in the list, the gear's before its own.
                            LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", 1))
                            LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Multi Point Extension"))
                            ' The limits split height into three bands: up to 79.9375 takes the
                            ' first extension, above that up to 82.4375 the second, and anything
                            ' taller the third. For example, a unit 80 tall takes the second and
                            ' one 96 tall takes the third. A unit exactly 82.4375 tall still takes
                            ' the second.
                            If dblTotalUnitHeight <= 79.9375 Then
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "", "5020590", "Multi Point Extension", 1, "", "Multi Point Extension", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            ElseIf dblTotalUnitHeight <= 82.4375 Then
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "", "5023580", "Multi Point Extension", 1, "", "Multi Point Extension", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Else
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "", "5019240", "Multi Point Extension", 1, "", "Multi Point Extension", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            End If
                        End If
                    End If
                End If

                'Meeting Stile Brackets
                If Not strMeetingStile = "" Then
                    ' This is checked on every panel node, not only the lock panel. Any panel
                    ' whose "Panel Hinging" instruction contains "Active" gets a sill bracket.
                    ' It also gets a head bracket unless panel automation has an answer other
                    ' than "No" or empty. Only "Black" and "White" have parts; other colors
                    ' add nothing here.
                    Dim strHinging As String = GetInstructionValues(oPanelAssemblyMLB.Instructions("Panel Hinging"))
                    ' The Panel Hinging value comes from each node's own instructions, not from
                    ' the Hinging question that places rollers and locks. Bracket placement
                    ' therefore follows the node data alone and need not match the panels that got
                    ' rollers or locks.
                    If strHinging.Contains("Active") Then
                        ' The bracket color is used three times for each part: matched here to
                        ' pick the part number, appended to the part name, and passed as the color
                        ' argument of the lookup.
                        Select Case strMeetingStile
                            Case "Black"
                                If strPanelAutomation = "No" Or strPanelAutomation = "" Then
                                    ' Unlike the rollers and locks, these bracket lookups add no
                                    ' Quantity or name entry of their own. They receive whatever
                                    ' entries earlier steps on this node or earlier nodes left in
                                    ' the shared list, while their count comes only from the
                                    ' literal 1 passed to the lookup.
                                    CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "", "5162450", "Meeting Stile Bracket Head " & strMeetingStile, 1, strMeetingStile, "Meeting Stile Bracket", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                End If
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "", "5163250", "Meeting Stile Bracket Sill " & strMeetingStile, 1, strMeetingStile, "Meeting Stile Bracket", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "White"
                                If strPanelAutomation = "No" Or strPanelAutomation = "" Then
                                    CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "", "5163190", "Meeting Stile Bracket Head " & strMeetingStile, 1, strMeetingStile, "Meeting Stile Bracket", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                End If
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "", "5163440", "Meeting Stile Bracket Sill " & strMeetingStile, 1, strMeetingStile, "Meeting Stile Bracket", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                        End Select
                    End If
                End If

                'Astragal
                If dblGlassQuantity = 4 And strPanelThickness = "2 1/4""" And _
                    ((oPanelAssemblyMLB.Name = "Panel 3" And strAppear = "FAAFL") Or (oPanelAssemblyMLB.Name = "Panel 2" And strAppear = "FAAFR")) Then
                    ' Only four-panel 2 1/4" units get this, on the rollered panel that does
                    ' not take the lock: Panel 3 for FAAFL, Panel 2 for FAAFR. strPartID
                    ' carries the item code passed with each lookup in this block.
                    strPartID = "BU225"
                    ' Channel cut length is panel OSM height less 3.375. For example, 95 gives
                    ' 91.625, which is within 92.281 and takes 6712161. A 95.65625 panel gives
                    ' 92.28125, just over the limit, and takes 6713161. dblPanelWheelCutlength
                    ' is set only here and keeps its value into later passes.
                    dblPanelWheelCutlength = dblPanelHeight - 3.375
                    ' The Cut Length, Color and Finish Type entries added here are never removed
                    ' until the security lock step clears the list. The pads and plugs on this
                    ' node receive them, and so do the flush bolt parts, strikes and later frame
                    ' parts, unless that clear happens first.
                    LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", dblPanelWheelCutlength))
                    LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", 1))
                    LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Astragal Support Channel"))
                    LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", "Coal Black"))
                    LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Finish Type", "70% Fluoropolymer"))

                    If dblPanelWheelCutlength <= 92.281 Then
                        CreatePartByLookup(oPanelAssemblyMLB, "Aluminum Extrusion", strPartID, "6712161", "Astragal Support Channel", 1, "", "Astragal Support Channel", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                    Else
                        CreatePartByLookup(oPanelAssemblyMLB, "Aluminum Extrusion", strPartID, "6713161", "Astragal Support Channel", 1, "", "Astragal Support Channel", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                    End If

                    ' Each astragal panel also gets 2 astragal pads and 4 active stile foam
                    ' plugs.
                    strPartID = "BFMSL"
                    LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", 2))
                    LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Astragal Pad"))
                    ' The quantities passed to the pad and plug lookups, 2 and 4, repeat the
                    ' Quantity entries added just before them. Changing one without the other
                    ' would leave the list and the lookup argument disagreeing.
                    CreatePartByLookup(oPanelAssemblyMLB, "Foam", strPartID, "5165720", "Astragal Pad", 2, "", "Astragal Pad", strBackendString, LegacyMultilevelBom_Instructions, Nothing)

                    strPartID = "BFMGP"
                    LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", 4))
                    LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Active Stile Foam Plug"))
                    CreatePartByLookup(oPanelAssemblyMLB, "Foam", strPartID, "5168580", "Active Stile Foam Plug", 4, "", "Active Stile Foam Plug", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                End If
            End If

            'Flush Bolt
            If dblGlassQuantity = 4 And (strFrameThickness = "2 1/4""" Or strPanelThickness = "2 1/4""") _
                And (strPanelAutomation = "No" Or strPanelAutomation = "") Then
                ' This step runs for every child node, not only panels. Rods go on the panel
                ' that does not take the lock (Panel 2 for FAAFR, Panel 3 for FAAFL), and the
                ' lever lock strikes go on "Frame". It needs four glass, a 2 1/4" frame or
                ' panel, and panel automation answered "No" or left empty.
                Dim dblDimension As Single = 0
                Dim flgMorTopRod As Boolean = False
                Dim dblSubUnitHeight As Single = 0
                ' Only the first Panel sub-unit is examined, because the loop exits after one
                ' pass. Its width and height, together with the unit answers, decide whether
                ' rods are used, and its height sizes the top rod. With no Panel sub-units the
                ' flag stays False and dblSubUnitHeight stays 0, so the flush bolt step adds
                ' nothing.
                For Each oASubUnit As AWindow In SourceWindow.SubUnits.GetByType(SubUnitTypes.Panel)
                    'Top Rod
                    If (Not CommonConstants.SinglesAreEqual(oASubUnit.Width, 48.25F) AndAlso oASubUnit.Width > 48.25) Or _
                       (Not CommonConstants.SinglesAreEqual(oASubUnit.Height, 95.65625F) AndAlso oASubUnit.Height > 95.65625) Or _
                       strUnitType = "Complete Unit" _
                       Or strVintage = "#418" _
                       Or strVintage = "#1218 Lock Location" _
                       Or strVintage = "#220" Then
                        ' A width of 48.25 or a height of 95.65625 does not turn rods on if
                        ' SinglesAreEqual treats it as equal; only larger values do. Rods are
                        ' also turned on by a "Complete Unit", or by vintage "#418", "#1218
                        ' Lock Location" or "#220". When the flag stays False, neither the
                        ' rods nor the frame lever lock strikes are added.
                        flgMorTopRod = True
                    End If
                    ' The height is stored whether or not the flag was set, but it is read only
                    ' when the flag is True, for the top rod length.
                    dblSubUnitHeight = oASubUnit.Height
                    Exit For
                Next
                ' The flag is recomputed on every node pass from the first Panel sub-unit and the
                ' unit answers, none of which this method changes. It therefore comes out the same
                ' for every child node, and only the name tests that follow decide which node gets
                ' rods and which gets strikes.
                If flgMorTopRod Then
                    'Top Rod
                    If oPanelAssemblyMLB.Name = "Panel 2" And strAppear = "FAAFR" Or _
                        oPanelAssemblyMLB.Name = "Panel 3" And strAppear = "FAAFL" Then

                        'Flush Block Lock
                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "", "5144690", "Flush Bolt Lock", 1, "", "Top Rod", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                        'rod Support Plate
                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "", "5111900", "Rod Support Plate", 2, "", "Rod Support Plate", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                        'bottom Rod
                        dblDimension = 56.457
                        ' Bottom rod length is 56.457 by default and 61.516 for Dallas
                        ' hardware. A 54" or 16" lock height then overrides either, giving
                        ' 26.96875 or 8.1875. Unlike the top rod, it does not depend on panel
                        ' height.
                        If strHardware.Contains("Dallas") Then
                            ' Dallas is found by Contains, so both Dallas handle set names
                            ' lengthen the bottom rod. The lock height test that follows is
                            ' applied afterward and replaces this value when it matches.
                            dblDimension = 61.516
                        End If
                        If strLockHeight = "54"" Lock Height" Then
                            dblDimension = 26.96875
                        ElseIf strLockHeight = "16"" Lock Height" Then
                            dblDimension = 8.1875
                        End If
                        ' The part ID is derived from the final length, so the bottom rod's part
                        ' number follows the same Dallas and lock height choices as its cut
                        ' length.
                        strPartID = Hardware_2PointFlushBolt_GetShootBoltPartID(dblDimension)
                        ' The rod cut length goes into the list as text, while the astragal
                        ' cut length goes in as a number.
                        LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CType(dblDimension, String)))
                        ' The bottom rod's Cut Length entry stays in the list, so the top rod
                        ' lookup sees it followed by its own. On a FAAFL Panel 3 with 2 1/4"
                        ' panels, the astragal step has already added a numeric Cut Length to this
                        ' node's pass. Both rods then receive that entry as well.
                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "", strPartID, "Bottom Rod", 1, "", "Bottom Rod", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                        'Top Rod
                        dblDimension = dblSubUnitHeight - 61.9375
                        ' Top rod length is the first panel's height less an offset. The
                        ' offset is 61.9375 by default, 69.66325 for Dallas hardware,
                        ' 32.453125 for a 54" lock height and 40.203125 for a 16" one; lock
                        ' height wins over Dallas. For a 95.65625 panel that gives 33.71875,
                        ' 25.993, 63.203125 and 55.453125.
                        If strHardware.Contains("Dallas") Then
                            dblDimension = dblSubUnitHeight - 69.66325
                        End If
                        If strLockHeight = "54"" Lock Height" Then
                            dblDimension = dblSubUnitHeight - 32.453125
                        ElseIf strLockHeight = "16"" Lock Height" Then
                            dblDimension = dblSubUnitHeight - 40.203125
                        End If
                        strPartID = Hardware_2PointFlushBolt_GetShootBoltPartID(dblDimension)
                        ' A panel no taller than the offset gives zero or less and gets no top
                        ' rod. For example, a 60-tall panel with the default offset gives
                        ' -1.9375. The part ID lookup on the line above still runs with that
                        ' value.
                        If dblDimension > 0 Then
                            ' The Cut Length entry is added only when the rod is actually made. A
                            ' skipped top rod leaves nothing behind in the list for later lookups.
                            LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CType(dblDimension, String)))
                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "", strPartID, "Top Rod", 1, "", "Top Rod", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                        End If
                    End If
                    'Strike
                    If oPanelAssemblyMLB.Name = "Frame" Then
                        ' The frame gets 2 matte black lever lock strikes whenever rods are
                        ' used, whatever the hardware finish.
                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "", "5153070", "Lever Lock Strike Matte Black", 2, "Matte Black", "Lever Lock Strike", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                    End If
                End If
            End If

            'Multi-Point Strike
            If (oPanelAssemblyMLB.Name = "Frame" And dblGlassQuantity <> 4) Or _
                (dblGlassQuantity = 4 And ((oPanelAssemblyMLB.Name = "Panel 2" And strAppear = "FAAFR") Or _
                (oPanelAssemblyMLB.Name = "Panel 3" And strAppear = "FAAFL"))) Then
                ' The strike goes on "Frame" for every count but 4. On four-panel units it
                ' goes on the rod panel opposite the lock. Only hardware containing
                ' "Multi-Point Lock" adds it, and "Pre-#404" picks the older strike.
                If strHardware.Contains("Multi-Point Lock") Then
                    ' The strike can never be added to both the frame and a panel for one unit,
                    ' because the frame case needs a count other than 4 and the panel case needs
                    ' exactly 4. For example, a two-panel FA unit with "Multi-Point Lock w/ Keyed
                    ' Cylinder" gets one strike on the frame. A four-panel FAAFR unit with the
                    ' same hardware gets it on Panel 2 instead.
                    LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", 1))
                    LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Multi Point Strike"))
                    If strHardware.Contains("Pre-#404") Then
                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "", "5054240", "Multi Point Strike", 1, "", "Multi Point Strike", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                    Else
                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "", "5133060", "Multi Point Strike", 1, "", "Multi Point Strike", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                    End If
                End If
            End If

            'Meeting Stile Caring Brackets
            If oPanelAssemblyMLB.Name = "Frame" Then
                ' Everything from here to the end of the loop body runs only for the node
                ' named exactly "Frame". Handle sets, keepers, the security lock and the small
                ' parts are therefore added once per unit, on the frame. A unit whose bill has
                ' no "Frame" child gets none of them.
                Dim dblMeeetingQty As Single = 0
                ' Frame brackets start at 2. They rise to 4 for four-panel units, or for an
                ' AFA layout, when there is no panel automation. For example, AFA with
                ' automation "No" gives 4, and AFA with any other automation answer gives 2.
                If Not strMeetingStile = "" Then
                    dblMeeetingQty = 2
                    ' The comparison uses AndAlso, so the panel count and layout are read only
                    ' when automation is "No" or empty. Example: four panels with automation empty
                    ' gives 2 + 2 = 4, while four panels with automation "Yes" stays at 2. A
                    ' two-panel unit stays at 2 whatever the automation.
                    If (strPanelAutomation = "No" Or strPanelAutomation = "") AndAlso (dblGlassQuantity = 4 Or (dblGlassQuantity = 3 And strAppear = "AFA")) Then
                        dblMeeetingQty = dblMeeetingQty + 2
                    End If
                    ' Only Black and White have frame bracket parts, as on the panels. The count
                    ' reaches the lookup only through its quantity argument, since no Quantity
                    ' entry is added for these brackets.
                    Select Case strMeetingStile
                        Case "Black"
                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "", "5163470", "Meeting Stile Bracket Frame " & strMeetingStile, dblMeeetingQty, strMeetingStile, "Meeting Stile Bracket Frame", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                        Case "White"
                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "", "5163810", "Meeting Stile Bracket Frame " & strMeetingStile, dblMeeetingQty, strMeetingStile, "Meeting Stile Bracket Frame", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                    End Select
                End If

                'Keeper
                If strAppear = "AFA" Then
                    ' dblMeeetingStileQty is 2 for AFA and 1 otherwise. Keepers, handle sets
                    ' and the security lock all use it. The security lock step may double it,
                    ' and the dust block step overwrites it, so anything placed between here
                    ' and there sees whichever value was set last.
                    dblMeeetingStileQty = 2
                Else
                    dblMeeetingStileQty = 1
                End If

                ' A "Component Part Kit" gets both the single point keeper and shim and the
                ' 2-point keeper, whatever the hardware. Otherwise the hardware name picks one
                ' set or neither.
                If strHardware.Contains("Single Point") Or strUnitType = "Component Part Kit" Then
                    ' Example: a Component Part Kit with dual point hardware on an AFA layout gets
                    ' 2 surface mount keepers and 2 keeper shims from this block. It also gets 2
                    ' two-point keepers from the next block. Each lookup is preceded by its own
                    ' Quantity and name pair.
                    LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", dblMeeetingStileQty))
                    LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Surface Mount Keeper"))
                    CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "", "5020830", "Surface Mount Keeper", dblMeeetingStileQty, "", "Surface Mount Keeper", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                    LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", dblMeeetingStileQty))
                    LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Keeper Shim"))
                    CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "", "5042670", "Keeper Shim", dblMeeetingStileQty, "", "Keeper Shim", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                End If

                ' This test is a separate If, not an ElseIf, so one unit can take both keeper
                ' sets. That happens for every Component Part Kit, and for a hardware name that
                ' holds both "Single Point" and "Dual Point".
                If strHardware.Contains("Dual Point") Or strUnitType = "Component Part Kit" Then
                    LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", dblMeeetingStileQty))
                    LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Keeper 2PT Nexus SS GP"))
                    CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "", "5160000", "Stk Plate 2pt Rcsd SS GP", dblMeeetingStileQty, "", "Stk Plate 2pt Rcsd SS GP", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                End If

                'Handleset
                If strHardware <> "No Lock - No Prep" And strHardware <> "" Then
                    ' Both exclusions are exact matches: only "No Lock - No Prep" and an empty
                    ' answer skip the handle set step. Other names containing "Prep" still enter
                    ' here, even though the lock body step on the panels skipped them.
                    LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", dblMeeetingStileQty))
                    ' The Keyed Alike answer goes in as is. Since the list is shared, every
                    ' later part in this pass receives it too.
                    LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Keyed Alike", strKeyedAlike))
                    ' These entries are added before any branch is chosen. A hardware name or
                    ' finish that matches no list therefore still leaves the Quantity, Keyed
                    ' Alike, name and Loose Handle entries in the list for every later frame
                    ' lookup.
                    LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Handleset"))
                    ' Loose Handle "Yes" stays in the list from here on. The keepers were added
                    ' before it, but the thumbturn parts, end keys, dust blocks and later parts
                    ' all receive it unless the security lock step clears the list first.
                    LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Loose Handle", "Yes"))
                    ' strPartName is built from the raw hardware and finish answers. It is the
                    ' part name for every standard handle set below; the custom branches pass
                    ' "Custom Handle Set" instead.
                    strPartName = "Handle Set " & strHardware & " " & strHardwareFinish
                    ' This branch catches every name containing "Single Point" on "Classic
                    ' Series". That includes the Square, exact Single Point and C Handle names
                    ' tested further down, so those later branches apply only to other series.
                    ' Classic Series single point hardware in any finish other than Rustic
                    ' Umber, White or custom gets no handle set.
                    If strHardware.Contains("Single Point") And strSeriesName = "Classic Series" Then
                        Select Case strHardwareFinish
                            Case "Rustic Umber"
                                ' Standard handle sets pass strPartName as the part name and the
                                ' finish as the color argument. Their count is the keeper count, 1
                                ' or 2 for AFA. The custom branches pass "Custom Handle Set", an
                                ' empty color and oUnitQuestions instead.
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5134460", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "White"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5134600", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Custom Hardware Color"
                                ' A custom color has no part number. oUnitQuestions is passed
                                ' here in place of Nothing, and the next line marks the part
                                ' as a special order.
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "", "Custom Handle Set", dblMeeetingStileQty, "", "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                                ' This flags whatever part is last in Parts, so nothing may be
                                ' added between the lookup above and this line. The same
                                ' pairing repeats in every custom color branch below; keep
                                ' each flag directly under its lookup.
                                oPanelAssemblyMLB.Parts(oPanelAssemblyMLB.Parts.Count - 1).SpecialOrder = True
                        End Select
                    ElseIf strHardware = "Square Dual Point Lock w/ Keyed Cylinder" Then
                        ' This and the following branches use exact matches, so the full answer
                        ' text must agree character for character. This Square dual point list and
                        ' the Square Single Point keyed list below give the same part for each
                        ' finish. On Classic Series, the single point one is never reached because
                        ' the first branch catches it.
                        Select Case strHardwareFinish
                            Case "Matte Black"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5177470", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "White"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5178010", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Satin Nickel"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5177920", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Rustic Umber"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5177360", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Custom Hardware Color"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "", "Custom Handle Set", dblMeeetingStileQty, "", "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                                oPanelAssemblyMLB.Parts(oPanelAssemblyMLB.Parts.Count - 1).SpecialOrder = True
                        End Select
                    ElseIf strHardware = "Square Single Point Lock w/ Keyed Cylinder" Then
                        Select Case strHardwareFinish
                            Case "Matte Black"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5177470", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "White"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5178010", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Satin Nickel"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5177920", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Rustic Umber"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5177360", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Custom Hardware Color"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "", "Custom Handle Set", dblMeeetingStileQty, "", "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                                oPanelAssemblyMLB.Parts(oPanelAssemblyMLB.Parts.Count - 1).SpecialOrder = True
                        End Select
                    ElseIf strHardware = "Square Single Point Lock w/o Keyed Cylinder" Then
                        Select Case strHardwareFinish
                            Case "Matte Black"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5171550", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "White"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5171860", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Satin Nickel"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5172410", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Rustic Umber"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5171670", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Custom Hardware Color"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "", "Custom Handle Set", dblMeeetingStileQty, "", "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                                oPanelAssemblyMLB.Parts(oPanelAssemblyMLB.Parts.Count - 1).SpecialOrder = True
                        End Select
                    ElseIf strHardware = "Allure Single Point Lock w/o Keyed Cylinder" Then
                        ' The Allure list uses the finish "Black" where most other lists use
                        ' "Matte Black", so a "Matte Black" answer adds no Allure handle set.
                        ' Allure is also the only handle set family matched here by an exact name
                        ' containing "Allure".
                        Select Case strHardwareFinish
                            Case "Black"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5167800", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "White"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5171980", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Satin Nickel"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5172510", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Rustic Umber"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5171800", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Custom Hardware Color"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "", "Custom Handle Set", dblMeeetingStileQty, "", "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                                oPanelAssemblyMLB.Parts(oPanelAssemblyMLB.Parts.Count - 1).SpecialOrder = True
                        End Select
                    ElseIf strHardware = "Single Point Lock w/o Keyed Cylinder" Then
                        ' The two exact single point lists offer seven standard finishes each,
                        ' with plain brass and nickel names that carry no "- PVD" suffix. A
                        ' PVD-suffixed finish therefore adds nothing here. On Classic Series both
                        ' names are caught by the first branch and never get here.
                        Select Case strHardwareFinish
                            Case "Antique Brass"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5099070", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Antique Nickel"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5114780", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Bright Brass"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5098720", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Matte Black"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5099540", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Rustic Umber"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5099450", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Satin Nickel"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5115350", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Oil Rubbed"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5155020", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Custom Hardware Color"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "", "Custom Handle Set", dblMeeetingStileQty, "", "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                                oPanelAssemblyMLB.Parts(oPanelAssemblyMLB.Parts.Count - 1).SpecialOrder = True
                        End Select
                    ElseIf strHardware = "Single Point Lock w/ Keyed Cylinder" Then
                        Select Case strHardwareFinish
                            Case "Antique Brass"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5098550", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Antique Nickel"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5115390", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Bright Brass"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5097990", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Matte Black"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5099610", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Rustic Umber"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5099330", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Satin Nickel"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5115260", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Oil Rubbed"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5155150", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Custom Hardware Color"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "", "Custom Handle Set", dblMeeetingStileQty, "", "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                                oPanelAssemblyMLB.Parts(oPanelAssemblyMLB.Parts.Count - 1).SpecialOrder = True
                        End Select
                    ElseIf strHardware = "Dual Point Flush Pull Lock w/ Keyed Cylinder" Then
                        ' Flush pull handle sets are chosen by hand. "FA", "FAS", "SFA" and
                        ' "FAAFL" take the first list; "AF", "AFS", "SAF" and "FAAFR" take the
                        ' second. In the two- and three-panel codes, the first group has the F
                        ' just before the A and the second has it just after. Any code not
                        ' listed adds no handle set.
                        Select Case strAppear
                            ' Trace: hardware "Dual Point Flush Pull Lock w/ Keyed Cylinder",
                            ' Hinging "FA", finish "White". The first handing list matches, and
                            ' one part is added at the keeper count. That count is 1 because the
                            ' code is not AFA. The same hardware and finish with "AF" takes the
                            ' matching part from the second list.
                            Case "FA", "FAS", "SFA", "FAAFL"
                                Select Case strHardwareFinish
                                    Case "White"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5159920", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Rustic Umber"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5159980", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Bright Brass - PVD"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5159540", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Matte Black"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5159770", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Dull (Brushed) Chrome - PVD"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5159680", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Satin Nickel - PVD"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5159880", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Custom Hardware Color"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "", "Custom Handle Set", dblMeeetingStileQty, "", "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                                        oPanelAssemblyMLB.Parts(oPanelAssemblyMLB.Parts.Count - 1).SpecialOrder = True
                                End Select
                            Case "AF", "AFS", "SAF", "FAAFR"
                                Select Case strHardwareFinish
                                    Case "White"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5159910", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Rustic Umber"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5159970", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Bright Brass - PVD"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5159530", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Matte Black"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5159740", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Dull (Brushed) Chrome - PVD"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5159620", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Satin Nickel - PVD"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5159860", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Custom Hardware Color"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "", "Custom Handle Set", dblMeeetingStileQty, "", "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                                        oPanelAssemblyMLB.Parts(oPanelAssemblyMLB.Parts.Count - 1).SpecialOrder = True
                                End Select
                            Case "AFA"
                                Select Case strHardwareFinish
                                    Case "White"
                                        ' AFA takes one part from each list at quantity 1,
                                        ' instead of dblMeeetingStileQty. A custom color is
                                        ' ordered as a single line of quantity 2. The Madison
                                        ' keyed and Dallas branches below follow the same
                                        ' pattern.
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5159920", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5159910", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Rustic Umber"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5159980", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5159970", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Bright Brass - PVD"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5159540", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5159530", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Matte Black"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5159770", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5159740", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Dull (Brushed) Chrome - PVD"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5159680", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5159620", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Satin Nickel - PVD"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5159880", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5159860", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Custom Hardware Color"
                                        ' The custom AFA line orders a literal 2. At this point
                                        ' the keeper count is also 2 for AFA, so the quantity
                                        ' matches what the other custom branches would pass.
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "", "Custom Handle Set", 2, "", "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                                        oPanelAssemblyMLB.Parts(oPanelAssemblyMLB.Parts.Count - 1).SpecialOrder = True
                                End Select
                        End Select
                    ElseIf strHardware = "Dual Point Flush Pull Lock w/o Keyed Cylinder" Then
                        ' Handing and finishes follow the keyed flush pull list exactly, with a
                        ' separate part number for each case. AFA again takes one part from each
                        ' handing at quantity 1.
                        Select Case strAppear
                            Case "FA", "FAS", "SFA", "FAAFL"
                                Select Case strHardwareFinish
                                    Case "White"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5176090", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Rustic Umber"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5176030", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Bright Brass - PVD"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5176050", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Matte Black"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5176010", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Dull (Brushed) Chrome - PVD"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5176070", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Satin Nickel - PVD"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5176110", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Custom Hardware Color"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "", "Custom Handle Set", dblMeeetingStileQty, "", "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                                        oPanelAssemblyMLB.Parts(oPanelAssemblyMLB.Parts.Count - 1).SpecialOrder = True
                                End Select
                            Case "AF", "AFS", "SAF", "FAAFR"
                                Select Case strHardwareFinish
                                    Case "White"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5176080", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Rustic Umber"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5176020", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Bright Brass - PVD"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5176040", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Matte Black"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5176000", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Dull (Brushed) Chrome - PVD"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5176060", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Satin Nickel - PVD"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5176100", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Custom Hardware Color"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "", "Custom Handle Set", dblMeeetingStileQty, "", "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                                        oPanelAssemblyMLB.Parts(oPanelAssemblyMLB.Parts.Count - 1).SpecialOrder = True
                                End Select
                            Case "AFA"
                                Select Case strHardwareFinish
                                    Case "White"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5176080", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5176090", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Rustic Umber"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5176020", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5176030", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Bright Brass - PVD"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5176040", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5176050", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Matte Black"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5176000", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5176010", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Dull (Brushed) Chrome - PVD"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5176060", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5176070", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Satin Nickel - PVD"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5176100", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5176110", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Custom Hardware Color"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "", "Custom Handle Set", 2, "", "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                                        oPanelAssemblyMLB.Parts(oPanelAssemblyMLB.Parts.Count - 1).SpecialOrder = True
                                End Select
                        End Select
                    ElseIf strHardware = "Madison Dual Point Lock w/ Keyed Cylinder" Then
                        ' Madison keyed sets are handed the same way as the flush pull sets
                        ' above.
                        Select Case strAppear
                            Case "FA", "FAS", "SFA", "FAAFL"
                                Select Case strHardwareFinish
                                    Case "Antique Brass"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5162730", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "White"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5162720", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Rustic Umber"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5162700", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Bright Brass - PVD"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5162670", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Matte Black"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5162680", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Dull (Brushed) Chrome - PVD"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5162690", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Satin Nickel - PVD"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5162710", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Custom Hardware Color"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "", "Custom Handle Set", dblMeeetingStileQty, "", "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                                        oPanelAssemblyMLB.Parts(oPanelAssemblyMLB.Parts.Count - 1).SpecialOrder = True
                                End Select
                            Case "AF", "AFS", "SAF", "FAAFR"
                                Select Case strHardwareFinish
                                    Case "Antique Brass"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5162660", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "White"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5162650", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Rustic Umber"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5162630", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Bright Brass - PVD"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5162600", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Matte Black"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5162610", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Dull (Brushed) Chrome - PVD"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5162620", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Satin Nickel - PVD"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5162640", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Custom Hardware Color"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "", "Custom Handle Set", dblMeeetingStileQty, "", "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                                        oPanelAssemblyMLB.Parts(oPanelAssemblyMLB.Parts.Count - 1).SpecialOrder = True
                                End Select
                            Case "AFA"
                                Select Case strHardwareFinish
                                    Case "Antique Brass"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5162660", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5162730", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "White"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5162650", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5162720", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Rustic Umber"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5162630", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5162700", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Bright Brass - PVD"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5162600", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5162670", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Matte Black"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5162610", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5162680", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Dull (Brushed) Chrome - PVD"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5162620", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5162690", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Satin Nickel - PVD"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5162640", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5162710", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Custom Hardware Color"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "", "Custom Handle Set", 2, "", "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                                        oPanelAssemblyMLB.Parts(oPanelAssemblyMLB.Parts.Count - 1).SpecialOrder = True
                                End Select
                        End Select
                    ElseIf strHardware = "Madison Dual Point Lock w/o Keyed Cylinder" Then
                        Select Case strAppear
                            ' Madison without a keyed cylinder has one part per finish
                            ' whatever the layout, so AFA simply orders 2 of it.
                            Case "FA", "FAS", "SFA", "FAAFL", "AF", "AFS", "SAF", "FAAFR"
                                ' Both handings share one part per finish in this list, so "FA"
                                ' and "AF" with the same finish produce the same part at the
                                ' keeper count. A code outside the listed ones, and other than
                                ' AFA, adds nothing.
                                Select Case strHardwareFinish
                                    Case "Antique Brass"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5162800", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "White"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5162790", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Rustic Umber"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5162770", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Bright Brass - PVD"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5162740", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Matte Black"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5162750", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Dull (Brushed) Chrome - PVD"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5162760", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Satin Nickel - PVD"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5162780", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Custom Hardware Color"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "", "Custom Handle Set", dblMeeetingStileQty, "", "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                                        oPanelAssemblyMLB.Parts(oPanelAssemblyMLB.Parts.Count - 1).SpecialOrder = True
                                End Select
                            ' For AFA the literal 2 equals the keeper count, so the result matches
                            ' what the shared handing list would give if AFA were listed there.
                            Case "AFA"
                                Select Case strHardwareFinish
                                    Case "Antique Brass"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5162800", strPartName, 2, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "White"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5162790", strPartName, 2, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Rustic Umber"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5162770", strPartName, 2, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Bright Brass - PVD"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5162740", strPartName, 2, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Matte Black"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5162750", strPartName, 2, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Dull (Brushed) Chrome - PVD"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5162760", strPartName, 2, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Satin Nickel - PVD"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5162780", strPartName, 2, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Custom Hardware Color"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "", "Custom Handle Set", 2, "", "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                                        oPanelAssemblyMLB.Parts(oPanelAssemblyMLB.Parts.Count - 1).SpecialOrder = True
                                End Select
                        End Select
                    ElseIf strHardware = "Dallas Multi-Point Lock w/ Keyed Cylinder" Then
                        ' Dallas parts depend on panel thickness. A thickness other than
                        ' exactly 1 3/4" or 2 1/4" adds no handle set.
                        If strPanelThickness = "1 3/4""" Then
                            ' The Dallas lists use their own finish set: Rustic Umber, Matte
                            ' Black, Silver and Brushed Gold, plus the custom color. White and the
                            ' PVD finishes add nothing, even though other dual point lists accept
                            ' them.
                            Select Case strAppear
                                Case "FA", "FAS", "SFA", "FAAFL"
                                    Select Case strHardwareFinish
                                        Case "Rustic Umber"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170590", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Matte Black"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170600", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Silver"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170580", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Brushed Gold"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5177840", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Custom Hardware Color"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "", "Custom Handle Set", dblMeeetingStileQty, "", "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                                            oPanelAssemblyMLB.Parts(oPanelAssemblyMLB.Parts.Count - 1).SpecialOrder = True
                                    End Select
                                Case "AF", "AFS", "SAF", "FAAFR"
                                    Select Case strHardwareFinish
                                        Case "Rustic Umber"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170620", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Matte Black"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170630", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Silver"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170610", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Brushed Gold"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5177810", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Custom Hardware Color"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "", "Custom Handle Set", dblMeeetingStileQty, "", "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                                            oPanelAssemblyMLB.Parts(oPanelAssemblyMLB.Parts.Count - 1).SpecialOrder = True
                                    End Select
                                Case "AFA"
                                    Select Case strHardwareFinish
                                        Case "Rustic Umber"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170590", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170620", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Matte Black"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170600", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170630", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Silver"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170580", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170610", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Brushed Gold"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5177840", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5177810", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Custom Hardware Color"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "", "Custom Handle Set", 2, "", "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                                            oPanelAssemblyMLB.Parts(oPanelAssemblyMLB.Parts.Count - 1).SpecialOrder = True
                                    End Select
                            End Select
                        ElseIf strPanelThickness = "2 1/4""" Then
                            ' The 2 1/4" Dallas lists have the same handing groups and finishes as
                            ' the 1 3/4" ones, each with its own part number. AFA again pairs one
                            ' part from each handing at quantity 1.
                            Select Case strAppear
                                Case "FA", "FAS", "SFA", "FAAFL"
                                    Select Case strHardwareFinish
                                        Case "Rustic Umber"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170770", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Matte Black"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170780", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Silver"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170760", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Brushed Gold"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5177900", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Custom Hardware Color"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "", "Custom Handle Set", dblMeeetingStileQty, "", "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                                            oPanelAssemblyMLB.Parts(oPanelAssemblyMLB.Parts.Count - 1).SpecialOrder = True
                                    End Select
                                Case "AF", "AFS", "SAF", "FAAFR"
                                    Select Case strHardwareFinish
                                        Case "Rustic Umber"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170800", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Matte Black"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170810", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Silver"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170790", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Brushed Gold"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5177870", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Custom Hardware Color"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "", "Custom Handle Set", dblMeeetingStileQty, "", "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                                            oPanelAssemblyMLB.Parts(oPanelAssemblyMLB.Parts.Count - 1).SpecialOrder = True
                                    End Select
                                Case "AFA"
                                    Select Case strHardwareFinish
                                        Case "Rustic Umber"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170770", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170800", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Matte Black"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170780", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170810", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Silver"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170760", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170790", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Brushed Gold"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5177900", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5177870", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Custom Hardware Color"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "", "Custom Handle Set", 2, "", "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                                            oPanelAssemblyMLB.Parts(oPanelAssemblyMLB.Parts.Count - 1).SpecialOrder = True
                                    End Select
                            End Select
                        End If
                    ElseIf strHardware = "Dallas Multi-Point Lock w/o Keyed Cylinder" Then
                        ' Without a keyed cylinder, the Dallas lists mirror the keyed ones in
                        ' handing and finishes, with separate part numbers for each thickness. Any
                        ' thickness other than the two listed adds no handle set.
                        If strPanelThickness = "1 3/4""" Then
                            Select Case strAppear
                                Case "FA", "FAS", "SFA", "FAAFL"
                                    Select Case strHardwareFinish
                                        Case "Rustic Umber"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170650", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Matte Black"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170660", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Silver"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170640", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Brushed Gold"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5177830", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Custom Hardware Color"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "", "Custom Handle Set", dblMeeetingStileQty, "", "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                                            oPanelAssemblyMLB.Parts(oPanelAssemblyMLB.Parts.Count - 1).SpecialOrder = True
                                    End Select
                                Case "AF", "AFS", "SAF", "FAAFR"
                                    Select Case strHardwareFinish
                                        Case "Rustic Umber"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170680", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Matte Black"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170690", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Silver"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170670", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Brushed Gold"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5177800", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Custom Hardware Color"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "", "Custom Handle Set", dblMeeetingStileQty, "", "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                                            oPanelAssemblyMLB.Parts(oPanelAssemblyMLB.Parts.Count - 1).SpecialOrder = True
                                    End Select
                                Case "AFA"
                                    Select Case strHardwareFinish
                                        Case "Rustic Umber"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170650", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170680", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Matte Black"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170660", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170690", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Silver"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170640", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170670", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Brushed Gold"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5177830", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5177800", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Custom Hardware Color"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "", "Custom Handle Set", 2, "", "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                                            oPanelAssemblyMLB.Parts(oPanelAssemblyMLB.Parts.Count - 1).SpecialOrder = True
                                    End Select
                            End Select
                        ElseIf strPanelThickness = "2 1/4""" Then
                            Select Case strAppear
                                Case "FA", "FAS", "SFA", "FAAFL"
                                    Select Case strHardwareFinish
                                        Case "Rustic Umber"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170830", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Matte Black"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170840", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Silver"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170820", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Brushed Gold"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5177890", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Custom Hardware Color"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "", "Custom Handle Set", dblMeeetingStileQty, "", "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                                            oPanelAssemblyMLB.Parts(oPanelAssemblyMLB.Parts.Count - 1).SpecialOrder = True
                                    End Select
                                Case "AF", "AFS", "SAF", "FAAFR"
                                    Select Case strHardwareFinish
                                        Case "Rustic Umber"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170860", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Matte Black"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170870", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Silver"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170850", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Brushed Gold"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5177860", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Custom Hardware Color"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "", "Custom Handle Set", dblMeeetingStileQty, "", "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                                            oPanelAssemblyMLB.Parts(oPanelAssemblyMLB.Parts.Count - 1).SpecialOrder = True
                                    End Select
                                Case "AFA"
                                    Select Case strHardwareFinish
                                        Case "Rustic Umber"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170830", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170860", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Matte Black"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170840", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170870", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Silver"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170820", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170850", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Brushed Gold"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5177890", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5177860", strPartName, 1, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Custom Hardware Color"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "", "Custom Handle Set", 2, "", "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                                            oPanelAssemblyMLB.Parts(oPanelAssemblyMLB.Parts.Count - 1).SpecialOrder = True
                                    End Select
                            End Select
                        End If
                    ElseIf strHardware.Contains("Multi-Point Lock w/o Keyed Cylinder") And Not strHardware.Contains("Pre-#404") Then
                        ' The two exact Dallas names are matched by earlier branches in this
                        ' ElseIf chain, so they never reach this Contains test. Any other name
                        ' holding the phrase does, except Pre-#404 ones. The escutcheon plate then
                        ' picks Arch Top or Bell Top, and any other plate answer, including empty,
                        ' adds no handle set.
                        Select Case strVintageESPlate
                            Case "Arch Top"
                                Select Case strHardwareFinish
                                    Case "Antique Brass"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5154710", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Antique Nickel - PVD"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5154900", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Bright Brass - PVD"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5154680", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Matte Black"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5154840", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Rustic Umber"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5154930", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Satin Nickel - PVD"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5154870", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Oil Rubbed"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5154960", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Smoky Gray - PVD"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5154990", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Custom Hardware Color"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "", "Custom Handle Set", dblMeeetingStileQty, "", "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                                        oPanelAssemblyMLB.Parts(oPanelAssemblyMLB.Parts.Count - 1).SpecialOrder = True
                                End Select
                            Case "Bell Top"
                                Select Case strHardwareFinish
                                    Case "Antique Brass"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5114020", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Antique Nickel - PVD"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5111180", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Bright Brass - PVD"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5113910", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Matte Black"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5113880", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Rustic Umber"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5113250", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Satin Nickel - PVD"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5113940", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Oil Rubbed"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5153540", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Smoky Gray - PVD"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5153860", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Custom Hardware Color"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "", "Custom Handle Set", dblMeeetingStileQty, "", "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                                        oPanelAssemblyMLB.Parts(oPanelAssemblyMLB.Parts.Count - 1).SpecialOrder = True
                                End Select
                        End Select
                    ElseIf strHardware.Contains("Multi-Point Lock w/ Keyed Cylinder") Then
                        ' This test has no Pre-#404 exclusion, so a Pre-#404 name with a keyed
                        ' cylinder takes these lists, unlike the w/o-keyed case above. Arch Top
                        ' and Bell Top each list eight standard finishes plus the custom color.
                        Select Case strVintageESPlate
                            Case "Arch Top"
                                Select Case strHardwareFinish
                                    Case "Antique Brass"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5154700", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Antique Nickel - PVD"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5154890", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Bright Brass - PVD"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5154670", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Matte Black"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5154830", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Rustic Umber"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5154920", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Satin Nickel - PVD"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5154860", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Oil Rubbed"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5154950", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Smoky Gray - PVD"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5154980", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Custom Hardware Color"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "", "Custom Handle Set", dblMeeetingStileQty, "", "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                                        oPanelAssemblyMLB.Parts(oPanelAssemblyMLB.Parts.Count - 1).SpecialOrder = True
                                End Select
                            Case "Bell Top"
                                Select Case strHardwareFinish
                                    Case "Antique Brass"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5112510", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Antique Nickel - PVD"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5113970", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Bright Brass - PVD"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5113730", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Matte Black"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5113350", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Rustic Umber"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5112980", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Satin Nickel - PVD"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5113670", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Oil Rubbed"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5155180", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Smoky Gray - PVD"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5152430", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Custom Hardware Color"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "", "Custom Handle Set", dblMeeetingStileQty, "", "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                                        oPanelAssemblyMLB.Parts(oPanelAssemblyMLB.Parts.Count - 1).SpecialOrder = True
                                End Select
                        End Select
                    ElseIf strHardware = "C Handle Single Point Lock" Then
                        ' On Classic Series this name has already been caught by the first
                        ' Single Point branch, so this list applies only to other series.
                        Select Case strHardwareFinish
                            ' C Handle sets list only three standard finishes: Antique Brass,
                            ' Bright Brass and Oil Rubbed. Every other finish except the custom
                            ' color adds nothing.
                            Case "Antique Brass"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5042180", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Bright Brass"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5042160", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Oil Rubbed"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5077410", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Custom Hardware Color"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "", "Custom Handle Set", dblMeeetingStileQty, "", "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                                oPanelAssemblyMLB.Parts(oPanelAssemblyMLB.Parts.Count - 1).SpecialOrder = True
                        End Select
                    ElseIf strHardware = "Pre-#404 Multi-Point Lock w/o Keyed Cylinder" Then
                        ' This exact name can only get here because the Contains branch above
                        ' skips Pre-#404 names and the keyed Contains branch needs "w/ Keyed". For
                        ' this name, this is therefore the only handle set list.
                        Select Case strHardwareFinish
                            Case "Antique Brass"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "BHDGP", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Bright Brass"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5100360", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Custom Hardware Color"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "", "Custom Handle Set", dblMeeetingStileQty, "", "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                                oPanelAssemblyMLB.Parts(oPanelAssemblyMLB.Parts.Count - 1).SpecialOrder = True
                        End Select
                    End If
                End If

                'Dummy Handleset and Screws
                If dblGlassQuantity = 4 Then
                    ' Four-panel units get a dummy handle set on the frame, whatever the
                    ' Hinging code. The branches test by Contains in this order: Square,
                    ' Allure, Single, Madison, Dual Point, Pre-#404, Dallas, Multi. A name
                    ' containing two of these words takes the earlier branch. For example,
                    ' Madison dual point names take the Madison branch, and Dallas names never
                    ' reach the Multi branch. A name matching none of them gets the three
                    ' entries above but no part.
                    LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", 1))
                    LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Dummy Handleset"))
                    LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Loose Handle", "Yes"))
                    ' The dummy name is rebuilt from the same hardware and finish answers with a
                    ' different prefix. The handle set name set earlier is not used after this.
                    strPartName = "Dummy Handle Set " & strHardware & " " & strHardwareFinish
                    ' Example: "Square Single Point Lock w/ Keyed Cylinder" on a four-panel unit
                    ' takes this Square list, not the Single list below, because Square is tested
                    ' first.
                    If strHardware.Contains("Square") Then
                        Select Case strHardwareFinish
                            Case "Matte Black"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5169040", strPartName, 1, strHardwareFinish, "Dummy Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "White"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5171840", strPartName, 1, strHardwareFinish, "Dummy Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Satin Nickel"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5171950", strPartName, 1, strHardwareFinish, "Dummy Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Rustic Umber"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5171580", strPartName, 1, strHardwareFinish, "Dummy Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Custom Hardware Color"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "", "Custom Dummy Handle Set", 1, "", "Dummy Handle Set", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                                oPanelAssemblyMLB.Parts(oPanelAssemblyMLB.Parts.Count - 1).SpecialOrder = True
                        End Select
                    ElseIf strHardware.Contains("Allure") Then
                        ' As in the Allure handle set list, "Black" is the finish name here. The
                        ' count passed is a literal 1, not the keeper count.
                        Select Case strHardwareFinish
                            Case "Black"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5171060", strPartName, 1, strHardwareFinish, "Dummy Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "White"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5171760", strPartName, 1, strHardwareFinish, "Dummy Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Satin Nickel"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5171910", strPartName, 1, strHardwareFinish, "Dummy Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Rustic Umber"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5171570", strPartName, 1, strHardwareFinish, "Dummy Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Custom Hardware Color"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "", "Custom Dummy Handle Set", 1, "", "Dummy Handle Set", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                                oPanelAssemblyMLB.Parts(oPanelAssemblyMLB.Parts.Count - 1).SpecialOrder = True
                        End Select
                    ElseIf strHardware.Contains("Single") Or strHardware = "C Handle Single Point Lock" Then
                        Select Case strHardwareFinish
                            Case "Antique Brass"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5099140", strPartName, 1, strHardwareFinish, "Dummy Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Antique Nickel"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5112800", strPartName, 1, strHardwareFinish, "Dummy Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Bright Brass"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5098600", strPartName, 1, strHardwareFinish, "Dummy Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Matte Black"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5099730", strPartName, 1, strHardwareFinish, "Dummy Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Rustic Umber"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5099650", strPartName, 1, strHardwareFinish, "Dummy Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Satin Nickel"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5115040", strPartName, 1, strHardwareFinish, "Dummy Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Oil Rubbed"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5155090", strPartName, 1, strHardwareFinish, "Dummy Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Custom Hardware Color"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "", "Custom Dummy Handle Set", 1, "", "Dummy Handle Set", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                                oPanelAssemblyMLB.Parts(oPanelAssemblyMLB.Parts.Count - 1).SpecialOrder = True
                        End Select
                    ElseIf strHardware.Contains("Madison") Then
                        Select Case strHardwareFinish
                            Case "Antique Brass"
                                ' The Madison, Dual Point and Dallas dummy branches order
                                ' dblMeeetingStileQty under the "Handle Set" group. The other
                                ' dummy branches order 1 under "Dummy Handle Set".
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5162870", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "White"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5162860", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Rustic Umber"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5162840", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Bright Brass - PVD"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5162810", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Matte Black"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5162820", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Dull (Brushed) Chrome - PVD"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5162830", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Satin Nickel - PVD"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5162850", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Custom Hardware Color"
                                ' The Madison custom dummy uses a literal 1 and the "Dummy Handle
                                ' Set" group, unlike the standard Madison finishes above it, which
                                ' pass the keeper count under "Handle Set".
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "", "Custom Dummy Handle Set", 1, "", "Dummy Handle Set", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                                oPanelAssemblyMLB.Parts(oPanelAssemblyMLB.Parts.Count - 1).SpecialOrder = True
                        End Select
                    ElseIf strHardware.Contains("Dual Point") Then
                        ' This branch adds a second Quantity, Component Part Name and Loose
                        ' Handle set of entries after the three already added for the dummy.
                        LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", 1))
                        LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Handleset"))
                        LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Loose Handle", "Yes"))
                        ' The keeper count is still unchanged here: 1, or 2 when the Hinging code
                        ' is AFA. For example, "Dual Point Flush Pull Lock w/o Keyed Cylinder" in
                        ' Matte Black on FAAFL adds one part at quantity 1 after the six entries
                        ' added for it.
                        Select Case strHardwareFinish
                            Case "White"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5163490", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Rustic Umber"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5162530", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Bright Brass - PVD"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5163870", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Matte Black"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5164040", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Dull (Brushed) Chrome - PVD"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5164110", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Satin Nickel - PVD"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5163290", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Custom Hardware Color"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "", "Custom Handle Set", dblMeeetingStileQty, "", "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                                oPanelAssemblyMLB.Parts(oPanelAssemblyMLB.Parts.Count - 1).SpecialOrder = True
                        End Select
                    ElseIf strHardware = "Pre-#404 Multi-Point Lock w/o Keyed Cylinder" Then
                        Select Case strHardwareFinish
                            Case "Antique Brass"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "BHDGP", strPartName, dblMeeetingStileQty, strHardwareFinish, "Dummy Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Bright Brass"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5036330", strPartName, dblMeeetingStileQty, strHardwareFinish, "Dummy Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Black"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5100380", strPartName, 1, strHardwareFinish, "Dummy Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                            Case "Custom Hardware Color"
                                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "", "Custom Dummy Handle Set", dblMeeetingStileQty, "", "Dummy Handle Set", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                                oPanelAssemblyMLB.Parts(oPanelAssemblyMLB.Parts.Count - 1).SpecialOrder = True
                        End Select
                    ElseIf strHardware.Contains("Dallas") Then
                        If strPanelThickness = "1 3/4""" Then
                            ' Dallas dummy sets exist only for the four-panel codes FAAFL and
                            ' FAAFR, and only for 1 3/4" or 2 1/4" panels.
                            Select Case strAppear
                                Case "FAAFL"
                                    Select Case strHardwareFinish
                                        Case "Rustic Umber"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170740", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Matte Black"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170750", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Silver"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170730", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Brushed Gold"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5177820", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Custom Hardware Color"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "", "Custom Dummy Handle Set", 1, "", "Dummy Handle Set", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                                            oPanelAssemblyMLB.Parts(oPanelAssemblyMLB.Parts.Count - 1).SpecialOrder = True
                                    End Select
                                Case "FAAFR"
                                    Select Case strHardwareFinish
                                        Case "Rustic Umber"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170710", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Matte Black"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170720", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Silver"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170700", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Brushed Gold"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5177850", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Custom Hardware Color"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "", "Custom Dummy Handle Set", 1, "", "Dummy Handle Set", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                                            oPanelAssemblyMLB.Parts(oPanelAssemblyMLB.Parts.Count - 1).SpecialOrder = True
                                    End Select
                            End Select
                        ElseIf strPanelThickness = "2 1/4""" Then
                            Select Case strAppear
                                Case "FAAFL"
                                    Select Case strHardwareFinish
                                        Case "Rustic Umber"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170920", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Matte Black"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170930", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Silver"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170910", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Brushed Gold"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5177880", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Custom Hardware Color"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "", "Custom Dummy Handle Set", 1, "", "Dummy Handle Set", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                                            oPanelAssemblyMLB.Parts(oPanelAssemblyMLB.Parts.Count - 1).SpecialOrder = True
                                    End Select
                                Case "FAAFR"
                                    Select Case strHardwareFinish
                                        Case "Rustic Umber"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170890", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Matte Black"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170900", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Silver"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5170880", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Brushed Gold"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5177910", strPartName, dblMeeetingStileQty, strHardwareFinish, "Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                        Case "Custom Hardware Color"
                                            CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "", "Custom Dummy Handle Set", 1, "", "Dummy Handle Set", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                                            oPanelAssemblyMLB.Parts(oPanelAssemblyMLB.Parts.Count - 1).SpecialOrder = True
                                    End Select
                            End Select
                        End If
                    ElseIf strHardware.Contains("Multi") Then
                        ' Only multi-point names not caught by the earlier tests reach this
                        ' branch. The Pre-#404 name is matched just above.
                        Select Case strVintageESPlate
                            Case "Arch Top"
                                Select Case strHardwareFinish
                                    Case "Antique Brass"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5154690", strPartName, 1, strHardwareFinish, "Dummy Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Antique Nickel - PVD"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5154880", strPartName, 1, strHardwareFinish, "Dummy Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Bright Brass - PVD"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5154660", strPartName, 1, strHardwareFinish, "Dummy Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Matte Black"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5154820", strPartName, 1, strHardwareFinish, "Dummy Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Rustic Umber"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5154910", strPartName, 1, strHardwareFinish, "Dummy Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Satin Nickel - PVD"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5154850", strPartName, 1, strHardwareFinish, "Dummy Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Oil Rubbed"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5154940", strPartName, 1, strHardwareFinish, "Dummy Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Smoky Gray - PVD"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5154970", strPartName, 1, strHardwareFinish, "Dummy Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Custom Hardware Color"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "", "Custom Dummy Handle Set", 1, "", "Dummy Handle Set", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                                        oPanelAssemblyMLB.Parts(oPanelAssemblyMLB.Parts.Count - 1).SpecialOrder = True
                                End Select
                            ' An empty escutcheon plate answer is treated as Bell Top for
                            ' dummy sets. In the handle set branches above, an empty answer
                            ' adds nothing.
                            Case "Bell Top", ""
                                Select Case strHardwareFinish
                                    Case "Antique Brass"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5113660", strPartName, 1, strHardwareFinish, "Dummy Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Antique Nickel - PVD"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5113480", strPartName, 1, strHardwareFinish, "Dummy Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Bright Brass - PVD"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5113900", strPartName, 1, strHardwareFinish, "Dummy Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Matte Black"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5113520", strPartName, 1, strHardwareFinish, "Dummy Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Rustic Umber"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5112760", strPartName, 1, strHardwareFinish, "Dummy Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Satin Nickel - PVD"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5113830", strPartName, 1, strHardwareFinish, "Dummy Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Oil Rubbed"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5154390", strPartName, 1, strHardwareFinish, "Dummy Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Smoky Gray - PVD"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "5154190", strPartName, 1, strHardwareFinish, "Dummy Handle Set", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                                    Case "Custom Hardware Color"
                                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "BHDGP", "", "Custom Dummy Handle Set", 1, "", "Dummy Handle Set", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                                        oPanelAssemblyMLB.Parts(oPanelAssemblyMLB.Parts.Count - 1).SpecialOrder = True
                                End Select
                        End Select
                    End If
                End If

                If strPanelThickness = "2 1/4""" Then
                    ' On 2 1/4" panels, non-Dallas multi-point hardware with a finish adds a
                    ' thumbturn shaft per handle set: 1, or 2 for AFA. Screws and instruction
                    ' sheets then count one more set on four-panel units, which also got a
                    ' dummy handle set above. For example, FAAFL gives 1 shaft, 6 screws and 6
                    ' sheets. AFA on three panels gives 2 shafts and 6 screws. Dallas names
                    ' are excluded here even though they contain the multi-point phrase.
                    If (strHardware.Contains("Multi-Point Lock w/o Keyed Cylinder") Or strHardware.Contains("Multi-Point Lock w/ Keyed Cylinder")) And strHardwareFinish <> "" And Not strHardware.Contains("Dallas") Then
                        Dim intLeverQty As Integer = 1
                        ' intLeverQty starts as the number of handle sets the multi-point lists
                        ' ordered above: 2 for AFA, 1 for every other code.
                        If strAppear = "AFA" Then
                            intLeverQty = 2
                        End If
                        LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Loose Handle", "Yes"))
                        ' The shaft lookup sees the Loose Handle entry just added, on top of every
                        ' entry from the handle set and dummy steps. It passes Nothing for
                        ' questions, while the screw lookup passes oUnitQuestions.
                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "", "5156940", "2 1/4"" Lever Handle Set Thumbturn Shaft", intLeverQty, "", "Handle Set Thumbturn Shaft", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                        ' The extra set is counted after the shaft lookup, so it raises only
                        ' the screws and instructions.
                        If dblGlassQuantity = 4 Then
                            intLeverQty = intLeverQty + 1
                        End If
                        ' The screw name always ends with the finish text, even for a finish that
                        ' has no screw part number in the list below.
                        Dim strScrewName As String = "2 1/4"" Lever Handle Set Screw (65MM) " & strHardwareFinish
                        Dim strScrewPart As String = ""
                        ' Finishes not listed leave strScrewPart empty, and the screw lookup
                        ' below runs with an empty part number.
                        Select Case strHardwareFinish
                            Case "Antique Brass"
                                strScrewPart = "5157040"
                            Case "Antique Nickel - PVD"
                                strScrewPart = "5156650"
                            Case "Bright Brass - PVD"
                                strScrewPart = "5155240"
                            Case "Matte Black"
                                strScrewPart = "5156990"
                            Case "Rustic Umber"
                                strScrewPart = "5157070"
                            Case "Satin Nickel - PVD"
                                strScrewPart = "5156160"
                            Case "Oil Rubbed"
                                strScrewPart = "5156750"
                            Case "Smoky Gray - PVD"
                                strScrewPart = "5156750"
                            Case "White"
                                strScrewPart = "5156890"
                            Case "Chrome"
                                strScrewPart = "5155410"
                            Case "Dull (Brushed) Chrome"
                                strScrewPart = "5157120"
                        End Select
                        If Not strScrewPart = "n/a" Then
                            LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Loose Handle", "Yes"))
                            ' Screws and sheets are three per counted set. For example, a
                            ' two-panel FA unit gives 1 shaft, 3 screws and 3 instruction sheets.
                            CreatePartByLookup(oPanelAssemblyMLB, "Fastener", "", strScrewPart, strScrewName, intLeverQty * 3, strHardwareFinish, "Handle Set Screws", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                        End If
                        ' This Loose Handle entry does not reach the instruction sheet lookup,
                        ' which passes Nothing for the list. It is still seen by the auxiliary
                        ' lock step only if no clear happens, and by the end keys, dust blocks and
                        ' later frame parts.
                        LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Loose Handle", "Yes"))
                        ' The instruction sheet lookup passes Nothing for the instruction
                        ' list, so it receives none of the shared entries.
                        CreatePartByLookup(oPanelAssemblyMLB, "Instructions", "", "5156600", "2 1/4"" Lever Handle Set Instructions", intLeverQty * 3, "", "Install Instructions", strBackendString, Nothing, Nothing)
                    ElseIf (strHardware = "Single Point Lock w/o Keyed Cylinder" Or strHardware = "Single Point Lock w/ Keyed Cylinder") And strHardwareFinish <> "" Then
                        ' Only the two exact single point names reach this branch. Square,
                        ' Allure and C Handle names do not. Each handle set gets a flush
                        ' tailpiece and two trim screws, with one more set counted on
                        ' four-panel units. For example, a four-panel unit gives 1 tailpiece
                        ' and 4 screws.
                        Dim intLeverQty As Integer = 1
                        ' As in the lever branch, the count matches the handle sets ordered for
                        ' these names: 2 for AFA, 1 otherwise.
                        If strAppear = "AFA" Then
                            intLeverQty = 2
                        End If
                        LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Loose Handle", "Yes"))
                        ' Trace: an AFA unit with three 2 1/4" panels gives 2 tailpieces and 4
                        ' trim screws. A two-panel unit gives 1 and 2, and a four-panel unit 1 and
                        ' 4.
                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "", "5162510", "2 1/4"" Flush Handle Set Tailpiece", intLeverQty, "", "Handle Set Tailpiece", strBackendString, LegacyMultilevelBom_Instructions, Nothing)
                        ' As in the lever branch, the extra set is added after the tailpiece
                        ' lookup, so only the screw count grows.
                        If dblGlassQuantity = 4 Then
                            intLeverQty = intLeverQty + 1
                        End If
                        Dim strScrewName As String = "2 1/4"" Flush Handle Set Trim Screw " & strHardwareFinish
                        Dim strScrewPart As String = ""
                        ' "- PVD" finishes and any other unlisted finish leave the part number
                        ' empty for the screw lookup below.
                        Select Case strHardwareFinish
                            Case "Antique Brass"
                                strScrewPart = "5165630"
                            Case "Antique Nickel"
                                strScrewPart = "5165680"
                            Case "Bright Brass"
                                strScrewPart = "5165670"
                            Case "Matte Black"
                                strScrewPart = "5165640"
                            Case "Rustic Umber"
                                strScrewPart = "5165620"
                            Case "Satin Nickel"
                                strScrewPart = "5165690"
                            Case "Oil Rubbed"
                                strScrewPart = "5165620"
                            Case "White"
                                strScrewPart = "5165660"
                            Case "Chrome"
                                strScrewPart = "5165650"
                        End Select
                        LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Loose Handle", "Yes"))
                        ' Trim screws are two per counted set, against three in the lever branch.
                        ' This lookup passes oUnitQuestions while the tailpiece lookup passes
                        ' Nothing.
                        CreatePartByLookup(oPanelAssemblyMLB, "Fastener", "", strScrewPart, strScrewName, intLeverQty * 2, strHardwareFinish, "Handle Set Screws", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                    End If
                End If

                'Auxiliary Lock
                If Not strLockType = "No" And Not strLockType = "" Then
                    ' Clearing here drops every entry gathered so far, from this frame and
                    ' from earlier nodes, so the security lock gets only the three entries
                    ' added next. The end keys, dust blocks and later parts then start from
                    ' those three. When no auxiliary lock is chosen the list is not cleared,
                    ' and those later parts receive the full history instead.
                    LegacyMultilevelBom_Instructions.Clear()
                    If strLockType.StartsWith("2") Then
                        ' A lock type starting with "2" doubles the count: 1 becomes 2, or 2
                        ' becomes 4 for AFA. The doubled value is used only by the security
                        ' lock, because the dust block step resets it.
                        dblMeeetingStileQty = dblMeeetingStileQty * 2
                    Else
                        ' Multiplying by 1 leaves the keeper count unchanged: 1, or 2 for AFA.
                        dblMeeetingStileQty = dblMeeetingStileQty * 1
                    End If
                    ' Example: a lock type starting with "2" and containing "Rustic" on an AFA
                    ' unit gives a Quantity entry of 4 and a Rustic kit of 4. The same type on a
                    ' two-panel unit gives 2.
                    LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", dblMeeetingStileQty))
                    LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Security Lock"))
                    LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Loose Auxiliary Security Lock", "Yes"))
                    ' Only lock types containing "Rustic" or "White" have a kit. Any other
                    ' type still clears the list and adds the three entries, but no part.
                    If strLockType.Contains("Rustic") Then
                        ' The kit color passed is the literal "Rustic" or "White" from the chosen
                        ' branch, not the hardware finish, so the security lock color follows the
                        ' lock type answer alone.
                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "", "8000900", "Security Lock Kit Rustic", dblMeeetingStileQty, "Rustic", "Security Lock", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                    ElseIf strLockType.Contains("White") Then
                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "", "8001130", "Security Lock Kit White", dblMeeetingStileQty, "White", "Security Lock", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                    End If
                End If

                '#Sill End Keys
                If Not (dblTotalUnitWidth = 60) And Not (dblTotalUnitWidth = 72) And Not (dblTotalUnitWidth = 96) Then
                    ' The widths are compared exactly as Single values. Only a unit exactly 60, 72
                    ' or 96 wide skips the end keys, and a width such as 60.5 or 71.9 gets both
                    ' keys.
                    LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", 1))
                    LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Sill End Key Left"))
                    ' The left and right keys each add their own Quantity 1 and name pair. The
                    ' right key's lookup therefore also sees the left key's pair ahead of its own.
                    CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "", "5075510", "Sill End Key Left", 1, "", "Sill End Key Left", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                    LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", 1))
                    LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Sill End Key Right"))
                    CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "", "5075580", "Sill End Key Right", 1, "", "Sill End Key Right", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                End If

                'DUST BLOCKS
                If dblGlassQuantity = 4 Or strAppear = "AFA" Then
                    ' Dust and bumper blocks share this count: 2 for four-panel units or AFA,
                    ' otherwise 1.
                    dblMeeetingStileQty = 2
                Else
                    dblMeeetingStileQty = 1
                End If
                ' Example: a two-panel FA unit gives 1 dust block and 1 bumper block. An AFA or
                ' any four-panel unit gives 2 of each.
                LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", dblMeeetingStileQty))
                LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Dust Block"))
                CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "", "5142630", "Dust Block", dblMeeetingStileQty, "", "Dust Block", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)

                '#BUMPER BLOCKS 
                LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", dblMeeetingStileQty))
                ' Bumper blocks reuse the dust block count unchanged; nothing between the two
                ' steps alters it.
                LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Bumper Block"))
                If strPartsVintage = "#407" Then
                    CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "", "5130290", "Bumper Block", dblMeeetingStileQty, "", "Bumper Block", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                Else
                    CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "", "5076305", "Bumper Block", dblMeeetingStileQty, "", "Bumper Block", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                End If

                ' Rail plugs and the parting stop foam plugs below use 4 for four-panel units
                ' or AFA, otherwise 2.
                Dim dblRailQty As Single = 2
                ' Example: a three-panel SAF unit gives 2 rail plugs, a three-panel AFA unit gives
                ' 4, and any four-panel code gives 4.
                If dblGlassQuantity = 4 Or strAppear = "AFA" Then
                    dblRailQty = 4
                End If

                ' Rail plugs are limited to two-, three- and four-panel units. The parting
                ' stop plugs below depend only on parts vintage.
                If dblGlassQuantity = 2 Or dblGlassQuantity = 3 Or dblGlassQuantity = 4 Then

                    LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", dblRailQty))
                    LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Rail Plug"))
                    ' A glass count of 1 or 5 skips only the rail plugs here. It still gets the
                    ' end keys, dust blocks and bumper blocks above.
                    CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "", "5024270", "Rail Plug", dblRailQty, "", "Rail Plug", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)

                End If

                If strPartsVintage = "#407" Then
                    LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", dblRailQty))
                    LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Parting Stop Foam Plug"))
                    CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "", "5132010", "Parting Stop Foam Plug", dblRailQty, "", "Parting Stop Foam Plug", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                End If

                'ASTRAGAL CAPS
                If dblGlassQuantity = 4 And strPartsVintage = "#407" Then
                    ' Four-panel units get one astragal plug, plus 2 strikes when there is no
                    ' panel automation.
                    LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", 1))
                    LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Astragal Plug"))
                    ' On a four-panel unit with no automation and rods on, the frame ends up with
                    ' 2 lever lock strikes from the flush bolt step. It also gets 1 astragal plug
                    ' and 2 strikes from this block.
                    CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "", "5132900", "Astragal Plug", 1, "", "Astragal Plug", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)

                    'Strikes
                    If strPanelAutomation = "No" Or strPanelAutomation = "" Then
                        LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", 2))
                        LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Strike"))
                        CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "", "5067700", "Strike", 2, "", "Strike", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                    End If
                End If

                If strPartsVintage = "#306" Then
                    LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", 1))
                    LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Sill Stile Pad Left"))
                    CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "", "5128860", "Sill Stile Pad Left", 1, "", "Sill Stile Pad Left", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                    LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", 1))
                    LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Sill Stile Pad Right"))
                    CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "", "5124740", "Sill Stile Pad Right", 1, "", "Sill Stile Pad Right", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                End If

                If strPartsVintage = "Pre-#306" Then
                    LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", 1))
                    LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Sill End Pad Left"))
                    CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "", "5037400", "Sill End Pad Left", 1, "", "Sill End Pad Left", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                    LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", 1))
                    LegacyMultilevelBom_Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Sill End Pad Right"))
                    CreatePartByLookup(oPanelAssemblyMLB, "Hardware", "", "5040700", "Sill End Pad Right", 1, "", "Sill End Pad Right", strBackendString, LegacyMultilevelBom_Instructions, oUnitQuestions)
                End If
            End If
        Next
    End Sub


#End Region

End Class
