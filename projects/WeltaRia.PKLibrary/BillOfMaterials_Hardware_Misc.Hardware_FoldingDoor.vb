' Builds the folding-door hardware part of a multilevel bill of materials from a window's
' configuration answers. The one method first reads the answers into local strings and encodes
' each panel's two stiles as an 11-character code in one comma list. It then walks the bill's
' panel assemblies and orders pivots, hinges, hangers, handles and stile locks per stile, while
' counting that hardware and queuing one lock position per locked stile. Those counters and
' positions are shared with the steps after the loop, which add strikes and jamb pivot locations
' to the Frame, door strikes and prep to the frame or astragal, and fasteners, story boards and
' tools to the Accessory Pack. Those later steps therefore rely on the panel loop having run
' first.
Partial Public Class BillOfMaterials_Hardware_Misc
    Inherits WeltaRia.VSAPKLibrary

    ''' <summary>
    ''' Nothing is returned. Every result is written into oMLB, either as parts added through
    ''' CreatePartByLookup or as instructions added to the Instructions of a panel, a stile part,
    ''' the Frame, the Astragal or the Accessory Pack. SourceWindow supplies the answers,
    ''' dimensions, sash subunits, parent windowset and parent wrapping. Child assemblies of oMLB
    ''' are reached by the names "Frame", "Accessory Pack" and "Astragal", and panels are recognised
    ''' by names that begin with "Panel ". Any of the first three may be absent, and each is
    ''' compared with Nothing before parts are added to it.
    ''' </summary>
    Private Sub Hardware_FoldingDoor(SourceWindow As WeltaRia.Window, oMLB As TormeVex.MultilevelBom)
        ' CompanyCode is used only for the extra price lookup on handle sets.
        Dim CompanyCode As Integer = SourceWindow.LibraryObject.Quote.PriceBook.ToString()

        'Find the number of panels
        Dim NumberOfPanels As Integer = 0
        ' NumberOfPanels stays 0 without a parent windowset or the layout question. The
        ' floating-panel codes and the per-panel code count then never match.
        If SourceWindow.ParentWindowset IsNot Nothing AndAlso SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing Then
            ' The float answer becomes an Integer through Visual Basic's conversion, which rounds
            ' to the nearest whole number with halves going to the even one. NumberOfPanels drives
            ' the floating-panel layouts, the check that the stile code list has one entry per
            ' panel, the panel range used for right-side knuckle notes and the head track screw
            ' count, so a wrong value here reaches all four.
            NumberOfPanels = SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
        End If

        'Find the panel height
        Dim PanelHeight As Single = 0.0
        ' Without this dimension PanelHeight is 0, and every height band below falls into its
        ' lowest case.
        If SourceWindow.Dimensions("Individual Panel Height") IsNot Nothing Then PanelHeight = SourceWindow.Dimensions("Individual Panel Height").Value

        'Find the sill profile
        Dim SillProfile As String = ""
        ' SillProfile is later matched either by exact text ("Weep Sill") or by
        ' Contains("Recessed"). With no parent wrapping it stays empty and matches neither. The
        ' result is no bottom pivot filler block, the non-weep side jamb screw formula, no
        ' threshold screws, no knocked-down corner screws, and sill strikes placed on the frame
        ' under the Sill assembly rather than loose in the accessory pack.
        If SourceWindow.ParentWrapping IsNot Nothing Then SillProfile = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill", True, "")

        'Get the Question Groups
        Dim qgUnit As QuestionGroup = SourceWindow.QuestionGroups("Unit")
        ' qgUnit is used only to reach the production year and month questions and is checked for
        ' Nothing there. qgHardwareAccessories is passed straight to CreateCustomQuestionList for
        ' the five custom lists read below, which are then reused for every stile, jamb and
        ' astragal part that receives prep instructions.
        Dim qgHardwareAccessories As QuestionGroup = SourceWindow.QuestionGroups("Hardware-Accessories")

        'Shared variables
        Dim basUnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
        Dim basRI As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Replacement Item", True, "")
        ' basPerformance is tested in four places with the same pair of checks, StartsWith("High
        ' Performance") or Contains("Impact"). A match locks both stiles at floating-panel joints,
        ' sets the Y flag on the partner stile at each hinged joint of the left and right sides,
        ' and adds flush bolt retaining brackets to every locked stile.
        Dim basPerformance As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Performance", True, "")

        'Get the Sash material type from changeable question
        Dim basSashType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True, "")

        'Get Panel Thickness from Question Group unit
        Dim basPanelThickness As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Thickness", True, "")
        ' Only the exact answer "Yes" builds the floating-panel codes prefixed F. Any other
        ' answer, including blank, leaves the code list to the left and right blocks, which run
        ' afterwards and may replace or extend it.
        Dim basFloatingPanels As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Floating Panels", True, "")
        ' The left and right panel counts arrive as text and become numbers below only when
        ' IsNumeric accepts them. They set both the code patterns and several frame decisions
        ' after the loop, such as which jamb gets door prep and which jamb pivot locations are
        ' written.
        Dim basNumLeftPanels As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Number of Left Panels", True, "")
        Dim basNumRightPanels As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Number of Right Panels", True, "")
        ' basPrimaryPanel is tested only with Contains("Left Panel") and Contains("Right Panel").
        ' An answer that contains neither gives no primary side: on a double manual door both
        ' sides then take the S role, and in center-open layouts the even end panels take the N
        ' role.
        Dim basPrimaryPanel As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Primary Panel", True, "")
        ' basFrameAssembly is compared with "Frame Knocked Down" for the frame-sill corner and
        ' corner key screws, and with either that or "Frame Setup" for the sash installation
        ' screws of stationary panels.
        Dim basFrameAssembly As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Frame Assembly", True, "")
        ' Any Panel Style that starts with "Custom Panel Style" skips the lock bar position
        ' calculation, so the traveler entry for each locked stile of such a unit is 0 and its
        ' head strike falls to 0 as well.
        Dim basPanelStyle As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Style", True, "")
        ' basOperation is used only in the extended cylinder description added to a special-order
        ' handle set when the panel thickness is not the standard value.
        Dim basOperation As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation", True, "")
        ' basHingeColor is joined into the pivot, hinge and hanger part names and is also passed
        ' as their color argument. After the loop it picks the finish of the jamb pivot screws,
        ' jamb pivot pins and both hinge screw sizes.
        Dim basHingeColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hinge Color", True, "")
        ' The word "Mortise" is removed from the descriptions built from basHingeType, which feed
        ' the hinge tag text, but it is kept in the part names passed to CreatePartByLookup.
        Dim basHingeType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hinge Type", True, "")
        ' The head and sill strike colors decide the strike plate part IDs and names after the
        ' loop. A color containing "Prep" still records the location in the strike lists but
        ' orders no plate.
        Dim basHeadStrikeColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Head Strike Color", True, "")
        Dim basSillStrikeColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Sill Strike Color", True, "")
        ' basStileLocks is matched with Contains("Flush Bolts"), Contains("Concealed Shoot Bolts")
        ' and Contains("Prep") in the panel loop. The flush bolt extension handle at the end
        ' instead needs the answer to equal "Flush Bolts" exactly.
        Dim basStileLocks As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Stile Locks", True, "")
        ' Only the exact answer "Even Numbered" changes the floating-panel lock pattern. Every
        ' other answer keeps the default that locks the odd-numbered panels' joint stiles.
        Dim basStileLocksOnWhichPanel As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Stile Locks On Which Panel(s)", True, "")
        ' basStileLocksHandleType and basStileLocksColor are joined into the concealed shoot bolt
        ' handle name. Together they pick a handle part ID only for the few pairs listed in the
        ' shoot bolt branch.
        Dim basStileLocksHandleType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Stile Locks Handle Type", True, "")
        Dim basStileLocksColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Stile Locks Color", True, "")
        ' The top and bottom flush bolt lengths are used as text both in the lock descriptions and
        ' to choose a metric size suffix for the bolt part names. The top length also takes part
        ' in the extension handle condition at the end.
        Dim basTopFlushBolts As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Top Flush Bolts", True, "")
        Dim basBottomFlushBolts As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Bottom Flush Bolts", True, "")
        ' Stile Locks on Primary Panel must be exactly "Yes" for the primary panel's handle stile
        ' to get the Y lock flag. The secondary panel's handle stile gets Y whatever this answer
        ' is.
        Dim basStileLocksOnPrimaryPanel As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Stile Locks on Primary Panel", True, "")
        ' basPullHandles is tested with Contains for "Flush Pull", "Primary", "Secondary" and
        ' "Prep". One answer can therefore cover either or both panel roles, and a prep wording
        ' records the pull without ordering it.
        Dim basPullHandles As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Pull Handle(s)", True, "")
        Dim basPullHandleColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Pull Handle(s) Color", True, "")
        ' basUnitSequence comes from a custom string function rather than from a question. It is
        ' passed unchanged to every CreatePartByLookup call in this method, for panel, frame,
        ' astragal and accessory parts alike.
        Dim basUnitSequence As String = CSSharedFunctions.CustomString("ReturnProductSequenceCodeFrame", SourceWindow.ParentCommon, SourceWindow)
        ' A "Yes" here turns every panel into a stationary panel. The loop then orders only spacer
        ' blocks, so no stile hardware is counted, and later no hinge screws, jamb pivots, story
        ' boards or Allen wrenches follow from the panels.
        Dim basStationaryPanels As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Stationary Panels", True, "")
        ' An Include Folding Hardware Kit answer that starts with "No" switches the kit off. That
        ' suppresses pivots, hinges, hangers, the security bolt aligner and their screws, but not
        ' the handle sets, center gears, stile locks or strikes.
        Dim basIncludeHardware As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Include Folding Hardware Kit", True, "")
        Dim basPanelStayColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Panel Stay", True, "")
        ' basDoorEscutcheonPlate enters the handle set name only for handle types outside the
        ' listed four, and only when the flag tested in that Case Else branch is set.
        Dim basDoorEscutcheonPlate As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Escutcheon Plate", True, "")
        ' basDoorHardware is matched exactly against "Multi-Point Lock" and "Single-Point Lock" to
        ' choose center gears and extensions in the panel loop. The frame and astragal strikes
        ' instead use Contains("Multi") and Contains("Single"), and a non-blank value also
        ' triggers jamb or astragal prep.
        Dim basDoorHardware As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Hardware", True, "")
        Dim basCustomQuestionList7 As WeltaRia.QuestionList = CreateCustomQuestionList("Custom Prep", qgHardwareAccessories)
        ' A basDoorHandleType of "Custom" orders a custom handle set. The two "No Handle - Guts
        ' Only" answers and a blank answer order no handle set and no extender pack, but the
        ' handle stile still gets its backset, gear, extension and prep.
        Dim basDoorHandleType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Handle Type", True, "")
        Dim basCustomQuestionList As WeltaRia.QuestionList = CreateCustomQuestionList("Custom Door Handle Type", qgHardwareAccessories)
        ' basHardwareColor is joined into the handle set and extender pack names and, together
        ' with the handle type, picks their part IDs in the nested Select Case blocks of the
        ' handle stile branch.
        Dim basHardwareColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hardware Color", True, "")
        Dim basCustomQuestionList2 As WeltaRia.QuestionList = CreateCustomQuestionList("Custom Hardware Color", qgHardwareAccessories)
        ' Boring and Mortise answers are written as instructions only when not blank. Their custom
        ' lists are written through CreatePartInstructionsFromCustomQuestionList in any case,
        ' right after the plain instruction.
        Dim basBoring As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Boring", True, "")
        Dim basCustomQuestionList6 As WeltaRia.QuestionList = CreateCustomQuestionList("Custom Bore", qgHardwareAccessories)
        Dim basMortise As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Mortise", True, "")
        Dim basCustomQuestionList3 As WeltaRia.QuestionList = CreateCustomQuestionList("Custom Mortise", qgHardwareAccessories)
        Dim basDoorStrikeColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Strike Color", True, "")
        ' Strike Prep is written only onto the frame jamb parts or the astragal extension, never
        ' onto stile parts inside the panel loop.
        Dim basStrikePrep As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Strike Prep", True, "")
        ' basKeyedAlike is written as an instruction before every handle set and every extender
        ' pack, including custom handle sets.
        Dim basKeyedAlike As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Keyed Alike", True, "")
        Dim basSeries As String = SourceWindow.SeriesName
        ' Exterior Frame Finish is used only in the wood plug decision for the side jamb screw
        ' caps. Change Species and Species below feed only the plug species.
        Dim basExteriorFrameFinish As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Frame Finish", True, "")
        Dim basChangeSpecies As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Change Species", True, "")
        Dim basSpecies As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Species", True, "")
        Dim basFrameShimForestCertified As String = ""
        ' Wood plugs for this series default to Pine and switch to the chosen species only when
        ' the species change covers both faces.
        If (basSeries = "Heritage Series") Then
            ' Any Change Species answer other than the one tested, including blank, keeps the Pine
            ' default for this series. For every other series the value stays empty, but it is
            ' then never read.
            basFrameShimForestCertified = "Pine"
            If (basChangeSpecies = "Visible Interior and Exterior") Then basFrameShimForestCertified = basSpecies
        End If

        ' These flags are computed from SourceWindow by shared functions. IsFoldingWindow changes
        ' the default backset and lock bar offsets. The manual and center-open flags choose the
        ' panel roles in the code list. The last flag changes how handle sets for unlisted handle
        ' types are named and priced.
        Dim IsFoldingWindow As Boolean = CSSharedFunctions.CC_IsFoldingWindow(SourceWindow)
        Dim IsSingleManual As Boolean = CSSharedFunctions.CC_IsSingleManual(SourceWindow)
        Dim IsDoubleManual As Boolean = CSSharedFunctions.CC_IsDoubleManual(SourceWindow)
        Dim IsCenterOpen As Boolean = CSSharedFunctions.CC_IsCenterOpen(SourceWindow)
        Dim IsAshleyNorton As Boolean = CSSharedFunctions.CC_IsAshleyNorton(SourceWindow)

        'Determine divisions in Left and/or right side panels
        Dim NumLeftDivisions As Integer = 0
        ' A side with 0 divisions adds no codes. When there is no astragal, a zero count also
        ' selects that side's jamb part for door prep after the loop.
        Dim NumRightDivisions As Integer = 0
        ' A non-numeric answer counts as 0, and that side's codes are skipped.
        If IsNumeric(basNumLeftPanels) Then NumLeftDivisions = basNumLeftPanels
        ' A count above 8 passes IsNumeric but matches no Select Case below, so that side adds no
        ' codes. A negative count fails the greater-than-zero checks and is treated like 0.
        If IsNumeric(basNumRightPanels) Then NumRightDivisions = basNumRightPanels

        ' Every use of QtySet assigns it before reading it, so no quantity carries from one part
        ' to the next. The only intended carry-over is the side jamb screw cap, which reuses the
        ' side jamb screw count just computed.
        Dim QtySet As Single = 0.0 'Need Declared to avoid warnings, will populate on each iteration

        'Variables to define the parts
        Dim PartColor As String = ""
        ' These part strings are shared by all branches in the loops below and are reassigned
        ' before each part is named. PartDescription and PartDescriptionSecond also build the
        ' hinge tag text for the current stile.
        Dim PartNumber As String = ""
        Dim PartNumberSecond As String = ""
        Dim PartNumberLong As String = ""
        Dim PartDescription As String = ""
        Dim PartDescriptionSecond As String = ""
        Dim ShopNote2 As String = ""

        ' One instruction list is reused for every part. Entries are added right before the
        ' CreatePartByLookup call they belong to.
        Dim OutputInstructionList As TormeVex.MultilevelBomInstructionList

        OutputInstructionList = New TormeVex.MultilevelBomInstructionList

        'Account for the different panel layouts
        Dim InteriorStiles As String = ""

        'Hinge Stiles
        If basFloatingPanels = "Yes" Then
            ' temp is the lock flag on the odd-numbered panels' joint stiles and temp2 the flag on
            ' the even-numbered ones. By default the odd side is locked. "Even Numbered" swaps the
            ' two flags, and High Performance or Impact locks both. Only 2, 4, 6 or 8 panels
            ' produce codes; any other count leaves InteriorStiles empty.
            Dim temp As String = "Y"
            ' The lock flag is the second character of each stile pair. Example with default
            ' answers and 2 panels: the list becomes "F-1-N-RN-SY,F-2-N-SN-LN". Panel 1 locks its
            ' right stile at the joint, and panel 2's left stile at the same joint stays unlocked.
            Dim temp2 As String = "N"
            ' On a single-line If, both statements joined by the colon run only when the condition
            ' holds, so the two flags are swapped together or not at all.
            If basStileLocksOnWhichPanel = "Even Numbered" Then temp = "N" : temp2 = "Y"
            If basPerformance.StartsWith("High Performance") Or basPerformance.Contains("Impact") Then temp = "Y" : temp2 = "Y"
            ' Floating codes carry role N and no M stile, so these layouts order no handle set,
            ' gear or extension. Their outer stiles are end hangers: RN on the first panel and LN
            ' on the last.
            Select Case NumberOfPanels
                Case 2
                    InteriorStiles = "F-1-N-RN-S" & temp & ",F-2-N-S" & temp2 & "-LN"
                Case 4
                    ' With 4 panels the two outer joints are offset hinges, and the middle joint
                    ' pairs two intermediate hangers 4N, one on each panel.
                    InteriorStiles = "F-1-N-RN-O" & temp & ",F-2-N-O" & temp2 & "-4N,F-3-N-4N-O" & temp & ",F-4-N-O" & temp2 & "-LN"
                Case 6
                    ' Six and eight panels add standard hinged joints inside, so hinged joints
                    ' stay offset only next to the end panels, with intermediate-hanger joints
                    ' between each hinged pair.
                    InteriorStiles = "F-1-N-RN-O" & temp & ",F-2-N-O" & temp2 & "-4N,F-3-N-4N-S" & temp & ",F-4-N-S" & temp2 & "-4N,F-5-N-4N-O" & temp & ",F-6-N-O" & temp2 & "-LN"
                Case 8
                    InteriorStiles = "F-1-N-RN-O" & temp & ",F-2-N-O" & temp2 & "-4N,F-3-N-4N-S" & temp & ",F-4-N-S" & temp2 & "-4N,F-5-N-4N-S" & temp & ",F-6-N-S" & temp2 & "-4N,F-7-N-4N-O" & temp & ",F-8-N-O" & temp2 & "-LN"
            End Select

        End If

        'Left Stiles
        If NumLeftDivisions > 0 Then
            ' LeftDoorOperation holds the role and both stile codes for the left side's operating
            ' panel. It is used only by the odd division counts, where the last left panel ends on
            ' the handle stile M.
            Dim LeftDoorOperation As String = ""
            Dim tempLeftDoorOperation As String = "N"
            If basPerformance.StartsWith("High Performance") Or basPerformance.Contains("Impact") Then tempLeftDoorOperation = "Y"
            ' The operating panel is primary (P) when this side holds the primary panel of a
            ' double manual door, or on any single manual door. It is secondary (S) on the other
            ' side of a double manual door. With one division its left stile is a pivot "PN"; with
            ' more it is an intermediate hanger "4N". The right stile is always a handle "M". Its
            ' lock flag follows Stile Locks on Primary Panel for the primary panel and is always Y
            ' on the secondary. When neither manual flag is set, LeftDoorOperation stays blank.
            If (IsDoubleManual And basPrimaryPanel.Contains("Left Panel")) Or IsSingleManual Then
                ' Example: primary on the left, one division, and a lock answer of "Yes" give
                ' "P-PN-MY", so the left side adds the single code "L-1-P-PN-MY".
                If basStileLocksOnPrimaryPanel = "Yes" Then
                    If NumLeftDivisions = 1 Then
                        LeftDoorOperation = "P-PN-MY"
                    Else
                        LeftDoorOperation = "P-4N-MY"
                    End If
                Else
                    If NumLeftDivisions = 1 Then
                        LeftDoorOperation = "P-PN-MN"
                    Else
                        LeftDoorOperation = "P-4N-MN"
                    End If
                End If
            ElseIf (IsDoubleManual) Then
                ' Example: the left side of a double manual door whose primary panel is on the
                ' right, with 3 divisions, ends on "S-4N-MY", an intermediate hanger on its left
                ' stile and a locked handle stile.
                If NumLeftDivisions = 1 Then
                    LeftDoorOperation = "S-PN-MY"
                Else
                    LeftDoorOperation = "S-4N-MY"
                End If
            End If

            Dim LeftHingeTypesHinged As String = ""
            ' With an even division count the last left panel ends on an end hanger "LN" instead
            ' of a handle. In center-open layouts that panel takes the primary or secondary role
            ' from the Primary Panel answer; otherwise its role is N. Two divisions join with a
            ' standard hinge, and larger counts join with an offset hinge.
            If (IsCenterOpen And Not (IsSingleManual Or IsDoubleManual) And basPrimaryPanel.Contains("Left Panel")) Then
                ' Example: center-open, no manual flags, primary on the left, 2 divisions and
                ' standard performance give "P-SN-LN" for the second left panel.
                If (NumLeftDivisions = 2) Then
                    LeftHingeTypesHinged = "P-S" & tempLeftDoorOperation & "-LN"
                Else
                    LeftHingeTypesHinged = "P-O" & tempLeftDoorOperation & "-LN"
                End If
            ElseIf (IsCenterOpen And Not (IsSingleManual Or IsDoubleManual) And basPrimaryPanel.Contains("Right Panel")) Then
                If (NumLeftDivisions = 2) Then
                    LeftHingeTypesHinged = "S-S" & tempLeftDoorOperation & "-LN"
                Else
                    LeftHingeTypesHinged = "S-O" & tempLeftDoorOperation & "-LN"
                End If
            Else
                If (NumLeftDivisions = 2) Then
                    LeftHingeTypesHinged = "N-S" & tempLeftDoorOperation & "-LN"
                Else
                    LeftHingeTypesHinged = "N-O" & tempLeftDoorOperation & "-LN"
                End If
            End If

            ' Division counts outside 1 to 8 match no case and leave InteriorStiles unchanged from
            ' the floating-panel step.
            Select Case NumLeftDivisions
                Case 1
                    ' This assignment replaces any floating-panel list built above, while the
                    ' right-side block below appends to whatever is here.
                    InteriorStiles = "L-1-" & LeftDoorOperation
                Case 2
                    ' Example with no manual flags, not center-open, and standard performance:
                    ' "L-1-N-PN-SY,L-2-N-SN-LN". Panel 1 pivots at the jamb and locks its hinge
                    ' stile; panel 2 ends on an end hanger.
                    InteriorStiles = "L-1-N-PN-SY,L-2-" & LeftHingeTypesHinged
                Case 3
                    ' Joint pattern for three or more divisions: hinged joints alternate with
                    ' intermediate-hanger joints ("4N"). The first and last hinged joints are
                    ' offset (O) and the inner hinged joints are standard (S). The lower panel's
                    ' stile at each hinged joint always carries Y. tempLeftDoorOperation sets the
                    ' flag on the matching stile of the next panel.
                    InteriorStiles = "L-1-N-PN-OY,L-2-N-O" & tempLeftDoorOperation & "-4N,L-3-" & LeftDoorOperation
                ' Even counts end with LeftHingeTypesHinged and odd counts with LeftDoorOperation.
                ' An even left side therefore never has an M stile and orders no handle set or
                ' gear.
                Case 4
                    InteriorStiles = "L-1-N-PN-OY,L-2-N-O" & tempLeftDoorOperation & "-4N,L-3-N-4N-OY,L-4-" & LeftHingeTypesHinged
                Case 5
                    InteriorStiles = "L-1-N-PN-OY,L-2-N-O" & tempLeftDoorOperation & "-4N,L-3-N-4N-SY,L-4-N-S" & tempLeftDoorOperation & "-4N,L-5-" & LeftDoorOperation
                Case 6
                    InteriorStiles = "L-1-N-PN-OY,L-2-N-O" & tempLeftDoorOperation & "-4N,L-3-N-4N-SY,L-4-N-S" & tempLeftDoorOperation & "-4N,L-5-N-4N-OY,L-6-" & LeftHingeTypesHinged
                Case 7
                    InteriorStiles = "L-1-N-PN-OY,L-2-N-O" & tempLeftDoorOperation & "-4N,L-3-N-4N-SY,L-4-N-S" & tempLeftDoorOperation & "-4N,L-5-N-4N-SY,L-6-N-S" & tempLeftDoorOperation & "-4N,L-7-" & LeftDoorOperation
                Case 8
                    ' Example for 3 divisions, primary left on a double manual door, lock answer
                    ' "Yes" and standard performance: "L-1-N-PN-OY,L-2-N-ON-4N,L-3-P-4N-MY".
                    InteriorStiles = "L-1-N-PN-OY,L-2-N-O" & tempLeftDoorOperation & "-4N,L-3-N-4N-SY,L-4-N-S" & tempLeftDoorOperation & "-4N,L-5-N-4N-SY,L-6-N-S" & tempLeftDoorOperation & "-4N,L-7-N-4N-OY,L-8-" & LeftHingeTypesHinged
            End Select

        End If


        'Right Stiles
        If NumRightDivisions > 0 Then
            ' The comma is added only when left-side codes already exist, so a right-only layout
            ' starts the list with its first code.
            If NumLeftDivisions > 0 Then InteriorStiles = InteriorStiles & ","

            ' On the right side the operating panel code lists the handle stile first, because
            ' stile pairs are always written left stile first. Example: one division, single
            ' manual, lock "Yes" gives "P-MY-PN".
            Dim RightDoorOperation As String = ""
            Dim tempRightDoorOperation As String = "N"
            If basPerformance.StartsWith("High Performance") Or basPerformance.Contains("Impact") Then tempRightDoorOperation = "Y"
            ' The same role rules as on the left apply here, with the primary side tested by
            ' Contains("Right Panel") and the single manual flag making this side primary too.
            If (IsDoubleManual And basPrimaryPanel.Contains("Right Panel")) Or IsSingleManual Then 'Both stiles hinged
                If basStileLocksOnPrimaryPanel = "Yes" Then
                    If NumRightDivisions = 1 Then
                        RightDoorOperation = "P-MY-PN"
                    Else
                        RightDoorOperation = "P-MY-4N"
                    End If
                Else
                    If NumRightDivisions = 1 Then
                        RightDoorOperation = "P-MN-PN"
                    Else
                        RightDoorOperation = "P-MN-4N"
                    End If
                End If
            ElseIf (IsDoubleManual) Then
                If NumRightDivisions = 1 Then
                    RightDoorOperation = "S-MY-PN"
                Else
                    RightDoorOperation = "S-MY-4N"
                End If
            End If

            Dim RightHingeTypesFixed As String = ""
            ' The right side mirrors the left. Stile pairs are written left stile first, so the
            ' jamb-side code (PN, 4N, RN) sits in the second pair. Odd division counts end on the
            ' operating panel and even counts on an end hanger.
            If (IsCenterOpen And Not (IsSingleManual Or IsDoubleManual) And basPrimaryPanel.Contains("Right Panel")) Then
                ' Example: center-open with the primary on the right, 2 divisions and standard
                ' performance give "P-RN-SN" for the second right panel, which becomes its R-2
                ' code.
                If (NumRightDivisions = 2) Then
                    RightHingeTypesFixed = "P-RN-S" & tempRightDoorOperation
                Else
                    RightHingeTypesFixed = "P-RN-O" & tempRightDoorOperation
                End If
            ElseIf (IsCenterOpen And Not (IsSingleManual Or IsDoubleManual) And basPrimaryPanel.Contains("Left Panel")) Then
                If (NumRightDivisions = 2) Then
                    RightHingeTypesFixed = "S-RN-S" & tempRightDoorOperation
                Else
                    RightHingeTypesFixed = "S-RN-O" & tempRightDoorOperation
                End If
            Else
                If (NumRightDivisions = 2) Then
                    RightHingeTypesFixed = "N-RN-S" & tempRightDoorOperation
                Else
                    RightHingeTypesFixed = "N-RN-O" & tempRightDoorOperation
                End If
            End If

            ' Right-side codes are appended highest index first, so R-1 ends up last in the list
            ' (the rightmost panel). This keeps the combined list in left-to-right order after the
            ' left-side codes.
            Select Case NumRightDivisions
                ' Example: 3 right divisions, single manual, lock "Yes" and standard performance
                ' append "R-3-P-MY-4N,R-2-N-4N-ON,R-1-N-OY-PN".
                Case 1
                    InteriorStiles = InteriorStiles & "R-1-" & RightDoorOperation
                Case 2
                    ' For two divisions R-1 pivots on its right stile, the jamb side, and carries
                    ' the locked standard hinge on its left stile. R-2 holds the end hanger or
                    ' role code from RightHingeTypesFixed.
                    InteriorStiles = InteriorStiles & "R-2-" & RightHingeTypesFixed & "," & "R-1-N-SY-PN"
                Case 3
                    InteriorStiles = InteriorStiles & "R-3-" & RightDoorOperation & "," & "R-2-N-4N-O" & tempRightDoorOperation & "," & "R-1-N-OY-PN"
                Case 4
                    InteriorStiles = InteriorStiles & "R-4-" & RightHingeTypesFixed & "," & "R-3-N-OY-4N," & "R-2-N-4N-O" & tempRightDoorOperation & "," & "R-1-N-OY-PN"
                Case 5
                    InteriorStiles = InteriorStiles & "R-5-" & RightDoorOperation & "," & "R-4-N-4N-S" & tempRightDoorOperation & "," & "R-3-N-SY-4N," & "R-2-N-4N-O" & tempRightDoorOperation & "," & "R-1-N-OY-PN"
                Case 6
                    InteriorStiles = InteriorStiles & "R-6-" & RightHingeTypesFixed & "," & "R-5-N-OY-4N," & "R-4-N-4N-S" & tempRightDoorOperation & "," & "R-3-N-SY-4N," & "R-2-N-4N-O" & tempRightDoorOperation & "," & "R-1-N-OY-PN"
                Case 7
                    InteriorStiles = InteriorStiles & "R-7-" & RightDoorOperation & "," & "R-6-N-4N-S" & tempRightDoorOperation & "," & "R-5-N-SY-4N," & "R-4-N-4N-S" & tempRightDoorOperation & "," & "R-3-N-SY-4N," & "R-2-N-4N-O" & tempRightDoorOperation & "," & "R-1-N-OY-PN"
                Case 8
                    InteriorStiles = InteriorStiles & "R-8-" & RightHingeTypesFixed & "," & "R-7-N-OY-4N," & "R-6-N-4N-S" & tempRightDoorOperation & "," & "R-5-N-SY-4N," & "R-4-N-4N-S" & tempRightDoorOperation & "," & "R-3-N-SY-4N," & "R-2-N-4N-O" & tempRightDoorOperation & "," & "R-1-N-OY-PN"
            End Select

        End If

        ' These counters are filled in the panel loop and read after it. StileLockPanels drives
        ' the head and sill strikes and sill strike screws, JambPivots the jamb pivot screws and
        ' pins, and PivotSets the jamb pivot locations, filler blocks and sill pivot screws. The
        ' hinge, hanger and guide counters drive the hinge screws.
        Dim StileLockPanels As Integer = 0
        Dim JambPivots As Integer = 0
        Dim PivotSets As Integer = 0
        Dim EndHangerSets As Integer = 0
        Dim LockBars As Integer = 0
        Dim IntermediateHangerSets As Integer = 0
        Dim BottomPivotGuides As Integer = 0
        Dim IndividualHinges As Integer = 0

        ' FrameTraveler holds one lock position per locked stile, in the order the panel loop
        ' meets them, measured from the window's left edge.
        Dim FrameTraveler As New List(Of Single)

        ' Each of these three child assemblies is compared with Nothing before parts are added to
        ' it. A missing Frame skips strikes and jamb pivot locations, and a missing Accessory Pack
        ' skips handle sets and all loose fasteners.
        Dim qgFrame As TormeVex.MultilevelBom = oMLB.Item("Frame")
        Dim qgAccessory As TormeVex.MultilevelBom = oMLB.Item("Accessory Pack")
        Dim qgAstragal As TormeVex.MultilevelBom = oMLB.Item("Astragal")
        Dim qgAstragalHardwarePresent As Boolean

        Dim PerformanceCode_USC As String

        ' The kit starts as present, and the single check below is the only place that can switch
        ' it off.
        qgAstragalHardwarePresent = True

        ' A non-blank Replacement Item answer takes the place of the Unit Type. The kit stays on
        ' only for "Complete Unit" or "Sash Only", and only when the Include answer does not start
        ' with "No".
        PerformanceCode_USC = basUnitType
        If basRI <> "" Then PerformanceCode_USC = basRI

        'Disable astragal hardware?
        If basIncludeHardware.StartsWith("No") Or Not (PerformanceCode_USC = "Complete Unit" Or PerformanceCode_USC = "Sash Only") Then qgAstragalHardwarePresent = False


        ' oMLB is walked once, and only children whose name starts with "Panel " are handled. The
        ' order of this walk, then left stile before right, sets the order of FrameTraveler and
        ' therefore of the strike locations.
        For Each OneMultilevelBOM As TormeVex.MultilevelBom In oMLB

            If OneMultilevelBOM.Name.StartsWith("Panel ") Then

                ' Stationary panels skip the stile code checks entirely, so neither the code list
                ' nor the sash subunits matter for them.
                If basStationaryPanels = "Yes" Then

                    ' SpacerPartNumber is passed both as the Profile instruction and as two part
                    ' arguments, with Pine and a cut length of 3, once for each stile.
                    Dim SpacerPartNumber As String = "1964"

                    ' Spacer count is the number of gaps of 24 or less over PanelHeight - 5, plus
                    ' one. Example: 80 gives 75 / 24 = 3.125, floored to 3, giving 5. Height 77
                    ' gives exactly 3, reduced to 2, giving 4. A missing height (0) gives 1.
                    QtySet = (PanelHeight - 5) / 24
                    If QtySet = Math.Floor(QtySet) Then
                        QtySet = QtySet - 1
                    Else
                        QtySet = Math.Floor(QtySet)
                    End If
                    QtySet = QtySet + 2

                    ' Each of the two spacer calls gets its own four instructions, which differ
                    ' only in the stile named by Applied To.
                    OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Applied To", "Left Stile"))

                    OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Profile", SpacerPartNumber))
                    OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Species", "Pine"))
                    OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Cut Length", 3))
                    CreatePartByLookup(OneMultilevelBOM, "Wood Part", SpacerPartNumber, SpacerPartNumber, "FD/FW Stationary Spacer Block", QtySet, "", "Stationary Spacer Block", basUnitSequence, OutputInstructionList, Nothing)


                    OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Applied To", "Right Stile"))

                    OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Profile", SpacerPartNumber))
                    OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Species", "Pine"))
                    OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Cut Length", 3))
                    CreatePartByLookup(OneMultilevelBOM, "Wood Part", SpacerPartNumber, SpacerPartNumber, "FD/FW Stationary Spacer Block", QtySet, "", "Stationary Spacer Block", basUnitSequence, OutputInstructionList, Nothing)


                Else

                    Dim PanelNumber As String = OneMultilevelBOM.Name
                    Dim PanelNumberInteger As Integer = 0
                    PanelNumber = Replace(PanelNumber, "Panel ", "")
                    ' A remainder that is not numeric leaves PanelNumberInteger at 0, which also
                    ' matches no sash in the sash search below.
                    If IsNumeric(PanelNumber) Then PanelNumberInteger = PanelNumber

                    ' IterationPanel stays empty when the list does not have one entry per panel,
                    ' and the length check below then ends the panel loop for this and every later
                    ' panel.
                    Dim IterationPanel As String = ""

                    ' The codes are used only when the comma list has exactly one entry per panel.
                    ' The list runs left to right: left-side codes in ascending order, then
                    ' right-side codes from R-n down to R-1. Entry (panel number - 1) is therefore
                    ' the code for "Panel n". When the counts match, each panel name must end in a
                    ' number from 1 to NumberOfPanels.
                    If Split(InteriorStiles, ",").Length = NumberOfPanels And NumberOfPanels > 0 Then
                        Dim PanelArray As String() = Split(InteriorStiles, ",")
                        'Determine the iteration panel number
                        IterationPanel = Trim(PanelArray(PanelNumberInteger - 1))
                    End If

                    ' A usable stile code is exactly 11 characters: side letter, dash, one-digit
                    ' index, dash, role letter, dash, two-character left-stile code, dash,
                    ' two-character right-stile code. A blank or partial code, such as "L-3-" when
                    ' no door operation was set, leaves the whole For Each over oMLB. This panel
                    ' and every panel after it then get no stile hardware, but the frame and
                    ' accessory steps after the loop still run.
                    If IterationPanel.Length <> 11 Then Exit For

                    ' hwSashTraveler is the sash subunit that matches this panel. It feeds the
                    ' stile subunit lookup and the lock bar position, and stays Nothing when no
                    ' sash matches.
                    Dim hwSashTraveler As WeltaRia.AWindow = Nothing

                    Dim NumberSashCount2 As Integer = 0
                    ' The nth Sash subunit is taken as panel n, so sash enumeration order must
                    ' match panel numbering. When there are fewer sashes than the panel number,
                    ' hwSashTraveler stays Nothing and the lock bar location is 0.
                    For Each Sash As WeltaRia.AWindow In SourceWindow.SubUnits.GetByType(WeltaRia.SubUnitTypes.Sash)
                        NumberSashCount2 = NumberSashCount2 + 1
                        If NumberSashCount2 = PanelNumberInteger Then
                            hwSashTraveler = Sash
                            Exit For
                        End If
                    Next

                    'First do the Left
                    For SashCount = 1 To 2
                        ' The inner loop runs twice per panel, first for the left stile and then
                        ' for the right. Every variable declared inside with an initializer starts
                        ' over for each stile, so outputs from one stile never reach the other.
                        Dim StileDescriptionmisc As String = ""
                        Dim RightMullions As String = ""
                        Dim IsDoorStriker As Boolean = False
                        If SashCount = 1 Then
                            StileDescriptionmisc = "Left Stile"
                            ' Characters 7-8 of the code describe the left stile and characters
                            ' 10-11 the right stile. The first character picks the branch below: P
                            ' pivot, S or O standard or offset hinge, L or R end hanger, 4
                            ' intermediate hanger, M handle with no hinge. The second character is
                            ' Y when that stile gets a stile lock. Example: "L-1-N-PN-OY" gives
                            ' "PN" for the left stile and "OY" for the right.
                            RightMullions = Left(Right(IterationPanel, 5), 2)
                            ' At a joint between two panels, only one of the two stiles orders the
                            ' hinge or hanger: the left stile on left-side and floating panels,
                            ' the right stile on right-side panels. Each joint is therefore
                            ' ordered once. Pivots and end hangers are ordered regardless of this
                            ' flag.
                            If (IterationPanel.StartsWith("L") Or IterationPanel.StartsWith("F")) Then IsDoorStriker = True
                        Else
                            StileDescriptionmisc = "Right Stile"
                            RightMullions = Right(IterationPanel, 2)
                            If (IterationPanel.StartsWith("R")) Then IsDoorStriker = True
                        End If

                        ' hwMullion stays Nothing when the sash is missing or has no subunit under
                        ' this stile name. The backset then falls back to the folding-window rule,
                        ' and the lock bar uses the fixed offsets.
                        Dim hwMullion As WeltaRia.AWindow = Nothing
                        If hwSashTraveler IsNot Nothing Then
                            ' Only the first subunit found under the stile name is used; its
                            ' dimensions drive backset and lock bar position.
                            For Each Mullion As WeltaRia.AWindow In CommonConstants.FindSubUnits(hwSashTraveler, StileDescriptionmisc)
                                hwMullion = Mullion
                                Exit For
                            Next
                        End If

                        Dim RightSashesToLeftMullion As String = Left(RightMullions, 1)
                        Dim RightMullionsSegment As String = Right(RightMullions, 1)

                        Dim hwMagicMultilevelPart As TormeVex.MultilevelBomPart = Nothing
                        ' The first part whose description equals the stile name receives the
                        ' per-stile instructions. When none exists, the guarded Instructions.Add
                        ' calls below are skipped.
                        For Each part As TormeVex.MultilevelBomPart In OneMultilevelBOM.Parts
                            If part.Description = StileDescriptionmisc Then
                                hwMagicMultilevelPart = part
                                Exit For
                            End If
                        Next

                        'Create the Default Dummy Variables
                        Dim TagOutput As String = "N/A"
                        ' Each output starts as "N/A" and is written at the end of the stile only
                        ' if a branch replaces it. A branch that sets nothing, such as the handle
                        ' branch for the hinge fields, writes nothing for those fields.
                        Dim FrameTagOutput As String = "N/A"
                        Dim HingeLocationTop As String = "N/A"
                        Dim HingeLocationMiddle1 As String = "N/A"
                        Dim HingeLocationMiddle2 As String = "N/A"
                        Dim HingeLocationBottom As String = "N/A"
                        Dim FrameLockLocations As String = "N/A"
                        Dim PullHandleOutput As String = "N/A"
                        Dim HardwareOutput As String = "N/A"
                        Dim ConcealedShootBoltHandleLocation As String = "N/A"

                        Select Case RightSashesToLeftMullion
                            Case "P" 'Pivoting Mullion

                                PartDescription = "Pivot Set Top/Btm " & basHingeType
                                PartDescription = Trim(Replace(PartDescription, "Mortise", ""))
                                ' The part name keeps the full hinge type and adds the color,
                                ' while the description with "Mortise" removed only feeds the tag
                                ' text written to the panel and stile.
                                PartNumber = "Pivot Set Top/Btm " & basHingeType & " " & basHingeColor

                                'Add Pivot Sets to the master list
                                If qgAstragalHardwarePresent Then
                                    OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Applied To", StileDescriptionmisc))
                                    CreatePartByLookup(OneMultilevelBOM, "Hardware", "BHDFD", "", PartNumber, 1, basHingeColor, "Pivot Set", basUnitSequence, OutputInstructionList, Nothing)
                                End If
                                ' The counters grow even when qgAstragalHardwarePresent is False
                                ' and no part is ordered. Jamb pivot locations and the weep-sill
                                ' filler blocks after the loop follow the layout regardless of the
                                ' hardware kit.
                                PivotSets = PivotSets + 1

                                ' Two jamb pivots from height 87 up. This matches the bands below,
                                ' where a second middle location starts at 87.
                                If PanelHeight >= 87 Then
                                    QtySet = 2
                                Else
                                    QtySet = 1
                                End If

                                ' The tag shows the jamb pivot count. Example: at height 90 the
                                ' second description reads "Jamb Pivot (Qty 2)", and at 80 it
                                ' reads "Jamb Pivot (Qty 1)".
                                PartDescriptionSecond = "Jamb Pivot (Qty " & QtySet & ")"
                                PartNumberSecond = "Jamb Pivot " & basHingeColor
                                If qgAstragalHardwarePresent Then
                                    OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Applied To", StileDescriptionmisc))
                                    CreatePartByLookup(OneMultilevelBOM, "Hardware", "BHDFD", "", PartNumberSecond, QtySet, basHingeColor, "Jamb Pivot", basUnitSequence, OutputInstructionList, Nothing)
                                End If

                                ' JambPivots grows by 1 or 2 per pivot stile. After the loop each
                                ' jamb pivot gets two screws and one pin, provided the kit is
                                ' present.
                                JambPivots = JambPivots + QtySet


                                ' Locations are held as strings so a number, "N/A" and "Out of
                                ' Lookup Range" can share one variable. Numbers become text here
                                ' and are turned back into fractions when written.
                                Dim Hinge3Location As String = 0.75
                                ' The bottom location is the panel height minus 0.75 minus
                                ' 3.96875. Example: 96 gives 91.28125.
                                Dim Hinge2Location As String = PanelHeight - 0.75 - 3.96875
                                ' The middle locations start as "N/A", so bands without a second
                                ' middle location write nothing for it.
                                Dim Hinge1Location As String = "N/A"
                                Dim Hinge4Location As String = "N/A"

                                ' Cases are tested in order, so each band runs from the previous
                                ' limit up to its own. Below 80, H / 2 - 1.984375 puts the middle
                                ' of a 3.96875 span at mid-height; 78 gives 37.015625. Heights
                                ' above 120 produce the text "Out of Lookup Range", which is
                                ' written to the instructions as is.
                                Select Case PanelHeight
                                    Case Is < 80.0
                                        Hinge1Location = PanelHeight / 2 - 1.984375
                                    Case Is < 84
                                        Hinge1Location = 38.015625
                                    Case Is < 87
                                        Hinge1Location = 40.015625
                                    ' From 87 up there are two middle locations, and each band of
                                    ' 6 moves them by 2 and 4. Example: 96 gives 30.927 and
                                    ' 61.104.
                                    Case Is < 93
                                        Hinge1Location = 28.927
                                        Hinge4Location = 57.104
                                    Case Is < 99
                                        Hinge1Location = 30.927
                                        Hinge4Location = 61.104
                                    Case Is < 105
                                        Hinge1Location = 32.927
                                        Hinge4Location = 65.104
                                    Case Is < 111
                                        Hinge1Location = 34.927
                                        Hinge4Location = 69.104
                                    Case Is < 117
                                        Hinge1Location = 36.927
                                        Hinge4Location = 73.104
                                    Case Is <= 120
                                        Hinge1Location = 38.927
                                        Hinge4Location = 77.104
                                    Case Else
                                        Hinge1Location = "Out of Lookup Range"
                                        Hinge4Location = "Out of Lookup Range"
                                End Select

                                ' The " + " joiner appears only when both descriptions exist, so a
                                ' pivot tag reads as the pivot set description, then " + ", then
                                ' the jamb pivot count.
                                If PartDescription <> "" And PartDescriptionSecond <> "" Then PartDescriptionSecond = " + " & PartDescriptionSecond

                                TagOutput = PartDescription & PartDescriptionSecond
                                ' Pivot and both hanger branches set the facing to "Exterior", and
                                ' only the standard and offset hinge branch sets "Interior".
                                FrameTagOutput = "Exterior"
                                HingeLocationTop = Hinge3Location
                                HingeLocationMiddle1 = Hinge1Location
                                HingeLocationMiddle2 = Hinge4Location
                                ' The four locations are copied into the shared outputs, which the
                                ' end of the stile loop writes both in decimal and in fraction
                                ' form.
                                HingeLocationBottom = Hinge2Location


                            Case "S", "O"

                                Dim HingeDivionalTypeMisc As String = "Standard"
                                ' RightSashesToLeftMullion is a single character, so Left(…, 1) is
                                ' the whole value.
                                If Left(RightSashesToLeftMullion, 1) = "O" Then HingeDivionalTypeMisc = "Offset"

                                Dim Add2KnuckleHinges As String = ""
                                If HingeDivionalTypeMisc = "Offset" Then
                                    ' The first and last panel of their group get the 3-knuckle
                                    ' note, and inner panels get the 2-knuckle note. The group
                                    ' spans 1 to NumLeftDivisions on the left, 1 to NumberOfPanels
                                    ' for floating panels, and NumberOfPanels - NumRightDivisions
                                    ' + 1 to NumberOfPanels on the right. Example: 6 panels with 4
                                    ' right divisions give a right group of panels 3 to 6.
                                    If (IterationPanel.StartsWith("L") And (PanelNumberInteger = 1 Or PanelNumberInteger = NumLeftDivisions)) Or (IterationPanel.StartsWith("F") And (PanelNumberInteger = 1 Or PanelNumberInteger = NumberOfPanels)) _
                                    Or (IterationPanel.StartsWith("R") And (PanelNumberInteger = (NumberOfPanels - NumRightDivisions + 1) Or PanelNumberInteger = NumberOfPanels)) Then
                                        Add2KnuckleHinges = "Attached by 3-Knuckle Leaf"
                                    Else
                                        Add2KnuckleHinges = "Attached by 2-Knuckle Leaf"
                                    End If
                                End If


                                ' Example: an offset joint builds "Hinge Set Offset " followed by
                                ' the hinge type for the description, and adds the hinge color for
                                ' the part name.
                                PartDescription = "Hinge Set " & HingeDivionalTypeMisc & " " & basHingeType
                                PartDescription = Trim(Replace(PartDescription, "Mortise", ""))
                                PartNumber = "Hinge Set " & HingeDivionalTypeMisc & " " & basHingeType & " " & basHingeColor

                                'Add Hinge Set
                                If IsDoorStriker Then
                                    ' Only the striker stile orders the hinge set, but the knuckle
                                    ' note is computed and the tag and location outputs are set
                                    ' for both stiles at the joint, so both stiles carry the same
                                    ' locations.
                                    If qgAstragalHardwarePresent Then
                                        OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Applied To", StileDescriptionmisc))
                                        If Add2KnuckleHinges <> "" Then OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Applied To Shop Note", Add2KnuckleHinges))
                                        CreatePartByLookup(OneMultilevelBOM, "Hardware", "BHDFD", "", PartNumber, 1, basHingeColor, "Hinge Set", basUnitSequence, OutputInstructionList, Nothing)
                                    End If
                                    ' A hinge set counts as three individual hinges for the hinge
                                    ' screw total. At heights of 87 and over, the hinge with
                                    ' handle adds one more.
                                    IndividualHinges = IndividualHinges + 3
                                End If


                                ' The extra hinge with handle belongs to heights of 87 and up, the
                                ' same bands that add a second middle location and a second jamb
                                ' pivot.
                                If PanelHeight >= 87 Then
                                    PartDescriptionSecond = "Hinge w/Handle " & HingeDivionalTypeMisc & " " & basHingeType
                                    PartDescriptionSecond = Trim(Replace(PartDescriptionSecond, "Mortise", ""))
                                    PartNumberSecond = "Hinge w/Handle " & HingeDivionalTypeMisc & " " & basHingeType & " " & basHingeColor

                                    'Add Hinges
                                    If IsDoorStriker Then
                                        If qgAstragalHardwarePresent Then
                                            OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Applied To", StileDescriptionmisc))
                                            If Add2KnuckleHinges <> "" Then OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Applied To Shop Note", Add2KnuckleHinges))
                                            CreatePartByLookup(OneMultilevelBOM, "Hardware", "BHDFD", "", PartNumberSecond, 1, basHingeColor, "Hinge", basUnitSequence, OutputInstructionList, Nothing)
                                        End If
                                        IndividualHinges = IndividualHinges + 1
                                    End If 'DoorStriker

                                Else
                                    ' Below 87 the second description is cleared, so no " + " part
                                    ' is appended to the hinge tag.
                                    PartDescriptionSecond = ""
                                End If 'If PanelHeight >= 87

                                ' Standard and offset hinges start 5.5 from the top, and the
                                ' bottom one sits 5.5 + 3.96875 below the panel height. Example:
                                ' 80 gives 70.53125.
                                Dim HingeLocationTopMisc As String = 5.5
                                Dim HingeLocationBottomMisc As String = PanelHeight - 5.5 - 3.96875
                                Dim HingeLocationMiddle1Misc As String = "N/A"
                                Dim HingeLocationMiddle2Misc As String = "N/A"
                                Dim ExteriorOnly As Boolean = False

                                If qgUnit IsNot Nothing Then
                                    ' Year Produced and Month Produced are looked up by name in
                                    ' the Unit group and may be missing; every property used below
                                    ' is checked first.
                                    Dim qYear As Question = qgUnit.Questions("Year Produced")
                                    Dim qMonth As Question = qgUnit.Questions("Month Produced")
                                    ' Year Produced and Month Produced must both be visible and
                                    ' above zero. Otherwise ExteriorOnly stays False and the table
                                    ' measured from the panel height is used.
                                    If qYear IsNot Nothing AndAlso qYear.Visible AndAlso qYear.CurrentAnswer IsNot Nothing AndAlso qYear.CurrentAnswer.FloatValue > 0 AndAlso _
                                       qMonth IsNot Nothing AndAlso qMonth.Visible AndAlso qMonth.CurrentAnswer IsNot Nothing AndAlso qMonth.CurrentAnswer.FloatValue > 0 Then
                                        ' A production year and month earlier than the cut-off
                                        ' compared here select the fixed middle positions. Later
                                        ' units, and units with no usable answers, use offsets
                                        ' from the panel height.
                                        If qYear.CurrentAnswer.FloatValue < 2015 OrElse _
                                        (qYear.CurrentAnswer.FloatValue = 2015 AndAlso qMonth.CurrentAnswer.FloatValue < 8) Then
                                            ' ExteriorOnly only chooses which middle-location
                                            ' table is used. The top location, the bottom location
                                            ' and the "Interior" facing stay the same for both
                                            ' tables.
                                            ExteriorOnly = True
                                        End If
                                    End If
                                End If

                                If ExteriorOnly Then
                                    Select Case PanelHeight
                                        Case Is < 80.0
                                            HingeLocationMiddle1Misc = PanelHeight / 2 - 1.984375
                                        Case Is < 84
                                            HingeLocationMiddle1Misc = 38.015625
                                        Case Is < 87
                                            HingeLocationMiddle1Misc = 40.015625
                                        Case Is < 93
                                            ' From 87 up, the fixed positions step by 6 per band.
                                            ' Example: 96 gives 32.03125 and 56.03125.
                                            HingeLocationMiddle1Misc = 26.03125
                                            HingeLocationMiddle2Misc = 50.03125
                                        Case Is < 99
                                            HingeLocationMiddle1Misc = 32.03125
                                            HingeLocationMiddle2Misc = 56.03125
                                        Case Is < 105
                                            HingeLocationMiddle1Misc = 38.03125
                                            HingeLocationMiddle2Misc = 62.03125
                                        Case Is < 111
                                            HingeLocationMiddle1Misc = 44.03125
                                            HingeLocationMiddle2Misc = 68.03125
                                        Case Is < 117
                                            HingeLocationMiddle1Misc = 50.03125
                                            HingeLocationMiddle2Misc = 74.03125
                                        Case Is <= 120
                                            HingeLocationMiddle1Misc = 56.03125
                                            HingeLocationMiddle2Misc = 80.03125
                                        Case Else
                                            HingeLocationMiddle1Misc = "Out of Lookup Range"
                                            HingeLocationMiddle2Misc = "Out of Lookup Range"
                                    End Select
                                Else
                                    ' Here the middle locations are the panel height minus fixed
                                    ' offsets. Example: 96 gives 32.03125 and 54.03125 (96 -
                                    ' 63.96875 and 96 - 41.96875).
                                    Select Case PanelHeight
                                        Case Is < 80.0
                                            HingeLocationMiddle1Misc = PanelHeight / 2 - 1.984375
                                        Case Is < 84
                                            ' Example: 82 gives 82 - 41.984375 = 40.015625 for the
                                            ' single middle location.
                                            HingeLocationMiddle1Misc = PanelHeight - 41.984375
                                        Case Is < 87
                                            HingeLocationMiddle1Misc = PanelHeight - 43.984375
                                        Case Is < 93
                                            HingeLocationMiddle1Misc = PanelHeight - 63.96875
                                            HingeLocationMiddle2Misc = PanelHeight - 41.96875
                                        Case Is < 99
                                            HingeLocationMiddle1Misc = PanelHeight - 63.96875
                                            HingeLocationMiddle2Misc = PanelHeight - 41.96875
                                        Case Is < 105
                                            HingeLocationMiddle1Misc = PanelHeight - 63.96875
                                            HingeLocationMiddle2Misc = PanelHeight - 41.96875
                                        Case Is < 111
                                            ' From 105 the first middle offset grows with each
                                            ' band while the second stays 41.96875 below the panel
                                            ' height. Example: 108 gives 38.03125 and 66.03125.
                                            HingeLocationMiddle1Misc = PanelHeight - 69.96875
                                            HingeLocationMiddle2Misc = PanelHeight - 41.96875
                                        Case Is < 117
                                            HingeLocationMiddle1Misc = PanelHeight - 72.96875
                                            HingeLocationMiddle2Misc = PanelHeight - 41.96875
                                        Case Is <= 120
                                            HingeLocationMiddle1Misc = PanelHeight - 75.96875
                                            HingeLocationMiddle2Misc = PanelHeight - 41.96875
                                        Case Else
                                            HingeLocationMiddle1Misc = "Out of Lookup Range"
                                            HingeLocationMiddle2Misc = "Out of Lookup Range"
                                    End Select
                                End If

                                If PartDescription <> "" And PartDescriptionSecond <> "" Then PartDescriptionSecond = " + " & PartDescriptionSecond

                                TagOutput = PartDescription & PartDescriptionSecond
                                FrameTagOutput = "Interior"
                                HingeLocationTop = HingeLocationTopMisc
                                HingeLocationMiddle1 = HingeLocationMiddle1Misc
                                HingeLocationMiddle2 = HingeLocationMiddle2Misc
                                HingeLocationBottom = HingeLocationBottomMisc

                            ' End hanger stiles take fixed top and bottom locations, but no middle
                            ' ones, since those outputs keep their "N/A" start.
                            Case "L", "R"

                                PartDescription = "Hanger Set End " & basHingeType
                                PartDescription = Trim(Replace(PartDescription, "Mortise", ""))
                                PartNumber = "Hanger Set End " & basHingeType & " " & basHingeColor

                                'Add Hanger Set End
                                If qgAstragalHardwarePresent Then
                                    OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Applied To", StileDescriptionmisc))
                                    CreatePartByLookup(OneMultilevelBOM, "Hardware", "BHDFD", "", PartNumber, 1, basHingeColor, "Hanger Set", basUnitSequence, OutputInstructionList, Nothing)
                                End If
                                ' Each end hanger adds two hinge screws after the loop through
                                ' EndHangerSets.
                                EndHangerSets = EndHangerSets + 1
                                LockBars = LockBars + 1


                                ' A security bolt aligner is added only above height 84, and only
                                ' when panels float, all panels sit on one side, or this panel has
                                ' the primary role (character 5 is "P").
                                If (basFloatingPanels = "Yes" Or NumRightDivisions = 0 Or NumLeftDivisions = 0 Or Mid(IterationPanel, 5, 1) = "P") And PanelHeight > 84 Then

                                    ' Example: a layout with panels on both sides at height 90
                                    ' gets the aligner only on the end hanger of a panel with role
                                    ' P. A panel with role S or N there gets none.
                                    PartDescriptionSecond = "Security Bolt Aligner"
                                    PartNumberSecond = "Security Bolt Aligner"

                                    'Add Security Bolt Aligner
                                    If qgAstragalHardwarePresent Then
                                        OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Applied To", StileDescriptionmisc))
                                        CreatePartByLookup(OneMultilevelBOM, "Hardware", "BHDFD", "", PartNumberSecond, 1, "", "Security Bolt Aligner", basUnitSequence, OutputInstructionList, Nothing)
                                    End If
                                Else
                                    PartDescriptionSecond = ""
                                End If

                                If PartDescription <> "" And PartDescriptionSecond <> "" Then PartDescriptionSecond = " + " & PartDescriptionSecond

                                TagOutput = PartDescription & PartDescriptionSecond
                                FrameTagOutput = "Exterior"
                                ' The location outputs are strings, so 0.75 and the computed
                                ' bottom are stored as text and turned back into numbers for the
                                ' fraction entry.
                                HingeLocationTop = 0.75
                                HingeLocationBottom = PanelHeight - 0.75 - 3.96875


                            Case "4"

                                ' An intermediate hanger joins two panels, so only the striker
                                ' stile orders one. That stile adds one hanger, one individual
                                ' hinge and one bottom pivot guide to the counters used for hinge
                                ' screws.
                                PartDescription = "Hanger Set Intermediate " & basHingeType
                                PartDescription = Trim(Replace(PartDescription, "Mortise", ""))
                                PartNumber = "Hanger Set Intermediate " & basHingeType & " " & basHingeColor

                                'Add Hanger Set Intermediate
                                If IsDoorStriker Then
                                    If qgAstragalHardwarePresent Then
                                        OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Applied To", StileDescriptionmisc))
                                        CreatePartByLookup(OneMultilevelBOM, "Hardware", "BHDFD", "", PartNumber, 1, basHingeColor, "Hanger Set", basUnitSequence, OutputInstructionList, Nothing)
                                    End If
                                    IntermediateHangerSets = IntermediateHangerSets + 1
                                    IndividualHinges = IndividualHinges + 1
                                    BottomPivotGuides = BottomPivotGuides + 1
                                End If

                                ' From 87 up, the striker stile of an intermediate joint also
                                ' orders one standard hinge, counted as one more individual hinge.
                                If PanelHeight >= 87 Then
                                    PartDescriptionSecond = "Hinge Standard " & basHingeType
                                    PartDescriptionSecond = Trim(Replace(PartDescriptionSecond, "Mortise", ""))
                                    PartNumberSecond = "Hinge Standard " & basHingeType & " " & basHingeColor

                                    'Add Hinge Standard
                                    If IsDoorStriker Then
                                        If qgAstragalHardwarePresent Then
                                            OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Applied To", StileDescriptionmisc))
                                            CreatePartByLookup(OneMultilevelBOM, "Hardware", "BHDFD", "", PartNumberSecond, 1, basHingeColor, "Hinge", basUnitSequence, OutputInstructionList, Nothing)
                                        End If
                                        IndividualHinges = IndividualHinges + 1
                                    End If
                                Else
                                    PartDescriptionSecond = ""
                                End If


                                ' The intermediate hanger uses the pivot branch's locations: 0.75
                                ' at the top, the panel height minus 4.71875 at the bottom, and
                                ' the same height bands for the middle.
                                Dim Hinge3Location As String = 0.75
                                Dim Hinge2Location As String = PanelHeight - 0.75 - 3.96875
                                Dim Hinge1Location As String = "N/A"
                                Dim Hinge4Location As String = "N/A"

                                Select Case PanelHeight
                                    Case Is < 80.0
                                        Hinge1Location = PanelHeight / 2 - 1.984375
                                    Case Is < 84
                                        Hinge1Location = 38.015625
                                    Case Is < 87
                                        Hinge1Location = 40.015625
                                    Case Is < 93
                                        Hinge1Location = 28.927
                                        Hinge4Location = 57.104
                                    Case Is < 99
                                        Hinge1Location = 30.927
                                        Hinge4Location = 61.104
                                    Case Is < 105
                                        Hinge1Location = 32.927
                                        Hinge4Location = 65.104
                                    Case Is < 111
                                        Hinge1Location = 34.927
                                        Hinge4Location = 69.104
                                    Case Is < 117
                                        Hinge1Location = 36.927
                                        Hinge4Location = 73.104
                                    Case Is <= 120
                                        Hinge1Location = 38.927
                                        Hinge4Location = 77.104
                                    Case Else
                                        Hinge1Location = "Out of Lookup Range"
                                        Hinge4Location = "Out of Lookup Range"
                                End Select

                                If PartDescription <> "" And PartDescriptionSecond <> "" Then PartDescriptionSecond = " + " & PartDescriptionSecond

                                TagOutput = PartDescription & PartDescriptionSecond
                                FrameTagOutput = "Exterior"
                                HingeLocationTop = Hinge3Location
                                HingeLocationMiddle1 = Hinge1Location
                                HingeLocationMiddle2 = Hinge4Location
                                HingeLocationBottom = Hinge2Location

                            ' Handle stiles order no hinge and set no hinge locations. They get
                            ' the panel stay, pull, handle set, backset, center gear, extension
                            ' and prep instead.
                            Case "M" 'No Hinge

                                ' A panel stay goes only on the handle stile of a side with three
                                ' or more divisions. "None" or a blank answer skips it. Colors
                                ' other than the three listed leave PartColor blank.
                                If basPanelStayColor <> "None" And basPanelStayColor <> "" And ((IterationPanel.StartsWith("L") And NumLeftDivisions >= 3) Or (IterationPanel.StartsWith("R") And NumRightDivisions >= 3)) Then
                                    ' The stay color goes into the part name and into the color
                                    ' argument, while PartColor holds the matched part ID or stays
                                    ' blank.
                                    PartNumberLong = "Panel Stay " & basPanelStayColor
                                    PartColor = ""
                                    Select Case basPanelStayColor
                                        Case "Black"
                                            PartColor = "5160550"
                                        Case "Brushed Chrome"
                                            PartColor = "5160280"
                                        Case "White"
                                            PartColor = "5160890"
                                    End Select

                                    If IterationPanel.StartsWith("L") Then
                                        ' The loose stay instruction names the side, so left and
                                        ' right panels produce different instruction names.
                                        OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Loose Left Panel Stay", "Yes"))
                                    ElseIf IterationPanel.StartsWith("R") Then
                                        OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Loose Right Panel Stay", "Yes"))
                                    End If
                                    ' Applied To here names the panel and the stile, unlike the
                                    ' hinge parts, which name only the stile.
                                    OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Applied To", OneMultilevelBOM.Name & ", " & StileDescriptionmisc))
                                    CreatePartByLookup(OneMultilevelBOM, "Hardware", "BHDFD", PartColor, PartNumberLong, 1, basPanelStayColor, "Panel Stay", basUnitSequence, OutputInstructionList, Nothing)
                                End If

                                'Flush pull handle on the primary or secondary panel
                                If basPullHandles.Contains("Flush Pull") AndAlso ((Mid(IterationPanel, 5, 1) = "P" And basPullHandles.Contains("Primary")) Or (Mid(IterationPanel, 5, 1) = "S" And basPullHandles.Contains("Secondary"))) Then
                                    ' A "Prep" wording sets the pull handle output for the stile
                                    ' but skips the part, so the instruction still says "Flush
                                    ' Pull".
                                    PartDescription = "Flush Pull"
                                    PartNumber = "Flush Pull Handle " & basPullHandleColor
                                    If Not basPullHandles.Contains("Prep") Then
                                        OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Applied To", StileDescriptionmisc))
                                        CreatePartByLookup(OneMultilevelBOM, "Hardware", "BHDFD", "", PartNumber, 1, basPullHandleColor, "Flush Pull Handle", basUnitSequence, OutputInstructionList, Nothing)
                                    End If
                                    PullHandleOutput = PartDescription

                                End If


                                ' Handle set, backset, center gear, extension and prep go on every
                                ' handle stile except those of secondary-role panels.
                                If Mid(IterationPanel, 5, 1) <> "S" Then
                                    ' Without an Accessory Pack no handle set or extender pack is
                                    ' ordered, but the backset, center gear, extension and prep
                                    ' steps after this block still run.
                                    If qgAccessory IsNot Nothing Then
                                        If basDoorHandleType = "Custom" Then
                                            ' Custom handle sets use a blank part ID and pass the
                                            ' custom door handle type list to CreatePartByLookup.
                                            OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Keyed Alike", basKeyedAlike))
                                            OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Loose Handle", "Yes"))
                                            OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Applied To", OneMultilevelBOM.Name & ", " & StileDescriptionmisc))
                                            CreatePartByLookup(OneMultilevelBOM, "Hardware", "BHDDR", "", "Custom Handle Set", 1, "", "Handle Set", basUnitSequence, OutputInstructionList, basCustomQuestionList)
                                        ElseIf basDoorHandleType <> "" And Not (basDoorHandleType = "No Handle - Guts Only" Or basDoorHandleType = "No Handle - Guts Only - No Prep - Stat. Appearance") Then
                                            ' The default name joins the handle type, a fixed word
                                            ' and the color. Unlisted handle types replace this
                                            ' name in the Case Else below.
                                            PartNumberLong = "Handle Set " & basDoorHandleType & " Schlage " & basHardwareColor
                                            PartColor = ""
                                            ' Part IDs are matched by handle type and color. A
                                            ' pair not listed leaves PartColor blank, and only the
                                            ' built part name is passed on.
                                            Select Case basDoorHandleType
                                                Case "Toronto"
                                                    Select Case basHardwareColor
                                                        Case "Antique Brass"
                                                            PartColor = "5096090"
                                                        Case "Antique Nickel - PVD"
                                                            PartColor = "5114240"
                                                        Case "Matte Black"
                                                            PartColor = "5098780"
                                                        Case "Bright Brass - PVD"
                                                            PartColor = "5096100"
                                                        Case "Oil Rubbed"
                                                            PartColor = "5149370"
                                                        Case "Rustic Umber"
                                                            PartColor = "5095610"
                                                        Case "Satin Nickel - PVD"
                                                            PartColor = "5114470"
                                                        Case "Smoky Gray - PVD"
                                                            PartColor = "5152350"
                                                    End Select
                                                Case "Munchen"
                                                    Select Case basHardwareColor
                                                        Case "Antique Brass"
                                                            PartColor = "5049080"
                                                        Case "Antique Nickel - PVD"
                                                            PartColor = "5113680"
                                                        Case "Matte Black"
                                                            PartColor = "5148290"
                                                        Case "Bright Brass - PVD"
                                                            PartColor = "5048420"
                                                        Case "Oil Rubbed"
                                                            PartColor = "5149870"
                                                        Case "Rustic Umber"
                                                            PartColor = "5084370"
                                                        Case "Satin Nickel - PVD"
                                                            PartColor = "5114180"
                                                        Case "Smoky Gray - PVD"
                                                            PartColor = "5150550"
                                                    End Select
                                                Case "Verona"
                                                    Select Case basHardwareColor
                                                        Case "Antique Brass"
                                                            PartColor = "5086880"
                                                        Case "Antique Nickel - PVD"
                                                            PartColor = "5114240"
                                                        Case "Matte Black"
                                                            PartColor = "5155110"
                                                        Case "Bright Brass - PVD"
                                                            PartColor = "5087910"
                                                        Case "Oil Rubbed"
                                                            PartColor = "5155140"
                                                        Case "Rustic Umber"
                                                            PartColor = "5088000"
                                                        Case "Satin Nickel - PVD"
                                                            PartColor = "5155030"
                                                        Case "Smoky Gray - PVD"
                                                            PartColor = "5155190"
                                                        Case "Chrome"
                                                            PartColor = "5087700"
                                                        Case "Dull (Brushed) Chrome"
                                                            PartColor = "5088180"
                                                        Case "White"
                                                            PartColor = "5087330"
                                                    End Select
                                                Case "Dallas"
                                                    Select Case basHardwareColor
                                                        Case "Bright Brass - PVD"
                                                            PartColor = "5152850"
                                                        Case "Satin Nickel - PVD"
                                                            PartColor = "5152680"
                                                        Case "Smoky Gray - PVD"
                                                            PartColor = "5150790"
                                                        Case "Matte Black"
                                                            PartColor = "5153120"
                                                        Case "Rustic Umber"
                                                            PartColor = "5159760"
                                                        Case "Matte Black/Brushed Gold"
                                                            PartColor = "5171180"
                                                    End Select
                                                Case Else

                                                    ' When this flag is set, the part name carries
                                                    ' Active Right or Active Left from the panel side. A
                                                    ' floating-panel code (F) matches neither branch and
                                                    ' keeps the name built above.
                                                    If IsAshleyNorton = True Then
                                                        PartColor = ""

                                                        ' CompanyCode from the start of the method is the
                                                        ' last argument of the price lookup. The lookup runs
                                                        ' on every pass through this branch, but its value
                                                        ' is used only when the thickness check passes.
                                                        Dim LookupExtraPrice As Single = SourceWindow.LookupPricingAttr("Active", "85", "-", "-", CompanyCode)

                                                        If IterationPanel.StartsWith("R") Then
                                                            PartNumberLong = basDoorHandleType & " " & basDoorEscutcheonPlate & " Active Right " & basHardwareColor
                                                        ElseIf IterationPanel.StartsWith("L") Then
                                                            PartNumberLong = basDoorHandleType & " " & basDoorEscutcheonPlate & " Active Left " & basHardwareColor
                                                        End If

                                                        ' Any thickness other than 1 3/4", except a blank
                                                        ' one, adds the looked-up extra price and a
                                                        ' description line to this handle set.
                                                        If Not basPanelThickness = "1 3/4""" And Not basPanelThickness = "" Then
                                                            ' The price addon is the looked-up Single as is, and
                                                            ' the description addon names the Operation answer.
                                                            OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("BOM_SpecialOrderHardwarePriceAddon", LookupExtraPrice))
                                                            OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("BOM_SpecialOrderHardwareDescriptionAddon", basOperation & ", Needs Extended Cylinder/Screws"))
                                                        End If
                                                    Else
                                                        PartColor = ""
                                                        ' When the flag is not set, unlisted handle types
                                                        ' use an "Active/Entry" name that carries no side.
                                                        PartNumberLong = basDoorHandleType & " Active/Entry " & basHardwareColor
                                                    End If
                                            End Select


                                            ' These five instructions come before the handle set
                                            ' call, and the same five come before the extender
                                            ' pack call.
                                            OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Keyed Alike", basKeyedAlike))
                                            OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Loose Handle", "Yes"))
                                            OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Applied To", OneMultilevelBOM.Name & ", " & StileDescriptionmisc))
                                            OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Warehouse Location Code", "W06"))
                                            OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Warehouse Location Name", "Bradedor Bldg Z Warehouse"))
                                            ' The custom hardware color list is passed with both
                                            ' the handle set and the extender pack.
                                            CreatePartByLookup(OneMultilevelBOM, "Hardware", "BHDDR", PartColor, PartNumberLong, 1, basHardwareColor, "Handle Set", basUnitSequence, OutputInstructionList, basCustomQuestionList2)

                                            ' Extender packs are ordered only for 2 1/4" and 2
                                            ' 1/8" panels. Handle types other than the four listed
                                            ' get an outswing thick door kit chosen by color group
                                            ' instead. Empty Case branches leave PartColor blank.
                                            If basPanelThickness = "2 1/4""" Or basPanelThickness = "2 1/8""" Then
                                                ' The extender name follows the handle set pattern,
                                                ' and only the two panel thicknesses decide whether
                                                ' one is ordered.
                                                PartNumberLong = "Handle Extender Pack " & basDoorHandleType & " Schlage " & basHardwareColor
                                                PartColor = ""
                                                Select Case basDoorHandleType
                                                    Case "Toronto", "Munchen", "Verona"
                                                        Select Case basHardwareColor
                                                            Case "Antique Brass", "Antique Nickel - PVD"
                                                            Case "Matte Black"
                                                                PartColor = "5113070"
                                                            Case "Bright Brass - PVD"
                                                                PartColor = "5112370"
                                                            Case "Oil Rubbed"
                                                                PartColor = "5113190"
                                                            Case "Rustic Umber"
                                                                PartColor = "5150570"
                                                            Case "Satin Nickel - PVD"
                                                                PartColor = "5126730"
                                                            Case "Smoky Gray - PVD"
                                                                PartColor = "5153830"
                                                            Case "Chrome", "Dull (Brushed) Chrome", "White"
                                                        End Select
                                                    Case "Dallas"
                                                        Select Case basHardwareColor
                                                            Case "Bright Brass - PVD"
                                                                PartColor = "5152740"
                                                            Case "Satin Nickel - PVD"
                                                                PartColor = "5152830"
                                                            Case "Smoky Gray - PVD"
                                                                PartColor = "5152790"
                                                            Case "Matte Black", "Matte Black/Brushed Gold"
                                                                PartColor = "5155220"
                                                            Case "Rustic Umber"
                                                                PartColor = "5158700"
                                                        End Select
                                                    Case Else
                                                        ' Example: for an unlisted handle type, "Matte
                                                        ' Black" gives kit 112, and "Satin Nickel - PVD",
                                                        ' which is in neither named group, falls to kit 264.
                                                        PartColor = ""
                                                        Select Case basHardwareColor
                                                            Case "Satin Brass", "Antique Brass", "Bright Brass - PVD"
                                                                PartNumberLong = "Outswing Thick Door Kit 040"
                                                            Case "Rustic Umber", "Matte Black", "Oil Rubbed"
                                                                PartNumberLong = "Outswing Thick Door Kit 112"
                                                            Case Else
                                                                PartNumberLong = "Outswing Thick Door Kit 264"
                                                        End Select


                                                End Select


                                                OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Keyed Alike", basKeyedAlike))
                                                OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Loose Handle", "Yes"))
                                                OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Applied To", OneMultilevelBOM.Name & ", " & StileDescriptionmisc))
                                                OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Warehouse Location Code", "W06"))
                                                OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Warehouse Location Name", "Bradedor Bldg Z Warehouse"))
                                                CreatePartByLookup(OneMultilevelBOM, "Hardware", "BHDDR", PartColor, PartNumberLong, 1, basHardwareColor, "Handle Extender Pack", basUnitSequence, OutputInstructionList, basCustomQuestionList2)

                                            End If 'Thickness
                                        End If 'Does door have handles?
                                    End If 'Accessory Pack

                                    ' Backset is read here for each handle stile rather than with
                                    ' the other answers at the start.
                                    Dim PartDescriptionBackset As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Backset", True, "")

                                    ' The Backset answer wins when it is not blank. Otherwise the
                                    ' default is 45 mm, dropping to 35 mm when the stile's Overall
                                    ' Stile Width is below 3.375, or when there is no width and
                                    ' the unit is a folding window. Only 35, 45 and 60 mm match a
                                    ' center gear below; any other value orders none.
                                    If PartDescriptionBackset = "" Then
                                        PartDescriptionBackset = "45 mm"
                                        If Not hwMullion Is Nothing AndAlso Not hwMullion.Dimensions("Overall Stile Width") Is Nothing Then
                                            ' Example: a stile width of 3.25 gives "35 mm", while
                                            ' 3.375 keeps "45 mm".
                                            If hwMullion.Dimensions("Overall Stile Width").Value < 3.375 Then PartDescriptionBackset = "35 mm"
                                        Else
                                            ' IsFoldingWindow matters only when the stile or its
                                            ' width is missing. With a width present, only the
                                            ' width decides.
                                            If IsFoldingWindow = True Then PartDescriptionBackset = "35 mm"
                                        End If

                                    End If


                                    If basDoorHardware = "Multi-Point Lock" Then

                                        ' The Applied To entry is added only when a gear will be
                                        ' ordered, so a backset that matches no gear adds nothing
                                        ' to the instruction list.
                                        If PartDescriptionBackset = "35 mm" Or PartDescriptionBackset = "45 mm" Or PartDescriptionBackset = "60 mm" Then OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Applied To", StileDescriptionmisc))

                                        Select Case PartDescriptionBackset
                                            Case "35 mm"
                                                CreatePartByLookup(OneMultilevelBOM, "Hardware", "BHDDR", "5111070", "Center Gear 3 Point Manual 35MM Stainless Steel", 1, "", "Center Gear", basUnitSequence, OutputInstructionList, Nothing)
                                            Case "45 mm"
                                                CreatePartByLookup(OneMultilevelBOM, "Hardware", "BHDDR", "5067950", "Center Gear 3 Point Manual 45MM Stainless Steel", 1, "", "Center Gear", basUnitSequence, OutputInstructionList, Nothing)
                                            Case "60 mm"
                                                CreatePartByLookup(OneMultilevelBOM, "Hardware", "BHDDR", "5149500", "Center Gear 3 Point Manual 60MM Stainless Steel", 1, "", "Center Gear", basUnitSequence, OutputInstructionList, Nothing)
                                        End Select
                                    End If
                                    ' Multi-Point Lock and Single-Point Lock are matched exactly.
                                    ' Any other Door Hardware answer orders no gear or extension
                                    ' here.
                                    If basDoorHardware = "Single-Point Lock" Then

                                        If PartDescriptionBackset = "35 mm" Or PartDescriptionBackset = "45 mm" Or PartDescriptionBackset = "60 mm" Then OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Applied To", StileDescriptionmisc))

                                        Select Case PartDescriptionBackset
                                            Case "35 mm"
                                                CreatePartByLookup(OneMultilevelBOM, "Hardware", "BHDDR", "5054980", "Center Gear 1 Point 35MM Stainless Steel", 1, "", "Center Gear", basUnitSequence, OutputInstructionList, Nothing)
                                            Case "45 mm"
                                                CreatePartByLookup(OneMultilevelBOM, "Hardware", "BHDDR", "5069850", "Center Gear 1 Point 45MM Stainless Steel", 1, "", "Center Gear", basUnitSequence, OutputInstructionList, Nothing)
                                            Case "60 mm"
                                                CreatePartByLookup(OneMultilevelBOM, "Hardware", "BHDDR", "5161710", "Center Gear 1 Point 60MM Stainless Steel", 1, "", "Center Gear", basUnitSequence, OutputInstructionList, Nothing)
                                        End Select

                                    End If

                                    If basDoorHardware = "Multi-Point Lock" Then

                                        Dim PartDescriptionShortMisc As String = ""
                                        PartColor = ""
                                        ' Example: 80 gives the " 6-8" suffix with its part ID,
                                        ' and 96 gives " 8-0".
                                        Select Case PanelHeight
                                            ' Each Case is an inclusive upper bound tested in
                                            ' order. Heights above 126.96875 match no band, so the
                                            ' part is ordered under the plain name with a blank
                                            ' part ID.
                                            Case Is <= 78.15625
                                                PartDescriptionShortMisc = " 6-6 Remod"
                                                PartColor = "5006520"
                                            Case Is <= 80.375
                                                PartDescriptionShortMisc = " 6-8"
                                                PartColor = "5025130"
                                            Case Is <= 84.375
                                                PartDescriptionShortMisc = " 7-0"
                                                PartColor = "5002240"
                                            Case Is <= 93.25
                                                PartDescriptionShortMisc = " 8-0 Remod"
                                                PartColor = "5007280"
                                            Case Is <= 96.375
                                                PartDescriptionShortMisc = " 8-0"
                                                PartColor = "5021760"
                                            Case Is <= 112.28125
                                                PartDescriptionShortMisc = " 74.803"
                                                PartColor = "5076020"
                                            Case Is <= 126.96875
                                                PartDescriptionShortMisc = " 10'"
                                                PartColor = "5111640"
                                        End Select

                                        ' The suffix begins with a space, so the name ends in
                                        ' "Stainless Steel 6-8". No suffix leaves the base name.
                                        PartNumberLong = "Extension 3 Point Top Manual Stainless Steel" & PartDescriptionShortMisc

                                        OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Applied To", StileDescriptionmisc))

                                        CreatePartByLookup(OneMultilevelBOM, "Hardware", "BHDDR", PartColor, PartNumberLong, 1, "", "MultiPoint Extension", basUnitSequence, OutputInstructionList, Nothing)

                                    End If

                                    ' HardwareOutput is set on every handle stile that does not
                                    ' have the secondary role, even when no gear or extension
                                    ' matched.
                                    HardwareOutput = basDoorHardware

                                    'Custom Prep
                                    CreatePartInstructionsFromCustomQuestionList(hwMagicMultilevelPart, basCustomQuestionList7)

                                    'Boring
                                    If Not basBoring = "" Then
                                        ' Prep, boring and mortise instructions go on the stile
                                        ' part found by description in the loop above, not on the
                                        ' panel.
                                        If hwMagicMultilevelPart IsNot Nothing Then hwMagicMultilevelPart.Instructions.Add(New TormeVex.MultilevelBomInstruction("Boring", basBoring))
                                    End If
                                    ' Each custom list is written right after its plain
                                    ' instruction, in the order prep, boring and custom bore, then
                                    ' mortise and custom mortise.
                                    CreatePartInstructionsFromCustomQuestionList(hwMagicMultilevelPart, basCustomQuestionList6)


                                    'Mortise
                                    If Not basMortise = "" Then
                                        If hwMagicMultilevelPart IsNot Nothing Then hwMagicMultilevelPart.Instructions.Add(New TormeVex.MultilevelBomInstruction("Mortise", basMortise))
                                    End If
                                    CreatePartInstructionsFromCustomQuestionList(hwMagicMultilevelPart, basCustomQuestionList3)
                                End If

                        End Select

                        ' Each "Y" stile adds one to StileLockPanels and exactly one entry to
                        ' FrameTraveler. The two stay in step, so head and sill strike n use
                        ' traveler entry n.
                        If RightMullionsSegment = "Y" Then

                            ' CheckCustomPrep is true for any stile lock answer containing "Prep".
                            ' It suppresses the bolt and shoot bolt parts but not the counters,
                            ' descriptions, retaining brackets or strikes.
                            Dim CheckCustomPrep As Boolean = basStileLocks.Contains("Prep")

                            ' StileLockPanels counts locked stiles. Example: a two-panel floating
                            ' layout with default answers gives 1, and with High Performance gives
                            ' 2.
                            StileLockPanels = StileLockPanels + 1

                            'Stile Locks
                            If basStileLocks.Contains("Flush Bolts") Then
                                ' Example: a top length of 17 23/32" gives the description "17
                                ' 23/32" Top Flush Bolt".
                                PartDescription = basTopFlushBolts & " Top Flush Bolt"
                                ' With a "Prep" answer the bolt description is still recorded, but
                                ' no bolt part is ordered.
                                If CheckCustomPrep = False Then
                                    PartNumberLong = "Flush Bolt"
                                    ' Only these four top lengths get a metric size suffix, and
                                    ' the bottom bolt only for 7 31/64". Any other length gives
                                    ' the plain "Flush Bolt" name.
                                    Select Case basTopFlushBolts
                                        Case "7 31/64"""
                                            PartNumberLong = PartNumberLong & " 190MM"
                                        Case "17 23/32"""
                                            PartNumberLong = PartNumberLong & " 450MM"
                                        Case "23 5/8"""
                                            PartNumberLong = PartNumberLong & " 600MM"
                                        Case "39 3/8"""
                                            PartNumberLong = PartNumberLong & " 1000MM"
                                    End Select

                                    ' Example: a top length of 23 5/8" gives "Flush Bolt 600MM"
                                    ' followed by the stile lock color.
                                    PartNumber = PartNumberLong & " " & basStileLocksColor

                                    OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Applied To", StileDescriptionmisc))

                                    CreatePartByLookup(OneMultilevelBOM, "Hardware", "BHDFD", "", PartNumber, 1, basStileLocksColor, "Top Flush Bolt", basUnitSequence, OutputInstructionList, Nothing)
                                End If
                                PartDescriptionSecond = basBottomFlushBolts & " Bottom Flush Bolt"
                                If CheckCustomPrep = False Then
                                    PartNumberLong = "Flush Bolt"
                                    Select Case basBottomFlushBolts
                                        Case "7 31/64"""
                                            PartNumberLong = PartNumberLong & " 190MM"
                                    End Select
                                    PartNumberSecond = PartNumberLong & " " & basStileLocksColor

                                    OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Applied To", StileDescriptionmisc))

                                    CreatePartByLookup(OneMultilevelBOM, "Hardware", "BHDFD", "", PartNumberSecond, 1, basStileLocksColor, "Bottom Flush Bolt", basUnitSequence, OutputInstructionList, Nothing)
                                End If
                                ' ShopNote2 is cleared here because the variable is shared across
                                ' stiles and would otherwise keep an earlier bracket note.
                                ShopNote2 = ""
                                ' High Performance or Impact adds two retaining brackets per
                                ' locked stile. This happens even when the stile lock answer is a
                                ' prep.
                                If basPerformance.StartsWith("High Performance") Or basPerformance.Contains("Impact") Then
                                    ShopNote2 = " (w/ Retaining Brackets)"
                                    PartNumberLong = "Flush Bolt Retaining Bracket"
                                    OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Applied To", StileDescriptionmisc))
                                    CreatePartByLookup(OneMultilevelBOM, "Hardware", "BHDFD", "MadeToOrderFlushBoltRetainingBracket", PartNumberLong, 2, "", "Flush Bolt Retaining Bracket", basUnitSequence, OutputInstructionList, Nothing)
                                End If
                                ' Example with High Performance: "7 31/64" Top Flush Bolt + 7
                                ' 31/64" Bottom Flush Bolt (w/ Retaining Brackets)".
                                FrameLockLocations = PartDescription & " + " & PartDescriptionSecond & ShopNote2
                            ElseIf basStileLocks.Contains("Concealed Shoot Bolts") Then

                                ' IsThinDoor is true for panel heights under 80. It switches the
                                ' rod lengths and handle height to values based on mid-height.
                                Dim IsThinDoor As Boolean = PanelHeight < 80

                                ' Unless the answer is a prep, each locked stile orders a handle,
                                ' a lock, two strike plates, and a top and a bottom rod.
                                PartDescription = "Concealed Shoot Bolts"
                                If CheckCustomPrep = False Then
                                    PartNumber = "Shoot Bolt Concealed Handle " & basStileLocksHandleType & " " & basStileLocksColor
                                    PartColor = ""
                                    ' Pairs not listed leave PartColor blank, and only the built
                                    ' name is passed on.
                                    Select Case basStileLocksHandleType
                                        Case "Aria"
                                            Select Case basStileLocksColor
                                                Case "Bright Brass"
                                                    PartColor = "5148670"
                                                Case "Chrome"
                                                    PartColor = "5148770"
                                                Case "Dull (Brushed) Chrome"
                                                    PartColor = "5148940"
                                                Case "Matte Black"
                                                    PartColor = "5148800"
                                            End Select
                                        Case "Uno"
                                            Select Case basStileLocksColor
                                                Case "Dull (Brushed) Chrome"
                                                    PartColor = "5148370"
                                                Case "Matte Black"
                                                    PartColor = "5148470"
                                            End Select
                                    End Select

                                    OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Applied To", StileDescriptionmisc))
                                    CreatePartByLookup(OneMultilevelBOM, "Hardware", "BHDFD", PartColor, PartNumber, 1, basStileLocksColor, "Shoot Bolt Handle", basUnitSequence, OutputInstructionList, Nothing)

                                    PartNumberLong = "Twin Bolt Inactive Lock Non-Keyed"

                                    OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Applied To", StileDescriptionmisc))

                                    ' The shoot bolt lock uses one fixed part ID for every color.
                                    CreatePartByLookup(OneMultilevelBOM, "Hardware", "BHDFD", "5148990", PartNumberLong, 1, "", "Shoot Bolt Lock", basUnitSequence, OutputInstructionList, Nothing)


                                    Dim AdjustedShootBoltPlateFinish As String = basStileLocksColor

                                    ' Satin Nickel and Dull (Brushed) Chrome strike plates are
                                    ' ordered as Chrome. Each locked stile gets two plates.
                                    If AdjustedShootBoltPlateFinish = "Satin Nickel" Or AdjustedShootBoltPlateFinish = "Dull (Brushed) Chrome" Then AdjustedShootBoltPlateFinish = "Chrome"


                                    ' The adjusted finish, not the raw stile lock color, is passed
                                    ' to Hardware_FoldingDoor_GetStileStrikePartID and named in
                                    ' the plate.
                                    PartColor = Hardware_FoldingDoor_GetStileStrikePartID(AdjustedShootBoltPlateFinish)

                                    PartNumberLong = "Strike Plate Stile Lock " & AdjustedShootBoltPlateFinish

                                    OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Applied To", StileDescriptionmisc))
                                    CreatePartByLookup(OneMultilevelBOM, "Hardware", "BHDFD", PartColor, PartNumberLong, 2, AdjustedShootBoltPlateFinish, "Shoot Bolt Plate", basUnitSequence, OutputInstructionList, Nothing)

                                    ' The rod part ID is picked from the cut length. Example: 96
                                    ' gives a top rod of 57.6875 and a bottom rod of 30.1875.
                                    ' Under 80, 78 gives a top rod of 40.8125 and a bottom rod of
                                    ' 29.057.
                                    Dim AdjustedShootBoltRodHeight As Single = PanelHeight - 38.3125
                                    If IsThinDoor Then AdjustedShootBoltRodHeight = (PanelHeight / 2) + 1.8125

                                    PartNumberLong = "FD/FW Shoot Bolt Rod Top"

                                    ' Each rod's part ID is looked up from its own cut length
                                    ' through Hardware_FoldingDoor_GetShootBoltPartID, just before
                                    ' the rod's cut length instruction is queued.
                                    PartColor = Hardware_FoldingDoor_GetShootBoltPartID(AdjustedShootBoltRodHeight)

                                    ' The cut length is added before the Applied To entry and the
                                    ' call for the same rod.
                                    OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Cut Length", AdjustedShootBoltRodHeight))

                                    OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Applied To", StileDescriptionmisc))
                                    CreatePartByLookup(OneMultilevelBOM, "Hardware", "BHDFD", PartColor, PartNumberLong, 1, "", "Shoot Bolt Rod Top", basUnitSequence, OutputInstructionList, Nothing)

                                    ' At heights of 80 and up the bottom rod is a fixed 30.1875,
                                    ' so only the top rod follows the panel height.
                                    Dim AdjustedShootBoltRodBottom As Single = 30.1875
                                    If IsThinDoor Then AdjustedShootBoltRodBottom = (PanelHeight / 2) - 9.943

                                    PartNumberLong = "FD/FW Shoot Bolt Rod Bottom"

                                    PartColor = Hardware_FoldingDoor_GetShootBoltPartID(AdjustedShootBoltRodBottom)

                                    OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Cut Length", AdjustedShootBoltRodBottom))

                                    OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Applied To", StileDescriptionmisc))
                                    CreatePartByLookup(OneMultilevelBOM, "Hardware", "BHDFD", PartColor, PartNumberLong, 1, "", "Shoot Bolt Rod Bottom", basUnitSequence, OutputInstructionList, Nothing)
                                End If
                                ' The handle height is written only for heights under 80. Example:
                                ' 78 gives 34.5.
                                Dim ShootBoltHandleHeight As String = "N/A"
                                If IsThinDoor Then ShootBoltHandleHeight = (PanelHeight / 2) - 4.5

                                ' FrameLockLocations holds only the words "Concealed Shoot Bolts",
                                ' without the rod lengths.
                                FrameLockLocations = PartDescription
                                ConcealedShootBoltHandleLocation = ShootBoltHandleHeight
                            End If

                            'Lock Bar Locations
                            Dim LeftLockBarLocation As Single = 0.0
                            ' LeftLockBarLocation is used for both stiles. It is the stile
                            ' centerline measured from the window's left edge: sash StartX plus
                            ' half the stile face for a left stile, sash EndX minus half for a
                            ' right stile. Faces under 2.5625 use 1.28125 (half of 2.5625).
                            ' Example: sash StartX 40, window StartX 0 and face 3 give 41.5. With
                            ' no stile face, fixed offsets are chosen by window type and series. A
                            ' missing sash or a custom panel style leaves 0, which is still added.
                            If hwSashTraveler IsNot Nothing AndAlso Not basPanelStyle.StartsWith("Custom Panel Style") Then
                                'Get stile face
                                If StileDescriptionmisc = "Left Stile" Then
                                    If hwMullion IsNot Nothing AndAlso hwMullion.Dimensions("Stile Face") IsNot Nothing Then
                                        LeftLockBarLocation = hwSashTraveler.StartX - SourceWindow.StartX
                                        If hwMullion.Dimensions("Stile Face").Value < 2.5625 Then
                                            LeftLockBarLocation = LeftLockBarLocation + 1.28125
                                        Else
                                            LeftLockBarLocation = LeftLockBarLocation + hwMullion.Dimensions("Stile Face").Value / 2
                                        End If
                                    Else
                                        If IsFoldingWindow = True Then
                                            ' Example for a folding window with no stile face:
                                            ' sash StartX 40 and window StartX 0 give 41.28125.
                                            LeftLockBarLocation = hwSashTraveler.StartX - SourceWindow.StartX + 1.28125
                                        Else
                                            ' Without a face, non-folding windows use 2.1875 for
                                            ' the one series tested and 1.953125 for every other
                                            ' series.
                                            If basSeries = "VistaLuxe Collection" Then
                                                LeftLockBarLocation = hwSashTraveler.StartX - SourceWindow.StartX + 2.1875
                                            Else
                                                LeftLockBarLocation = hwSashTraveler.StartX - SourceWindow.StartX + 1.953125
                                            End If
                                        End If
                                    End If
                                Else
                                    If hwMullion IsNot Nothing AndAlso hwMullion.Dimensions("Stile Face") IsNot Nothing Then
                                        ' Right stile example: sash EndX 80, window StartX 0 and
                                        ' face 3 give 80 - 1.5 = 78.5.
                                        LeftLockBarLocation = hwSashTraveler.EndX - SourceWindow.StartX
                                        If hwMullion.Dimensions("Stile Face").Value < 2.5625 Then
                                            LeftLockBarLocation = LeftLockBarLocation - 1.28125
                                        Else
                                            LeftLockBarLocation = LeftLockBarLocation - hwMullion.Dimensions("Stile Face").Value / 2
                                        End If
                                    Else
                                        If IsFoldingWindow = True Then
                                            LeftLockBarLocation = hwSashTraveler.EndX - SourceWindow.StartX - 1.28125
                                        Else
                                            If basSeries = "VistaLuxe Collection" Then
                                                LeftLockBarLocation = hwSashTraveler.EndX - SourceWindow.StartX - 2.1875
                                            Else
                                                LeftLockBarLocation = hwSashTraveler.EndX - SourceWindow.StartX - 1.953125
                                            End If
                                        End If
                                    End If

                                End If
                            End If

                            ' The entry is added even when the location stayed 0, so FrameTraveler
                            ' and StileLockPanels always grow together.
                            FrameTraveler.Add(LeftLockBarLocation)
                        End If

                        ' The outputs are written in a fixed order: hinges, facing, the four
                        ' locations, stile locks, shoot bolt handle height, pull handle, then
                        ' hardware.
                        If TagOutput <> "" And TagOutput <> "N/A" Then
                            ' Each value is written twice: on the panel with the stile name as a
                            ' prefix, and on the stile part without it.
                            OneMultilevelBOM.Instructions.Add(New TormeVex.MultilevelBomInstruction(StileDescriptionmisc & " Hinges", TagOutput))
                            If hwMagicMultilevelPart IsNot Nothing Then hwMagicMultilevelPart.Instructions.Add(New TormeVex.MultilevelBomInstruction("Hinges", TagOutput))
                        End If
                        ' The facing is "Exterior" or "Interior" from the branch and has no
                        ' fractional entry.
                        If FrameTagOutput <> "" And FrameTagOutput <> "N/A" Then
                            OneMultilevelBOM.Instructions.Add(New TormeVex.MultilevelBomInstruction(StileDescriptionmisc & " Hinge Facing", FrameTagOutput))
                            If hwMagicMultilevelPart IsNot Nothing Then hwMagicMultilevelPart.Instructions.Add(New TormeVex.MultilevelBomInstruction("Hinge Facing", FrameTagOutput))
                        End If
                        If HingeLocationTop <> "" And HingeLocationTop <> "N/A" Then
                            OneMultilevelBOM.Instructions.Add(New TormeVex.MultilevelBomInstruction(StileDescriptionmisc & " Hinge Location Top", HingeLocationTop))
                            If hwMagicMultilevelPart IsNot Nothing Then hwMagicMultilevelPart.Instructions.Add(New TormeVex.MultilevelBomInstruction("Hinge Location Top", HingeLocationTop))
                            ' The decimal entry has to be added before this line, because the
                            ' variable is then overwritten with the fraction text rounded to 1/64.
                            ' Text that is not numeric passes through unchanged into the
                            ' fractional entry.
                            If IsNumeric(HingeLocationTop) Then HingeLocationTop = TormeVex.GeneralMath.ConvertDecimalToFraction(HingeLocationTop, 0.015625, TormeVex.GeneralMath.RoundDirection.Nearest) & """"
                            OneMultilevelBOM.Instructions.Add(New TormeVex.MultilevelBomInstruction(StileDescriptionmisc & " Hinge Location Top (Fractional Inches)", HingeLocationTop))
                            If hwMagicMultilevelPart IsNot Nothing Then hwMagicMultilevelPart.Instructions.Add(New TormeVex.MultilevelBomInstruction("Hinge Location Top (Fractional Inches)", HingeLocationTop))
                        End If
                        ' Middle(1), Middle(2) and Bottom follow the same decimal-then-fraction
                        ' pattern as Top, so each kept numeric location gives four instructions.
                        If HingeLocationMiddle1 <> "" And HingeLocationMiddle1 <> "N/A" Then
                            OneMultilevelBOM.Instructions.Add(New TormeVex.MultilevelBomInstruction(StileDescriptionmisc & " Hinge Location Middle(1)", HingeLocationMiddle1))
                            If hwMagicMultilevelPart IsNot Nothing Then hwMagicMultilevelPart.Instructions.Add(New TormeVex.MultilevelBomInstruction("Hinge Location Middle(1)", HingeLocationMiddle1))
                            If IsNumeric(HingeLocationMiddle1) Then HingeLocationMiddle1 = TormeVex.GeneralMath.ConvertDecimalToFraction(HingeLocationMiddle1, 0.015625, TormeVex.GeneralMath.RoundDirection.Nearest) & """"
                            OneMultilevelBOM.Instructions.Add(New TormeVex.MultilevelBomInstruction(StileDescriptionmisc & " Hinge Location Middle(1) (Fractional Inches)", HingeLocationMiddle1))
                            If hwMagicMultilevelPart IsNot Nothing Then hwMagicMultilevelPart.Instructions.Add(New TormeVex.MultilevelBomInstruction("Hinge Location Middle(1) (Fractional Inches)", HingeLocationMiddle1))
                        End If
                        If HingeLocationMiddle2 <> "" And HingeLocationMiddle2 <> "N/A" Then
                            OneMultilevelBOM.Instructions.Add(New TormeVex.MultilevelBomInstruction(StileDescriptionmisc & " Hinge Location Middle(2)", HingeLocationMiddle2))
                            If hwMagicMultilevelPart IsNot Nothing Then hwMagicMultilevelPart.Instructions.Add(New TormeVex.MultilevelBomInstruction("Hinge Location Middle(2)", HingeLocationMiddle2))
                            If IsNumeric(HingeLocationMiddle2) Then HingeLocationMiddle2 = TormeVex.GeneralMath.ConvertDecimalToFraction(HingeLocationMiddle2, 0.015625, TormeVex.GeneralMath.RoundDirection.Nearest) & """"
                            OneMultilevelBOM.Instructions.Add(New TormeVex.MultilevelBomInstruction(StileDescriptionmisc & " Hinge Location Middle(2) (Fractional Inches)", HingeLocationMiddle2))
                            If hwMagicMultilevelPart IsNot Nothing Then hwMagicMultilevelPart.Instructions.Add(New TormeVex.MultilevelBomInstruction("Hinge Location Middle(2) (Fractional Inches)", HingeLocationMiddle2))
                        End If
                        If HingeLocationBottom <> "" And HingeLocationBottom <> "N/A" Then
                            OneMultilevelBOM.Instructions.Add(New TormeVex.MultilevelBomInstruction(StileDescriptionmisc & " Hinge Location Bottom", HingeLocationBottom))
                            If hwMagicMultilevelPart IsNot Nothing Then hwMagicMultilevelPart.Instructions.Add(New TormeVex.MultilevelBomInstruction("Hinge Location Bottom", HingeLocationBottom))
                            If IsNumeric(HingeLocationBottom) Then HingeLocationBottom = TormeVex.GeneralMath.ConvertDecimalToFraction(HingeLocationBottom, 0.015625, TormeVex.GeneralMath.RoundDirection.Nearest) & """"
                            OneMultilevelBOM.Instructions.Add(New TormeVex.MultilevelBomInstruction(StileDescriptionmisc & " Hinge Location Bottom (Fractional Inches)", HingeLocationBottom))
                            If hwMagicMultilevelPart IsNot Nothing Then hwMagicMultilevelPart.Instructions.Add(New TormeVex.MultilevelBomInstruction("Hinge Location Bottom (Fractional Inches)", HingeLocationBottom))
                        End If
                        ' The stile lock text, pull handle and hardware outputs are written as
                        ' plain text without a fractional entry.
                        If FrameLockLocations <> "" And FrameLockLocations <> "N/A" Then
                            OneMultilevelBOM.Instructions.Add(New TormeVex.MultilevelBomInstruction(StileDescriptionmisc & " Stile Locks", FrameLockLocations))
                            If hwMagicMultilevelPart IsNot Nothing Then hwMagicMultilevelPart.Instructions.Add(New TormeVex.MultilevelBomInstruction("Stile Locks", FrameLockLocations))
                        End If
                        If ConcealedShootBoltHandleLocation <> "" And ConcealedShootBoltHandleLocation <> "N/A" Then
                            OneMultilevelBOM.Instructions.Add(New TormeVex.MultilevelBomInstruction(StileDescriptionmisc & " Concealed Shoot Bolt Handle Height", ConcealedShootBoltHandleLocation))
                            If hwMagicMultilevelPart IsNot Nothing Then hwMagicMultilevelPart.Instructions.Add(New TormeVex.MultilevelBomInstruction("Concealed Shoot Bolt Handle Height", ConcealedShootBoltHandleLocation))
                            If IsNumeric(ConcealedShootBoltHandleLocation) Then ConcealedShootBoltHandleLocation = TormeVex.GeneralMath.ConvertDecimalToFraction(ConcealedShootBoltHandleLocation, 0.015625, TormeVex.GeneralMath.RoundDirection.Nearest) & """"
                            OneMultilevelBOM.Instructions.Add(New TormeVex.MultilevelBomInstruction(StileDescriptionmisc & " Concealed Shoot Bolt Handle Height (Fractional Inches)", ConcealedShootBoltHandleLocation))
                            If hwMagicMultilevelPart IsNot Nothing Then hwMagicMultilevelPart.Instructions.Add(New TormeVex.MultilevelBomInstruction("Concealed Shoot Bolt Handle Height (Fractional Inches)", ConcealedShootBoltHandleLocation))
                        End If
                        ' The pull handle output is "Flush Pull" whenever a flush pull matched,
                        ' whether or not the part was ordered.
                        If PullHandleOutput <> "" And PullHandleOutput <> "N/A" Then
                            OneMultilevelBOM.Instructions.Add(New TormeVex.MultilevelBomInstruction(StileDescriptionmisc & " Pull Handle", PullHandleOutput))
                            If hwMagicMultilevelPart IsNot Nothing Then hwMagicMultilevelPart.Instructions.Add(New TormeVex.MultilevelBomInstruction("Pull Handle", PullHandleOutput))
                        End If
                        If HardwareOutput <> "" And HardwareOutput <> "N/A" Then
                            OneMultilevelBOM.Instructions.Add(New TormeVex.MultilevelBomInstruction(StileDescriptionmisc & " Hardware", HardwareOutput))
                            If hwMagicMultilevelPart IsNot Nothing Then hwMagicMultilevelPart.Instructions.Add(New TormeVex.MultilevelBomInstruction("Hardware", HardwareOutput))
                        End If

                    Next
                End If
            End If
        Next

        ' Strikes, jamb pivot locations and frame door strikes are written only when a Frame
        ' assembly exists.
        If qgFrame IsNot Nothing Then

            'Head and sill strikes for the stile locks
            If StileLockPanels > 0 Then

                ' The decimal and fractional lists are built side by side, one entry per locked
                ' stile, and then written as four Frame instructions.
                Dim HeadStrikeLocations As String = ""
                Dim HeadStrikeLocationsFractional As String = ""
                Dim SillStrikeLocations As String = ""
                Dim SillStrikeLocationsFractional As String = ""

                ' One head strike and one sill strike per stile-lock panel. "Prep" colors skip the
                ' part but still record the location.
                For iCount = 0 To (StileLockPanels - 1)

                    'Determine the head strike location
                    Dim HeadStrikeLocation As Single = 0
                    ' The head strike sits 1.0625 left of the traveler and is never below 0.
                    ' Example: 41.5 gives 40.4375, written as 40 7/16". A missing entry gives 0.
                    If FrameTraveler.Count >= (iCount + 1) Then HeadStrikeLocation = FrameTraveler(iCount) - 1.0625
                    If HeadStrikeLocation < 0 Then HeadStrikeLocation = 0

                    ' The head location is rounded to 1/64 and turned into fraction text, and an
                    ' inch mark is appended.
                    Dim HeadStrikeFractional As String = CommonConstants.Num2Frac(SharedLibrary.MathHelpers.Round(HeadStrikeLocation, 0.015625, TormeVex.GeneralMath.RoundDirection.Nearest)) & """"

                    If Not basHeadStrikeColor.Contains("Prep") Then
                        PartColor = Hardware_FoldingDoor_GetStileStrikePartID(basHeadStrikeColor)
                        PartNumberLong = "Strike Plate Stile Lock " & basHeadStrikeColor & " (Head)"

                        ' The head strike goes on the Frame with only a Location instruction and
                        ' no Applied To entry.
                        OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Location", HeadStrikeLocation))

                        CreatePartByLookup(qgFrame, "Hardware", "BHDFD", PartColor, PartNumberLong, 1, basHeadStrikeColor, "Strike Plate Stile Lock Head", basUnitSequence, OutputInstructionList, Nothing)

                    End If

                    If HeadStrikeLocations <> "" Then HeadStrikeLocations = HeadStrikeLocations & ", "
                    ' Example: travelers 41.5 and 78.5 give head locations "40.4375, 77.4375" and
                    ' sill locations "41.5, 78.5".
                    HeadStrikeLocations = HeadStrikeLocations & HeadStrikeLocation

                    If HeadStrikeLocationsFractional <> "" Then HeadStrikeLocationsFractional = HeadStrikeLocationsFractional & ", "
                    HeadStrikeLocationsFractional = HeadStrikeLocationsFractional & HeadStrikeFractional

                    'Determine the sill strike location
                    Dim SillStrikeLocation As Single = 0
                    ' The sill strike uses the traveler value unchanged, with no offset and no
                    ' clamp at 0.
                    If FrameTraveler.Count >= (iCount + 1) Then SillStrikeLocation = FrameTraveler(iCount)

                    Dim SillStrikeFractional As String = CommonConstants.Num2Frac(SharedLibrary.MathHelpers.Round(SillStrikeLocation, 0.015625, TormeVex.GeneralMath.RoundDirection.Nearest)) & """"

                    If Not basSillStrikeColor.Contains("Prep") Then
                        PartColor = Hardware_FoldingDoor_GetStileStrikePartID(basSillStrikeColor)
                        PartNumberLong = "Strike Plate Stile Lock " & basSillStrikeColor & " (Sill)"
                        ' With a recessed sill and an accessory pack, sill strikes ship loose in
                        ' the accessory pack. Otherwise they go on the frame under the Sill
                        ' assembly.
                        If Not qgAccessory Is Nothing AndAlso SillProfile.Contains("Recessed") Then
                            OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Applied To", "Sill"))

                            OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Location", SillStrikeLocation))
                            CreatePartByLookup(qgAccessory, "Hardware", "BHDFD", PartColor, PartNumberLong, 1, basSillStrikeColor, "Strike Plate Stile Lock Sill", basUnitSequence, OutputInstructionList, Nothing)

                        Else
                            OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Parent Assembly", "Sill"))

                            OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Location", SillStrikeLocation))
                            CreatePartByLookup(qgFrame, "Hardware", "BHDFD", PartColor, PartNumberLong, 1, basSillStrikeColor, "Strike Plate Stile Lock Sill", basUnitSequence, OutputInstructionList, Nothing)

                        End If

                    End If

                    If SillStrikeLocations <> "" Then SillStrikeLocations = SillStrikeLocations & ", "
                    SillStrikeLocations = SillStrikeLocations & SillStrikeLocation

                    If SillStrikeLocationsFractional <> "" Then SillStrikeLocationsFractional = SillStrikeLocationsFractional & ", "
                    SillStrikeLocationsFractional = SillStrikeLocationsFractional & SillStrikeFractional

                Next

                ' Locations are joined with ", " in traveler order, which is panel order then left
                ' stile before right.
                qgFrame.Instructions.Add(New TormeVex.MultilevelBomInstruction("Head Strike Locations", HeadStrikeLocations))

                qgFrame.Instructions.Add(New TormeVex.MultilevelBomInstruction("Head Strike Locations (Fractional Inches)", HeadStrikeLocationsFractional))

                qgFrame.Instructions.Add(New TormeVex.MultilevelBomInstruction("Sill Strike Locations", SillStrikeLocations))

                qgFrame.Instructions.Add(New TormeVex.MultilevelBomInstruction("Sill Strike Locations (Fractional Inches)", SillStrikeLocationsFractional))

            End If

            'Pivots at the jambs
            Dim LeftJambPivotLocation1 As String = "N/A"
            ' All four jamb locations start as "N/A" and stay so unless at least one pivot set was
            ' counted.
            Dim LeftJambPivotLocation2 As String = "N/A"
            Dim RightJambPivotLocation1 As String = "N/A"
            Dim RightJambPivotLocation2 As String = "N/A"

            ' Only the presence of pivot sets matters here; their number does not change the
            ' locations.
            If PivotSets > 0 Then
                Dim shStileBottom As String = "N/A"
                Dim shStileBottom2 As String = "N/A"

                ' Jamb pivot heights use the same height bands as the hinges. Example: 96 gives 38
                ' and 68.171875. Below 80 the value is H / 2 + 5.09375.
                Select Case PanelHeight
                    Case Is < 80.0
                        shStileBottom = PanelHeight / 2 + 5.09375
                    Case Is < 84
                        shStileBottom = 45.078125
                    Case Is < 87
                        shStileBottom = 47.078125
                    Case Is < 93
                        shStileBottom = 36
                        shStileBottom2 = 64.171875
                    Case Is < 99
                        shStileBottom = 38
                        shStileBottom2 = 68.171875
                    Case Is < 105
                        shStileBottom = 40
                        shStileBottom2 = 72.171875
                    Case Is < 111
                        shStileBottom = 42
                        shStileBottom2 = 76.171875
                    Case Is < 117
                        shStileBottom = 44
                        shStileBottom2 = 80.171875
                    Case Is <= 120
                        shStileBottom = 46
                        shStileBottom2 = 84.171875
                    Case Else
                        shStileBottom = "Out of Lookup Range"
                        shStileBottom2 = "Out of Lookup Range"
                End Select

                'Determine details for left or right pivots
                If NumLeftDivisions > 0 Then
                    ' Both jambs get the same heights whenever their side has panels, since all
                    ' panels share one PanelHeight.
                    LeftJambPivotLocation1 = shStileBottom
                    ' shStileBottom2 stays "N/A" below 87, so only the first jamb pivot location
                    ' is written for those heights.
                    LeftJambPivotLocation2 = shStileBottom2

                End If
                If NumRightDivisions > 0 Then
                    RightJambPivotLocation1 = shStileBottom
                    RightJambPivotLocation2 = shStileBottom2
                End If

            End If

            ' The jamb locations follow the decimal-then-fraction pattern of the stile hinge
            ' locations and are written only when not "N/A".
            If LeftJambPivotLocation1 <> "" And LeftJambPivotLocation1 <> "N/A" Then
                qgFrame.Instructions.Add(New TormeVex.MultilevelBomInstruction("Left Jamb Pivot(1) Location", LeftJambPivotLocation1))
                If IsNumeric(LeftJambPivotLocation1) Then LeftJambPivotLocation1 = TormeVex.GeneralMath.ConvertDecimalToFraction(LeftJambPivotLocation1, 0.015625, TormeVex.GeneralMath.RoundDirection.Nearest) & """"
                qgFrame.Instructions.Add(New TormeVex.MultilevelBomInstruction("Left Jamb Pivot(1) Location (Fractional Inches)", LeftJambPivotLocation1))
            End If
            If LeftJambPivotLocation2 <> "" And LeftJambPivotLocation2 <> "N/A" Then
                qgFrame.Instructions.Add(New TormeVex.MultilevelBomInstruction("Left Jamb Pivot(2) Location", LeftJambPivotLocation2))
                If IsNumeric(LeftJambPivotLocation2) Then LeftJambPivotLocation2 = TormeVex.GeneralMath.ConvertDecimalToFraction(LeftJambPivotLocation2, 0.015625, TormeVex.GeneralMath.RoundDirection.Nearest) & """"
                qgFrame.Instructions.Add(New TormeVex.MultilevelBomInstruction("Left Jamb Pivot(2) Location (Fractional Inches)", LeftJambPivotLocation2))
            End If
            If RightJambPivotLocation1 <> "" And RightJambPivotLocation1 <> "N/A" Then
                qgFrame.Instructions.Add(New TormeVex.MultilevelBomInstruction("Right Jamb Pivot(1) Location", RightJambPivotLocation1))
                If IsNumeric(RightJambPivotLocation1) Then RightJambPivotLocation1 = TormeVex.GeneralMath.ConvertDecimalToFraction(RightJambPivotLocation1, 0.015625, TormeVex.GeneralMath.RoundDirection.Nearest) & """"
                qgFrame.Instructions.Add(New TormeVex.MultilevelBomInstruction("Right Jamb Pivot(1) Location (Fractional Inches)", RightJambPivotLocation1))
            End If
            If RightJambPivotLocation2 <> "" And RightJambPivotLocation2 <> "N/A" Then
                qgFrame.Instructions.Add(New TormeVex.MultilevelBomInstruction("Right Jamb Pivot(2) Location", RightJambPivotLocation2))
                If IsNumeric(RightJambPivotLocation2) Then RightJambPivotLocation2 = TormeVex.GeneralMath.ConvertDecimalToFraction(RightJambPivotLocation2, 0.015625, TormeVex.GeneralMath.RoundDirection.Nearest) & """"
                qgFrame.Instructions.Add(New TormeVex.MultilevelBomInstruction("Right Jamb Pivot(2) Location (Fractional Inches)", RightJambPivotLocation2))
            End If

            ' Bottom Pivot Filler Block only needed for Weep Sill
            If PivotSets > 0 AndAlso SillProfile = "Weep Sill" Then
                ' One filler block per pivot set is ordered, placed under the Sill assembly of the
                ' Frame.
                QtySet = PivotSets
                OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Parent Assembly", "Sill"))

                CreatePartByLookup(qgFrame, "Hardware", "BHDFD", "5149440", "Bottom Pivot Filler Block", QtySet, "", "Bottom Pivot Filler Block", basUnitSequence, OutputInstructionList, Nothing)
            End If

            'Door strikes on the frame when there is no astragal
            If qgAstragal Is Nothing Then
                ' "Multi" also matches Multi-Point Lock, so a multi-point door gets this universal
                ' strike as well as the two tongue strikes below. Without an astragal the strikes
                ' go on the frame with a clear cover.
                If (basDoorHardware.Contains("Multi") Or basDoorHardware.Contains("Single")) And basDoorStrikeColor <> "" Then
                    ' The part name also carries the strike color, as does the color argument.
                    Select Case basDoorStrikeColor
                        Case "Bright Brass"
                            PartColor = "5123640"
                        Case "Rustic Umber"
                            PartColor = "5131000"
                        Case "Stainless Steel"
                            PartColor = "5123350"
                        Case "Oil Rubbed"
                            PartColor = "5123180"
                        Case "Smoky Gray"
                            PartColor = "5152170"
                        Case "Matte Black"
                            PartColor = "5153170"
                        Case "Antique Brass"
                            PartColor = "5149450"
                    End Select
                    PartNumberLong = "Strike Center Universal " & basDoorStrikeColor


                    ' These frame strike calls pass no instruction list, so they carry no Applied
                    ' To or Location entries.
                    CreatePartByLookup(qgFrame, "Hardware", "BHDDR", PartColor, PartNumberLong, 1, basDoorStrikeColor, "Strike", basUnitSequence, Nothing, Nothing)

                    ' The clear cover is ordered once whenever the universal strike is ordered on
                    ' the frame.
                    CreatePartByLookup(qgFrame, "Hardware", "BHDFD", "5160090", "Strike Plate Cover Clear Folding Door", 1, "", "Strike Plate Cover", basUnitSequence, Nothing, Nothing)
                End If
                If basDoorHardware.Contains("Multi") And basDoorStrikeColor <> "" Then
                    Select Case basDoorStrikeColor
                        Case "Bright Brass"
                            PartColor = "5072230"
                        Case "Rustic Umber"
                            PartColor = "5131020"
                        Case "Stainless Steel"
                            PartColor = "5085310"
                        Case "Oil Rubbed"
                            PartColor = "5084810"
                        Case "Smoky Gray"
                            PartColor = "5152340"
                        Case "Matte Black"
                            PartColor = "5153070"
                        Case "Antique Brass"
                            PartColor = "5149290"
                    End Select

                    PartNumberLong = "Strike 3 Point Tounge " & basDoorStrikeColor

                    ' Two tongue strikes are ordered per unit.
                    CreatePartByLookup(qgFrame, "Hardware", "BHDFD", PartColor, PartNumberLong, 2, basDoorStrikeColor, "Strike", basUnitSequence, Nothing, Nothing)
                End If

                ' With a blank Door Hardware answer no jamb gets door prep. When both sides have
                ' divisions, no jamb part matches either.
                If Not basDoorHardware = "" Then
                    For Each hwTempItem As TormeVex.MultilevelBomPart In qgFrame.Parts
                        ' Door prep goes on the jamb of a side that has no panels: the left jamb
                        ' when there are no left divisions, the right jamb when there are no right
                        ' divisions.
                        If (NumLeftDivisions = 0 And (hwTempItem.Description = "Frame Left Side Jamb" Or hwTempItem.Description = "Left Side Extrusion")) _
                        Or (NumRightDivisions = 0 And (hwTempItem.Description = "Frame Right Side Jamb" Or hwTempItem.Description = "Right Side Extrusion")) Then

                            If Not basDoorHardware = "" Then
                                hwTempItem.Instructions.Add(New TormeVex.MultilevelBomInstruction("Hardware", basDoorHardware))
                            End If

                            'Custom Prep
                            CreatePartInstructionsFromCustomQuestionList(hwTempItem, basCustomQuestionList7)

                            'Boring
                            If Not basBoring = "" Then
                                hwTempItem.Instructions.Add(New TormeVex.MultilevelBomInstruction("Boring", basBoring))
                            End If
                            CreatePartInstructionsFromCustomQuestionList(hwTempItem, basCustomQuestionList6)

                            'Mortise
                            If Not basMortise = "" Then
                                hwTempItem.Instructions.Add(New TormeVex.MultilevelBomInstruction("Mortise", basMortise))
                            End If
                            CreatePartInstructionsFromCustomQuestionList(hwTempItem, basCustomQuestionList3)

                            If Not basStrikePrep = "" Then
                                hwTempItem.Instructions.Add(New TormeVex.MultilevelBomInstruction("Strike Prep", basStrikePrep))
                            End If

                        End If
                    Next
                End If

            End If 'Astragal Hardware
        End If

        ' This astragal step sits outside the Frame check, so it runs even when the bill has no
        ' Frame.
        If Not qgAstragal Is Nothing Then

            ' With an astragal, the strikes go on the astragal and no clear cover is ordered.
            If (basDoorHardware.Contains("Multi") Or basDoorHardware.Contains("Single")) And basDoorStrikeColor <> "" Then
                Select Case basDoorStrikeColor
                    Case "Bright Brass"
                        PartColor = "5123640"
                    Case "Rustic Umber"
                        PartColor = "5131000"
                    Case "Stainless Steel"
                        PartColor = "5123350"
                    Case "Oil Rubbed"
                        PartColor = "5123180"
                    Case "Smoky Gray"
                        PartColor = "5152170"
                    Case "Matte Black"
                        PartColor = "5153170"
                    Case "Antique Brass"
                        PartColor = "5149450"
                End Select
                PartNumberLong = "Strike Center Universal " & basDoorStrikeColor


                CreatePartByLookup(qgAstragal, "Hardware", "BHDDR", PartColor, PartNumberLong, 1, basDoorStrikeColor, "Strike", basUnitSequence, Nothing, Nothing)

            End If
            If basDoorHardware.Contains("Multi") And basDoorStrikeColor <> "" Then
                Select Case basDoorStrikeColor
                    Case "Bright Brass"
                        PartColor = "5072230"
                    Case "Rustic Umber"
                        PartColor = "5131020"
                    Case "Stainless Steel"
                        PartColor = "5085310"
                    Case "Oil Rubbed"
                        PartColor = "5084810"
                    Case "Smoky Gray"
                        PartColor = "5152340"
                    Case "Matte Black"
                        PartColor = "5153070"
                    Case "Antique Brass"
                        PartColor = "5149290"
                End Select

                PartNumberLong = "Strike 3 Point Tounge " & basDoorStrikeColor
                CreatePartByLookup(qgAstragal, "Hardware", "BHDDR", PartColor, PartNumberLong, 2, basDoorStrikeColor, "Strike", basUnitSequence, Nothing, Nothing)

            End If

            ' Only the first part whose description starts with "Astragal Extension" gets the
            ' prep; Exit For stops the search there.
            For Each hwTempItem As TormeVex.MultilevelBomPart In qgAstragal.Parts
                If hwTempItem.Description.StartsWith("Astragal Extension") Then

                    If Not basDoorHardware = "" Then
                        ' The prep follows the jamb order: hardware, custom prep, boring, custom
                        ' bore, mortise, custom mortise, strike prep.
                        hwTempItem.Instructions.Add(New TormeVex.MultilevelBomInstruction("Hardware", basDoorHardware))
                    End If

                    'Custom Prep
                    CreatePartInstructionsFromCustomQuestionList(hwTempItem, basCustomQuestionList7)

                    'Boring
                    If Not basBoring = "" Then
                        hwTempItem.Instructions.Add(New TormeVex.MultilevelBomInstruction("Boring", basBoring))
                    End If
                    CreatePartInstructionsFromCustomQuestionList(hwTempItem, basCustomQuestionList6)

                    'Mortise
                    If Not basMortise = "" Then
                        hwTempItem.Instructions.Add(New TormeVex.MultilevelBomInstruction("Mortise", basMortise))
                    End If
                    CreatePartInstructionsFromCustomQuestionList(hwTempItem, basCustomQuestionList3)

                    If Not basStrikePrep = "" Then
                        hwTempItem.Instructions.Add(New TormeVex.MultilevelBomInstruction("Strike Prep", basStrikePrep))
                    End If
                    Exit For

                End If
            Next

        End If ' Astragal Hardware

        ' Accessory Pack - screws, caps, story boards and tools
        If Not qgAccessory Is Nothing Then

            ' Head track screws
            QtySet = Math.Floor(SourceWindow.Width / 12) + 6 + NumberOfPanels

            ' The head track screw count computed above is one screw per full 12 of width, plus 6,
            ' plus one per panel. Example: width 144 with 4 panels gives 12 + 6 + 4 = 22.
            OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Applied To", "Head Track"))

            ' Each loose fastener names its place and the Frame assembly, so the pack says where
            ' each screw goes.
            OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Applied To (Assembly Name)", "Frame"))
            CreatePartByLookup(qgAccessory, "Fastener", "BFS", "5152660", "Screw 1/4X6 SPAX HCR POW", QtySet, "", "Head Track Screw", basUnitSequence, OutputInstructionList, Nothing)

            ' Side jamb screws
            If SillProfile = "Weep Sill" Then
                ' Same gap rule as the spacers, per jamb: gaps of 24 or less, plus one. Example:
                ' height 96 with a weep sill gives 84.3125 / 24 = 3.51, so 3 + 2 = 5 per jamb.
                QtySet = ((SourceWindow.Height - 5.6875 - 6) / 24)
            Else
                ' Example without a weep sill: height 96 gives 86.21875 / 24 = 3.59, so 3 + 2 = 5
                ' per jamb and 10 in all.
                QtySet = ((SourceWindow.Height - 3.78125 - 6) / 24)
            End If

            ' An exact multiple drops one gap. Example: a quotient of exactly 4 gives 3 + 2 = 5.
            If QtySet = Math.Floor(QtySet) Then
                QtySet = QtySet - 1
            Else
                QtySet = Math.Floor(QtySet)
            End If
            ' Doubled for the two side jambs; the example above gives 10.
            QtySet = (QtySet + 2) * 2

            OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Applied To", "Side Jamb"))

            OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Applied To (Assembly Name)", "Frame"))
            CreatePartByLookup(qgAccessory, "Fastener", "BFS", "5142900", "Screw 10x3 PPHSMS, GALV", QtySet, "", "Side Jamb Screw", basUnitSequence, OutputInstructionList, Nothing)

            ' Side jamb screw caps
            If basSeries = "Heritage Series" And basExteriorFrameFinish = "Unfinished" Then
                ' Example: this series with Change Species set to both faces uses the chosen
                ' species followed by " Wood Plug". Any other Change Species answer gives "Pine
                ' Wood Plug".
                PartNumberLong = basFrameShimForestCertified & " Wood Plug"

                OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Applied To", "Side Jamb"))
                OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Applied To (Assembly Name)", "Frame"))
                ' Screw caps match the side jamb screw count. For this series with unfinished
                ' exterior, wood plugs in the shim species replace the standard caps.
                CreatePartByLookup(qgAccessory, "", "", "Wood Plug", PartNumberLong, QtySet, "", "Side Jamb Screw Cap", basUnitSequence, OutputInstructionList, Nothing)

            Else

                OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Applied To", "Side Jamb"))

                OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Applied To (Assembly Name)", "Frame"))
                ' Other series or finishes take a fixed screw cap part, in the same count as the
                ' side jamb screws.
                CreatePartByLookup(qgAccessory, "Hardware", "BHDLS", "5137490", "JJ Screw Cap", QtySet, "", "Side Jamb Screw Cap", basUnitSequence, OutputInstructionList, Nothing)
            End If

            If SillProfile = "Weep Sill" Then
                ' Threshold screws use gaps of 12 or less over Width - 8.125, plus one. Example:
                ' width 144 gives 11.32, so 11 + 2 = 13.
                QtySet = ((SourceWindow.Width - 2.125 - 6) / 12)
                If QtySet = Math.Floor(QtySet) Then
                    QtySet = QtySet - 1
                Else
                    QtySet = Math.Floor(QtySet)
                End If
                QtySet = QtySet + 2

                OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Applied To", "Threshold"))


                OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Applied To (Assembly Name)", "Frame"))
                CreatePartByLookup(qgAccessory, "Fastener", "BFS", "5090280", "Screw 9X3 PFHSMS, SS", QtySet, "", "Threshold Screw", basUnitSequence, OutputInstructionList, Nothing)
            End If

            ' A blank or "Prep" sill strike color skips these screws.
            If StileLockPanels > 0 And Not (basSillStrikeColor = "" Or basSillStrikeColor.Contains("Prep")) Then
                ' Two sill strike screws per stile-lock panel. The screw finish follows the sill
                ' strike color, and colors not listed get stainless.
                QtySet = StileLockPanels * 2
                Select Case basSillStrikeColor
                    Case "Bright Brass"
                        PartColor = "5035100"
                        PartNumberLong = "Screw 9X3 PFHSMS, BB"

                    Case "Matte Black"
                        PartColor = "5098750"
                        PartNumberLong = "Screw 9X3 PFHSMS, ZYEL ORBH"

                    Case Else
                        PartColor = "5090280"
                        PartNumberLong = "Screw 9X3 PFHSMS, SS"
                End Select
                ' The color is appended in brackets. Example: "Screw 9X3 PFHSMS, BB (Bright
                ' Brass)".
                PartNumberLong = PartNumberLong & " (" & basSillStrikeColor & ")"
                OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Applied To", "Sill Strike"))

                OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Applied To (Assembly Name)", "Frame"))
                CreatePartByLookup(qgAccessory, "Fastener", "BFS", PartColor, PartNumberLong, QtySet, "", "Sill Strike Screw", basUnitSequence, OutputInstructionList, Nothing)
            End If
            ' Example: two pivot sets at height 90 give JambPivots 4, so 8 screws and 4 pins.
            If JambPivots > 0 And qgAstragalHardwarePresent Then
                ' Two screws per jamb pivot and one pin per jamb pivot. JambPivots is 1 or 2 per
                ' pivot set depending on height.
                QtySet = JambPivots * 2
                ' The finish follows the hinge color, and unlisted colors take the stainless
                ' screw.
                Select Case basHingeColor
                    Case "Bright Brass"
                        PartColor = "5035100"
                        PartNumberLong = "Screw 9X3 PFHSMS, BB"

                    Case "Matte Black"
                        PartColor = "5097720"
                        PartNumberLong = "Screw 9X3 PFHSMS, ZYEL BKH"

                    Case Else
                        PartColor = "5090280"
                        PartNumberLong = "Screw 9X3 PFHSMS, SS"
                End Select
                PartNumberLong = PartNumberLong & " (" & basHingeColor & ")"
                OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Applied To", "Jamb Pivot"))
                CreatePartByLookup(qgAccessory, "Fastener", "BFS", PartColor, PartNumberLong, QtySet, "", "Jamb Pivot Screw", basUnitSequence, OutputInstructionList, Nothing)

                PartNumberLong = "Jamb Pivot Pin (" & basHingeColor & ")"
                OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Applied To", "Jamb Pivot"))

                CreatePartByLookup(qgAccessory, "", "", "Jamb Pivot Pin", PartNumberLong, JambPivots, "", "Jamb Pivot Pin", basUnitSequence, OutputInstructionList, Nothing)
            End If

            ' Example: 2 pivot sets give 4 sill pivot screws.
            If PivotSets > 0 And qgAstragalHardwarePresent Then
                ' Two sill pivot screws per pivot set, always in the same finish.
                QtySet = PivotSets * 2
                OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Applied To", "Bottom Anchor"))
                CreatePartByLookup(qgAccessory, "Fastener", "BFS", "5098750", "Screw 9X3 PFHSMS, ZYEL ORBH", QtySet, "", "Sill Pivot Screw", basUnitSequence, OutputInstructionList, Nothing)
            End If

            If basFrameAssembly = "Frame Knocked Down" Then 'Frame Knocked Down
                QtySet = 0
                ' Recessed sills take 10 corner screws and weep sills 20; any other sill adds
                ' none.
                If SillProfile.Contains("Recessed") Then
                    QtySet = 10
                ElseIf SillProfile = "Weep Sill" Then
                    QtySet = 20
                End If

                If QtySet > 0 Then
                    OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Applied To", "Frame-Sill Corner"))

                    OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Applied To (Assembly Name)", "Frame"))
                    CreatePartByLookup(qgAccessory, "Fastener", "BFS", "5025030", "Screw 8X3 PFHWS, Z", QtySet, "", "Frame-Sill Corner Screw", basUnitSequence, OutputInstructionList, Nothing)
                End If

            End If

            ' Knocked-down frames of the two series checked here get two corner key screws.
            If basFrameAssembly = "Frame Knocked Down" And (basSeries = "Ultra Series" Or basSeries = "VistaLuxe Collection") Then
                QtySet = 2
                OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Applied To", "Corner Key"))
                OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Applied To (Assembly Name)", "Frame"))
                CreatePartByLookup(qgAccessory, "Fastener", "BFS", "5094240", "Screw 7X5/8PFHSMS SS, Self Seal", QtySet, "", "Corner Key Screw", basUnitSequence, OutputInstructionList, Nothing)
            End If

            ' Hinge screws are ordered when any counted hinge hardware exists and the kit is
            ' present.
            If (IndividualHinges > 0 Or PivotSets > 0 Or IntermediateHangerSets > 0 Or BottomPivotGuides > 0 Or EndHangerSets > 0) And qgAstragalHardwarePresent Then
                'Screws
                QtySet = IndividualHinges * 2
                QtySet = QtySet + (PivotSets * 4)
                QtySet = QtySet + (IntermediateHangerSets * 4)
                QtySet = QtySet + (BottomPivotGuides * 2)
                QtySet = QtySet + (EndHangerSets * 2)
                ' Example: 6 hinges, 2 pivot sets, 1 intermediate hanger, 1 guide and 2 end
                ' hangers give 12 + 8 + 4 + 2 + 4 = 30. Adding floor(30 / 4) = 7 gives 37.
                QtySet = QtySet + Math.Floor(QtySet / 4)

                Select Case basHingeColor
                    Case "Bright Brass"
                        PartColor = "5034920"
                        PartNumberLong = "Screw 9X2 PFHSMS, BB"

                    Case "Matte Black"
                        PartColor = "5098950"
                        PartNumberLong = "Screw 9X2 PFHSMS, ZYEL BKH"

                    Case "Satin Nickel"
                        PartColor = "5113690"
                        PartNumberLong = "Screw 9X2 PFHSMS, AN"

                    Case Else
                        PartColor = "5094230"
                        PartNumberLong = "Screw 9X2 PFHSMS, SS"
                End Select

                PartNumberLong = PartNumberLong & " (" & basHingeColor & ")"
                OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Applied To", "Hinge"))

                CreatePartByLookup(qgAccessory, "Fastener", "BFS", PartColor, PartNumberLong, QtySet, "", "Hinge Screw", basUnitSequence, OutputInstructionList, Nothing)

                Select Case basHingeColor
                    Case "Bright Brass"
                        PartColor = "5006530"
                        PartNumberLong = "Screw 9X3/4 PFHSMS, BB"

                    Case "Matte Black"
                        PartColor = "5099240"
                        PartNumberLong = "Screw 9X3/4 PFHSMS, ZYEL BKH"

                    Case "Satin Nickel"
                        PartColor = "5113720"
                        PartNumberLong = "Screw 9X3/4 PFHSMS, AN"

                    Case Else
                        PartColor = "5041410"
                        PartNumberLong = "Screw 9X3/4 PFHSMS, SS"
                End Select

                PartNumberLong = PartNumberLong & " (" & basHingeColor & ")"
                OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Applied To", "Hinge"))

                ' The second screw size is ordered in the same quantity as the first.
                CreatePartByLookup(qgAccessory, "Fastener", "BFS", PartColor, PartNumberLong, QtySet, "", "Hinge Screw", basUnitSequence, OutputInstructionList, Nothing)
            End If


            ' Sash installation screws need stationary panels and a knocked-down or set-up frame.
            If basStationaryPanels = "Yes" And (basFrameAssembly = "Frame Knocked Down" Or basFrameAssembly = "Frame Setup") Then 'Frame Knocked Down/ Frame Setup
                ' Sash installation screws use gaps of 10 or less over PanelHeight - 12, plus one.
                ' Example: 80 gives 6.8, so 6 + 2 = 8.
                QtySet = (PanelHeight - 12) / 10
                ' Example for an exact multiple: height 82 gives 7, reduced to 6, so 6 + 2 = 8.
                If QtySet = Math.Floor(QtySet) Then
                    QtySet = QtySet - 1
                Else
                    QtySet = Math.Floor(QtySet)
                End If

                QtySet = QtySet + 2

                OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Applied To", "Sash-Frame"))

                OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Applied To (Assembly Name)", "Frame"))
                CreatePartByLookup(qgAccessory, "Fastener", "BFS", "5014060", "Screw 8X2-1/4 PFHWS ZYEL", QtySet, "", "Sash Installation Screw", basUnitSequence, OutputInstructionList, Nothing)
            End If

            ' Example: 80 gives 80.640625 for the long story board and 78.765625 for the short
            ' one.
            If basStationaryPanels <> "Yes" Then

                'Stationary panels do not get, or need, story boards
                Dim StoryBoardLength As Single = PanelHeight + 0.640625
                ' The rounded fraction appears only in the part name; the Length instruction gets
                ' the unrounded Single.
                Dim ShopNote As String = CommonConstants.Num2Frac(SharedLibrary.MathHelpers.Round(StoryBoardLength, 0.015625, TormeVex.GeneralMath.RoundDirection.Nearest)) & """"
                PartNumberLong = ShopNote & " Story Board (Long)"

                OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Length", StoryBoardLength))
                OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Applied To (Assembly Name)", "Frame"))
                CreatePartByLookup(qgAccessory, "", "", "Story Board", PartNumberLong, 1, "", "Story Board", basUnitSequence, OutputInstructionList, Nothing)

                ' The short board is always 1.875 shorter than the long one.
                StoryBoardLength = StoryBoardLength - 1.875
                ShopNote = CommonConstants.Num2Frac(SharedLibrary.MathHelpers.Round(StoryBoardLength, 0.015625, TormeVex.GeneralMath.RoundDirection.Nearest)) & """"
                PartNumberLong = ShopNote & " Story Board (Short)"

                OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Length", StoryBoardLength))
                OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Applied To (Assembly Name)", "Frame"))
                CreatePartByLookup(qgAccessory, "", "", "Story Board", PartNumberLong, 1, "", "Story Board", basUnitSequence, OutputInstructionList, Nothing)

            End If
            ' This needs the stile lock answer to equal "Flush Bolts" exactly, unlike the Contains
            ' checks in the panel loop, and it passes no instruction list.
            If basStileLocks = "Flush Bolts" And qgAstragalHardwarePresent AndAlso (PanelHeight > 108 And basTopFlushBolts <> "39 3/8""" Or PanelHeight > 96) Then
                CreatePartByLookup(qgAccessory, "Hardware", "", "5156920", "Flush Bolt Extension Handle", 1, "", "Flush Bolt Extension Handle", basUnitSequence, Nothing, Nothing)
            End If

            ' Allen wrenches are added only when the hardware kit is included and the panels are
            ' not stationary.
            If basStationaryPanels <> "Yes" And qgAstragalHardwarePresent Then
                PartNumberLong = "Folding Door Allen Wrench (Large)"
                ' Both wrench sizes are ordered once per unit, not per panel.
                CreatePartByLookup(qgAccessory, "", "", "Allen Wrench", PartNumberLong, 1, "", "Allen Wrench", basUnitSequence, Nothing, Nothing)

                PartNumberLong = "Folding Door Allen Wrench (Small)"
                CreatePartByLookup(qgAccessory, "", "", "Allen Wrench", PartNumberLong, 1, "", "Allen Wrench", basUnitSequence, Nothing, Nothing)
            End If

            'Install Instructions
            PartNumberLong = "Folding Door Install Instructions"
            OutputInstructionList.Add(New TormeVex.MultilevelBomInstruction("Applied To (Assembly Name)", "Frame"))
            CreatePartByLookup(qgAccessory, "", "", "Install Instructions", PartNumberLong, 1, "", "Install Instructions", basUnitSequence, OutputInstructionList, Nothing)
        End If


    End Sub

End Class
