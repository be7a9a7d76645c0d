' Builds the cut-part list for one sash of a two- or three-panel Forgent sliding window, then
' regroups part of that list into nested sub-assemblies. Answers read once at the top (colours,
' model, hinging, sub unit type, component part type) steer every later branch, and the segments
' come from the glass sub-unit matched to the sash by its position. Inside the segment loop, one
' set of working variables (m_Part, pDesc, m_SubCategory, nLength, m_Quantity) and a single
' instruction list serve every part. Each part must therefore set its own values before it calls
' CreatePartByLookup, and any step that reads the newest part relies on that call having just
' appended it. The regrouping after the loop only copies and tags parts already in oAssembly, so
' it must run after every part is built, and its nested groups read an instruction that the
' cut-parts step copies first.
Imports TormeVex
Imports WeltaRia.PKLibrary.SharedLibrary

Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary

#Region "Forgent"
    ''' <summary>
    ''' Adds the cut parts of one sash of a Forgent sliding window to oAssembly. The sash is chosen
    ''' by oAssembly.Name, which must be "Sash - Left", "Sash - Center" or "Sash - Right". For each
    ''' segment of that sash it adds the rail or stile, then the meeting-side parts, glazing bead
    ''' parts, covers and shims for that side. After the loop, complete units and sash-only orders
    ''' that name this sash get the glazing-related parts copied into nested sub-assemblies.
    ''' </summary>
    Private Sub CreateBOMParts_Forgent_SlidingWindow2_Sash(ByVal oWindow As AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal oSegs() As CompSegment)
        ' Computed once from oWindow and its parent common, then passed unchanged to every
        ' CreatePartByLookup call in this method. All parts of this sash, on every segment and in
        ' every branch, therefore carry the same value in that argument. It is not taken from the
        ' glass sub-unit chosen further down.
        Dim sCommand As String = CustomString("ReturnProductSequenceCodeSash", oWindow.ParentCommon, oWindow)
        '*******************************
        'Create Assembly / Part Dictionary
        '   The next steps are to add all the parts in each assembly with the path 
        '   needed to link to the Manage Cut Part List (Then piece count is 
        '   summerized by part across the window.)
        '*******************************

        '*******************************
        'Get Window variables
        '*******************************
        Dim oVSACommon As VSACommon = oWindow.ParentCommon

        ' Read from the first window of the common, not from oWindow, so every sash sees the
        ' unit-level answer. An empty answer is replaced from "Replacement Component Part Type"
        ' the first time a glazing bead part is built. Once it is filled, the later fallbacks do
        ' nothing.
        Dim sUnitSubunitQuestion2 = GetQuestionCurrentBackEndValue(oVSACommon.Windows.Item(0), "Unit", "Component Part Type")
        ' Read from oWindow and used for two things. On glazing bead replacement orders,
        ' whole-string tests against "Left", "Right" and "Center" decide which sash gets component
        ' instructions. After the loop, it chooses the sash-only regrouping flags. Values such as
        ' "Left & Right" or "All" match none of the three sash tests, so on those orders no part
        ' gets component instructions, although regrouping still runs for them.
        Dim sSubUnitType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sub Unit Type")
        Dim sPerformance As String = GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance")
        ' Matched by substring, not equality: "Wood" chooses the frame colour, then "Glastra/Wood"
        ' and "Glastra" choose the parts for each sash. A model whose text contains "Wood" but not
        ' "Glastra/Wood" therefore gets the interior colour text as its frame colour, but if it
        ' contains "Glastra" it still takes the vinyl part branches. A model matching none of
        ' these gets only profiles, shims and, on the center sash, the side interlocks.
        Dim sModel = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model")
        ' Both colour objects go to every colour lookup below in the same order, exterior first
        ' and interior second. Only the layering pattern string changes between those calls, so
        ' the patterns alone make Back, FrontH, BackH and the vinyl frame colour differ.
        Dim oinColor As CSSharedFunctions.MilenixSpeciesFinishColorInfo = GetSpeciesFinishColorDescription(oWindow, "Sash", "Interior")
        Dim oexColor As CSSharedFunctions.MilenixSpeciesFinishColorInfo = GetSpeciesFinishColorDescription(oWindow, "Sash", "Exterior")
        ' Each lookup applies a different layering pattern to the same interior and exterior
        ' colours. Back is used on rails and stiles; FrontH and BackH are used on interlocks.
        Dim sExtrusionColorBack As String = CreateBOMParts_ForgentColor_LookUp(oexColor, oinColor, "Film | Base Color | Film")
        Dim sExtrusionColorFront As String = ""
        Dim sExtrusionColorFrontH As String
        ' Starts empty but is overwritten by one branch or the other of the model test below, so
        ' this empty start value never reaches a part. What it finally holds is either text built
        ' from the interior colour and finish, or a colour lookup result, depending on the model
        ' text.
        Dim sExtrusionColorFrame As String = ""
        ' FrontH colours the MW012 interlock on the left sash when a two-panel window is not
        ' hinged AF, on the right sash when it is hinged AF, and on both stiles of the center
        ' sash. Unlike BackH below, it is never trimmed, so a FrontH value ending in Midnight or
        ' Bronze keeps that word.
        sExtrusionColorFrontH = CreateBOMParts_ForgentColor_LookUp(oexColor, oinColor, "Film | Base Color | No Film")
        Dim sExtrusionColorBackH As String
        ' BackH is used only in the vinyl branches: on the left sash's interlock for AF or
        ' three-panel windows, and on the right sash's interlock for any hinging other than AF.
        ' The wood branches never read it, so the suffix trimming just below changes vinyl parts
        ' only.
        sExtrusionColorBackH = CreateBOMParts_ForgentColor_LookUp(oexColor, oinColor, "Base Color | Film")
        ' Strips the trailing colour word together with the three characters in front of it: 11 is
        ' the 8 letters of "Midnight" plus 3, and 9 is the 6 letters of "Bronze" plus 3. For
        ' example, a 30-character value ending in "Midnight" keeps its first 19 characters. The
        ' value must hold at least those three characters before the word, or Remove throws.
        If sExtrusionColorBackH.EndsWith("Midnight") Then sExtrusionColorBackH = sExtrusionColorBackH.Remove(sExtrusionColorBackH.Length - 11, 11)
        If sExtrusionColorBackH.EndsWith("Bronze") Then sExtrusionColorBackH = sExtrusionColorBackH.Remove(sExtrusionColorBackH.Length - 9, 9)

        ' These come from the same exterior and interior descriptions as oexColor and oinColor,
        ' split into base colour, finish and colour.
        Dim sSashBaseColor As String = GetSpeciesFinishColorDescription(oWindow, "Sash", "Exterior").BaseColor
        Dim sSashFinish As String = GetSpeciesFinishColorDescription(oWindow, "Sash", "Exterior").Finish
        ' Written as the "Interior Finish" instruction on rails, stiles, the Gray glazing bead
        ' receptors and the MW012 interlocks of the left sash. The wood covers and the check rail
        ' lift record the frame colour under that same instruction name instead.
        Dim sSashInteriorFinish As String = GetSpeciesFinishColorDescription(oWindow, "Sash", "Interior").Finish
        ' Used only to build the wood frame colour below, where the interior finish from the line
        ' above follows it after a single space.
        Dim sSashInteriorColor As String = GetSpeciesFinishColorDescription(oWindow, "Sash", "Interior").Color
        Dim sProductName As String = CustomString("ReturnWindowProductName", Nothing, oWindow)
        ' The Hinging answer is used as the meeting rail style. Only "AF" and "FA" are tested
        ' below; any other value takes the non-AF path wherever an Else exists.
        Dim sSashMeetingRailStyle As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging")
        ' Wood models build the frame colour as the interior colour text, a space, then the
        ' interior finish text. This colour goes on the wood covers, the check rail lift and the
        ' vinyl glazing bead.
        If sModel.Contains("Wood") Then
            ' For example, an interior colour of "Oak" and a finish of "Stain" give "Oak Stain".
            ' The text is built directly, not through CreateBOMParts_ForgentColor_LookUp, so it
            ' follows whatever wording GetSpeciesFinishColorDescription returns. An empty colour
            ' gives a value that begins with a space, and an empty finish gives one that ends with
            ' a space.
            sExtrusionColorFrame = sSashInteriorColor & " " & sSashInteriorFinish
        Else
            ' Uses the same "Base Color | Film" pattern as BackH but skips the Midnight and Bronze
            ' trimming. For those two colours, the vinyl glazing bead and the trimmed interlock
            ' colour can therefore differ, although both start from the same pattern and the same
            ' two colour objects.
            sExtrusionColorFrame = CreateBOMParts_ForgentColor_LookUp(oexColor, oinColor, "Base Color | Film")
        End If


        ' Picks the glass sub-unit that belongs to this sash by its position in FindSubUnits
        ' order. On a three-panel window that is first for left, second for center and third for
        ' right; on a two-panel window it is first for left and second for right. Continue For
        ' skips ahead until the wanted position comes up, and Exit For stops there. If the
        ' assembly name matches no position, oWidow stays Nothing and the segment lookup below
        ' cannot run.
        Dim oWidow As AWindow = Nothing
        ' Counts sub-units from 1 and is incremented before the name tests, so the first sub-unit
        ' returned is position 1. It is never reset, and the loop stops as soon as the wanted
        ' position is reached, so sub-units after the match are neither counted nor visited.
        Dim counter As Integer = 0
        For Each miAsse As AWindow In FindSubUnits(oWindow, "Glass")
            counter += 1
            ' Called with oWindow on each pass, not with the sub-unit being visited, so the choice
            ' between the three-panel and two-panel position rules follows the whole window.
            If CC_IsForgentTripleSlidingWindow(oWindow) Then
                Select Case oAssembly.Name
                    Case "Sash - Left"
                        ' When the name matches but its position has not yet come up, Continue For
                        ' moves to the next sub-unit. When the name matches no Case at all,
                        ' control leaves the Select and the loop also moves on. An unknown
                        ' assembly name therefore scans every sub-unit without choosing one.
                        If counter <> 1 Then Continue For
                        oWidow = miAsse
                        Exit For
                    Case "Sash - Center"
                        If counter <> 2 Then Continue For
                        oWidow = miAsse
                        Exit For
                    Case "Sash - Right"
                        If counter <> 3 Then Continue For
                        oWidow = miAsse
                        Exit For
                End Select
            Else
                ' The two-panel rules have no Center case, so a "Sash - Center" assembly on a
                ' two-panel window never selects a sub-unit. Even if three sub-units come back
                ' here, "Sash - Right" still takes the second one, not the third.
                Select Case oAssembly.Name
                    Case "Sash - Left"
                        If counter <> 1 Then Continue For
                        oWidow = miAsse
                        Exit For
                    Case "Sash - Right"
                        If counter <> 2 Then Continue For
                        oWidow = miAsse
                        Exit For
                End Select
            End If

        Next
        ' Segments come from the first glass of the chosen sub-unit, using its window type and
        ' facing, not from oSegs.
        Dim oSashSegs() As CompSegment = CalcComLengthHelpers.CalcCompLengths(CalcComLengthHelpers.GetCompSegments(oWidow.glass(0).GlassSegments, oWidow.WindowType, oWidow.Facing), Nothing)
        ' One list object is passed to every CreatePartByLookup call in this method, and nothing
        ' here clears it between parts.
        Dim oinstList As MultilevelBomInstructionList = New MultilevelBomInstructionList
        ' Receives the chosen glass sub-unit, not oWindow, and runs before any part is added to
        ' oAssembly. It is reached only after the segment lookup above has succeeded, so oWidow is
        ' set by then.
        AddSpeciesFinishAssemblyInstructions_WindowSash(oWidow, oAssembly)

        Dim sSashTubeColor As String = ""
        '*******************************
        'get window Height
        '*******************************
        Dim nWinHeight As Single = oWindow.Height
        Dim SWidth As Single = oWindow.Width
        Dim m_Part As String = ""
        Dim pDesc As String = ""
        Dim m_SubCategory As String = ""
        Dim m_UOM As String = ""
        Dim nLength As Single = 0.0
        Dim m_Orientation As String = ""
        Dim m_Quantity As Single = 0.0
        Dim bSillOnly As Boolean = False
        If oAssembly.Name = "Sash - Left" Then
            bSillOnly = True
        End If

        Dim oSize As CompSettings
        ' Orientation names tested below are read after rotation, so "LeftSide" and "RightSide"
        ' refer to the rotated segments.
        oSashSegs = RotateCompSegments(oSashSegs)


        ' Runs once per segment. Parts that sit outside an orientation test, such as the glass
        ' shims and the center glazing bead, are added once for every segment.
        For Each oObSeg As CompSegment In oSashSegs
            ' For an enumeration, ToString gives the member name, so the tests below compare
            ' against names such as "Head" or "LeftSide". The comparisons are case-sensitive
            ' whole-string equality, so a name spelled any other way falls through every
            ' orientation test in the loop.
            Dim sOrientation As String = oObSeg.Orientation.ToString
            Dim nHeadHKH As Single = 0
            Dim nSillHKS As Single = 0
            Dim nHeadHSH As Single = 0
            Dim nHeadHEH As Single = 0
            Dim nSillHES As Single = 0
            Dim nSillHSS As Single = 0
            Dim nV4VCH As Single = 0
            Dim nV4VCS As Single = 0
            Dim nV5S As Single = 0
            Dim nV5E As Single = 0
            Dim nV3VCH As Single = 0
            Dim nV3VCS As Single = 0
            Dim nVExt As Single = 0
            Dim nSillExt As Single = nV5E
            Dim orientationh As String = ""
            ' Any orientation other than these four leaves orientationh empty and also skips the
            ' rail and stile branches.
            Select Case sOrientation
                Case "Head", "Sill"
                    ' orientationh becomes the "Orientation" instruction of every part built on
                    ' this segment. It also goes into the sub category of most meeting-side parts,
                    ' so those parts record "Horizontal" or "Vertical" rather than the side name.
                    orientationh = "Horizontal"
                Case "LeftSide", "RightSide"
                    orientationh = "Vertical"
            End Select
            ' m_Part, pDesc and m_SubCategory are shared across all branches, so each part must
            ' set all three before its CreatePartByLookup call. This line resets the rail and
            ' stile profile at the start of every segment.
            m_Part = "MW004"
            ' Rails and stiles share profile MW004 and the Back colour and differ only in
            ' description and cut length. Head and sill segments become rails, and the two sides
            ' become stiles.
            If sOrientation = "Head" Or sOrientation = "Sill" Then
                pDesc = "Rail"
                m_SubCategory = BOM_CreatePartDescription(pDesc, "", sExtrusionColorBack, "")

                ' The cut length is looked up with the generic "Rail" description, before the
                ' rename to "Top Rail" or "Bottom Rail" below. Moving the rename above this call
                ' would change the key the lookup receives.
                nLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, m_Part, sOrientation, pDesc)

                m_Quantity = 1.0

                oinstList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                oinstList.Add(New MultilevelBomInstruction("Interior Finish", sSashInteriorFinish))
                ' CStr converts the Single to text using the current culture. A cut length of 35.5
                ' is written as "35.5" under a culture that uses a period for decimals, and with a
                ' comma under one that uses a comma. Whole values such as 36 are written as "36",
                ' with no decimal part.
                oinstList.Add(New MultilevelBomInstruction("Cut Length", CStr(nLength)))
                oinstList.Add(New MultilevelBomInstruction("Quantity", CStr(m_Quantity)))
                oinstList.Add(New MultilevelBomInstruction("Part Orientation", sOrientation))
                oinstList.Add(New MultilevelBomInstruction("Orientation", orientationh))
                ' Every sash assembly name contains Left, Right or Center, so for those assemblies
                ' the plain "Rail" text never reaches CreatePartByLookup. The sub category is
                ' rebuilt after the rename for that reason.
                If (oAssembly.Name.Contains("Left") Or oAssembly.Name.Contains("Right") Or oAssembly.Name.Contains("Center")) And sOrientation = "Head" Then
                    pDesc = "Top Rail"
                End If
                ' Checked separately from the head test. A segment has one orientation, so at most
                ' one of the two renames applies, and side segments never reach this branch.
                If (oAssembly.Name.Contains("Left") Or oAssembly.Name.Contains("Right") Or oAssembly.Name.Contains("Center")) And sOrientation = "Sill" Then
                    pDesc = "Bottom Rail"
                End If
                m_SubCategory = BOM_CreatePartDescription(pDesc, "", sExtrusionColorBack, "")
                ' Extrusions and wood parts pass m_Part in both part-number positions, while the
                ' glass shims pass the fixed 1100000241 in the second one. The category text
                ' ("Vinyl Extrusion", "Wood Part", "Vinyl Component") changes with the material,
                ' and the colour is passed as its own argument.
                CreatePartByLookup(oAssembly, "Vinyl Extrusion", m_Part, m_Part, m_SubCategory, m_Quantity, sExtrusionColorBack, pDesc, sCommand, oinstList)
            ElseIf sOrientation = "LeftSide" Or sOrientation = "RightSide" Then
                ' Every side segment starts as a plain stile. The hinging and three-panel rules
                ' below may rename it, and a stile on an assembly whose name holds none of Left,
                ' Right or Center keeps the plain name.
                pDesc = "Stile"

                ' AF and FA mirror each other. AF makes the left sash's right stile the lock stile
                ' and the right sash's left stile the keeper; FA swaps them. Outer stiles keep the
                ' plain "Stile" name, and a hinging value other than AF or FA leaves every stile
                ' plain on two-panel windows.
                If sSashMeetingRailStyle = "AF" Then
                    ' Contains is used, so any name holding "Left" qualifies, not only "Sash -
                    ' Left". Worked case: on a two-panel window hinged AF, the left sash's
                    ' RightSide becomes "Lock Stile" and its LeftSide stays "Stile".
                    If oAssembly.Name.Contains("Left") And sOrientation = "RightSide" Then
                        pDesc = "Lock Stile"
                    ElseIf oAssembly.Name.Contains("Right") And sOrientation = "LeftSide" Then
                        pDesc = "Keeper Stile"
                    End If
                ElseIf sSashMeetingRailStyle = "FA" Then
                    If oAssembly.Name.Contains("Left") And sOrientation = "RightSide" Then
                        pDesc = "Keeper Stile"
                    ElseIf oAssembly.Name.Contains("Right") And sOrientation = "LeftSide" Then
                        pDesc = "Lock Stile"
                    End If
                End If
                ' This runs after the hinging rules, so on three-panel windows it overrides them.
                ' The meeting stiles of both outer sashes become lock stiles, and both stiles of
                ' the center sash become keepers, whatever the hinging value.
                If CC_IsForgentTripleSlidingWindow(oWindow) Then
                    ' Worked case: on a three-panel window hinged FA, the hinging rule first makes
                    ' the left sash's RightSide a "Keeper Stile", then this block renames it to
                    ' "Lock Stile" before the cut length is looked up.
                    If oAssembly.Name.Contains("Left") And sOrientation = "RightSide" Then
                        pDesc = "Lock Stile"
                    ElseIf oAssembly.Name.Contains("Right") And sOrientation = "LeftSide" Then
                        pDesc = "Lock Stile"
                    ElseIf oAssembly.Name.Contains("Center") And (sOrientation = "LeftSide" Or sOrientation = "RightSide") Then
                        ' Both sides of the center sash take this name, so each three-panel window
                        ' yields two keeper stiles for its center sash, one for each side segment.
                        pDesc = "Keeper Stile"
                    End If
                End If
                ' Unlike the rails, the stile cut length is looked up with the final stile name.
                ' Lock, keeper and plain stiles can therefore come back with different lengths.
                nLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, m_Part, sOrientation, pDesc)

                m_Quantity = 1.0

                oinstList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                oinstList.Add(New MultilevelBomInstruction("Interior Finish", sSashInteriorFinish))
                oinstList.Add(New MultilevelBomInstruction("Cut Length", CStr(nLength)))
                oinstList.Add(New MultilevelBomInstruction("Quantity", CStr(m_Quantity)))
                oinstList.Add(New MultilevelBomInstruction("Part Orientation", sOrientation))
                oinstList.Add(New MultilevelBomInstruction("Orientation", orientationh))

                ' Built from the final stile name, so lock, keeper and plain stiles each get their
                ' own sub category as well as their own cut length.
                m_SubCategory = BOM_CreatePartDescription(pDesc, "", sExtrusionColorBack, "")
                CreatePartByLookup(oAssembly, "Vinyl Extrusion", m_Part, m_Part, m_SubCategory, m_Quantity, sExtrusionColorBack, pDesc, sCommand, oinstList)
            End If
            ' The three outer tests compare the whole assembly name. Any name other than the three
            ' exact sash names adds only the rail or stile above for each segment: no meeting-side
            ' parts, glazing parts or shims.
            If oAssembly.Name = "Sash - Left" Then
                ' "Glastra/Wood" must be tested before "Glastra", because "Glastra" also matches
                ' wood models. A model that matches neither adds no left-sash parts beyond its
                ' rail or stile and the glass shims.
                If sModel.Contains("Glastra/Wood") Then ' wood parts
                    ' Only the rotated RightSide counts as the left sash's meeting side. The other
                    ' three segments skip straight to the glazing bead receptor below.
                    If sOrientation = "RightSide" Then
                        ' Meeting side of the left sash. AF or three-panel windows get the
                        ' interlock receptor in fixed Sahara plus a pine check rail lift in the
                        ' frame colour. FA two-panel windows get the interlock in the FrontH
                        ' colour instead.
                        If sSashMeetingRailStyle = "AF" Or CC_IsForgentTripleSlidingWindow(oWindow) Then 'RightSide
                            m_Part = "MW030"
                            pDesc = "Interlock Receptor"
                            ' Meeting-side parts build their sub category with orientationh, while
                            ' the glazing parts below use the side name.
                            m_SubCategory = BOM_CreatePartDescription(pDesc, "", "Sahara", orientationh)

                            ' The receptor's cut length is looked up by its own part number and
                            ' description with the segment orientation, separately from the stile
                            ' length found earlier for the same side.
                            nLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, m_Part, sOrientation, pDesc)

                            m_Quantity = 1.0

                            oinstList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                            ' The colour is fixed to Sahara in the sub category, the instruction
                            ' and the colour argument alike, and no "Interior Finish" is added for
                            ' the receptor. Neither ordered colour affects it.
                            oinstList.Add(New MultilevelBomInstruction("Color", "Sahara"))
                            oinstList.Add(New MultilevelBomInstruction("Cut Length", CStr(nLength)))
                            oinstList.Add(New MultilevelBomInstruction("Quantity", CStr(m_Quantity)))
                            oinstList.Add(New MultilevelBomInstruction("Orientation", orientationh))
                            CreatePartByLookup(oAssembly, "Vinyl Extrusion", m_Part, m_Part, m_SubCategory, m_Quantity, "Sahara", pDesc, sCommand, oinstList)
                            ' m_Part and pDesc are overwritten right after the receptor is
                            ' created. The lift needs its own sub category, cut length and
                            ' instructions.
                            m_Part = "1449"
                            pDesc = "CheckRail Lift"

                            m_SubCategory = BOM_CreatePartDescription(pDesc, "", sExtrusionColorFrame, orientationh)

                            nLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, m_Part, sOrientation, pDesc)

                            m_Quantity = 1.0

                            oinstList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                            oinstList.Add(New MultilevelBomInstruction("Color", sExtrusionColorFrame))
                            oinstList.Add(New MultilevelBomInstruction("Interior Finish", sExtrusionColorFrame))
                            oinstList.Add(New MultilevelBomInstruction("Cut Length", CStr(nLength)))
                            oinstList.Add(New MultilevelBomInstruction("Quantity", CStr(m_Quantity)))
                            ' The lift is recorded as a wood part with species Pine, and the frame
                            ' colour goes under both "Color" and "Interior Finish".
                            oinstList.Add(New MultilevelBomInstruction("Species", "Pine"))
                            oinstList.Add(New MultilevelBomInstruction("Orientation", orientationh))
                            CreatePartByLookup(oAssembly, "Wood Part", m_Part, m_Part, m_SubCategory, m_Quantity, sExtrusionColorFrame, pDesc, sCommand, oinstList)


                        Else
                            m_Part = "MW012"
                            pDesc = "Interlock"
                            ' This path builds its sub category with orientationh ("Vertical"),
                            ' takes its colour from FrontH, and records the interior finish as
                            ' well as the colour.
                            m_SubCategory = BOM_CreatePartDescription(pDesc, "", sExtrusionColorFrontH, orientationh)

                            nLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, m_Part, sOrientation, pDesc)

                            m_Quantity = 1.0

                            oinstList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                            oinstList.Add(New MultilevelBomInstruction("Interior Finish", sSashInteriorFinish))
                            oinstList.Add(New MultilevelBomInstruction("Color", sExtrusionColorFrontH))
                            oinstList.Add(New MultilevelBomInstruction("Cut Length", CStr(nLength)))
                            oinstList.Add(New MultilevelBomInstruction("Quantity", CStr(m_Quantity)))
                            oinstList.Add(New MultilevelBomInstruction("Orientation", orientationh))
                            CreatePartByLookup(oAssembly, "Vinyl Extrusion", m_Part, m_Part, m_SubCategory, m_Quantity, sExtrusionColorFrontH, pDesc, sCommand, oinstList)
                        End If

                    End If

                    ' The receptor is Gray on every side, whatever colours were ordered.
                    m_Part = "MW020"
                    pDesc = "Glazing Bead Receptor"

                    ' Head and sill get the receptor with a "Color" Gray entry in the instruction
                    ' list. The side branch below builds the same part without a "Color" entry,
                    ' although its colour argument and sub category still say Gray.
                    If sOrientation = "Head" Or sOrientation = "Sill" Then
                        m_SubCategory = BOM_CreatePartDescription(pDesc, "", "Gray", sOrientation)

                        nLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, m_Part, sOrientation, pDesc)

                        m_Quantity = 1.0

                        oinstList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                        oinstList.Add(New MultilevelBomInstruction("Interior Finish", sSashInteriorFinish))
                        oinstList.Add(New MultilevelBomInstruction("Color", "Gray"))
                        oinstList.Add(New MultilevelBomInstruction("Cut Length", CStr(nLength)))
                        oinstList.Add(New MultilevelBomInstruction("Quantity", CStr(m_Quantity)))
                        oinstList.Add(New MultilevelBomInstruction("Orientation", orientationh))
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", m_Part, m_Part, m_SubCategory, m_Quantity, "Gray", pDesc, sCommand, oinstList)

                        ' Like the first read, the fallback reads the first window of the common,
                        ' so every sash of the window consults the same window's answer.
                        If sUnitSubunitQuestion2 = "" Then
                            sUnitSubunitQuestion2 = GetQuestionCurrentBackEndValue(oVSACommon.Windows.Item(0), "Unit", "Replacement Component Part Type")
                        End If
                        ' Component instructions are added only on glazing bead replacement
                        ' orders, and only to the sash named by the sub unit type: Left in this
                        ' branch, Right and Center in the others.
                        If sUnitSubunitQuestion2 = "Glazing Bead" Then
                            ' Exact match on "Left", so these instructions go to this sash's parts
                            ' only when the order names the left sub-unit alone.
                            If sSubUnitType = "Left" Then
                                ' Takes the last part of the assembly to be the one just created,
                                ' so this relies on CreatePartByLookup having appended that part.
                                ' An empty Parts list would make the index -1.
                                Dim oPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
                                ' The part is passed together with oAssembly. The four
                                ' instructions that follow go on that part's own Instructions, not
                                ' on oinstList, so they reach this part only.
                                AddComponentPartsInstructions_GlazingBead(oPart, oAssembly)
                                oPart.Instructions.Add(New MultilevelBomInstruction("Color", "Gray"))
                                ' Here orientationh is "Horizontal", because this branch runs only
                                ' for head and sill. nLength and m_Quantity still hold the values
                                ' just passed to CreatePartByLookup.
                                oPart.Instructions.Add(New MultilevelBomInstruction("Orientation", orientationh))
                                oPart.Instructions.Add(New MultilevelBomInstruction("Cut Length", CStr(nLength)))
                                oPart.Instructions.Add(New MultilevelBomInstruction("Quantity", CStr(m_Quantity)))
                            End If
                        End If
                    ElseIf sOrientation = "LeftSide" Or sOrientation = "RightSide" Then
                        m_SubCategory = BOM_CreatePartDescription(pDesc, "", "Gray", sOrientation)

                        nLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, m_Part, sOrientation, pDesc)

                        m_Quantity = 1.0

                        oinstList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                        oinstList.Add(New MultilevelBomInstruction("Interior Finish", sSashInteriorFinish))
                        oinstList.Add(New MultilevelBomInstruction("Cut Length", CStr(nLength)))
                        oinstList.Add(New MultilevelBomInstruction("Quantity", CStr(m_Quantity)))
                        oinstList.Add(New MultilevelBomInstruction("Orientation", orientationh))
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", m_Part, m_Part, m_SubCategory, m_Quantity, "Gray", pDesc, sCommand, oinstList)

                        If sUnitSubunitQuestion2 = "" Then
                            sUnitSubunitQuestion2 = GetQuestionCurrentBackEndValue(oVSACommon.Windows.Item(0), "Unit", "Replacement Component Part Type")
                        End If
                        If sUnitSubunitQuestion2 = "Glazing Bead" Then
                            If sSubUnitType = "Left" Then
                                Dim oPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
                                AddComponentPartsInstructions_GlazingBead(oPart, oAssembly)
                                oPart.Instructions.Add(New MultilevelBomInstruction("Color", "Gray"))
                                oPart.Instructions.Add(New MultilevelBomInstruction("Orientation", orientationh))
                                oPart.Instructions.Add(New MultilevelBomInstruction("Cut Length", CStr(nLength)))
                                oPart.Instructions.Add(New MultilevelBomInstruction("Quantity", CStr(m_Quantity)))
                            End If
                        End If
                    End If

                    ' Left sash covers. AF or three-panel windows use 1448 on all four sides. FA
                    ' two-panel windows use 1448 on head, sill and left side, and 1124 on the
                    ' right, meeting side.
                    If sSashMeetingRailStyle = "AF" Or CC_IsForgentTripleSlidingWindow(oWindow) Then ' AF

                        ' Part number, description and sub category are set before the orientation
                        ' test, so all four sides build their sub category from the same pattern,
                        ' with the side name built in.
                        m_Part = "1448"
                        pDesc = "Glazing Bead Cover"
                        m_SubCategory = BOM_CreatePartDescription(pDesc, "", sExtrusionColorFrame, sOrientation)

                        ' The head-and-sill branch and the side branch build identical
                        ' instructions. Splitting them only means that an orientation outside the
                        ' four gets no cover.
                        If sOrientation = "Head" Or sOrientation = "Sill" Then
                            nLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, m_Part, sOrientation, pDesc)

                            m_Quantity = 1.0

                            oinstList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                            ' Wood covers record the frame colour as the interior finish and
                            ' always carry species Pine.
                            oinstList.Add(New MultilevelBomInstruction("Interior Finish", sExtrusionColorFrame))
                            oinstList.Add(New MultilevelBomInstruction("Cut Length", CStr(nLength)))
                            oinstList.Add(New MultilevelBomInstruction("Quantity", CStr(m_Quantity)))
                            oinstList.Add(New MultilevelBomInstruction("Species", "Pine"))
                            oinstList.Add(New MultilevelBomInstruction("Orientation", orientationh))
                            ' Recorded as a "Wood Part", not a vinyl extrusion, with the frame
                            ' colour as both the colour argument and the colour inside the sub
                            ' category.
                            CreatePartByLookup(oAssembly, "Wood Part", m_Part, m_Part, m_SubCategory, m_Quantity, sExtrusionColorFrame, pDesc, sCommand, oinstList)

                            If sUnitSubunitQuestion2 = "" Then
                                sUnitSubunitQuestion2 = GetQuestionCurrentBackEndValue(oVSACommon.Windows.Item(0), "Unit", "Replacement Component Part Type")
                            End If
                            If sUnitSubunitQuestion2 = "Glazing Bead" Then
                                If sSubUnitType = "Left" Then
                                    Dim oPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
                                    AddComponentPartsInstructions_GlazingBead(oPart, oAssembly)
                                    ' Covers put "Interior Finish" and "Species" on the part
                                    ' itself, where receptors put "Color" Gray. "Orientation",
                                    ' "Cut Length" and "Quantity" are added in both cases.
                                    oPart.Instructions.Add(New MultilevelBomInstruction("Interior Finish", sExtrusionColorFrame))
                                    oPart.Instructions.Add(New MultilevelBomInstruction("Cut Length", CStr(nLength)))
                                    oPart.Instructions.Add(New MultilevelBomInstruction("Quantity", CStr(m_Quantity)))
                                    oPart.Instructions.Add(New MultilevelBomInstruction("Species", "Pine"))
                                    oPart.Instructions.Add(New MultilevelBomInstruction("Orientation", orientationh))
                                End If
                            End If
                        ElseIf sOrientation = "LeftSide" Or sOrientation = "RightSide" Then
                            nLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, m_Part, sOrientation, pDesc)

                            m_Quantity = 1.0

                            oinstList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                            oinstList.Add(New MultilevelBomInstruction("Interior Finish", sExtrusionColorFrame))
                            oinstList.Add(New MultilevelBomInstruction("Cut Length", CStr(nLength)))
                            oinstList.Add(New MultilevelBomInstruction("Quantity", CStr(m_Quantity)))
                            oinstList.Add(New MultilevelBomInstruction("Species", "Pine"))
                            oinstList.Add(New MultilevelBomInstruction("Orientation", orientationh))
                            CreatePartByLookup(oAssembly, "Wood Part", m_Part, m_Part, m_SubCategory, m_Quantity, sExtrusionColorFrame, pDesc, sCommand, oinstList)

                            If sUnitSubunitQuestion2 = "" Then
                                sUnitSubunitQuestion2 = GetQuestionCurrentBackEndValue(oVSACommon.Windows.Item(0), "Unit", "Replacement Component Part Type")
                            End If
                            If sUnitSubunitQuestion2 = "Glazing Bead" Then
                                If sSubUnitType = "Left" Then
                                    Dim oPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
                                    AddComponentPartsInstructions_GlazingBead(oPart, oAssembly)
                                    oPart.Instructions.Add(New MultilevelBomInstruction("Interior Finish", sExtrusionColorFrame))
                                    oPart.Instructions.Add(New MultilevelBomInstruction("Cut Length", CStr(nLength)))
                                    oPart.Instructions.Add(New MultilevelBomInstruction("Quantity", CStr(m_Quantity)))
                                    oPart.Instructions.Add(New MultilevelBomInstruction("Species", "Pine"))
                                    oPart.Instructions.Add(New MultilevelBomInstruction("Orientation", orientationh))
                                End If
                            End If
                        End If
                    Else ' FA
                        m_Part = "1448"
                        pDesc = "Glazing Bead Cover"
                        m_SubCategory = BOM_CreatePartDescription(pDesc, "", sExtrusionColorFrame, sOrientation)

                        If sOrientation = "Head" Or sOrientation = "Sill" Then
                            nLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, m_Part, sOrientation, pDesc)

                            m_Quantity = 1.0

                            oinstList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                            oinstList.Add(New MultilevelBomInstruction("Interior Finish", sExtrusionColorFrame))
                            oinstList.Add(New MultilevelBomInstruction("Cut Length", CStr(nLength)))
                            oinstList.Add(New MultilevelBomInstruction("Quantity", CStr(m_Quantity)))
                            oinstList.Add(New MultilevelBomInstruction("Species", "Pine"))
                            oinstList.Add(New MultilevelBomInstruction("Orientation", orientationh))
                            CreatePartByLookup(oAssembly, "Wood Part", m_Part, m_Part, m_SubCategory, m_Quantity, sExtrusionColorFrame, pDesc, sCommand, oinstList)

                            If sUnitSubunitQuestion2 = "" Then
                                sUnitSubunitQuestion2 = GetQuestionCurrentBackEndValue(oVSACommon.Windows.Item(0), "Unit", "Replacement Component Part Type")
                            End If
                            If sUnitSubunitQuestion2 = "Glazing Bead" Then
                                If sSubUnitType = "Left" Then
                                    Dim oPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
                                    AddComponentPartsInstructions_GlazingBead(oPart, oAssembly)
                                    oPart.Instructions.Add(New MultilevelBomInstruction("Interior Finish", sExtrusionColorFrame))
                                    oPart.Instructions.Add(New MultilevelBomInstruction("Cut Length", CStr(nLength)))
                                    oPart.Instructions.Add(New MultilevelBomInstruction("Quantity", CStr(m_Quantity)))
                                    oPart.Instructions.Add(New MultilevelBomInstruction("Species", "Pine"))
                                    oPart.Instructions.Add(New MultilevelBomInstruction("Orientation", orientationh))
                                End If
                            End If

                        ElseIf sOrientation = "LeftSide" Then
                            nLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, m_Part, sOrientation, pDesc)

                            m_Quantity = 1.0

                            oinstList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                            oinstList.Add(New MultilevelBomInstruction("Interior Finish", sExtrusionColorFrame))
                            oinstList.Add(New MultilevelBomInstruction("Cut Length", CStr(nLength)))
                            oinstList.Add(New MultilevelBomInstruction("Quantity", CStr(m_Quantity)))
                            oinstList.Add(New MultilevelBomInstruction("Species", "Pine"))
                            oinstList.Add(New MultilevelBomInstruction("Orientation", orientationh))
                            CreatePartByLookup(oAssembly, "Wood Part", m_Part, m_Part, m_SubCategory, m_Quantity, sExtrusionColorFrame, pDesc, sCommand, oinstList)

                            If sUnitSubunitQuestion2 = "" Then
                                sUnitSubunitQuestion2 = GetQuestionCurrentBackEndValue(oVSACommon.Windows.Item(0), "Unit", "Replacement Component Part Type")
                            End If
                            If sUnitSubunitQuestion2 = "Glazing Bead" Then
                                If sSubUnitType = "Left" Then
                                    Dim oPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
                                    AddComponentPartsInstructions_GlazingBead(oPart, oAssembly)
                                    oPart.Instructions.Add(New MultilevelBomInstruction("Interior Finish", sExtrusionColorFrame))
                                    oPart.Instructions.Add(New MultilevelBomInstruction("Cut Length", CStr(nLength)))
                                    oPart.Instructions.Add(New MultilevelBomInstruction("Quantity", CStr(m_Quantity)))
                                    oPart.Instructions.Add(New MultilevelBomInstruction("Species", "Pine"))
                                    oPart.Instructions.Add(New MultilevelBomInstruction("Orientation", orientationh))
                                End If
                            End If

                        ElseIf sOrientation = "RightSide" Then
                            ' The sub category built for 1448 above is reused for 1124; only the
                            ' part number differs.
                            m_Part = "1124"
                            pDesc = "Glazing Bead Cover"
                            ' The length is looked up under part 1124, so the meeting-side cover
                            ' can come back with a different length from the 1448 covers, even
                            ' where the side lengths match.
                            nLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, m_Part, sOrientation, pDesc)

                            m_Quantity = 1.0

                            oinstList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                            oinstList.Add(New MultilevelBomInstruction("Interior Finish", sExtrusionColorFrame))
                            oinstList.Add(New MultilevelBomInstruction("Cut Length", CStr(nLength)))
                            oinstList.Add(New MultilevelBomInstruction("Quantity", CStr(m_Quantity)))
                            oinstList.Add(New MultilevelBomInstruction("Species", "Pine"))
                            oinstList.Add(New MultilevelBomInstruction("Orientation", orientationh))
                            CreatePartByLookup(oAssembly, "Wood Part", m_Part, m_Part, m_SubCategory, m_Quantity, sExtrusionColorFrame, pDesc, sCommand, oinstList)

                            If sUnitSubunitQuestion2 = "" Then
                                sUnitSubunitQuestion2 = GetQuestionCurrentBackEndValue(oVSACommon.Windows.Item(0), "Unit", "Replacement Component Part Type")
                            End If
                            If sUnitSubunitQuestion2 = "Glazing Bead" Then
                                If sSubUnitType = "Left" Then
                                    Dim oPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
                                    AddComponentPartsInstructions_GlazingBead(oPart, oAssembly)
                                    oPart.Instructions.Add(New MultilevelBomInstruction("Interior Finish", sExtrusionColorFrame))
                                    oPart.Instructions.Add(New MultilevelBomInstruction("Cut Length", CStr(nLength)))
                                    oPart.Instructions.Add(New MultilevelBomInstruction("Quantity", CStr(m_Quantity)))
                                    oPart.Instructions.Add(New MultilevelBomInstruction("Species", "Pine"))
                                    oPart.Instructions.Add(New MultilevelBomInstruction("Orientation", orientationh))
                                End If
                            End If
                        End If
                    End If

                ElseIf sModel.Contains("Glastra") Then 'VInyl parts
                    ' Vinyl meeting side of the left sash. Both branches build the MW012 interlock
                    ' and differ only in colour: BackH for AF or three-panel windows, FrontH for
                    ' FA.
                    If sOrientation = "RightSide" Then
                        If sSashMeetingRailStyle = "AF" Or CC_IsForgentTripleSlidingWindow(oWindow) Then  'RightSide
                            m_Part = "MW012"
                            pDesc = "Interlock"
                            ' Besides the colour, this AF or three-panel branch builds its sub
                            ' category with the side name ("RightSide"). The branch below uses
                            ' orientationh ("Vertical"), so the two interlocks also differ in sub
                            ' category text.
                            m_SubCategory = BOM_CreatePartDescription(pDesc, "", sExtrusionColorBackH, sOrientation)
                            nLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, m_Part, sOrientation, pDesc)

                            m_Quantity = 1.0

                            oinstList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                            oinstList.Add(New MultilevelBomInstruction("Interior Finish", sSashInteriorFinish))
                            oinstList.Add(New MultilevelBomInstruction("Color", sExtrusionColorBackH))
                            oinstList.Add(New MultilevelBomInstruction("Cut Length", CStr(nLength)))
                            oinstList.Add(New MultilevelBomInstruction("Quantity", CStr(m_Quantity)))
                            oinstList.Add(New MultilevelBomInstruction("Orientation", orientationh))
                            CreatePartByLookup(oAssembly, "Vinyl Extrusion", m_Part, m_Part, m_SubCategory, m_Quantity, sExtrusionColorBackH, pDesc, sCommand, oinstList)
                        Else
                            m_Part = "MW012"
                            pDesc = "Interlock"
                            m_SubCategory = BOM_CreatePartDescription(pDesc, "", sExtrusionColorFrontH, orientationh)

                            nLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, m_Part, sOrientation, pDesc)

                            m_Quantity = 1.0

                            oinstList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                            oinstList.Add(New MultilevelBomInstruction("Interior Finish", sSashInteriorFinish))
                            oinstList.Add(New MultilevelBomInstruction("Color", sExtrusionColorFrontH))
                            oinstList.Add(New MultilevelBomInstruction("Cut Length", CStr(nLength)))
                            oinstList.Add(New MultilevelBomInstruction("Quantity", CStr(m_Quantity)))
                            oinstList.Add(New MultilevelBomInstruction("Orientation", orientationh))
                            CreatePartByLookup(oAssembly, "Vinyl Extrusion", m_Part, m_Part, m_SubCategory, m_Quantity, sExtrusionColorFrontH, pDesc, sCommand, oinstList)
                        End If
                    End If

                    ' Vinyl models use a single MW040 glazing bead in place of the wood receptor
                    ' and cover pair. On replacement orders only the component instructions are
                    ' added to it, not colour or length.
                    m_Part = "MW040"
                    pDesc = "Glazing Bead"
                    ' The head-and-sill branch and the side branch build identical parts. The
                    ' split only stops an orientation outside the four from getting a bead.
                    If sOrientation = "Head" Or sOrientation = "Sill" Then
                        m_SubCategory = BOM_CreatePartDescription(pDesc, "", sExtrusionColorFrame, sOrientation)

                        nLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, m_Part, sOrientation, pDesc)

                        m_Quantity = 1.0

                        oinstList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                        oinstList.Add(New MultilevelBomInstruction("Color", sExtrusionColorFrame))
                        oinstList.Add(New MultilevelBomInstruction("Cut Length", CStr(nLength)))
                        oinstList.Add(New MultilevelBomInstruction("Quantity", CStr(m_Quantity)))
                        oinstList.Add(New MultilevelBomInstruction("Orientation", orientationh))
                        ' Recorded as a "Vinyl Extrusion" in the frame colour, which for vinyl
                        ' models is the untrimmed "Base Color | Film" lookup result.
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", m_Part, m_Part, m_SubCategory, m_Quantity, sExtrusionColorFrame, pDesc, sCommand, oinstList)

                        If sUnitSubunitQuestion2 = "" Then
                            sUnitSubunitQuestion2 = GetQuestionCurrentBackEndValue(oVSACommon.Windows.Item(0), "Unit", "Replacement Component Part Type")
                        End If
                        If sUnitSubunitQuestion2 = "Glazing Bead" Then
                            If sSubUnitType = "Left" Then
                                Dim oPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
                                AddComponentPartsInstructions_GlazingBead(oPart, oAssembly)
                            End If
                        End If

                    ElseIf sOrientation = "LeftSide" Or sOrientation = "RightSide" Then
                        m_SubCategory = BOM_CreatePartDescription(pDesc, "", sExtrusionColorFrame, sOrientation)

                        nLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, m_Part, sOrientation, pDesc)

                        m_Quantity = 1.0

                        oinstList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                        oinstList.Add(New MultilevelBomInstruction("Color", sExtrusionColorFrame))
                        oinstList.Add(New MultilevelBomInstruction("Cut Length", CStr(nLength)))
                        oinstList.Add(New MultilevelBomInstruction("Quantity", CStr(m_Quantity)))
                        oinstList.Add(New MultilevelBomInstruction("Orientation", orientationh))
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", m_Part, m_Part, m_SubCategory, m_Quantity, sExtrusionColorFrame, pDesc, sCommand, oinstList)

                        If sUnitSubunitQuestion2 = "" Then
                            sUnitSubunitQuestion2 = GetQuestionCurrentBackEndValue(oVSACommon.Windows.Item(0), "Unit", "Replacement Component Part Type")
                        End If
                        If sUnitSubunitQuestion2 = "Glazing Bead" Then
                            If sSubUnitType = "Left" Then
                                Dim oPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
                                AddComponentPartsInstructions_GlazingBead(oPart, oAssembly)
                            End If
                        End If
                    End If
                End If

                pDesc = "Glass Shim"
                m_Part = "BDHMW"
                ' Called with only the description, so the shim's sub category carries no colour
                ' and no orientation.
                m_SubCategory = BOM_CreatePartDescription(pDesc)


                ' Fixed 4.0 length and quantity 8, repeated for each segment because the shim
                ' sits outside the orientation tests. With four segments the left sash
                ' gets four shim parts of quantity 8. This sits outside the model test, so
                ' left sashes get shims for any model.
                nLength = 4.0
                m_Quantity = 8.0

                oinstList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                oinstList.Add(New MultilevelBomInstruction("Cut Length", CStr(nLength)))
                oinstList.Add(New MultilevelBomInstruction("Quantity", CStr(m_Quantity)))
                ' The colour argument is empty and no "Orientation" instruction is added, unlike
                ' every extrusion and wood part in this method.
                CreatePartByLookup(oAssembly, "Vinyl Component", m_Part, "1100000241", m_SubCategory, m_Quantity, "", pDesc, sCommand, oinstList)
            ElseIf oAssembly.Name = "Sash - Right" Then

                ' The right sash mirrors the left. "Glastra/Wood" must again be tested before
                ' "Glastra".
                If sModel.Contains("Glastra/Wood") Then ' wood pRts
                    If sOrientation = "LeftSide" Then
                        ' Meeting side of the right sash. AF gets the interlock in FrontH; any
                        ' other value gets the receptor plus lift. This test has no three-panel
                        ' check, so a three-panel window follows the hinging value alone here.
                        If sSashMeetingRailStyle = "AF" Then 'LeftSide
                            m_Part = "MW012"
                            pDesc = "Interlock"
                            m_SubCategory = BOM_CreatePartDescription(pDesc, "", sExtrusionColorFrontH, orientationh)
                            nLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, m_Part, sOrientation, pDesc)

                            m_Quantity = 1.0

                            ' This AF wood interlock on the right sash adds no "Interior Finish"
                            ' entry, whereas the non-AF wood interlock on the left sash does.
                            oinstList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                            oinstList.Add(New MultilevelBomInstruction("Color", sExtrusionColorFrontH))
                            oinstList.Add(New MultilevelBomInstruction("Cut Length", CStr(nLength)))
                            oinstList.Add(New MultilevelBomInstruction("Quantity", CStr(m_Quantity)))
                            oinstList.Add(New MultilevelBomInstruction("Orientation", orientationh))
                            CreatePartByLookup(oAssembly, "Vinyl Extrusion", m_Part, m_Part, m_SubCategory, m_Quantity, sExtrusionColorFrontH, pDesc, sCommand, oinstList)
                        Else
                            m_Part = "MW030"
                            pDesc = "Interlock Receptor"
                            m_SubCategory = BOM_CreatePartDescription(pDesc, "", "Sahara", orientationh)

                            nLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, m_Part, sOrientation, pDesc)

                            m_Quantity = 1.0

                            oinstList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                            oinstList.Add(New MultilevelBomInstruction("Color", "Sahara"))
                            oinstList.Add(New MultilevelBomInstruction("Cut Length", CStr(nLength)))
                            oinstList.Add(New MultilevelBomInstruction("Quantity", CStr(m_Quantity)))
                            oinstList.Add(New MultilevelBomInstruction("Orientation", orientationh))
                            CreatePartByLookup(oAssembly, "Vinyl Extrusion", m_Part, m_Part, m_SubCategory, m_Quantity, "Sahara", pDesc, sCommand, oinstList)
                            m_Part = "1449"
                            pDesc = "CheckRail Lift"
                            m_SubCategory = BOM_CreatePartDescription(pDesc, "", sExtrusionColorFrame, orientationh)

                            nLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, m_Part, sOrientation, pDesc)

                            m_Quantity = 1.0

                            oinstList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                            oinstList.Add(New MultilevelBomInstruction("Color", sExtrusionColorFrame))
                            oinstList.Add(New MultilevelBomInstruction("Interior Finish", sExtrusionColorFrame))
                            oinstList.Add(New MultilevelBomInstruction("Cut Length", CStr(nLength)))
                            oinstList.Add(New MultilevelBomInstruction("Quantity", CStr(m_Quantity)))
                            oinstList.Add(New MultilevelBomInstruction("Species", "Pine"))
                            oinstList.Add(New MultilevelBomInstruction("Orientation", orientationh))
                            CreatePartByLookup(oAssembly, "Wood Part", m_Part, m_Part, m_SubCategory, m_Quantity, sExtrusionColorFrame, pDesc, sCommand, oinstList)
                        End If
                    End If

                    ' Unlike on the left sash, the receptor's sub category is built before the
                    ' orientation test, once per segment, and both branches below use it.
                    m_Part = "MW020"
                    pDesc = "Glazing Bead Receptor"
                    m_SubCategory = BOM_CreatePartDescription(pDesc, "", "Gray", sOrientation)
                    If sOrientation = "Head" Or sOrientation = "Sill" Then
                        nLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, m_Part, sOrientation, pDesc)

                        m_Quantity = 1.0

                        oinstList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                        oinstList.Add(New MultilevelBomInstruction("Interior Finish", sSashInteriorFinish))
                        oinstList.Add(New MultilevelBomInstruction("Color", "Gray"))
                        oinstList.Add(New MultilevelBomInstruction("Cut Length", CStr(nLength)))
                        oinstList.Add(New MultilevelBomInstruction("Quantity", CStr(m_Quantity)))
                        oinstList.Add(New MultilevelBomInstruction("Orientation", orientationh))
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", m_Part, m_Part, m_SubCategory, m_Quantity, "Gray", pDesc, sCommand, oinstList)

                        If sUnitSubunitQuestion2 = "" Then
                            sUnitSubunitQuestion2 = GetQuestionCurrentBackEndValue(oVSACommon.Windows.Item(0), "Unit", "Replacement Component Part Type")
                        End If
                        If sUnitSubunitQuestion2 = "Glazing Bead" Then
                            If sSubUnitType = "Right" Then
                                Dim oPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
                                AddComponentPartsInstructions_GlazingBead(oPart, oAssembly)
                                oPart.Instructions.Add(New MultilevelBomInstruction("Color", "Gray"))
                                oPart.Instructions.Add(New MultilevelBomInstruction("Orientation", orientationh))
                                oPart.Instructions.Add(New MultilevelBomInstruction("Cut Length", CStr(nLength)))
                                oPart.Instructions.Add(New MultilevelBomInstruction("Quantity", CStr(m_Quantity)))
                            End If
                        End If

                    ElseIf sOrientation = "LeftSide" Or sOrientation = "RightSide" Then
                        ' Uses m_Part, pDesc and m_SubCategory exactly as set just before the If.
                        ' Nothing between that point and this call changes them.
                        nLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, m_Part, sOrientation, pDesc)

                        m_Quantity = 1.0

                        oinstList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                        oinstList.Add(New MultilevelBomInstruction("Interior Finish", sSashInteriorFinish))
                        oinstList.Add(New MultilevelBomInstruction("Color", "Gray"))
                        oinstList.Add(New MultilevelBomInstruction("Cut Length", CStr(nLength)))
                        oinstList.Add(New MultilevelBomInstruction("Quantity", CStr(m_Quantity)))
                        oinstList.Add(New MultilevelBomInstruction("Orientation", orientationh))
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", m_Part, m_Part, m_SubCategory, m_Quantity, "Gray", pDesc, sCommand, oinstList)

                        If sUnitSubunitQuestion2 = "" Then
                            sUnitSubunitQuestion2 = GetQuestionCurrentBackEndValue(oVSACommon.Windows.Item(0), "Unit", "Replacement Component Part Type")
                        End If
                        If sUnitSubunitQuestion2 = "Glazing Bead" Then
                            If sSubUnitType = "Right" Then
                                Dim oPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
                                AddComponentPartsInstructions_GlazingBead(oPart, oAssembly)
                                oPart.Instructions.Add(New MultilevelBomInstruction("Color", "Gray"))
                                oPart.Instructions.Add(New MultilevelBomInstruction("Orientation", orientationh))
                                oPart.Instructions.Add(New MultilevelBomInstruction("Cut Length", CStr(nLength)))
                                oPart.Instructions.Add(New MultilevelBomInstruction("Quantity", CStr(m_Quantity)))
                            End If
                        End If
                    End If

                    ' Right sash covers. FA or three-panel windows use 1448 on all four sides.
                    ' Otherwise 1448 goes on head, sill and right side, and 1124 on the left,
                    ' meeting side.
                    If sSashMeetingRailStyle = "FA" Or CC_IsForgentTripleSlidingWindow(oWindow) Then ' FA
                        m_Part = "1448"
                        pDesc = "Glazing Bead Cover"
                        m_SubCategory = BOM_CreatePartDescription(pDesc, "", sExtrusionColorFrame, sOrientation)

                        If sOrientation = "Head" Or sOrientation = "Sill" Then
                            nLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, m_Part, sOrientation, pDesc)

                            m_Quantity = 1.0

                            oinstList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                            oinstList.Add(New MultilevelBomInstruction("Interior Finish", sExtrusionColorFrame))
                            oinstList.Add(New MultilevelBomInstruction("Cut Length", CStr(nLength)))
                            oinstList.Add(New MultilevelBomInstruction("Quantity", CStr(m_Quantity)))
                            oinstList.Add(New MultilevelBomInstruction("Species", "Pine"))
                            oinstList.Add(New MultilevelBomInstruction("Orientation", orientationh))
                            CreatePartByLookup(oAssembly, "Wood Part", m_Part, m_Part, m_SubCategory, m_Quantity, sExtrusionColorFrame, pDesc, sCommand, oinstList)

                            If sUnitSubunitQuestion2 = "" Then
                                sUnitSubunitQuestion2 = GetQuestionCurrentBackEndValue(oVSACommon.Windows.Item(0), "Unit", "Replacement Component Part Type")
                            End If
                            If sUnitSubunitQuestion2 = "Glazing Bead" Then
                                If sSubUnitType = "Right" Then
                                    Dim oPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
                                    AddComponentPartsInstructions_GlazingBead(oPart, oAssembly)
                                    oPart.Instructions.Add(New MultilevelBomInstruction("Interior Finish", sExtrusionColorFrame))
                                    oPart.Instructions.Add(New MultilevelBomInstruction("Cut Length", CStr(nLength)))
                                    oPart.Instructions.Add(New MultilevelBomInstruction("Quantity", CStr(m_Quantity)))
                                    oPart.Instructions.Add(New MultilevelBomInstruction("Species", "Pine"))
                                    oPart.Instructions.Add(New MultilevelBomInstruction("Orientation", orientationh))
                                End If
                            End If
                        ElseIf sOrientation = "LeftSide" Or sOrientation = "RightSide" Then
                            nLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, m_Part, sOrientation, pDesc)

                            m_Quantity = 1.0

                            oinstList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                            oinstList.Add(New MultilevelBomInstruction("Interior Finish", sExtrusionColorFrame))
                            oinstList.Add(New MultilevelBomInstruction("Cut Length", CStr(nLength)))
                            oinstList.Add(New MultilevelBomInstruction("Quantity", CStr(m_Quantity)))
                            oinstList.Add(New MultilevelBomInstruction("Species", "Pine"))
                            oinstList.Add(New MultilevelBomInstruction("Orientation", orientationh))
                            CreatePartByLookup(oAssembly, "Wood Part", m_Part, m_Part, m_SubCategory, m_Quantity, sExtrusionColorFrame, pDesc, sCommand, oinstList)

                            If sUnitSubunitQuestion2 = "" Then
                                sUnitSubunitQuestion2 = GetQuestionCurrentBackEndValue(oVSACommon.Windows.Item(0), "Unit", "Replacement Component Part Type")
                            End If
                            If sUnitSubunitQuestion2 = "Glazing Bead" Then
                                If sSubUnitType = "Right" Then
                                    Dim oPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
                                    AddComponentPartsInstructions_GlazingBead(oPart, oAssembly)
                                    oPart.Instructions.Add(New MultilevelBomInstruction("Interior Finish", sExtrusionColorFrame))
                                    oPart.Instructions.Add(New MultilevelBomInstruction("Cut Length", CStr(nLength)))
                                    oPart.Instructions.Add(New MultilevelBomInstruction("Quantity", CStr(m_Quantity)))
                                    oPart.Instructions.Add(New MultilevelBomInstruction("Species", "Pine"))
                                    oPart.Instructions.Add(New MultilevelBomInstruction("Orientation", orientationh))
                                End If
                            End If

                        End If

                    ElseIf sOrientation = "Head" Or sOrientation = "Sill" Then
                        m_Part = "1448"
                        pDesc = "Glazing Bead Cover"
                        m_SubCategory = BOM_CreatePartDescription(pDesc, "", sExtrusionColorFrame, sOrientation)
                        nLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, m_Part, sOrientation, pDesc)

                        m_Quantity = 1.0

                        oinstList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                        oinstList.Add(New MultilevelBomInstruction("Interior Finish", sExtrusionColorFrame))
                        oinstList.Add(New MultilevelBomInstruction("Cut Length", CStr(nLength)))
                        oinstList.Add(New MultilevelBomInstruction("Quantity", CStr(m_Quantity)))
                        oinstList.Add(New MultilevelBomInstruction("Species", "Pine"))
                        oinstList.Add(New MultilevelBomInstruction("Orientation", orientationh))
                        CreatePartByLookup(oAssembly, "Wood Part", m_Part, m_Part, m_SubCategory, m_Quantity, sExtrusionColorFrame, pDesc, sCommand, oinstList)

                        If sUnitSubunitQuestion2 = "" Then
                            sUnitSubunitQuestion2 = GetQuestionCurrentBackEndValue(oVSACommon.Windows.Item(0), "Unit", "Replacement Component Part Type")
                        End If
                        If sUnitSubunitQuestion2 = "Glazing Bead" Then
                            If sSubUnitType = "Right" Then
                                Dim oPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
                                AddComponentPartsInstructions_GlazingBead(oPart, oAssembly)
                                oPart.Instructions.Add(New MultilevelBomInstruction("Interior Finish", sExtrusionColorFrame))
                                oPart.Instructions.Add(New MultilevelBomInstruction("Cut Length", CStr(nLength)))
                                oPart.Instructions.Add(New MultilevelBomInstruction("Quantity", CStr(m_Quantity)))
                                oPart.Instructions.Add(New MultilevelBomInstruction("Species", "Pine"))
                                oPart.Instructions.Add(New MultilevelBomInstruction("Orientation", orientationh))
                            End If
                        End If

                    ElseIf sOrientation = "RightSide" Then
                        m_Part = "1448"
                        pDesc = "Glazing Bead Cover"
                        m_SubCategory = BOM_CreatePartDescription(pDesc, "", sExtrusionColorFrame, sOrientation)
                        nLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, m_Part, sOrientation, pDesc)

                        m_Quantity = 1.0

                        oinstList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                        oinstList.Add(New MultilevelBomInstruction("Interior Finish", sExtrusionColorFrame))
                        oinstList.Add(New MultilevelBomInstruction("Cut Length", CStr(nLength)))
                        oinstList.Add(New MultilevelBomInstruction("Quantity", CStr(m_Quantity)))
                        oinstList.Add(New MultilevelBomInstruction("Species", "Pine"))
                        oinstList.Add(New MultilevelBomInstruction("Orientation", orientationh))
                        ' The outer side of the right sash; like head and sill, it uses part 1448.
                        CreatePartByLookup(oAssembly, "Wood Part", m_Part, m_Part, m_SubCategory, m_Quantity, sExtrusionColorFrame, pDesc, sCommand, oinstList)

                        If sUnitSubunitQuestion2 = "" Then
                            sUnitSubunitQuestion2 = GetQuestionCurrentBackEndValue(oVSACommon.Windows.Item(0), "Unit", "Replacement Component Part Type")
                        End If
                        If sUnitSubunitQuestion2 = "Glazing Bead" Then
                            If sSubUnitType = "Right" Then
                                Dim oPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
                                AddComponentPartsInstructions_GlazingBead(oPart, oAssembly)
                                oPart.Instructions.Add(New MultilevelBomInstruction("Interior Finish", sExtrusionColorFrame))
                                oPart.Instructions.Add(New MultilevelBomInstruction("Cut Length", CStr(nLength)))
                                oPart.Instructions.Add(New MultilevelBomInstruction("Quantity", CStr(m_Quantity)))
                                oPart.Instructions.Add(New MultilevelBomInstruction("Species", "Pine"))
                                oPart.Instructions.Add(New MultilevelBomInstruction("Orientation", orientationh))
                            End If
                        End If

                    ElseIf sOrientation = "LeftSide" Then
                        ' The meeting-side cover of the right sash. As with the left sash's 1124,
                        ' its cut length is looked up under 1124 rather than 1448.
                        m_Part = "1124"
                        pDesc = "Glazing Bead Cover"
                        m_SubCategory = BOM_CreatePartDescription(pDesc, "", sExtrusionColorFrame, sOrientation)
                        nLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, m_Part, sOrientation, pDesc)

                        m_Quantity = 1.0

                        oinstList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                        oinstList.Add(New MultilevelBomInstruction("Interior Finish", sExtrusionColorFrame))
                        oinstList.Add(New MultilevelBomInstruction("Cut Length", CStr(nLength)))
                        oinstList.Add(New MultilevelBomInstruction("Quantity", CStr(m_Quantity)))
                        oinstList.Add(New MultilevelBomInstruction("Species", "Pine"))
                        oinstList.Add(New MultilevelBomInstruction("Orientation", orientationh))
                        CreatePartByLookup(oAssembly, "Wood Part", m_Part, m_Part, m_SubCategory, m_Quantity, sExtrusionColorFrame, pDesc, sCommand, oinstList)

                        If sUnitSubunitQuestion2 = "" Then
                            sUnitSubunitQuestion2 = GetQuestionCurrentBackEndValue(oVSACommon.Windows.Item(0), "Unit", "Replacement Component Part Type")
                        End If
                        If sUnitSubunitQuestion2 = "Glazing Bead" Then
                            If sSubUnitType = "Right" Then
                                Dim oPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
                                AddComponentPartsInstructions_GlazingBead(oPart, oAssembly)
                                oPart.Instructions.Add(New MultilevelBomInstruction("Interior Finish", sExtrusionColorFrame))
                                oPart.Instructions.Add(New MultilevelBomInstruction("Cut Length", CStr(nLength)))
                                oPart.Instructions.Add(New MultilevelBomInstruction("Quantity", CStr(m_Quantity)))
                                oPart.Instructions.Add(New MultilevelBomInstruction("Species", "Pine"))
                                oPart.Instructions.Add(New MultilevelBomInstruction("Orientation", orientationh))
                            End If
                        End If
                    End If
                ElseIf sModel.Contains("Glastra") Then 'VInyl parts
                    If sOrientation = "LeftSide" Then
                        ' Vinyl right sash meeting side: AF uses FrontH, and any other hinging
                        ' value uses BackH. As in the wood branch, there is no three-panel test.
                        If sSashMeetingRailStyle = "AF" Then 'LeftSide
                            m_Part = "MW012"
                            pDesc = "Interlock"
                            m_SubCategory = BOM_CreatePartDescription(pDesc, "", sExtrusionColorFrontH, orientationh)
                            nLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, m_Part, sOrientation, pDesc)

                            m_Quantity = 1.0

                            oinstList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                            oinstList.Add(New MultilevelBomInstruction("Color", sExtrusionColorFrontH))
                            oinstList.Add(New MultilevelBomInstruction("Cut Length", CStr(nLength)))
                            oinstList.Add(New MultilevelBomInstruction("Quantity", CStr(m_Quantity)))
                            oinstList.Add(New MultilevelBomInstruction("Orientation", orientationh))
                            CreatePartByLookup(oAssembly, "Vinyl Extrusion", m_Part, m_Part, m_SubCategory, m_Quantity, sExtrusionColorFrontH, pDesc, sCommand, oinstList)
                        Else
                            m_Part = "MW012"
                            pDesc = "Interlock"
                            ' The non-AF interlock uses BackH with the orientationh sub category.
                            ' Together with the left sash's choice, a two-panel vinyl window
                            ' hinged FA gets FrontH on the left interlock and BackH on the right;
                            ' one hinged AF gets the reverse.
                            m_SubCategory = BOM_CreatePartDescription(pDesc, "", sExtrusionColorBackH, orientationh)

                            nLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, m_Part, sOrientation, pDesc)

                            m_Quantity = 1.0

                            oinstList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                            oinstList.Add(New MultilevelBomInstruction("Color", sExtrusionColorBackH))
                            oinstList.Add(New MultilevelBomInstruction("Cut Length", CStr(nLength)))
                            oinstList.Add(New MultilevelBomInstruction("Quantity", CStr(m_Quantity)))
                            oinstList.Add(New MultilevelBomInstruction("Orientation", orientationh))
                            CreatePartByLookup(oAssembly, "Vinyl Extrusion", m_Part, m_Part, m_SubCategory, m_Quantity, sExtrusionColorBackH, pDesc, sCommand, oinstList)
                        End If
                    End If
                    ' Part number and description are set once for both branches, and each branch
                    ' builds its own sub category from the side name.
                    m_Part = "MW040"
                    pDesc = "Glazing Bead"

                    If sOrientation = "Head" Or sOrientation = "Sill" Then
                        m_SubCategory = BOM_CreatePartDescription(pDesc, "", sExtrusionColorFrame, sOrientation)

                        nLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, m_Part, sOrientation, pDesc)

                        m_Quantity = 1.0

                        oinstList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                        oinstList.Add(New MultilevelBomInstruction("Color", sExtrusionColorFrame))
                        oinstList.Add(New MultilevelBomInstruction("Cut Length", CStr(nLength)))
                        oinstList.Add(New MultilevelBomInstruction("Quantity", CStr(m_Quantity)))
                        oinstList.Add(New MultilevelBomInstruction("Orientation", orientationh))
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", m_Part, m_Part, m_SubCategory, m_Quantity, sExtrusionColorFrame, pDesc, sCommand, oinstList)

                        If sUnitSubunitQuestion2 = "" Then
                            sUnitSubunitQuestion2 = GetQuestionCurrentBackEndValue(oVSACommon.Windows.Item(0), "Unit", "Replacement Component Part Type")
                        End If
                        If sUnitSubunitQuestion2 = "Glazing Bead" Then
                            If sSubUnitType = "Right" Then
                                Dim oPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
                                AddComponentPartsInstructions_GlazingBead(oPart, oAssembly)

                            End If
                        End If
                    ElseIf sOrientation = "LeftSide" Or sOrientation = "RightSide" Then
                        m_SubCategory = BOM_CreatePartDescription(pDesc, "", sExtrusionColorFrame, sOrientation)

                        nLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, m_Part, sOrientation, pDesc)

                        m_Quantity = 1.0

                        oinstList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                        oinstList.Add(New MultilevelBomInstruction("Color", sExtrusionColorFrame))
                        oinstList.Add(New MultilevelBomInstruction("Cut Length", CStr(nLength)))
                        oinstList.Add(New MultilevelBomInstruction("Quantity", CStr(m_Quantity)))
                        oinstList.Add(New MultilevelBomInstruction("Orientation", orientationh))
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", m_Part, m_Part, m_SubCategory, m_Quantity, sExtrusionColorFrame, pDesc, sCommand, oinstList)

                        If sUnitSubunitQuestion2 = "" Then
                            sUnitSubunitQuestion2 = GetQuestionCurrentBackEndValue(oVSACommon.Windows.Item(0), "Unit", "Replacement Component Part Type")
                        End If
                        If sUnitSubunitQuestion2 = "Glazing Bead" Then
                            If sSubUnitType = "Right" Then
                                Dim oPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
                                AddComponentPartsInstructions_GlazingBead(oPart, oAssembly)

                            End If
                        End If
                    End If
                End If
                ' This sits outside the model test, so right sashes get shims for any model, once
                ' per segment at quantity 8.
                pDesc = "Glass Shim"
                m_Part = "BDHMW"
                m_SubCategory = BOM_CreatePartDescription(pDesc)


                nLength = 4.0
                m_Quantity = 8.0

                oinstList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                oinstList.Add(New MultilevelBomInstruction("Cut Length", CStr(nLength)))
                oinstList.Add(New MultilevelBomInstruction("Quantity", CStr(m_Quantity)))
                ' The same call as the left sash's shim, so each right-sash segment adds one shim
                ' part of quantity 8.
                CreatePartByLookup(oAssembly, "Vinyl Component", m_Part, "1100000241", m_SubCategory, m_Quantity, "", pDesc, sCommand, oinstList)
            ElseIf oAssembly.Name = "Sash - Center" Then
                ' For wood models, head and sill get a receptor plus a 1448 cover, and each side
                ' gets a receptor plus a 1124 cover.
                If sModel.Contains("Glastra/Wood") Then ' wood pRts
                    m_Part = "MW020"
                    pDesc = "Glazing Bead Receptor"
                    m_SubCategory = BOM_CreatePartDescription(pDesc, "", "Gray", sOrientation)
                    ' Each head or sill segment of a wood center sash yields two parts, first the
                    ' receptor and then the 1448 cover. The newest part is read again after each
                    ' call, so on replacement orders each of the two gets its own component
                    ' instructions.
                    If sOrientation = "Head" Or sOrientation = "Sill" Then
                        nLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, m_Part, sOrientation, pDesc)

                        m_Quantity = 1.0

                        oinstList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                        oinstList.Add(New MultilevelBomInstruction("Interior Finish", sSashInteriorFinish))
                        oinstList.Add(New MultilevelBomInstruction("Color", "Gray"))
                        oinstList.Add(New MultilevelBomInstruction("Cut Length", CStr(nLength)))
                        oinstList.Add(New MultilevelBomInstruction("Quantity", CStr(m_Quantity)))
                        oinstList.Add(New MultilevelBomInstruction("Orientation", orientationh))
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", m_Part, m_Part, m_SubCategory, m_Quantity, "Gray", pDesc, sCommand, oinstList)

                        If sUnitSubunitQuestion2 = "" Then
                            sUnitSubunitQuestion2 = GetQuestionCurrentBackEndValue(oVSACommon.Windows.Item(0), "Unit", "Replacement Component Part Type")
                        End If
                        If sUnitSubunitQuestion2 = "Glazing Bead" Then
                            ' Exact match on "Center". A center assembly on a two-panel window
                            ' never gets this far, because no glass sub-unit is chosen for it and
                            ' the segment lookup before the loop cannot run.
                            If sSubUnitType = "Center" Then
                                Dim oPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
                                AddComponentPartsInstructions_GlazingBead(oPart, oAssembly)
                                oPart.Instructions.Add(New MultilevelBomInstruction("Color", "Gray"))
                                oPart.Instructions.Add(New MultilevelBomInstruction("Orientation", orientationh))
                                oPart.Instructions.Add(New MultilevelBomInstruction("Cut Length", CStr(nLength)))
                                oPart.Instructions.Add(New MultilevelBomInstruction("Quantity", CStr(m_Quantity)))
                            End If
                        End If
                        'glazing bead
                        m_Part = "1448"
                        ' The cover overwrites m_Part, pDesc and m_SubCategory, so nothing after
                        ' this point in the branch can rely on the receptor values.
                        pDesc = "Glazing Bead Cover"
                        m_SubCategory = BOM_CreatePartDescription(pDesc, "", sExtrusionColorFrame, sOrientation)

                        nLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, m_Part, sOrientation, pDesc)

                        m_Quantity = 1.0

                        oinstList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                        oinstList.Add(New MultilevelBomInstruction("Interior Finish", sExtrusionColorFrame))
                        oinstList.Add(New MultilevelBomInstruction("Cut Length", CStr(nLength)))
                        oinstList.Add(New MultilevelBomInstruction("Quantity", CStr(m_Quantity)))
                        oinstList.Add(New MultilevelBomInstruction("Species", "Pine"))
                        oinstList.Add(New MultilevelBomInstruction("Orientation", orientationh))
                        ' The cover's length is looked up with part 1448 and the segment
                        ' orientation, separately from the receptor length found just above.
                        CreatePartByLookup(oAssembly, "Wood Part", m_Part, m_Part, m_SubCategory, m_Quantity, sExtrusionColorFrame, pDesc, sCommand, oinstList)

                        If sUnitSubunitQuestion2 = "" Then
                            sUnitSubunitQuestion2 = GetQuestionCurrentBackEndValue(oVSACommon.Windows.Item(0), "Unit", "Replacement Component Part Type")
                        End If
                        If sUnitSubunitQuestion2 = "Glazing Bead" Then
                            If sSubUnitType = "Center" Then
                                Dim oPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
                                AddComponentPartsInstructions_GlazingBead(oPart, oAssembly)
                                oPart.Instructions.Add(New MultilevelBomInstruction("Interior Finish", sExtrusionColorFrame))
                                oPart.Instructions.Add(New MultilevelBomInstruction("Cut Length", CStr(nLength)))
                                oPart.Instructions.Add(New MultilevelBomInstruction("Quantity", CStr(m_Quantity)))
                                oPart.Instructions.Add(New MultilevelBomInstruction("Species", "Pine"))
                                oPart.Instructions.Add(New MultilevelBomInstruction("Orientation", orientationh))
                            End If
                        End If
                    ElseIf sOrientation = "LeftSide" Or sOrientation = "RightSide" Then
                        ' Uses the receptor's m_Part, pDesc and m_SubCategory set before the If.
                        ' The 1448 cover code is only in the head and sill branch, so these still
                        ' hold the receptor values here.
                        nLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, m_Part, sOrientation, pDesc)

                        m_Quantity = 1.0

                        oinstList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                        oinstList.Add(New MultilevelBomInstruction("Interior Finish", sSashInteriorFinish))
                        oinstList.Add(New MultilevelBomInstruction("Color", "Gray"))
                        oinstList.Add(New MultilevelBomInstruction("Cut Length", CStr(nLength)))
                        oinstList.Add(New MultilevelBomInstruction("Quantity", CStr(m_Quantity)))
                        oinstList.Add(New MultilevelBomInstruction("Orientation", orientationh))
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", m_Part, m_Part, m_SubCategory, m_Quantity, "Gray", pDesc, sCommand, oinstList)

                        If sUnitSubunitQuestion2 = "" Then
                            sUnitSubunitQuestion2 = GetQuestionCurrentBackEndValue(oVSACommon.Windows.Item(0), "Unit", "Replacement Component Part Type")
                        End If
                        If sUnitSubunitQuestion2 = "Glazing Bead" Then
                            If sSubUnitType = "Center" Then
                                Dim oPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
                                AddComponentPartsInstructions_GlazingBead(oPart, oAssembly)
                                oPart.Instructions.Add(New MultilevelBomInstruction("Color", "Gray"))
                                oPart.Instructions.Add(New MultilevelBomInstruction("Orientation", orientationh))
                                oPart.Instructions.Add(New MultilevelBomInstruction("Cut Length", CStr(nLength)))
                                oPart.Instructions.Add(New MultilevelBomInstruction("Quantity", CStr(m_Quantity)))
                            End If
                        End If

                        'glazing bead
                        m_Part = "1124"
                        pDesc = "Glazing Bead Cover"
                        m_SubCategory = BOM_CreatePartDescription(pDesc, "", sExtrusionColorFrame, sOrientation)

                        nLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, m_Part, sOrientation, pDesc)

                        m_Quantity = 1.0

                        oinstList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                        oinstList.Add(New MultilevelBomInstruction("Interior Finish", sExtrusionColorFrame))
                        oinstList.Add(New MultilevelBomInstruction("Cut Length", CStr(nLength)))
                        oinstList.Add(New MultilevelBomInstruction("Quantity", CStr(m_Quantity)))
                        oinstList.Add(New MultilevelBomInstruction("Species", "Pine"))
                        oinstList.Add(New MultilevelBomInstruction("Orientation", orientationh))
                        CreatePartByLookup(oAssembly, "Wood Part", m_Part, m_Part, m_SubCategory, m_Quantity, sExtrusionColorFrame, pDesc, sCommand, oinstList)

                        If sUnitSubunitQuestion2 = "" Then
                            sUnitSubunitQuestion2 = GetQuestionCurrentBackEndValue(oVSACommon.Windows.Item(0), "Unit", "Replacement Component Part Type")
                        End If
                        If sUnitSubunitQuestion2 = "Glazing Bead" Then
                            If sSubUnitType = "Center" Then
                                Dim oPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
                                AddComponentPartsInstructions_GlazingBead(oPart, oAssembly)
                                oPart.Instructions.Add(New MultilevelBomInstruction("Interior Finish", sExtrusionColorFrame))
                                oPart.Instructions.Add(New MultilevelBomInstruction("Cut Length", CStr(nLength)))
                                oPart.Instructions.Add(New MultilevelBomInstruction("Quantity", CStr(m_Quantity)))
                                oPart.Instructions.Add(New MultilevelBomInstruction("Species", "Pine"))
                                oPart.Instructions.Add(New MultilevelBomInstruction("Orientation", orientationh))
                            End If
                        End If
                    End If
                ElseIf sModel.Contains("Glastra") Then
                    ' The center vinyl bead is not gated by orientation, so one MW040 is built for
                    ' every segment.
                    m_Part = "MW040"
                    pDesc = "Glazing Bead"
                    ' This bead is not gated by orientation, so a segment whose orientation is
                    ' outside the four still gets one, with an empty "Orientation" instruction.
                    nLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, m_Part, sOrientation, pDesc)
                    oinstList.Add(New MultilevelBomInstruction("Color", sExtrusionColorFrame))
                    oinstList.Add(New MultilevelBomInstruction("Orientation", orientationh))
                    m_SubCategory = BOM_CreatePartDescription(pDesc, "", sExtrusionColorFrame, sOrientation)

                    m_Quantity = 1.0

                    oinstList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                    oinstList.Add(New MultilevelBomInstruction("Color", sExtrusionColorFrame))
                    oinstList.Add(New MultilevelBomInstruction("Cut Length", CStr(nLength)))
                    oinstList.Add(New MultilevelBomInstruction("Quantity", CStr(m_Quantity)))
                    oinstList.Add(New MultilevelBomInstruction("Orientation", orientationh))
                    CreatePartByLookup(oAssembly, "Vinyl Extrusion", m_Part, m_Part, m_SubCategory, m_Quantity, sExtrusionColorFrame, pDesc, sCommand, oinstList)

                    If sUnitSubunitQuestion2 = "" Then
                        sUnitSubunitQuestion2 = GetQuestionCurrentBackEndValue(oVSACommon.Windows.Item(0), "Unit", "Replacement Component Part Type")
                    End If
                    If sUnitSubunitQuestion2 = "Glazing Bead" Then
                        If sSubUnitType = "Center" Then
                            Dim oPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
                            AddComponentPartsInstructions_GlazingBead(oPart, oAssembly)

                        End If
                    End If
                End If
                ' This sits outside the model test, so both stiles of the center sash get an
                ' interlock in FrontH for any model. This pairs with the two keeper stiles named
                ' above.
                If sOrientation = "LeftSide" Or sOrientation = "RightSide" Then
                    m_Part = "MW012"
                    pDesc = "Interlock"
                    m_SubCategory = BOM_CreatePartDescription(pDesc, "", sExtrusionColorFrontH, orientationh)
                    nLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, m_Part, sOrientation, pDesc)

                    m_Quantity = 1.0

                    oinstList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                    oinstList.Add(New MultilevelBomInstruction("Color", sExtrusionColorFrontH))
                    oinstList.Add(New MultilevelBomInstruction("Cut Length", CStr(nLength)))
                    oinstList.Add(New MultilevelBomInstruction("Quantity", CStr(m_Quantity)))
                    oinstList.Add(New MultilevelBomInstruction("Orientation", orientationh))
                    ' The center interlock records no "Interior Finish"; its colour argument, sub
                    ' category and "Color" entry all use FrontH.
                    CreatePartByLookup(oAssembly, "Vinyl Extrusion", m_Part, m_Part, m_SubCategory, m_Quantity, sExtrusionColorFrontH, pDesc, sCommand, oinstList)
                End If
                ' The center shim uses the same part, fixed length and lookup value as the outer
                ' sashes; only the quantity differs.
                pDesc = "Glass Shim"
                m_Part = "BDHMW"
                m_SubCategory = BOM_CreatePartDescription(pDesc)


                nLength = 4.0
                ' Center sash shims are quantity 2 per segment, against 8 for the outer sashes.
                m_Quantity = 2.0

                oinstList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                oinstList.Add(New MultilevelBomInstruction("Cut Length", CStr(nLength)))
                oinstList.Add(New MultilevelBomInstruction("Quantity", CStr(m_Quantity)))
                ' With four segments, the center sash gets four shim parts of quantity 2, which is
                ' 8 shims in all, against 32 for each outer sash.
                CreatePartByLookup(oAssembly, "Vinyl Component", m_Part, "1100000241", m_SubCategory, m_Quantity, "", pDesc, sCommand, oinstList)
            End If
        Next

        ' Unit Type is read from oWindow, while the component part type above came from the first
        ' window of the common.
        Dim unittype As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type")

        ' At most one of these flags becomes True: the tests form one ElseIf chain and each
        ' requires "Sash Only". All four stay False for any other unit type.
        Dim bSashAssemblyLeft As Boolean = False
        Dim bSashAssemblyRight As Boolean = False
        Dim bSashAssemblyCenter As Boolean = False
        Dim bSashAssemblyLeftRight As Boolean = False

        ' Only "Sash Only" orders set a flag here. "All" is handled directly in the test below,
        ' and any other unit type sets none.
        If unittype = "Sash Only" And sSubUnitType = "Right" Then
            bSashAssemblyRight = True
        ElseIf unittype = "Sash Only" And sSubUnitType = "Left" Then
            bSashAssemblyLeft = True
        ElseIf unittype = "Sash Only" And sSubUnitType = "Center" Then
            bSashAssemblyCenter = True
        ElseIf unittype = "Sash Only" And sSubUnitType = "Left & Right" Then
            bSashAssemblyLeftRight = True
        End If

        ' The same instruction instance is appended to every original part that gets copied into a
        ' sub-assembly.
        Dim InstRemoveAssy As New CommonLibrary.MultilevelBomInstruction("RemoveAssembly", "#$%&%")
        ' VB evaluates AndAlso before Or, so each AndAlso pair forms one alternative. Regrouping
        ' runs for complete units, for "Sash Only" with "All", and for "Sash Only" when the sub
        ' unit type names this sash. "Left & Right" covers both outer sashes but not the center
        ' one. In any other case the parts stay flat in oAssembly with no cut-part sub-assembly.
        If unittype = "Complete Unit" Or bSashAssemblyRight AndAlso oAssembly.Name = "Sash - Right" Or bSashAssemblyLeft AndAlso oAssembly.Name = "Sash - Left" Or bSashAssemblyCenter AndAlso oAssembly.Name = "Sash - Center" Or bSashAssemblyLeftRight AndAlso (oAssembly.Name = "Sash - Left" Or oAssembly.Name = "Sash - Right") Or (unittype = "Sash Only" AndAlso sSubUnitType = "All") Then
            Dim cuttingpartsassembly As New CommonLibrary.MultilevelBom("Sash Cut Parts", 1)
            ' Iterates every part in oAssembly at this point: all the parts this method appended,
            ' plus any the assembly already held when it was passed in.
            For Each rs As CommonLibrary.MultilevelBomPart In oAssembly.Parts
                ' Matches on a substring of each part's Description. "Bead" picks up glazing
                ' beads, receptors and covers; "Interlock" also picks up interlock receptors;
                ' "CheckRail" picks up the lift. Parts whose description holds none of these words
                ' stay only in oAssembly.
                If rs.Description.Contains("CheckRail") Or rs.Description.Contains("Glass Shim") Or rs.Description.Contains("Bead") Or rs.Description.Contains("WeatherStrip") Or rs.Description.Contains("Rebar") Or rs.Description.Contains("Interlock") Then
                    Dim cuttingpart As New CommonLibrary.MultilevelBomPart
                    ' The original stays in oAssembly, tagged with the remove instruction. The
                    ' copy is tagged to be given its own assembly.
                    cuttingpart = CopyBOMParts(cuttingpart, rs)
                    cuttingpartsassembly.Parts.Add(cuttingpart)
                    rs.Instructions.Add(InstRemoveAssy)
                    ' Each copy gets its own new instruction, while the originals all share the
                    ' single remove instruction created before this block.
                    cuttingpart.Instructions.Add(New CommonLibrary.MultilevelBomInstruction("BOM_AddAssemblyForPart", "True"))
                End If
            Next

            ' An empty sub-assembly is never attached. The "Is Subunit Included" value is copied
            ' from oAssembly so the nested groups below can read it from cuttingpartsassembly.
            If cuttingpartsassembly.Parts.Count > 0 Then
                oAssembly.Add(cuttingpartsassembly)
                ' The instruction is checked for Nothing before its Value is read. Without it, the
                ' sub-assembly gets no "Is Subunit Included" instruction.
                If (oAssembly.Instructions("Is Subunit Included") IsNot Nothing) Then
                    AddNewAssembyInstruction(cuttingpartsassembly, "Is Subunit Included", oAssembly.Instructions("Is Subunit Included").Value)
                End If
            End If



            'Rebar
            Dim sashrbpartsAsy As New CommonLibrary.MultilevelBom("Rebar", 1)
            ' Rebar copies are taken from the cut-part copies, not from oAssembly, and nest one
            ' level deeper under the cut parts.
            For Each rs As CommonLibrary.MultilevelBomPart In oAssembly.Parts
                If rs.Description.Contains("Rebar") Then
                    For Each rat As CommonLibrary.MultilevelBomPart In cuttingpartsassembly.Parts
                        If rat.Description.Contains("Rebar") Then
                            Dim xnpart As New CommonLibrary.MultilevelBomPart
                            xnpart = CopyBOMParts(xnpart, rat)
                            sashrbpartsAsy.Parts.Add(xnpart)
                            ' Only the cut-part copy is tagged for removal here. The rebar copies
                            ' get no BOM_AddAssemblyForPart instruction, unlike the bead and
                            ' receptor copies below.
                            rat.Instructions.Add(InstRemoveAssy)
                        End If
                    Next
                End If
            Next

            ' The Rebar group gets no "Is Subunit Included" instruction, unlike the two groups
            ' after it.
            If sashrbpartsAsy.Parts.Count > 0 Then
                cuttingpartsassembly.Add(sashrbpartsAsy)
            End If

            ' Covers are picked by description and the vinyl bead by its MW040 ID. Receptors are
            ' left for the next group even though their description contains "Glazing Bead".
            Dim glazingbead As New CommonLibrary.MultilevelBom("Glazing Bead", 1)
            ' Scans the cut-part copies, not oAssembly, so this group only sees parts that already
            ' passed the word filter above. The MW040 bead got into the cut parts through the
            ' "Bead" word.
            For Each rat As CommonLibrary.MultilevelBomPart In cuttingpartsassembly.Parts
                If rat.Description.Contains("Glazing Bead Cover") Or rat.ID = "MW040" Then
                    Dim xnpart As New CommonLibrary.MultilevelBomPart
                    xnpart = CopyBOMParts(xnpart, rat)
                    glazingbead.Parts.Add(xnpart)
                    rat.Instructions.Add(InstRemoveAssy)
                    xnpart.Instructions.Add(New CommonLibrary.MultilevelBomInstruction("BOM_AddAssemblyForPart", "True"))
                End If
            Next

            ' Attached to the cut parts, so the bead group nests one level below them, beside any
            ' Rebar group.
            If glazingbead.Parts.Count > 0 Then
                cuttingpartsassembly.Add(glazingbead)

                ' Reads the value that was set on cuttingpartsassembly above. It is only present
                ' when oAssembly had one, so this block must follow that step.
                If (cuttingpartsassembly.Instructions("Is Subunit Included") IsNot Nothing) Then
                    AddNewAssembyInstruction(glazingbead, "Is Subunit Included", cuttingpartsassembly.Instructions("Is Subunit Included").Value)
                End If
            End If


            ' Receptors get their own group. As with the beads, the cut-part copies remain in
            ' cuttingpartsassembly, tagged for removal.
            Dim GlazingBeadReceptor As New CommonLibrary.MultilevelBom("Glazing Bead Receptor", 1)
            For Each rat As CommonLibrary.MultilevelBomPart In cuttingpartsassembly.Parts
                If rat.Description.Contains("Glazing Bead Receptor") Then
                    Dim xnpart As New CommonLibrary.MultilevelBomPart
                    xnpart = CopyBOMParts(xnpart, rat)
                    GlazingBeadReceptor.Parts.Add(xnpart)
                    rat.Instructions.Add(InstRemoveAssy)
                    xnpart.Instructions.Add(New CommonLibrary.MultilevelBomInstruction("BOM_AddAssemblyForPart", "True"))
                End If
            Next

            ' Same rule as the bead group: the receptor group is attached only when it is not
            ' empty, and gets "Is Subunit Included" only if the cut parts carry it, which in turn
            ' depends on oAssembly having carried it.
            If GlazingBeadReceptor.Parts.Count > 0 Then
                cuttingpartsassembly.Add(GlazingBeadReceptor)
                If (cuttingpartsassembly.Instructions("Is Subunit Included") IsNot Nothing) Then
                    AddNewAssembyInstruction(GlazingBeadReceptor, "Is Subunit Included", cuttingpartsassembly.Instructions("Is Subunit Included").Value)
                End If
            End If
        End If


    End Sub
#End Region

End Class
