' Builds the hardware and accessory bill of materials for one multi-slide door unit, or for a
' corner section of one, and adds every part through CreatePartByLookup into BOMs found inside the
' given multilevel BOM. It first reads counts from the question answers: panels per side, total
' panels, tracks and pocket panels. It also reads the hinging string, which holds one letter per
' panel, and from it picks ILPanel, the panel that gets the active handle, and IRPanel, its dummy
' partner. It then walks each BOM named "Panel n", adding rollers, plugs, handles, locks, stops
' and a bore note on a stile part. After that it adds strikes to the frame and astragal BOMs, and
' screws, foam, bumpers and followers to the accessory pack. Most calls share one instruction list
' that only grows as the method runs.
#If Not VSA_MAKE_DLL Then
Imports TormeVex
#End If

Partial Public Class BillOfMaterials_Hardware_Misc
    Inherits VSAPKLibrary

#Region "Hardware Unique Part Functions Multi-Slide Custom"
    ''' <summary>
    ''' Expects oMLB to hold panel BOMs named "Panel 1", "Panel 2" and so on, plus "Frame",
    ''' "Accessory Pack" and "Astragal" children. Each of those three named BOMs is tested for
    ''' Nothing before a part is added to it. Corner sections, detected by CC_IsCornerSection, get
    ''' only rollers, rail plugs and an optional travel bag. Every other hardware branch below is
    ''' guarded by MSDoor.
    ''' </summary>
    Private Sub Hardware_MultiSlide(ByVal SourceWindow As Window, ByVal oMLB As MultilevelBom)
        'get placement of left or right stiles differently.
        'place bumper at bottom of left/right pocket.

        Dim MSDoor As Boolean = Not CC_IsCornerSection(SourceWindow)

        ' The side panel counts come from custom values and are converted with CInt, so a
        ' fractional value is rounded, with halves going to the even integer. They decide which
        ' panels hold the handles and how many foam head blocks are needed.
        Dim NumLPanels As Integer = CInt(CustomValue("ReturnMultiSlideDoor_NumberOfLeftPanels", SourceWindow.ParentCommon, SourceWindow))
        Dim NumRPanels As Integer = CInt(CustomValue("ReturnMultiSlideDoor_NumberOfRightPanels", SourceWindow.ParentCommon, SourceWindow))
        ' NumTotalPanels stays 0 when there is no parent windowset or the layout has no "Number of
        ' Panels Wide" question. Every "last panel" test below compares against it, so with 0 no
        ' numbered panel counts as the last one.
        Dim NumTotalPanels As Integer = 0
        If Not SourceWindow.ParentWindowset Is Nothing Then
            If Not SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
                ' The float answer is rounded by CInt, with halves going to even, so 4.5 gives 4
                ' and 5.5 gives 6.
                NumTotalPanels = CInt(SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue)
            End If
        End If

        'Calculate total number of tracks.
        Dim NumTracks As Integer = 0
        ' The track answer is read as text and converted only when IsNumeric accepts it. A blank
        ' or non-numeric answer leaves NumTracks at 0, which makes the foam head block loop run
        ' zero times and zeroes the frame assembly, sill and head/side screw-pack quantities.
        Dim NumTracksFromElevation As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Total Number of Tracks", False, "")
        If IsNumeric(NumTracksFromElevation) Then NumTracks = CInt(NumTracksFromElevation)

        'Calculate number of pocket panels.
        Dim PocketQ_Value As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Pocket", True, "")
        ' Only the three listed pocket answers count. "No Pocket(s)" or any other text leaves 0,
        ' and then no post interlock or follower parts are added near the end. The raw
        ' PocketQ_Value is kept as well because the bumper count tests it directly.
        Dim NumTotalPocketPanels As Integer = 0
        Select Case PocketQ_Value
            Case "Pocket on Both Sides"
                NumTotalPocketPanels = 2
            Case "Pocket on Left - OSV", "Pocket on Right - OSV"
                NumTotalPocketPanels = 1
        End Select

        ' PanelHinging is read by position: its n-th character belongs to "Panel n". The code
        ' tests for the letters "L", "R" and "S" and for the pair "LR". Its first and last
        ' characters decide the handle panels, the end-panel gear bores and the frame strikes. A
        ' value of exactly "S" skips all per-panel work.
        Dim PanelHinging As String = CustomString("ReturnLSUnitHinging", SourceWindow.ParentCommon, SourceWindow)

        ' The Hardware-Accessories group is the source for the three custom question lists built
        ' below. They are passed to handle-set parts and, for handle panels, copied onto the stile
        ' part as instructions.
        Dim QG_HardwareAccessories As QuestionGroup = SourceWindow.QuestionGroups("Hardware-Accessories")

        ' oBom is the loop variable over every child of oMLB. The other three BOMs are fixed
        ' children fetched by name once, before the loop, and each is checked for Nothing at every
        ' use.
        Dim oBom As MultilevelBom 'by each piece
        Dim oBOMFrame As MultilevelBom 'by piece - frame
        Dim oBOMAccPack As MultilevelBom 'by accessory pack
        Dim oBOMAstragal As MultilevelBom 'by piece - astragal
        ' fkRollerQty is reused as the quantity for most parts in the method, not only rollers:
        ' plugs, sash stops, screws, foam blocks, baffles and bumpers. It is reassigned or
        ' recomputed before each of those uses.
        Dim fkRollerQty As Single = 0

        Dim x As MultilevelBomPart
        Dim mblInstructions As MultilevelBomInstructionList

        Dim strPartNumber As String = ""
        Dim strPartName As String = ""
        Dim strEnglishDescription As String = ""
        Dim strPartInstructions As String = ""

        ' This frame sequence code is passed unchanged to every CreatePartByLookup call in the
        ' method, including the panel, astragal and accessory-pack parts.
        Dim strProductSequenceCodeFrame = CustomString("ReturnProductSequenceCodeFrame", SourceWindow.ParentCommon, SourceWindow)
        ' Each answer read here is later compared by exact string equality against literals such
        ' as "Frame Only", "Single Point Lock" or "Matte Black". An answer spelled any other way
        ' matches no branch, and the part that branch would add is not created.
        Dim strUnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
        Dim strReplacementItem As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Replacement Item", True, "")
        Dim strPrimaryPanel As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Primary Panel", True, "")
        Dim strPanelThickness As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Thickness", True, "")
        Dim strFrameThickness As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Frame Thickness", True, "")
        Dim strCorrosionResistantRollers As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Corrosion Resistant Rollers", True, "")
        Dim strEdgePull As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Edge Pull", True, "")
        Dim strEdgePullPrimaryPanel As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Edge Pull - Primary Panel", True, "")
        Dim strKeyedAlike As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Keyed Alike", True, "")
        Dim strDoorEscutcheonPlate As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Escutcheon Plate", True, "")
        Dim strTravelBag As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Travel Bag", True, "")
        Dim strVintage As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Vintage", True, "")
        Dim strDoorHardware As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Hardware", True, "")

        ' These three lists are created up front whatever the answers are. QL_CustomHardwareColor
        ' goes to the colour-bearing handle parts. QL_CustomDoorHandleType goes to the custom
        ' handle set and to handle-panel bore notes. QL_CustomPrep is used only on handle-panel
        ' bore notes, through CreatePartInstructionsFromCustomQuestionList.
        Dim QL_CustomPrep As QuestionList = CreateCustomQuestionList("Custom Prep", QG_HardwareAccessories)
        Dim strDoorHandleType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Handle Type", True, "")
        Dim QL_CustomDoorHandleType As QuestionList = CreateCustomQuestionList("Custom Door Handle Type", QG_HardwareAccessories)
        Dim strHardwareColor As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hardware Color", True, "")
        Dim QL_CustomHardwareColor As QuestionList = CreateCustomQuestionList("Custom Hardware Color", QG_HardwareAccessories)

        ' ILPanel gets the active handle and IRPanel the dummy or inactive one, and 0 means no
        ' panel. With meeting panels they are the two panels on either side of the meeting point,
        ' chosen by the primary panel answer. Example: NumLPanels = 2, hinging "LLRR" and "Left
        ' Panel - OSV" give ILPanel 2 and IRPanel 3. "Right Panel - OSV" swaps them to 3 and 2.
        Dim ILPanel As Integer = 0
        Dim IRPanel As Integer = 0
        ' Contains("LR") is tested before the end-letter tests, so any hinging with an L directly
        ' before an R uses the meeting-panel rule. If the primary panel answer is neither listed
        ' value, both handle panels stay 0.
        If PanelHinging.Contains("LR") Then
            If strPrimaryPanel = "Left Panel - OSV" Then
                ILPanel = NumLPanels
                IRPanel = NumLPanels + 1
            ElseIf strPrimaryPanel = "Right Panel - OSV" Then
                ILPanel = NumLPanels + 1
                IRPanel = NumLPanels
            End If
        ElseIf PanelHinging.EndsWith("L") Then
            ILPanel = NumTotalPanels
        ElseIf PanelHinging.StartsWith("R") Then
            ILPanel = 1
        End If

        'Must use oMLB to get accessory pack
        oBOMFrame = oMLB("Frame")
        ' When the accessory pack is Nothing, handle sets, sash stops and the whole accessory-pack
        ' block after the loop are skipped. Rollers, plugs, locks, edge pulls and bore notes on
        ' the panels are still added.
        oBOMAccPack = oMLB("Accessory Pack")
        oBOMAstragal = oMLB("Astragal")

        fkRollerQty = 0
        strPartInstructions = ""
        strEnglishDescription = ""
        strPartNumber = ""
        strPartName = ""
        ' One instruction list is created here and passed to most of the CreatePartByLookup calls
        ' that follow. This method only ever adds entries to it, such as "Applied To", "Loose
        ' Handle" and "Keyed Alike", right before the call that should carry them, and never
        ' removes any itself. Calls that pass Nothing receive no list from this method.
        mblInstructions = New MultilevelBomInstructionList
        Dim intFrameGlassBOM As Integer = 0

        ' Children are visited in oMLB's order. Only names beginning with "Panel " get hardware
        ' here. The frame, accessory-pack and astragal BOMs are handled after the loop, once per
        ' door.
        For Each oBom In oMLB 'Loop all boms
            If oBom.Name.StartsWith("Panel ") Then
                ' Hinging of exactly "S" skips every panel, so no rollers, plugs, handles or bore
                ' notes are added. The frame strikes and accessory-pack parts after the loop are
                ' still added, including two frame strikes because "S" both starts and ends with
                ' S.
                If PanelHinging = "S" Then Continue For
                Dim strPanelSashName As String = oBom.Name
                Dim intPanelSash As Integer = 0

                ' The panel number comes from the BOM name, so "Panel 3" gives 3. A remainder that
                ' is not numeric leaves the number at 0.
                strPanelSashName = Replace(strPanelSashName, "Panel ", "")
                If IsNumeric(strPanelSashName) Then
                    intPanelSash = CInt(strPanelSashName)
                End If
                Dim PanelSash As String = ""
                ' PanelSash is this panel's hinging letter. For example, hinging "LLRR" and panel
                ' 3 give "R". It stays "" for panel 0 or for a number past the string's length. In
                ' that case no direction suffix is added and no part number is set in the
                ' direction-specific handle tables.
                If PanelHinging.Length >= intPanelSash And intPanelSash > 0 Then
                    PanelSash = Mid(PanelHinging, intPanelSash, 1)
                End If

                'Panel Rollers/Casters
                fkRollerQty = 2
                ' Corner sections get one roller per panel instead of two. The same two-or-one
                ' count is used again for the rail plugs below.
                If Not MSDoor Then fkRollerQty = 1
                ' Panel thickness is tested before the corrosion-resistant answer, so a 2 1/4"
                ' panel always gets the 2 1/4" roller even when stainless rollers were requested.
                ' Only the stainless branch passes an empty part number together with "BHDMS" and
                ' the part name.
                If strPanelThickness = "2 1/4""" Then
                    strPartNumber = "5162010"
                    strPartName = "Panel Roller Multi Slide 2 1/4"""
                    CreatePartByLookup(oBom, "Hardware", "", strPartNumber, strPartName, fkRollerQty, "", "Panel Roller", strProductSequenceCodeFrame, mblInstructions, Nothing)
                ElseIf strCorrosionResistantRollers = "Yes" Then
                    strPartNumber = ""
                    strPartName = "Panel Roller Stainless Steel Multi Slide"
                    CreatePartByLookup(oBom, "Hardware", "BHDMS", strPartNumber, strPartName, fkRollerQty, "", "Panel Roller", strProductSequenceCodeFrame, mblInstructions, Nothing)
                Else
                    strPartNumber = "5157640"
                    strPartName = "Panel Roller Multi Slide"
                    CreatePartByLookup(oBom, "Hardware", "", strPartNumber, strPartName, fkRollerQty, "", "Panel Roller", strProductSequenceCodeFrame, mblInstructions, Nothing)
                End If

                'Panel Rail Plugs, 1 per roller
                fkRollerQty = 2
                If Not MSDoor Then fkRollerQty = 1
                strPartNumber = "5024270"
                strPartName = "Rail Plug Rustic"
                CreatePartByLookup(oBom, "Hardware", "BHDGP", strPartNumber, strPartName, fkRollerQty, "", "Rail Plug", strProductSequenceCodeFrame, mblInstructions, Nothing)

                'Create Handle Sets
                If MSDoor Then
                    ' Handle sets go only on the two handle panels, and only when an accessory
                    ' pack BOM exists, even for the branches whose parts go onto the panel BOM.
                    ' The ElseIf chain is ordered, so each handle type matches at most one branch
                    ' per panel. A type with no matching branch adds no handle parts. This also
                    ' applies to flush or Madison types paired with an unlisted lock answer.
                    If (intPanelSash = ILPanel) Or (intPanelSash = IRPanel) Then
                        If Not oBOMAccPack Is Nothing Then
                            ' The custom handle set is the one handle part placed in the accessory
                            ' pack rather than on the panel. It is added for every handle panel,
                            ' so a meeting-panel door gets two. Each is tagged with its panel name
                            ' and the keyed-alike answer and carries the custom handle-type
                            ' questions.
                            If strDoorHandleType = "Custom" Then
                                mblInstructions.Add(New MultilevelBomInstruction("Applied To", oBom.Name))
                                mblInstructions.Add(New MultilevelBomInstruction("Applied To (Assembly Name)", oBom.Name))
                                mblInstructions.Add(New MultilevelBomInstruction("Keyed Alike", strKeyedAlike))
                                CreatePartByLookup(oBOMAccPack, "Hardware", "BHDMS", "", "Custom Handle Set", 1.0!, "", "Handle Set", strProductSequenceCodeFrame, mblInstructions, QL_CustomDoorHandleType)
                            ElseIf strDoorHandleType = "Lever w/o Keyed Cylinder" And (intPanelSash = ILPanel) Then
                                strPartName = "Handle Set " & strDoorHandleType & " " & strHardwareColor
                                strPartNumber = ""
                                Select Case strDoorEscutcheonPlate
                                    Case "Arch Top"
                                        Select Case strHardwareColor
                                            Case "Antique Brass" : strPartNumber = "5154710"
                                            Case "Antique Nickel - PVD" : strPartNumber = "5154900"
                                            Case "Bright Brass - PVD" : strPartNumber = "5154680"
                                            Case "Matte Black" : strPartNumber = "5154840"
                                            Case "Rustic Umber" : strPartNumber = "5154930"
                                            Case "Satin Nickel - PVD" : strPartNumber = "5154870"
                                            Case "Oil Rubbed" : strPartNumber = "5154960"
                                            Case "Smoky Gray - PVD" : strPartNumber = "5154990"
                                        End Select
                                    Case "Bell Top", ""
                                        Select Case strHardwareColor
                                            Case "Antique Brass" : strPartNumber = "5114020"
                                            Case "Antique Nickel - PVD" : strPartNumber = "5111180"
                                            Case "Bright Brass - PVD" : strPartNumber = "5113910"
                                            Case "Matte Black" : strPartNumber = "5113880"
                                            Case "Rustic Umber" : strPartNumber = "5113250"
                                            Case "Satin Nickel - PVD" : strPartNumber = "5113940"
                                            Case "Oil Rubbed" : strPartNumber = "5153540"
                                            Case "Smoky Gray - PVD" : strPartNumber = "5153860"
                                        End Select
                                End Select
                                mblInstructions.Add(New MultilevelBomInstruction("Loose Handle", "Yes"))
                                mblInstructions.Add(New MultilevelBomInstruction("Applied To", oBom.Name))
                                mblInstructions.Add(New MultilevelBomInstruction("Applied To (Assembly Name)", oBom.Name))
                                CreatePartByLookup(oBom, "Hardware", "BHDGP", strPartNumber, strPartName, 1, strHardwareColor, "Handle Set", strProductSequenceCodeFrame, mblInstructions, QL_CustomHardwareColor)
                            ElseIf strDoorHandleType = "Lever w/ Keyed Cylinder" And (intPanelSash = ILPanel) Then
                                strPartName = "Handle Set " & strDoorHandleType & " " & strHardwareColor
                                strPartNumber = ""
                                Select Case strDoorEscutcheonPlate
                                    Case "Arch Top"
                                        Select Case strHardwareColor
                                            Case "Antique Brass" : strPartNumber = "5154700"
                                            Case "Antique Nickel - PVD" : strPartNumber = "5154890"
                                            Case "Bright Brass - PVD" : strPartNumber = "5154670"
                                            Case "Matte Black" : strPartNumber = "5154830"
                                            Case "Rustic Umber" : strPartNumber = "5154920"
                                            Case "Satin Nickel - PVD" : strPartNumber = "5154860"
                                            Case "Oil Rubbed" : strPartNumber = "5154950"
                                            Case "Smoky Gray - PVD" : strPartNumber = "5154980"
                                        End Select
                                    Case "Bell Top", ""
                                        Select Case strHardwareColor
                                            Case "Antique Brass" : strPartNumber = "5112510"
                                            Case "Antique Nickel - PVD" : strPartNumber = "5113970"
                                            Case "Bright Brass - PVD" : strPartNumber = "5113730"
                                            Case "Matte Black" : strPartNumber = "5113350"
                                            Case "Rustic Umber" : strPartNumber = "5112980"
                                            Case "Satin Nickel - PVD" : strPartNumber = "5113670"
                                            Case "Oil Rubbed" : strPartNumber = "5155180"
                                            Case "Smoky Gray - PVD" : strPartNumber = "5152430"
                                        End Select
                                End Select
                                ' Only the keyed lever adds the keyed-alike answer. Apart from
                                ' that and its part table, this branch builds the same name and
                                ' instructions as the non-keyed lever.
                                mblInstructions.Add(New MultilevelBomInstruction("Keyed Alike", strKeyedAlike))
                                mblInstructions.Add(New MultilevelBomInstruction("Loose Handle", "Yes"))
                                mblInstructions.Add(New MultilevelBomInstruction("Applied To", oBom.Name))
                                mblInstructions.Add(New MultilevelBomInstruction("Applied To (Assembly Name)", oBom.Name))
                                CreatePartByLookup(oBom, "Hardware", "BHDGP", strPartNumber, strPartName, 1, strHardwareColor, "Handle Set", strProductSequenceCodeFrame, mblInstructions, QL_CustomHardwareColor)
                            ElseIf (strDoorHandleType = "Lever w/o Keyed Cylinder" Or strDoorHandleType = "Lever w/ Keyed Cylinder") Then
                                strPartName = "Handle Set Lever Dummy " & strHardwareColor
                                strPartNumber = ""
                                Select Case strDoorEscutcheonPlate
                                    Case "Arch Top"
                                        Select Case strHardwareColor
                                            Case "Antique Brass" : strPartNumber = "5154690"
                                            Case "Antique Nickel - PVD" : strPartNumber = "5154880"
                                            Case "Bright Brass - PVD" : strPartNumber = "5154660"
                                            Case "Matte Black" : strPartNumber = "5154820"
                                            Case "Rustic Umber" : strPartNumber = "5154910"
                                            Case "Satin Nickel - PVD" : strPartNumber = "5154850"
                                            Case "Oil Rubbed" : strPartNumber = "5154940"
                                            Case "Smoky Gray - PVD" : strPartNumber = "5154970"
                                        End Select
                                    Case "Bell Top", ""
                                        Select Case strHardwareColor
                                            Case "Antique Brass" : strPartNumber = "5113660"
                                            Case "Antique Nickel - PVD" : strPartNumber = "5113480"
                                            Case "Bright Brass - PVD" : strPartNumber = "5113900"
                                            Case "Matte Black" : strPartNumber = "5113520"
                                            Case "Rustic Umber" : strPartNumber = "5112760"
                                            Case "Satin Nickel - PVD" : strPartNumber = "5113830"
                                            Case "Oil Rubbed" : strPartNumber = "5154390"
                                            Case "Smoky Gray - PVD" : strPartNumber = "5154190"
                                        End Select
                                End Select
                                mblInstructions.Add(New MultilevelBomInstruction("Loose Handle", "Yes"))
                                mblInstructions.Add(New MultilevelBomInstruction("Applied To", oBom.Name))
                                mblInstructions.Add(New MultilevelBomInstruction("Applied To (Assembly Name)", oBom.Name))
                                CreatePartByLookup(oBom, "Hardware", "BHDGP", strPartNumber, strPartName, 1, strHardwareColor, "Handle Set", strProductSequenceCodeFrame, mblInstructions, QL_CustomHardwareColor)

                            ElseIf strDoorHandleType = "Flush w/o Keyed Cylinder" Then
                                strPartName = "Handle Set Flush"
                                If intPanelSash = IRPanel Then
                                    strPartName &= " Dummy"
                                Else
                                    strPartName &= " Active " & strPanelThickness
                                End If
                                strPartName &= " " & strHardwareColor
                                CreatePartByLookup(oBom, "Hardware", "BHDMS", "", strPartName, 1, strHardwareColor, "Handle Set", strProductSequenceCodeFrame, Nothing, QL_CustomHardwareColor)
                            ElseIf (strDoorHandleType = "Flush w/ Keyed Cylinder" And strDoorHardware = "Single Point Lock") Then
                                If intPanelSash = IRPanel Then
                                    strPartName = "Handle Flush Single Point Inactive " & strHardwareColor & " Multi Slide"
                                    CreatePartByLookup(oBom, "Hardware", "BHDMS", "", strPartName, 2, strHardwareColor, "Handle", strProductSequenceCodeFrame, Nothing, QL_CustomHardwareColor)
                                Else
                                    strPartName = "Handle Flush Single Point Active Exterior " & strHardwareColor & " Multi Slide"
                                    CreatePartByLookup(oBom, "Hardware", "BHDMS", "", strPartName, 1, strHardwareColor, "Handle", strProductSequenceCodeFrame, Nothing, QL_CustomHardwareColor)

                                    strPartName = "Handle Flush Single Point Active Interior " & strHardwareColor & " Multi Slide"
                                    CreatePartByLookup(oBom, "Hardware", "BHDMS", "", strPartName, 1, strHardwareColor, "Handle", strProductSequenceCodeFrame, Nothing, QL_CustomHardwareColor)

                                    strPartName = "Key Cylinder " & strPanelThickness & " Single Point " & strHardwareColor & " Multi Slide"
                                    CreatePartByLookup(oBom, "Hardware", "BHDMS", "", strPartName, 1, strHardwareColor, "Key Cylinder", strProductSequenceCodeFrame, Nothing, QL_CustomHardwareColor)
                                End If
                            ElseIf strDoorHandleType = "Flush w/ Keyed Cylinder" And strDoorHardware = "Dual Point Lock" Then
                                ' For the dual point flush set, ILPanel gets an active set whose
                                ' direction suffix and part number follow its hinging letter: "L"
                                ' gives " Right ISV XO" and "R" gives " Left ISV OX". Any other
                                ' handle panel gets a dummy whose number depends only on colour.
                                ' The colour is appended last, as in "Handle Set Dual Point Flush
                                ' Active Right ISV XO Matte Black". Only the active panel carries
                                ' the keyed-alike answer.
                                strPartName = "Handle Set Dual Point Flush"
                                strPartNumber = ""
                                If intPanelSash = ILPanel Then
                                    strPartName &= " Active"
                                    If PanelSash = "L" Then
                                        strPartName &= " Right ISV XO"
                                        Select Case strHardwareColor
                                            Case "White" : strPartNumber = "5159920"
                                            Case "Rustic Umber" : strPartNumber = "5159980"
                                            Case "Bright Brass - PVD" : strPartNumber = "5159540"
                                            Case "Matte Black" : strPartNumber = "5159770"
                                            Case "Dull (Brushed) Chrome - PVD" : strPartNumber = "5159680"
                                            Case "Satin Nickel - PVD" : strPartNumber = "5159880"
                                        End Select
                                    ElseIf PanelSash = "R" Then
                                        strPartName &= " Left ISV OX"
                                        Select Case strHardwareColor
                                            Case "White" : strPartNumber = "5159910"
                                            Case "Rustic Umber" : strPartNumber = "5159970"
                                            Case "Bright Brass - PVD" : strPartNumber = "5159530"
                                            Case "Matte Black" : strPartNumber = "5159740"
                                            Case "Dull (Brushed) Chrome - PVD" : strPartNumber = "5159620"
                                            Case "Satin Nickel - PVD" : strPartNumber = "5159860"
                                        End Select
                                    End If
                                Else
                                    strPartName &= " Dummy"
                                    Select Case strHardwareColor
                                        Case "White" : strPartNumber = "5163490"
                                        Case "Rustic Umber" : strPartNumber = "5162530"
                                        Case "Bright Brass - PVD" : strPartNumber = "5163870"
                                        Case "Matte Black" : strPartNumber = "5164040"
                                        Case "Dull (Brushed) Chrome - PVD" : strPartNumber = "5164110"
                                        Case "Satin Nickel - PVD" : strPartNumber = "5163290"
                                    End Select
                                End If
                                strPartName &= " " & strHardwareColor
                                If intPanelSash = ILPanel Then mblInstructions.Add(New MultilevelBomInstruction("Keyed Alike", strKeyedAlike))
                                mblInstructions.Add(New MultilevelBomInstruction("Loose Handle", "Yes"))
                                mblInstructions.Add(New MultilevelBomInstruction("Applied To", oBom.Name))
                                mblInstructions.Add(New MultilevelBomInstruction("Applied To (Assembly Name)", oBom.Name))
                                CreatePartByLookup(oBom, "Hardware", "BHDGP", strPartNumber, strPartName, 1, strHardwareColor, "Handle Set", strProductSequenceCodeFrame, mblInstructions, QL_CustomHardwareColor)

                            ElseIf strDoorHandleType = "Flush Pull w/o Keyed Cylinder" And strDoorHardware = "Dual Point Lock" Then
                                strPartName = "Handle Set Dual Point Flush"
                                strPartNumber = ""
                                If intPanelSash = ILPanel Then
                                    strPartName &= " Active"
                                    If PanelSash = "L" Then
                                        strPartName &= " Right ISV XO"
                                        Select Case strHardwareColor
                                            Case "White" : strPartNumber = "5176090"
                                            Case "Rustic Umber" : strPartNumber = "5176030"
                                            Case "Bright Brass - PVD" : strPartNumber = "5176050"
                                            Case "Matte Black" : strPartNumber = "5176010"
                                            Case "Dull (Brushed) Chrome - PVD" : strPartNumber = "5176070"
                                            Case "Satin Nickel - PVD" : strPartNumber = "5176110"
                                        End Select
                                    ElseIf PanelSash = "R" Then
                                        strPartName &= " Left ISV OX"
                                        Select Case strHardwareColor
                                            Case "White" : strPartNumber = "5176080"
                                            Case "Rustic Umber" : strPartNumber = "5176020"
                                            Case "Bright Brass - PVD" : strPartNumber = "5176040"
                                            Case "Matte Black" : strPartNumber = "5176000"
                                            Case "Dull (Brushed) Chrome - PVD" : strPartNumber = "5176060"
                                            Case "Satin Nickel - PVD" : strPartNumber = "5176100"
                                        End Select
                                    End If
                                Else
                                    strPartName &= " Dummy"
                                    Select Case strHardwareColor
                                        Case "White" : strPartNumber = "5163490"
                                        Case "Rustic Umber" : strPartNumber = "5162530"
                                        Case "Bright Brass - PVD" : strPartNumber = "5163870"
                                        Case "Matte Black" : strPartNumber = "5164040"
                                        Case "Dull (Brushed) Chrome - PVD" : strPartNumber = "5164110"
                                        Case "Satin Nickel - PVD" : strPartNumber = "5163290"
                                    End Select
                                End If
                                strPartName &= " " & strHardwareColor
                                mblInstructions.Add(New MultilevelBomInstruction("Loose Handle", "Yes"))
                                mblInstructions.Add(New MultilevelBomInstruction("Applied To", oBom.Name))
                                mblInstructions.Add(New MultilevelBomInstruction("Applied To (Assembly Name)", oBom.Name))
                                CreatePartByLookup(oBom, "Hardware", "BHDGP", strPartNumber, strPartName, 1, strHardwareColor, "Handle Set", strProductSequenceCodeFrame, mblInstructions, QL_CustomHardwareColor)

                            ElseIf strDoorHandleType = "Madison w/ Keyed Cylinder" And strDoorHardware = "Dual Point Lock" Then
                                strPartName = "Handle Set Dual Point Madison"
                                strPartNumber = ""
                                If intPanelSash = ILPanel Then
                                    strPartName &= " Active"
                                    If PanelSash = "L" Then
                                        strPartName &= " Right ISV XO"
                                        Select Case strHardwareColor
                                            Case "Antique Brass" : strPartNumber = "5162730"
                                            Case "White" : strPartNumber = "5162720"
                                            Case "Rustic Umber" : strPartNumber = "5162700"
                                            Case "Bright Brass - PVD" : strPartNumber = "5162670"
                                            Case "Matte Black" : strPartNumber = "5162680"
                                            Case "Dull (Brushed) Chrome - PVD" : strPartNumber = "5162690"
                                            Case "Satin Nickel - PVD" : strPartNumber = "5162710"
                                        End Select
                                    ElseIf PanelSash = "R" Then
                                        strPartName &= " Left ISV OX"
                                        Select Case strHardwareColor
                                            Case "Antique Brass" : strPartNumber = "5162660"
                                            Case "White" : strPartNumber = "5162650"
                                            Case "Rustic Umber" : strPartNumber = "5162630"
                                            Case "Bright Brass - PVD" : strPartNumber = "5162600"
                                            Case "Matte Black" : strPartNumber = "5162610"
                                            Case "Dull (Brushed) Chrome - PVD" : strPartNumber = "5162620"
                                            Case "Satin Nickel - PVD" : strPartNumber = "5162640"
                                        End Select
                                    End If
                                Else
                                    strPartName &= " Dummy"
                                    Select Case strHardwareColor
                                        Case "Antique Brass" : strPartNumber = "5162870"
                                        Case "White" : strPartNumber = "5162860"
                                        Case "Rustic Umber" : strPartNumber = "5162840"
                                        Case "Bright Brass - PVD" : strPartNumber = "5162810"
                                        Case "Matte Black" : strPartNumber = "5162820"
                                        Case "Dull (Brushed) Chrome - PVD" : strPartNumber = "5162830"
                                        Case "Satin Nickel - PVD" : strPartNumber = "5162850"
                                    End Select
                                End If
                                strPartName &= " " & strHardwareColor
                                If intPanelSash = ILPanel Then mblInstructions.Add(New MultilevelBomInstruction("Keyed Alike", strKeyedAlike))
                                mblInstructions.Add(New MultilevelBomInstruction("Loose Handle", "Yes"))
                                mblInstructions.Add(New MultilevelBomInstruction("Applied To", oBom.Name))
                                mblInstructions.Add(New MultilevelBomInstruction("Applied To (Assembly Name)", oBom.Name))
                                CreatePartByLookup(oBom, "Hardware", "BHDGP", strPartNumber, strPartName, 1, strHardwareColor, "Handle Set", strProductSequenceCodeFrame, mblInstructions, QL_CustomHardwareColor)
                            ElseIf strDoorHandleType = "Madison w/o Keyed Cylinder" And strDoorHardware = "Dual Point Lock" Then
                                strPartName = "Handle Set Dual Point Madison"
                                strPartNumber = ""
                                If intPanelSash = ILPanel Then
                                    strPartName &= " Active"
                                    If PanelSash = "L" Then
                                        strPartName &= " Right ISV XO"
                                        Select Case strHardwareColor
                                            Case "Antique Brass" : strPartNumber = "5162800"
                                            Case "White" : strPartNumber = "5162790"
                                            Case "Rustic Umber" : strPartNumber = "5162770"
                                            Case "Bright Brass - PVD" : strPartNumber = "5162740"
                                            Case "Matte Black" : strPartNumber = "5162750"
                                            Case "Dull (Brushed) Chrome - PVD" : strPartNumber = "5162760"
                                            Case "Satin Nickel - PVD" : strPartNumber = "5162780"
                                        End Select
                                    ElseIf PanelSash = "R" Then
                                        strPartName &= " Left ISV OX"
                                        Select Case strHardwareColor
                                            Case "Antique Brass" : strPartNumber = "5162800"
                                            Case "White" : strPartNumber = "5162790"
                                            Case "Rustic Umber" : strPartNumber = "5162770"
                                            Case "Bright Brass - PVD" : strPartNumber = "5162740"
                                            Case "Matte Black" : strPartNumber = "5162750"
                                            Case "Dull (Brushed) Chrome - PVD" : strPartNumber = "5162760"
                                            Case "Satin Nickel - PVD" : strPartNumber = "5162780"
                                        End Select
                                    End If
                                Else
                                    strPartName &= " Dummy"
                                    Select Case strHardwareColor
                                        Case "Antique Brass" : strPartNumber = "5162870"
                                        Case "White" : strPartNumber = "5162860"
                                        Case "Rustic Umber" : strPartNumber = "5162840"
                                        Case "Bright Brass - PVD" : strPartNumber = "5162810"
                                        Case "Matte Black" : strPartNumber = "5162820"
                                        Case "Dull (Brushed) Chrome - PVD" : strPartNumber = "5162830"
                                        Case "Satin Nickel - PVD" : strPartNumber = "5162850"
                                    End Select
                                End If
                                strPartName &= " " & strHardwareColor
                                mblInstructions.Add(New MultilevelBomInstruction("Loose Handle", "Yes"))
                                mblInstructions.Add(New MultilevelBomInstruction("Applied To", oBom.Name))
                                mblInstructions.Add(New MultilevelBomInstruction("Applied To (Assembly Name)", oBom.Name))
                                CreatePartByLookup(oBom, "Hardware", "BHDGP", strPartNumber, strPartName, 1, strHardwareColor, "Handle Set", strProductSequenceCodeFrame, mblInstructions, QL_CustomHardwareColor)

                            ElseIf strDoorHandleType = "Dallas w/ Keyed Cylinder" And strDoorHardware = "Multi-Point Lock" Then
                                'Dallas w/ Keyed Cylinder / Multi-Point Lock
                                strPartName = "Handle Set Multi-Point Dallas"
                                ' Dallas sets need "Multi-Point Lock" and choose their table by
                                ' panel thickness, by active or dummy panel and by hinging letter.
                                ' Unlike the dual point sets, the dummy also gets a direction
                                ' suffix. A thickness other than 1 3/4" or 2 1/4" leaves only the
                                ' base name plus the colour and an empty part number.
                                strPartNumber = ""
                                If strPanelThickness = "1 3/4""" Then
                                    If intPanelSash = ILPanel Then
                                        strPartName &= " Active"
                                        If PanelSash = "L" Then
                                            strPartName &= " Right ISV XO"
                                            Select Case strHardwareColor
                                                Case "Rustic Umber" : strPartNumber = "5170590"
                                                Case "Matte Black" : strPartNumber = "5170600"
                                                Case "Silver" : strPartNumber = "5170580"
                                                Case "Brushed Gold" : strPartNumber = "5177840"
                                            End Select
                                        ElseIf PanelSash = "R" Then
                                            strPartName &= " Left ISV OX"
                                            Select Case strHardwareColor
                                                Case "Rustic Umber" : strPartNumber = "5170620"
                                                Case "Matte Black" : strPartNumber = "5170630"
                                                Case "Silver" : strPartNumber = "5170610"
                                                Case "Brushed Gold" : strPartNumber = "5177810"
                                            End Select
                                        End If
                                    Else
                                        strPartName &= " Dummy"
                                        If PanelSash = "L" Then
                                            strPartName &= " Right ISV XO"
                                            Select Case strHardwareColor
                                                Case "Rustic Umber" : strPartNumber = "5170710"
                                                Case "Matte Black" : strPartNumber = "5170720"
                                                Case "Silver" : strPartNumber = "5170700"
                                                Case "Brushed Gold" : strPartNumber = "5177850"
                                            End Select
                                        ElseIf PanelSash = "R" Then
                                            strPartName &= " Left ISV OX"
                                            Select Case strHardwareColor
                                                Case "Rustic Umber" : strPartNumber = "5170740"
                                                Case "Matte Black" : strPartNumber = "5170750"
                                                Case "Silver" : strPartNumber = "5170730"
                                                Case "Brushed Gold" : strPartNumber = "5177820"
                                            End Select
                                        End If
                                    End If
                                ElseIf strPanelThickness = "2 1/4""" Then
                                    If intPanelSash = ILPanel Then
                                        strPartName &= " Active"
                                        If PanelSash = "L" Then
                                            strPartName &= " Right ISV XO"
                                            Select Case strHardwareColor
                                                Case "Rustic Umber" : strPartNumber = "5170770"
                                                Case "Matte Black" : strPartNumber = "5170780"
                                                Case "Silver" : strPartNumber = "5170760"
                                                Case "Brushed Gold" : strPartNumber = "5177900"
                                            End Select
                                        ElseIf PanelSash = "R" Then
                                            strPartName &= " Left ISV OX"
                                            Select Case strHardwareColor
                                                Case "Rustic Umber" : strPartNumber = "5170800"
                                                Case "Matte Black" : strPartNumber = "5170810"
                                                Case "Silver" : strPartNumber = "5170790"
                                                Case "Brushed Gold" : strPartNumber = "5177870"
                                            End Select
                                        End If
                                    Else
                                        strPartName &= " Dummy"
                                        If PanelSash = "L" Then
                                            strPartName &= " Right ISV XO"
                                            Select Case strHardwareColor
                                                Case "Rustic Umber" : strPartNumber = "5170890"
                                                Case "Matte Black" : strPartNumber = "5170900"
                                                Case "Silver" : strPartNumber = "5170880"
                                                Case "Brushed Gold" : strPartNumber = "5177910"
                                            End Select
                                        ElseIf PanelSash = "R" Then
                                            strPartName &= " Left ISV OX"
                                            Select Case strHardwareColor
                                                Case "Rustic Umber" : strPartNumber = "5170920"
                                                Case "Matte Black" : strPartNumber = "5170930"
                                                Case "Silver" : strPartNumber = "5170910"
                                                Case "Brushed Gold" : strPartNumber = "5177880"
                                            End Select
                                        End If
                                    End If
                                End If
                                strPartName &= " " & strHardwareColor
                                If intPanelSash = ILPanel Then mblInstructions.Add(New MultilevelBomInstruction("Keyed Alike", strKeyedAlike))
                                mblInstructions.Add(New MultilevelBomInstruction("Loose Handle", "Yes"))
                                mblInstructions.Add(New MultilevelBomInstruction("Applied To", oBom.Name))
                                mblInstructions.Add(New MultilevelBomInstruction("Applied To (Assembly Name)", oBom.Name))
                                CreatePartByLookup(oBom, "Hardware", "BHDGP", strPartNumber, strPartName, 1, strHardwareColor, "Handle Set", strProductSequenceCodeFrame, mblInstructions, QL_CustomHardwareColor)

                            ElseIf strDoorHandleType = "Dallas w/o Keyed Cylinder" And strDoorHardware = "Multi-Point Lock" Then
                                'Dallas w/o Keyed Cylinder / Multi-Point Lock
                                strPartName = "Handle Set Multi-Point Dallas"
                                ' The non-keyed Dallas active numbers differ from the keyed
                                ' tables, but its dummy numbers for both thicknesses are the same
                                ' as the keyed version's. It adds no keyed-alike instruction.
                                strPartNumber = ""
                                If strPanelThickness = "1 3/4""" Then
                                    If intPanelSash = ILPanel Then
                                        strPartName &= " Active"
                                        If PanelSash = "L" Then
                                            strPartName &= " Right ISV XO"
                                            Select Case strHardwareColor
                                                Case "Rustic Umber" : strPartNumber = "5170650"
                                                Case "Matte Black" : strPartNumber = "5170660"
                                                Case "Silver" : strPartNumber = "5170640"
                                                Case "Brushed Gold" : strPartNumber = "5177830"
                                            End Select
                                        ElseIf PanelSash = "R" Then
                                            strPartName &= " Left ISV OX"
                                            Select Case strHardwareColor
                                                Case "Rustic Umber" : strPartNumber = "5170680"
                                                Case "Matte Black" : strPartNumber = "5170690"
                                                Case "Silver" : strPartNumber = "5170670"
                                                Case "Brushed Gold" : strPartNumber = "5177800"
                                            End Select
                                        End If
                                    Else
                                        strPartName &= " Dummy"
                                        If PanelSash = "L" Then
                                            strPartName &= " Right ISV XO"
                                            Select Case strHardwareColor
                                                Case "Rustic Umber" : strPartNumber = "5170710"
                                                Case "Matte Black" : strPartNumber = "5170720"
                                                Case "Silver" : strPartNumber = "5170700"
                                                Case "Brushed Gold" : strPartNumber = "5177850"
                                            End Select
                                        ElseIf PanelSash = "R" Then
                                            strPartName &= " Left ISV OX"
                                            Select Case strHardwareColor
                                                Case "Rustic Umber" : strPartNumber = "5170740"
                                                Case "Matte Black" : strPartNumber = "5170750"
                                                Case "Silver" : strPartNumber = "5170730"
                                                Case "Brushed Gold" : strPartNumber = "5177820"
                                            End Select
                                        End If
                                    End If
                                ElseIf strPanelThickness = "2 1/4""" Then
                                    If intPanelSash = ILPanel Then
                                        strPartName &= " Active"
                                        If PanelSash = "L" Then
                                            strPartName &= " Right ISV XO"
                                            Select Case strHardwareColor
                                                Case "Rustic Umber" : strPartNumber = "5170830"
                                                Case "Matte Black" : strPartNumber = "5170840"
                                                Case "Silver" : strPartNumber = "5170820"
                                                Case "Brushed Gold" : strPartNumber = "5177890"
                                            End Select
                                        ElseIf PanelSash = "R" Then
                                            strPartName &= " Left ISV OX"
                                            Select Case strHardwareColor
                                                Case "Rustic Umber" : strPartNumber = "5170860"
                                                Case "Matte Black" : strPartNumber = "5170870"
                                                Case "Silver" : strPartNumber = "5170850"
                                                Case "Brushed Gold" : strPartNumber = "5177860"
                                            End Select
                                        End If
                                    Else
                                        strPartName &= " Dummy"
                                        If PanelSash = "L" Then
                                            strPartName &= " Right ISV XO"
                                            Select Case strHardwareColor
                                                Case "Rustic Umber" : strPartNumber = "5170890"
                                                Case "Matte Black" : strPartNumber = "5170900"
                                                Case "Silver" : strPartNumber = "5170880"
                                                Case "Brushed Gold" : strPartNumber = "5177910"
                                            End Select
                                        ElseIf PanelSash = "R" Then
                                            strPartName &= " Left ISV OX"
                                            Select Case strHardwareColor
                                                Case "Rustic Umber" : strPartNumber = "5170920"
                                                Case "Matte Black" : strPartNumber = "5170930"
                                                Case "Silver" : strPartNumber = "5170910"
                                                Case "Brushed Gold" : strPartNumber = "5177880"
                                            End Select
                                        End If
                                    End If
                                End If
                                strPartName &= " " & strHardwareColor
                                mblInstructions.Add(New MultilevelBomInstruction("Loose Handle", "Yes"))
                                mblInstructions.Add(New MultilevelBomInstruction("Applied To", oBom.Name))
                                mblInstructions.Add(New MultilevelBomInstruction("Applied To (Assembly Name)", oBom.Name))
                                CreatePartByLookup(oBom, "Hardware", "BHDGP", strPartNumber, strPartName, 1, strHardwareColor, "Handle Set", strProductSequenceCodeFrame, mblInstructions, QL_CustomHardwareColor)
                            End If
                            ' These are extra parts for 2 1/4" lever sets, added after whichever
                            ' handle branch ran. ILPanel gets a thumbturn shaft. Each handle panel
                            ' then gets three handle screws and one instruction sheet. Example: a
                            ' meeting-panel lever door with 2 1/4" panels gets one shaft, six
                            ' screws and two sheets.
                            If strPanelThickness = "2 1/4""" And (strDoorHandleType = "Lever w/o Keyed Cylinder" Or strDoorHandleType = "Lever w/ Keyed Cylinder") Then
                                If intPanelSash = ILPanel Then
                                    mblInstructions.Add(New MultilevelBomInstruction("Loose Handle", "Yes"))
                                    mblInstructions.Add(New MultilevelBomInstruction("Applied To", oBom.Name))
                                    mblInstructions.Add(New MultilevelBomInstruction("Applied To (Assembly Name)", oBom.Name))
                                    CreatePartByLookup(oBom, "Hardware", "", "5156940", "2 1/4"" Lever Handle Set Thumbturn Shaft", 1, "", "Handle Set Thumbturn Shaft", strProductSequenceCodeFrame, mblInstructions, Nothing)
                                End If
                                'Handle Screws for 2 1/4" and only where handle is.
                                strPartName = "2 1/4"" Lever Handle Set Screw (65MM) " & strHardwareColor
                                strPartNumber = ""
                                ' The screw part number depends on colour alone. A colour outside
                                ' this list leaves it empty, and the screw part is still added
                                ' under a name that ends with the colour.
                                Select Case strHardwareColor
                                    Case "Antique Brass" : strPartNumber = "5157040"
                                    Case "Antique Nickel - PVD" : strPartNumber = "5156650"
                                    Case "Bright Brass - PVD" : strPartNumber = "5155240"
                                    Case "Matte Black" : strPartNumber = "5156990"
                                    Case "Rustic Umber" : strPartNumber = "5157070"
                                    Case "Satin Nickel - PVD" : strPartNumber = "5156160"
                                    Case "Oil Rubbed" : strPartNumber = "5156750"
                                    Case "Smoky Gray - PVD" : strPartNumber = "5156750"
                                    Case "White" : strPartNumber = "5156890"
                                    Case "Chrome" : strPartNumber = "5155410"
                                    Case "Dull (Brushed) Chrome" : strPartNumber = "5157120"
                                End Select
                                If strPartNumber <> "n/a" Then
                                    mblInstructions.Add(New MultilevelBomInstruction("Loose Handle", "Yes"))
                                    mblInstructions.Add(New MultilevelBomInstruction("Applied To", oBom.Name))
                                    mblInstructions.Add(New MultilevelBomInstruction("Applied To (Assembly Name)", oBom.Name))
                                    CreatePartByLookup(oBom, "Fastener", "", strPartNumber, strPartName, 3, strHardwareColor, "Handle Set Screws", strProductSequenceCodeFrame, mblInstructions, QL_CustomHardwareColor)
                                End If
                                mblInstructions.Add(New MultilevelBomInstruction("Loose Handle", "Yes"))
                                mblInstructions.Add(New MultilevelBomInstruction("Applied To", oBom.Name))
                                mblInstructions.Add(New MultilevelBomInstruction("Applied To (Assembly Name)", oBom.Name))
                                CreatePartByLookup(oBom, "Instructions", "", "5156600", "2 1/4"" Lever Handle Set Instructions", 1, "", "Install Instructions", strProductSequenceCodeFrame, Nothing, Nothing)
                            End If
                        End If
                    End If

                    'Panel Lock Plate
                    If (intPanelSash = ILPanel And strDoorHardware = "Multi-Point Lock") Or (intPanelSash = 1 And PanelHinging.StartsWith("S")) Or (intPanelSash = NumTotalPanels And PanelHinging.EndsWith("S")) Then
                        ' The centre gear goes on ILPanel when the lock is "Multi-Point Lock". It
                        ' also goes on an end panel beside an "S" end of the hinging: panel 1 for
                        ' a leading S, the last panel for a trailing S. Unlike the handle sets it
                        ' does not need an accessory pack, and it carries the hardware colour.
                        CreatePartByLookup(oBom, "Hardware", "BHDGP", "5114010", "Multi Point Center Gear", 1, strHardwareColor, "Multi Point Center Gear", strProductSequenceCodeFrame, Nothing, Nothing)
                    End If

                    'Center Shoot Panel Only
                    If (intPanelSash = 1 And PanelHinging.StartsWith("S")) Or (intPanelSash = NumTotalPanels And PanelHinging.EndsWith("S")) Then
                        ' The stile plug uses the same end-panel test as the centre gear but
                        ' ignores the lock answer, so an "S" end always gets one plug on its end
                        ' panel.
                        CreatePartByLookup(oBom, "Hardware", "BHDGP", "5024270", "Stile Plug Rustic", 1, "", "Stile Plug", strProductSequenceCodeFrame, Nothing, Nothing)
                    End If

                    'Panel Lock/Pull Dummy
                    'available in satin nickel, rustic umber & oil rub (07/30/2013) white
                    If (intPanelSash = ILPanel And strDoorHardware = "Single Point Lock") Then
                        ' Single point locks get a pocket lock/pull, active on ILPanel and
                        ' inactive on IRPanel. Both are always in satin nickel, whatever the
                        ' hardware colour answer is.
                        strPartName = "Pocket Lock/Pull Single Point Active Satin Nickel Multi Slide"
                        CreatePartByLookup(oBom, "Hardware", "BHDMS", "", strPartName, 1, "Satin Nickel", "Pocket Lock/Pull", strProductSequenceCodeFrame, Nothing, Nothing)
                    End If

                    If intPanelSash = IRPanel And strDoorHardware = "Single Point Lock" Then
                        strPartName = "Pocket Lock/Pull Single Point Inactive Satin Nickel Multi Slide"
                        CreatePartByLookup(oBom, "Hardware", "BHDMS", "", strPartName, 1, "Satin Nickel", "Pocket Lock/Pull", strProductSequenceCodeFrame, Nothing, Nothing)
                    End If
                    ' The dual point lock body goes only on ILPanel, and the vintage answer picks
                    ' it. "#918", "#220" or an empty vintage selects the extended-reach Nexus
                    ' lock, and Madison handles add a strike cup with it. Any other vintage gives
                    ' the recessed plate lock for Madison handles and the 2PT Nexus lock for every
                    ' other handle type.
                    If intPanelSash = ILPanel And strDoorHardware = "Dual Point Lock" Then
                        If strDoorHandleType.Contains("Madison") Then
                            If strVintage = "#918" Or strVintage = "" Or strVintage = "#220" Then
                                strPartName = "LOCK NEXUS EXT REACH GP"
                                CreatePartByLookup(oBom, "Hardware", "BHDGP", "5167810", "LOCK NEXUS EXT REACH GP", 1, "", "LOCK NEXUS EXT REACH GP", strProductSequenceCodeFrame, Nothing, Nothing)
                                strPartName = "PRINTED STRIKE CUP GP"
                                CreatePartByLookup(oBom, "Hardware", "BHDGP", "5164790", "PRINTED STRIKE CUP GP", 1, "", "PRINTED STRIKE CUP GP", strProductSequenceCodeFrame, Nothing, Nothing)
                            Else
                                strPartName = "Lock 2PT Recessed Plate SS GP"
                                CreatePartByLookup(oBom, "Hardware", "BHDGP", "5161340", "Lock 2PT Recessed Plate SS GP", 1, "", "Lock 2PT Recessed Plate SS GP", strProductSequenceCodeFrame, Nothing, Nothing)
                            End If
                        Else
                            If strVintage = "#918" Or strVintage = "" Or strVintage = "#220" Then
                                strPartName = "LOCK NEXUS EXT REACH GP"
                                CreatePartByLookup(oBom, "Hardware", "BHDGP", "5167810", "LOCK NEXUS EXT REACH GP", 1, "", "LOCK NEXUS EXT REACH GP", strProductSequenceCodeFrame, Nothing, Nothing)
                            Else
                                strPartName = "Lock 2PT Nexus SS GP"
                                CreatePartByLookup(oBom, "Hardware", "BHDGP", "5159560", "Lock 2PT Nexus SS GP", 1, "", "Lock 2PT Nexus SS GP", strProductSequenceCodeFrame, Nothing, Nothing)
                            End If
                        End If
                    End If

                    'Add Sash Stops
                    If Not oBOMAccPack Is Nothing AndAlso ((intPanelSash = IRPanel Or intPanelSash = ILPanel) And strDoorHandleType.Contains("Lever")) Then
                        ' Any handle type containing "Lever" gets two sash stops on each handle
                        ' panel, plus four screws tagged as applied to "Sash Stop", so the screws
                        ' belong to the stops rather than the panel. Both go into the accessory
                        ' pack. Example: a meeting-panel lever door gets 4 stops and 8 screws.
                        fkRollerQty = 2
                        mblInstructions.Add(New MultilevelBomInstruction("Applied To", oBom.Name))
                        mblInstructions.Add(New MultilevelBomInstruction("Applied To (Assembly Name)", oBom.Name))
                        CreatePartByLookup(oBOMAccPack, "Hardware", "", "MadeToOrderSashStopMSDoor", "Sash Stop", fkRollerQty, "", "Sash Stop", strProductSequenceCodeFrame, mblInstructions, Nothing)
                        fkRollerQty = 4
                        mblInstructions.Add(New MultilevelBomInstruction("Applied To", "Sash Stop"))
                        mblInstructions.Add(New MultilevelBomInstruction("Applied To (Assembly Name)", oBom.Name))
                        CreatePartByLookup(oBOMAccPack, "Fastener", "BFS", "5144720", "Screw 8x1 SQFH #2 PRM", fkRollerQty, "", "Sash Stop Screw", strProductSequenceCodeFrame, mblInstructions, Nothing)
                    End If

                    'Edge Pull Bore to be added only to primary panel, bore to be added for edge pull.
                    If intPanelSash = ILPanel And (strEdgePull = "Yes" Or strEdgePullPrimaryPanel = "Yes") Then
                        ' The edge pull part goes on ILPanel when either edge-pull answer is
                        ' "Yes". The matching "Edge Pull Bore" text is appended in the bore step
                        ' below.
                        CreatePartByLookup(oBom, "Hardware", "BHDDR", "5152420", "Edge Pull", 1, "", "Edge Pull", strProductSequenceCodeFrame, Nothing, Nothing)
                    End If

                    ' Builds one comma-separated bore note for a single stile part of this panel.
                    ' End panels beside an "S" get the gear and face bore note. Handle panels get
                    ' lock, handle and edge-pull bores. Example: ILPanel with "Multi-Point Lock",
                    ' a lever type and an edge pull gives "Multi-Point Gear Bore, Lever Handle
                    ' Bore, Edge Pull Bore". IRPanel with the same answers gives only "Lever
                    ' Handle Bore".
                    Dim HardwareBorePart As String = ""
                    Dim HardwareBoreDesc As String = ""
                    Dim HardwareBoreBOMPart As MultilevelBomPart = Nothing
                    Dim PanelSpecialHandle As Boolean = False
                    ' The end-panel tests come first, so a handle panel that is also the end panel
                    ' beside an "S" gets only the gear bore note and no custom prep questions.
                    If PanelHinging.StartsWith("S") And intPanelSash = 1 Then
                        HardwareBoreDesc = "Left Stile"
                        HardwareBorePart = "Multi-Point Gear Bore, Single Hole Face Bore"
                    ElseIf PanelHinging.EndsWith("S") And intPanelSash = NumTotalPanels Then
                        HardwareBoreDesc = "Right Stile"
                        HardwareBorePart = "Multi-Point Gear Bore, Single Hole Face Bore"
                    ElseIf intPanelSash = ILPanel Or intPanelSash = IRPanel Then
                        'Handle Bore
                        PanelSpecialHandle = True
                        ' The stile depends on which side group the panel is in. A panel numbered
                        ' above NumLPanels gets its left stile, and any other panel its right
                        ' stile. With NumLPanels 2, panel 3 gets "Left Stile" and panel 2 gets
                        ' "Right Stile".
                        If intPanelSash > NumLPanels Then
                            HardwareBoreDesc = "Left Stile"
                        Else
                            HardwareBoreDesc = "Right Stile"
                        End If
                        ' On ILPanel a multi-point or dual point answer becomes a gear bore. For
                        ' other hardware, and for dual point hardware on IRPanel, the raw answer
                        ' is used as the text, such as "Single Point Lock" or "Dual Point Lock". A
                        ' multi-point answer on IRPanel adds nothing at this step.
                        If intPanelSash = ILPanel And strDoorHardware.Contains("Multi-Point") Then
                            HardwareBorePart = "Multi-Point Gear Bore"
                        ElseIf intPanelSash = ILPanel And strDoorHardware.Contains("Dual Point") Then
                            HardwareBorePart = "Dual Point Gear Bore"
                        ElseIf Not strDoorHardware.Contains("Multi-Point") Then
                            HardwareBorePart = strDoorHardware
                        End If
                        ' The handle bore follows the words in the handle type, so "Flush Pull w/o
                        ' Keyed Cylinder" counts as Flush. Madison and Dallas types contain none
                        ' of the three words and add no handle bore.
                        If strDoorHandleType.Contains("Lever") Then
                            If HardwareBorePart <> "" Then HardwareBorePart &= ", "
                            HardwareBorePart &= "Lever Handle Bore"
                        ElseIf strDoorHandleType.Contains("Flush") Then
                            If HardwareBorePart <> "" Then HardwareBorePart &= ", "
                            HardwareBorePart &= "Flush Handle Bore"
                        ElseIf strDoorHandleType.Contains("Custom") Then
                            If HardwareBorePart <> "" Then HardwareBorePart &= ", "
                            HardwareBorePart &= "Custom Handle Bore"
                        End If
                        'edge pull - checking again, will probably be the same below if broken into separate code blocks.
                        If intPanelSash = ILPanel And (strEdgePull = "Yes" Or strEdgePullPrimaryPanel = "Yes") Then
                            If HardwareBorePart <> "" Then HardwareBorePart &= ", "
                            HardwareBorePart &= "Edge Pull Bore"
                        End If
                    End If
                    ' Finds the first part of this panel BOM whose description equals the chosen
                    ' stile. The search runs for every panel, but its result is used only when
                    ' bore text was built. If no part has that description, the bore note is not
                    ' added anywhere.
                    For Each x In oBom.Parts
                        If x.Description = HardwareBoreDesc Then
                            HardwareBoreBOMPart = x
                            Exit For
                        End If
                    Next
                    ' The bore note is added as a "Hardware" instruction on the stile part. Custom
                    ' prep and custom handle-type questions are copied onto it only for handle
                    ' panels, not for the "S"-end gear bores.
                    If HardwareBorePart <> "" Then
                        If Not HardwareBoreBOMPart Is Nothing Then
                            HardwareBoreBOMPart.Instructions.Add(New MultilevelBomInstruction("Hardware", HardwareBorePart))
                            If PanelSpecialHandle Then
                                CreatePartInstructionsFromCustomQuestionList(HardwareBoreBOMPart, QL_CustomPrep)
                                CreatePartInstructionsFromCustomQuestionList(HardwareBoreBOMPart, QL_CustomDoorHandleType)
                            End If
                        End If
                    End If
                End If
            End If
        Next

        ' Strikes and keepers for the frame and astragal are added once per door, after all
        ' panels. Corner sections get none of them.
        If MSDoor Then

            ' Meeting-panel hinging ("LR") puts a part on the astragal BOM: a multi point strike
            ' for a multi-point lock or prep, or a keeper for "Dual Point Lock". "Dual Point Prep"
            ' adds no astragal part here.
            If (strDoorHardware = "Multi-Point Lock" Or strDoorHardware = "Multi-Point Prep") And PanelHinging.Contains("LR") Then
                If Not oBOMAstragal Is Nothing Then
                    CreatePartByLookup(oBOMAstragal, "Hardware", "BHDGP", "5133060", "Multi Point Strike", 1.0!, "", "Multi Point Strike", strProductSequenceCodeFrame, Nothing, Nothing)
                End If
            ElseIf strDoorHardware = "Dual Point Lock" And PanelHinging.Contains("LR") Then
                If Not oBOMAstragal Is Nothing Then
                    CreatePartByLookup(oBOMAstragal, "Hardware", "BHDGP", "5159580", "Keeper 2PT Nexus SS GP", 1.0!, "", "Keeper 2PT Nexus SS GP", strProductSequenceCodeFrame, Nothing, Nothing)
                End If
            End If

            ' Hinging that starts with "R" adds a frame strike or keeper matched to the lock or
            ' prep answer. The single point strike and its boot are added only when the unit type
            ' or the replacement item is "Frame Only".
            If PanelHinging.StartsWith("R") Then
                If (strDoorHardware = "Multi-Point Lock" Or strDoorHardware = "Multi-Point Prep") And PanelHinging.StartsWith("R") Then
                    If Not oBOMFrame Is Nothing Then
                        CreatePartByLookup(oBOMFrame, "Hardware", "BHDGP", "5133060", "Multi Point Strike", 1.0!, "", "Multi Point Strike", strProductSequenceCodeFrame, Nothing, Nothing)
                    End If
                ElseIf (strDoorHardware = "Single Point Lock" Or strDoorHardware = "Single Point Prep") And PanelHinging.StartsWith("R") Then
                    If strUnitType = "Frame Only" Or strReplacementItem = "Frame Only" Then
                        If Not oBOMFrame Is Nothing Then
                            CreatePartByLookup(oBOMFrame, "Hardware", "BHDMS", "", "Strike Single Point Satin Nickel Multi Slide", 1, "Satin Nickel", "Single Point Strike", strProductSequenceCodeFrame, Nothing, Nothing)
                        End If
                        'Used in all finishes, no color sat to escutcheon
                        If Not oBOMFrame Is Nothing Then
                            CreatePartByLookup(oBOMFrame, "Hardware", "BHDMS", "", "Strike Boot Single Point Multi Slide", 1, "", "Single Point Strike Boot", strProductSequenceCodeFrame, Nothing, Nothing)
                        End If
                    End If
                ElseIf strDoorHardware = "Dual Point Lock" Or strDoorHardware = "Dual Point Prep" Then
                    If Not oBOMFrame Is Nothing Then
                        CreatePartByLookup(oBOMFrame, "Hardware", "BHDGP", "5159580", "Keeper 2PT Nexus SS GP", 1.0!, "", "Keeper 2PT Nexus SS GP", strProductSequenceCodeFrame, Nothing, Nothing)
                    End If
                End If
            End If
            ' The same rules apply to hinging that ends in "L". The start and end checks are
            ' independent, so hinging such as "RRLL" passes both and gets two sets of these frame
            ' parts.
            If PanelHinging.EndsWith("L") Then
                If strDoorHardware = "Multi-Point Lock" Or strDoorHardware = "Multi-Point Prep" Then
                    If Not oBOMFrame Is Nothing Then
                        CreatePartByLookup(oBOMFrame, "Hardware", "BHDGP", "5133060", "Multi Point Strike", 1.0!, "", "Multi Point Strike", strProductSequenceCodeFrame, Nothing, Nothing)
                    End If
                ElseIf strDoorHardware = "Single Point Lock" Or strDoorHardware = "Single Point Prep" Then
                    If strUnitType = "Frame Only" Or strReplacementItem = "Frame Only" Then
                        If Not oBOMFrame Is Nothing Then
                            CreatePartByLookup(oBOMFrame, "Hardware", "BHDMS", "", "Strike Single Point Satin Nickel Multi Slide", 1, "Satin Nickel", "Single Point Strike", strProductSequenceCodeFrame, Nothing, Nothing)
                        End If
                        'Used in all finishes, no color sat to escutcheon
                        If Not oBOMFrame Is Nothing Then
                            CreatePartByLookup(oBOMFrame, "Hardware", "BHDMS", "", "Strike Boot Single Point Multi Slide", 1, "", "Single Point Strike Boot", strProductSequenceCodeFrame, Nothing, Nothing)
                        End If
                    End If
                ElseIf strDoorHardware = "Dual Point Lock" Or strDoorHardware = "Dual Point Prep" Then
                    If Not oBOMFrame Is Nothing Then
                        CreatePartByLookup(oBOMFrame, "Hardware", "BHDGP", "5159580", "Keeper 2PT Nexus SS GP", 1.0!, "", "Keeper 2PT Nexus SS GP", strProductSequenceCodeFrame, Nothing, Nothing)
                    End If
                End If
            End If

            ' A multi point strike is added to the frame for every non-corner door whatever the
            ' lock answer is: two when the hinging both starts and ends with "S", otherwise one.
            ' Example: "SLLS" gives 2. "LLRR" with a multi-point lock gives 1 here in addition to
            ' the astragal strike above.
            If PanelHinging.StartsWith("S") And PanelHinging.EndsWith("S") Then
                If Not oBOMFrame Is Nothing Then
                    CreatePartByLookup(oBOMFrame, "Hardware", "BHDGP", "5133060", "Multi Point Strike", 2, "", "Multi Point Strike", strProductSequenceCodeFrame, Nothing, Nothing)
                End If
            Else
                If Not oBOMFrame Is Nothing Then
                    CreatePartByLookup(oBOMFrame, "Hardware", "BHDGP", "5133060", "Multi Point Strike", 1, "", "Multi Point Strike", strProductSequenceCodeFrame, Nothing, Nothing)
                End If
            End If
        End If

        ' Accessory-pack parts are skipped entirely when there is no accessory pack BOM.
        If Not oBOMAccPack Is Nothing Then
            If Not MSDoor Then
                ' A corner section gets only the travel bag, and only for a "Yes" answer. It
                ' receives the shared instruction list as it stands after the panel loop.
                If strTravelBag = "Yes" Then CreatePartByLookup(oBOMAccPack, "Container", "BMDIS", "5129670", "Black Corner Section Bag", 1, "", _
                               "Corner Section Bag", strProductSequenceCodeFrame, mblInstructions, Nothing)
            Else
                'Foam Head Block
                fkRollerQty = 0
                ' Foam head blocks: for each track after the first, one block per side whose panel
                ' count reaches that track number. Example: 3 tracks, 3 left panels and 2 right
                ' panels give 2 for track 2 and 1 for track 3, so 3 in total. With 0 or 1 track
                ' the count stays 0 and no block is added.
                For i As Integer = 1 To NumTracks
                    If i > 1 Then
                        If NumLPanels >= i Then fkRollerQty = fkRollerQty + 1
                        If NumRPanels >= i Then fkRollerQty = fkRollerQty + 1
                    End If
                Next
                If fkRollerQty > 0 Then
                    mblInstructions.Add(New MultilevelBomInstruction("Applied To", "Head Track"))
                    mblInstructions.Add(New MultilevelBomInstruction("Applied To (Assembly Name)", "Frame"))
                    CreatePartByLookup(oBOMAccPack, "Foam", "BFMSD", "5153810", "Foam Head Block", fkRollerQty, "", "Foam Head Block", strProductSequenceCodeFrame, mblInstructions, Nothing)
                End If

                'Foam Weep Baffle, 16" x 3.5" reticulated foam.
                fkRollerQty = CSng(Math.Ceiling((SourceWindow.Width - 6) / 16) - 1 + 2)
                ' The weep baffle count is the ceiling of (width − 6) / 16 plus 1, because the −1
                ' + 2 nets to +1. Example: width 150 gives ceiling(9) + 1 = 10, and width 151
                ' gives ceiling(9.0625) + 1 = 11. A width of 6 still gives 1.
                If fkRollerQty > 0 Then
                    mblInstructions.Add(New MultilevelBomInstruction("Applied To", "Sill Track"))
                    mblInstructions.Add(New MultilevelBomInstruction("Applied To (Assembly Name)", "Frame"))
                    strPartNumber = "5157790"
                    CreatePartByLookup(oBOMAccPack, "Foam", "BFMSD", strPartNumber, "Reticulated Foam Weep Baffle", fkRollerQty, "", "Reticulated Foam Weep Baffle", strProductSequenceCodeFrame, mblInstructions, Nothing)
                End If

                'Sill Nosing
                mblInstructions.Add(New MultilevelBomInstruction("Applied To", "Nosing"))
                mblInstructions.Add(New MultilevelBomInstruction("Applied To (Assembly Name)", "Frame"))
                ' One nosing screw pack is added per non-corner door, tagged for the frame nosing.
                CreatePartByLookup(oBOMAccPack, "Hardware", "BHDMS", "", "Nosing Screw Pack Multi Slide", 1, "", "Nosing Screw Pack", strProductSequenceCodeFrame, mblInstructions, Nothing)

                'Frame Assembly Screws
                mblInstructions.Add(New MultilevelBomInstruction("Applied To", "Frame"))
                mblInstructions.Add(New MultilevelBomInstruction("Applied To (Assembly Name)", "Frame"))
                ' Frame assembly screw packs are one per track, so a blank or non-numeric track
                ' answer passes a quantity of 0.
                CreatePartByLookup(oBOMAccPack, "Hardware", "BHDMS", "", "Frame Assembly Screw Pack Multi Slide", NumTracks, "", "Frame Assembly Screw Pack", strProductSequenceCodeFrame, mblInstructions, Nothing)
                'Add screws for extra top/bottom splice during transportation.
                fkRollerQty = 1
                ' The sill screw-pack count is 2 when the width minus 1.875 exceeds 144, that is,
                ' for a width above 145.875, and 1 otherwise. It is then multiplied by the track
                ' count. Example: width 150 and 3 tracks give 2 × 3 = 6, and width 140 gives 1 × 3
                ' = 3.
                If SourceWindow.Width - 1.875 > 144 Then fkRollerQty += 1 'sill splice screws
                fkRollerQty *= NumTracks
                mblInstructions.Add(New MultilevelBomInstruction("Applied To", "Sill"))
                mblInstructions.Add(New MultilevelBomInstruction("Applied To (Assembly Name)", "Frame"))
                CreatePartByLookup(oBOMAccPack, "Hardware", "BHDMS", "", "Sill Install Screw Pack Multi Slide", fkRollerQty, "", "Sill Install Screw Pack", strProductSequenceCodeFrame, mblInstructions, Nothing)
                'Add screws for extra top/bottom splice during transportation.
                fkRollerQty = 1
                ' The head/side screw packs use the same width threshold and track multiplier as
                ' the sill packs, so for any door both counts are equal.
                If SourceWindow.Width - 1.875 > 144 Then fkRollerQty += 1 'head/side splice screws
                fkRollerQty *= NumTracks
                mblInstructions.Add(New MultilevelBomInstruction("Applied To", "Head/Side"))
                mblInstructions.Add(New MultilevelBomInstruction("Applied To (Assembly Name)", "Frame"))
                CreatePartByLookup(oBOMAccPack, "Hardware", "BHDMS", "", "Head/Side Install Screw Pack Multi Slide", fkRollerQty, "", "Head/Side Install Screw Pack", strProductSequenceCodeFrame, mblInstructions, Nothing)

                'Sill Nosing Seal Pack
                mblInstructions.Add(New MultilevelBomInstruction("Applied To", "Nail Fin"))
                mblInstructions.Add(New MultilevelBomInstruction("Applied To (Assembly Name)", "Frame"))
                ' Two corner seal packs, one for the nail fin and one for the frame nosing, are
                ' added for every non-corner door that has an accessory pack.
                CreatePartByLookup(oBOMAccPack, "Hardware", "BHDMS", "", "Foam Nail Fin Corner Seal Pack Multi Slide", 1, "", "Foam Nail Fin Corner Seal Pack", strProductSequenceCodeFrame, mblInstructions, Nothing)
                mblInstructions.Add(New MultilevelBomInstruction("Applied To", "Frame Nosing"))
                mblInstructions.Add(New MultilevelBomInstruction("Applied To (Assembly Name)", "Frame"))
                CreatePartByLookup(oBOMAccPack, "Hardware", "BHDMS", "", "Frame Nosing Corner Seal Pack Multi Slide", 1, "", "Frame Nosing Corner Seal Pack", strProductSequenceCodeFrame, mblInstructions, Nothing)

                ' Pocket parts are counted by NumTotalPocketPanels: 1 for a one-sided pocket, 2
                ' for both sides. The screw and spacer pack names include the frame thickness
                ' answer, so each thickness gives a different part name.
                If NumTotalPocketPanels > 0 Then
                    'Products that should use this resource -- May not be able to change the pocket size any lower as they have a prefab Part Number.
                    'FixedLiteLKG, StrongBuildKG, WindowClassLKG, AmbassadorSSKG, MilleniumCSKG, MilleniumFTSh...
                    mblInstructions.Add(New MultilevelBomInstruction("Applied To", "Post Interlock"))
                    mblInstructions.Add(New MultilevelBomInstruction("Applied To (Assembly Name)", "Frame"))
                    strPartName = "Post Interlock Screw Pack Multi Slide " & strFrameThickness
                    CreatePartByLookup(oBOMAccPack, "Hardware", "BHDMS", "", strPartName, NumTotalPocketPanels, "", "Post Interlock Screw Pack", strProductSequenceCodeFrame, mblInstructions, Nothing)
                    'Products whose spacer pack optional lengths end at => 5 7/8".
                    'Also converts so that spacer is used vs 1/8" fin for out of plane prevention.
                    mblInstructions.Add(New MultilevelBomInstruction("Applied To", "Post Interlock"))
                    mblInstructions.Add(New MultilevelBomInstruction("Applied To (Assembly Name)", "Frame"))
                    strPartName = "Post Interlock Spacer Pack Multi Slide " & strFrameThickness & " w/ Sill Nosing"
                    CreatePartByLookup(oBOMAccPack, "Hardware", "BHDMS", "", strPartName, NumTotalPocketPanels, "", "Post Interlock Spacer Pack", strProductSequenceCodeFrame, mblInstructions, Nothing)
                    'Post Extension Components are located in the Finish Items / residing BOM under pocket panels.

                    mblInstructions.Add(New MultilevelBomInstruction("Applied To", "Follower"))
                    mblInstructions.Add(New MultilevelBomInstruction("Applied To (Assembly Name)", "Frame"))
                    ' The follower screw pack, the aluminum follower and the wood follower are
                    ' each added with a quantity of NumTotalPocketPanels. The two followers pass
                    ' empty strings where other calls pass "Hardware" and a code, and they repeat
                    ' their name as the part number argument.
                    CreatePartByLookup(oBOMAccPack, "Hardware", "BHDMS", "", "Follower Assembly Screw Pack Multi Slide", NumTotalPocketPanels, "", "Follower Assembly Screw Pack", strProductSequenceCodeFrame, mblInstructions, Nothing)
                    'Aluminum Follower
                    CreatePartByLookup(oBOMAccPack, "", "", "Aluminum Follower", "Aluminum Follower", NumTotalPocketPanels, "", "Aluminum Follower", strProductSequenceCodeFrame, mblInstructions, Nothing)
                    'Wood Follower
                    CreatePartByLookup(oBOMAccPack, "", "", "Wood Follower", "Wood Follower", NumTotalPocketPanels, "", "Wood Follower", strProductSequenceCodeFrame, mblInstructions, Nothing)
                End If

                'Panel Bumper (rubber bumper)
                fkRollerQty = 0
                ' Bumpers count two per "L" letter when there is no pocket or only a right pocket,
                ' and two per "R" letter when there is no pocket or only a left pocket. "S"
                ' letters never count, and "Pocket on Both Sides" adds none. Example: "LLLRR" with
                ' no pocket gives 6 + 4 = 10. With "Pocket on Left - OSV" only the R letters
                ' count, giving 4.
                If PocketQ_Value = "No Pocket(s)" Or PocketQ_Value = "Pocket on Right - OSV" Then
                    For Each Letter As Char In PanelHinging
                        If CStr(Letter) = "L" Then fkRollerQty += 2
                    Next
                End If
                If PocketQ_Value = "No Pocket(s)" Or PocketQ_Value = "Pocket on Left - OSV" Then
                    For Each Letter As Char In PanelHinging
                        If CStr(Letter) = "R" Then fkRollerQty += 2
                    Next
                End If
                If fkRollerQty > 0 Then
                    mblInstructions.Add(New MultilevelBomInstruction("Applied To", "Side Tracks"))
                    mblInstructions.Add(New MultilevelBomInstruction("Applied To (Assembly Name)", "Frame"))
                    strPartNumber = "5155750"
                    CreatePartByLookup(oBOMAccPack, "Hardware", "", strPartNumber, "Panel Bumper", fkRollerQty, "", "Panel Bumper", strProductSequenceCodeFrame, mblInstructions, Nothing)
                End If

                ' The astragal part goes into the accessory pack, not the astragal BOM, and is
                ' added only when an astragal BOM exists.
                If Not oBOMAstragal Is Nothing Then
                    'Center Astragal
                    CreatePartByLookup(oBOMAccPack, "", "", "Astragal", "Astragal", 1, "", "Astragal", strProductSequenceCodeFrame, mblInstructions, Nothing)
                End If

                'Install Instructions for Frame
                strPartName = "Multi Slide Door Install Instructions"
                ' One frame install instruction sheet is added per non-corner door, as the last
                ' accessory-pack part.
                CreatePartByLookup(oBOMAccPack, "", "", "Install Instructions", strPartName, 1, "", "Install Instructions", strProductSequenceCodeFrame, mblInstructions, Nothing)
            End If
        End If

    End Sub
#End Region

End Class
#If Not VSA_MAKE_DLL Then
#End If
