' Builds the bill-of-materials entries for the integral mulls of a vinyl frame, and collects the
' mulls that join a window. The main routine first finds the bounding box of all windows in the
' frame. For each mull it then adds a "Mull Post" assembly under the frame assembly, classifies
' the mull against the frame edges, and adds posts, reinforcement, an optional cover, fasteners
' and, for door products, a glazing shim. Post, rebar and cover parts are also appended to the
' list returned by VinylAllocateMullParts, and a second pass over that list adds colour, length,
' weight and value instructions. VerifyWindowsJoinedByMullType fills a caller-owned list with
' matching mulls from a window's four sides, using CheckIfMullAlreadyExistsInMullList to skip
' mulls already listed.
Imports System.Collections.Generic
Imports TormeVex

Partial Public Class BillOfMaterials_Frame_Sash
    Inherits WeltaRia.VSAPKLibrary

    ''' <summary>
    ''' oMullList drives the per-mull loop, while oWindowsInSameFrame only widens the frame extent
    ''' used to classify each mull. If it holds no other windows, every mull is judged against
    ''' oWindow's own edges. Results are attached to oFrameAssembly as side effects, and nothing is
    ''' returned.
    ''' </summary>
    Private Sub VinylAllocateIntegralMullFrameParts_Teutonic2(ByVal oWindow As AWindow, ByVal oFrameAssembly As MultilevelBom, ByVal oMullList As MullList, ByVal oWindowsInSameFrame As WindowList)

        'Create Mull Parts for integral Mulls
        Dim lcoMullPart As New MultilevelBomPartList
        ' The list returned here, not the New one above, receives the post, rebar and cover parts
        ' below and is the list walked by the final quantities loop. Anything
        ' VinylAllocateMullParts puts in it therefore also gets the colour, length and value
        ' instructions.
        lcoMullPart = VinylAllocateMullParts(oWindow, oFrameAssembly, oMullList)

        ' These counters are increased inside the connection-type branch and are set back to 0 as
        ' soon as their part is written. That way each Mull Post assembly gets only its own
        ' quantities.
        Dim dblNumberOfMechanicalFasteners As Single = 0   'Single variable to store the number of mechanical joints between mull posts
        Dim dblNumberOfScrewsFrameToMechanicalFastener As Single = 0  'Single variable to store the total number of screws for the Frame to Mechanical Fastner condition
        Dim dblNumberOfScrewsMullToMechanicalFastener As Single = 0   'Single variable to store the total number of screws for the Mull to Mechanical Fastner condition 
        Dim dblNumberOfScrewsPerFastener As Single = 0        'Single variable to store the total number of screws per fastener
        Dim dblUniversalFixtureCount As Single = 0            'Single variable to store the total number of universal fixtures  needed for each window

        ' One part variable is reused for every part created below and is also the loop variable
        ' of the final For Each. Each New replaces it before it is used.
        Dim oPart As MultilevelBomPart
        oPart = Nothing

        'Add Universal Fixtures, Screws and Mull Iron
        Dim oMullPostBom As MultilevelBom
        Dim oMullReinforcementCoverBom As MultilevelBom
        Dim oMullReinforcementRebarBom As MultilevelBom

        Dim strMullOrientationIndicator As String = ""
        Dim strMullType As String = ""
        Dim strMullConnectionType As String = ""
        Dim strMullWidthOption As String = ""
        Dim sgnMullOrientationSpace As Single = 0
        Dim sgnMullWidth As Single = 0
        Dim sgnMullHeight As Single = 0

        ' Read once per call, this value is used in the post and cover descriptions and in their
        ' Color instructions. It is also the start of the composed Color Information text in the
        ' final loop.
        Dim strColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Color", True, "")

        'Performance
        Dim strPerfromance As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True, "")

        'Product name of the window
        Dim strProductName As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)

        'Determine Frame Size
        Dim strNegotiatedOrientation As String


        ' These start at oWindow's own extent and grow to the bounding box of every window in the
        ' frame. Each mull's ends are later compared to these edges to decide whether they touch
        ' the frame.
        Dim sgnXFrameStart As Single
        Dim sgnYFrameStart As Single
        Dim sgnXFrameEnd As Single
        Dim sgnYFrameEnd As Single

        'Sort out start/end value based on windows
        sgnXFrameStart = oWindow.StartX
        sgnYFrameStart = oWindow.StartY
        sgnXFrameEnd = oWindow.EndX
        sgnYFrameEnd = oWindow.EndY
        Dim lcwWindow As AWindow
        ' Example: two windows side by side, spanning X 0–30 and 30–60, with oWindow the first
        ' one. The frame X range becomes 0 to 60, and Y spans from the lowest start to the highest
        ' end of either window.
        For Each lcwWindow In oWindowsInSameFrame
            If lcwWindow.StartX < sgnXFrameStart Then
                sgnXFrameStart = lcwWindow.StartX
            End If
            If lcwWindow.StartY < sgnYFrameStart Then
                sgnYFrameStart = lcwWindow.StartY
            End If
            If lcwWindow.EndX > sgnXFrameEnd Then
                sgnXFrameEnd = lcwWindow.EndX
            End If
            If lcwWindow.EndY > sgnYFrameEnd Then
                sgnYFrameEnd = lcwWindow.EndY
            End If
        Next

        ' Counts joints where the post meets the frame. dblNumberOfMechanicalFasteners also counts
        ' joints in the Frame to Frame and Mull to Mull cases.
        Dim dblFasteningClipCount As Single = 0	'#Mechanical joints between mull post and frame; variable will be incremented during processing

        For Each lcmMull As Mull In oMullList
            '---------------------------Check to see that if only one mull was allocated for the frame the window was allocated then do it purly based on the window dimentions if more than one mull was allocated to the frame joinning the parts allocated to the respective windows
            'Get the mull orientation indicator
            strMullOrientationIndicator = Trim(Split(lcmMull.VisualIndicator, ":")(0)) 'Get mull indicator

            Dim oMullBom As MultilevelBom
            ' A new Mull Post assembly is made for every mull and named from the indicator. Two
            ' mulls with the same indicator therefore give two separate assemblies with the same
            ' name.
            oMullBom = New MultilevelBom("Mull Post " & strMullOrientationIndicator, 1)
            AddNewAssembyInstruction(oMullBom, "Mull Orientation Indicator", strMullOrientationIndicator)
            AddNewAssembyInstruction(oMullBom, "Unit Location ID", lcmMull.VisualIndicator)

            'Get Mull Information
            strMullType = lcmMull.MullType.ToString()
            strMullWidthOption = ""
            ' Width option and connection type fall back to empty text when the mull has no answer
            ' or no selected option. An empty connection type matches no case below, so such a
            ' mull gets only its Mull Post assembly and instructions, and no parts.
            If Not lcmMull.CurrentAnswer Is Nothing Then strMullWidthOption = lcmMull.CurrentAnswer.BackendName 'Get first width option pulled from pi
            strMullConnectionType = ""
            If Not lcmMull.SelectedMullOption Is Nothing Then strMullConnectionType = lcmMull.SelectedMullOption.BackendName


            sgnMullOrientationSpace = 0
            ' lcmMull.Width and Height feed the span; lcmMull.Value is recorded separately as the
            ' Mull Width instruction.
            sgnMullWidth = lcmMull.Width
            sgnMullHeight = lcmMull.Height

            ' This is the length the post must span: a horizontal mull runs along its width, a
            ' vertical one along its height. Any other orientation leaves it at 0, so the cut
            ' lengths below become 0 minus the fin allowance.
            If lcmMull.MullOrientation.ToString() = "Horizontal" Then
                sgnMullOrientationSpace = sgnMullWidth
            ElseIf lcmMull.MullOrientation.ToString() = "Vertical" Then
                sgnMullOrientationSpace = sgnMullHeight
            End If


            ' The post assembly is attached to the frame assembly here, before its instructions
            ' and child assemblies are filled in below.
            oFrameAssembly.Add(oMullBom)

            '---------------------------Update the instruction value for from that mull
            If oMullBom.Instructions("Mull Type") Is Nothing Then
                AddNewAssembyInstruction(oMullBom, "Mull Type", lcmMull.MullType.ToString)
            Else
                If oMullBom.Instructions("Mull Type").Value.Contains(lcmMull.MullType.ToString) = False Then

                    With oMullBom.Instructions("Mull Type")
                        .Value = .Value & "/" & lcmMull.MullType.ToString

                    End With
                End If
            End If

            'Mull Connection Type
            If oMullBom.Instructions("Mull Connection Type") Is Nothing Then
                AddNewAssembyInstruction(oMullBom, "Mull Connection Type", strMullConnectionType)
            Else
                If oMullBom.Instructions("Mull Connection Type").Value.Contains(strMullConnectionType) = False Then
                    With oMullBom.Instructions("Mull Connection Type")
                        .Value = .Value & "/" & strMullConnectionType

                    End With
                End If
            End If

            'Mull  width
            If oMullBom.Instructions("Mull Width") Is Nothing Then
                ' lcmMull.Value is what gets recorded as the Mull Width. It is separate from the
                ' width option text and from the Width and Height used for the span.
                AddNewAssembyInstruction(oMullBom, "Mull Width", lcmMull.Value)
            Else
                If oMullBom.Instructions("Mull Width").Value.Contains(lcmMull.Value) = False Then

                    With oMullBom.Instructions("Mull Width")
                        .Value = .Value & "/" & lcmMull.Value

                    End With
                End If
            End If

            'Mull Orientation
            If oMullBom.Instructions("Mull Orientation") Is Nothing Then
                AddNewAssembyInstruction(oMullBom, "Mull Orientation", lcmMull.MullOrientation.ToString)
            Else
                If oMullBom.Instructions("Mull Orientation").Value.Contains(lcmMull.MullOrientation.ToString) = False Then

                    With oMullBom.Instructions("Mull Orientation")
                        .Value = .Value & "/" & lcmMull.MullOrientation.ToString

                    End With
                End If
            End If


            If oMullBom.Instructions("Mull Width Option") Is Nothing Then
                ' The instruction is written even when the width option is empty, so it exists for
                ' every mull.
                AddNewAssembyInstruction(oMullBom, "Mull Width Option", strMullWidthOption)
            Else
                If oMullBom.Instructions("Mull Width Option").Value.Contains(strMullWidthOption) = False Then

                    With oMullBom.Instructions("Mull Width Option")
                        .Value = .Value & "/" & strMullWidthOption

                    End With
                End If
            End If

            'END code to update instruction values of Mull part

            'Ideally we want to break down by the direction the Part is then break down by 
            'by determining frame to mull or frame to frame Also the offset.  We do have all that 
            'infor matter
            'MULL POST(T-Mull Post)
            'Horizontal Mull  Break down	-	Determine all the sides if they are frame
            'Vertical Mull  Break down	-	Determine all the sides if they are frame
            'Frame to frame 	-	Find the smaller width to determin the window lenghth.
            'Frame to Mull	-	Determine the frame ( Based on orientation choose the length)
            'Mull to Mull	-	Find the greater length factor in 7/8"
            'At this point we can determine which direction is the windows is wide. Find wide page
            'Horzontal Mull / Horizontal Window	-	Find the smaller width to determin the window lenghth.
            strNegotiatedOrientation = ""

            ' Classifies the mull by where its ends sit against the frame bounding box along its
            ' run. Both ends on frame edges is Frame to Frame; one end on an edge with the other
            ' inside is Frame to Mull; anything else is Mull to Mull. With frame X 0 to 60: a
            ' horizontal mull 0–60 is Frame to Frame, 0–30 is Frame to Mull, and 10–40 is Mull to
            ' Mull. The tests use exact Single equality, so coordinates must match precisely.
            If strMullOrientationIndicator = "Horizontal" Then
                If sgnXFrameStart = lcmMull.StartX And sgnXFrameEnd > lcmMull.EndX Then
                    strNegotiatedOrientation = "Frame to Mull"

                ElseIf sgnXFrameStart < lcmMull.StartX And sgnXFrameEnd = lcmMull.EndX Then
                    strNegotiatedOrientation = "Frame to Mull"

                ElseIf sgnXFrameStart = lcmMull.StartX And sgnXFrameEnd = lcmMull.EndX Then
                    strNegotiatedOrientation = "Frame to Frame"

                Else
                    strNegotiatedOrientation = "Mull to Mull"
                End If

            ElseIf strMullOrientationIndicator = "Vertical" Then
                ' Vertical mulls get the same test on the Y axis. When the indicator is neither
                ' word, the result stays empty and no cut length or fastener counts are set later.
                If sgnYFrameStart = lcmMull.StartY And sgnYFrameEnd > lcmMull.EndY Then
                    strNegotiatedOrientation = "Frame to Mull"

                ElseIf sgnYFrameStart < lcmMull.StartY And sgnYFrameEnd = lcmMull.EndY Then
                    strNegotiatedOrientation = "Frame to Mull"

                ElseIf sgnYFrameStart = lcmMull.StartY And sgnYFrameEnd = lcmMull.EndY Then
                    strNegotiatedOrientation = "Frame to Frame"

                Else
                    strNegotiatedOrientation = "Mull to Mull"

                End If
            End If


            'End of code to find negotiated mull orientation
            Select Case strMullConnectionType
                ' The plain and reinforced integral connection types get the same post, rebar and
                ' fastener set. This code adds nothing extra for the reinforced option.
                Case "Integral Mull", "Integral Mull - Reinforced"
                    oPart = New MultilevelBomPart("Mull Post", 1)

                    ' The profile number comes from the exact width option text. Any other text
                    ' leaves the ID unset by this code, but the description and instructions are
                    ' still written.
                    Select Case strMullWidthOption
                        Case "3 3/8"" (86mm)"
                            oPart.ID = "554091"

                        Case "4 5/8"" (118mm)"
                            oPart.ID = "541150"

                    End Select

                    ' Example: width option 3 3/8" (86mm), a vertical mull and colour White give
                    ' "T Mull Post 3 3/8" (86mm) Vertical White". This description also names the
                    ' post's own child assembly below.
                    oPart.Description = "T Mull Post " & strMullWidthOption & " " & lcmMull.MullOrientation.ToString() & " " & strColor

                    AddNewPartInstruction(oPart, "Quantity", 1)


                    Dim dblCutLength As Single = 0
                    'If Mull is Horizontally orientated, then determine cut length based on width of mull
                    Dim sgnTempSpaceBetweenNailingFin As Single = 0
                    ' Subtracts a nailing-fin allowance of 0.46875 (0.53125 - 0.0625) times 7 for
                    ' Frame to Frame, 5 for Frame to Mull and 3 for Mull to Mull. A 60 span gives
                    ' 60 - 3.28125 = 56.71875, 60 - 2.34375 = 57.65625 and 60 - 1.40625 = 58.59375
                    ' respectively. An empty classification matches no case and leaves the cut
                    ' length at 0.
                    Select Case strNegotiatedOrientation
                        Case "Frame to Frame"
                            sgnTempSpaceBetweenNailingFin = (0.53125 - 0.0625) * 7
                            dblCutLength = sgnMullOrientationSpace - (0 + 0 + sgnTempSpaceBetweenNailingFin)

                        Case "Frame to Mull"
                            sgnTempSpaceBetweenNailingFin = (0.53125 - 0.0625) * 5
                            dblCutLength = sgnMullOrientationSpace - (0 + 0 + sgnTempSpaceBetweenNailingFin)

                        Case "Mull to Mull"
                            sgnTempSpaceBetweenNailingFin = (0.53125 - 0.0625) * 3
                            dblCutLength = sgnMullOrientationSpace - (0 + 0 + sgnTempSpaceBetweenNailingFin)

                    End Select
                    ' The final loop turns this Cut Length into the Profile and Part Length
                    ' instructions and then the Part Value.
                    AddNewPartInstruction(oPart, "Cut Length", dblCutLength)
                    AddNewPartInstruction(oPart, "Mull Width Option", strMullWidthOption)
                    AddNewPartInstruction(oPart, "Part Orientation", lcmMull.MullOrientation.ToString)
                    AddNewPartInstruction(oPart, "Color Orientation", "Interior/Exterior")
                    AddNewPartInstruction(oPart, "Color", strColor)
                    AddNewPartInstruction(oPart, "Part Type", "T Mull Post " & strMullWidthOption)
                    AddNewPartInstruction(oPart, "Part Class", "Vinyl Extrusion")
                    AddNewPartInstruction(oPart, "Parts for Mull", lcmMull.VisualIndicator)


                    ' The post goes both into lcoMullPart, for the final pass, and into its own
                    ' child assembly below.
                    lcoMullPart.Add(oPart)

                    'Add New Bom

                    oMullPostBom = New MultilevelBom(oPart.Description, 1)
                    ' This child assembly holds only the post, tagged with the mull's location ID,
                    ' and sits under the Mull Post assembly.
                    oMullPostBom.Parts.Add(oPart)
                    AddNewAssembyInstruction(oMullPostBom, "Unit Location ID", lcmMull.VisualIndicator)
                    oMullBom.Add(oMullPostBom)

                    ' The rebar profile follows the same width-option mapping as the post, and may
                    ' then be overridden below.
                    oPart = New MultilevelBomPart("Rebar", 1)

                    Select Case strMullWidthOption
                        Case "3 3/8"" (86mm)"
                            oPart.ID = "244536"

                        Case "4 5/8"" (118mm)"
                            oPart.ID = "253157"

                    End Select

                    ' Tilt-Slide Door products at High or Standard Performance use one fixed rebar
                    ' profile for either width option, replacing the ID picked above.
                    If (strPerfromance = "High Performance" Or strPerfromance = "Standard Performance") And strProductName = "Tilt-Slide Door" Then

                        oPart.ID = "256172"
                    End If

                    oPart.Description = "Mull Reinforcement " & lcmMull.MullOrientation.ToString()
                    AddNewPartInstruction(oPart, "Quantity", 1)
                    ' The rebar is shorter than the post by 2.25 + 2.78125 = 5.03125, so the
                    ' 56.71875 post from the Frame to Frame example gives a 51.6875 rebar.
                    AddNewPartInstruction(oPart, "Cut Length", dblCutLength - (2.25 + 2.78125))
                    AddNewPartInstruction(oPart, "Mull Width Option", strMullWidthOption)
                    AddNewPartInstruction(oPart, "Part Orientation", lcmMull.MullOrientation.ToString)
                    AddNewPartInstruction(oPart, "Part Type", "Mull Reinforcement")
                    AddNewPartInstruction(oPart, "Part Class", "Rebar")

                    lcoMullPart.Add(oPart)

                    'Add New Bom
                    oMullReinforcementRebarBom = New MultilevelBom(oPart.Description, 1)
                    oMullReinforcementRebarBom.Parts.Add(oPart)
                    AddNewAssembyInstruction(oMullReinforcementRebarBom, "Unit Location ID", lcmMull.VisualIndicator)
                    oMullBom.Add(oMullReinforcementRebarBom)


                    ' Commercial Performance Tilt-Slide Doors also get an exterior-coloured
                    ' reinforcement cover and a second rebar, on top of the rebar above. Both are
                    ' cut to the full mull span with no fin allowance, and each gets its own child
                    ' assembly under the same Mull Post.
                    If strProductName = "Tilt-Slide Door" And strPerfromance = "Commercial Performance" Then

                        oPart = New MultilevelBomPart("560015", 1)
                        oPart.Description = "Mull Reinforcement Cover " & strColor
                        AddNewPartInstruction(oPart, "Quantity", 1)
                        AddNewPartInstruction(oPart, "Cut Length", sgnMullOrientationSpace)

                        AddNewPartInstruction(oPart, "Part Orientation", lcmMull.MullOrientation.ToString)
                        ' Marking the cover Exterior makes the final loop copy only exterior
                        ' colour questions onto it.
                        AddNewPartInstruction(oPart, "Color Orientation", "Exterior")

                        'Color Information
                        AddNewPartInstruction(oPart, "Color", strColor)
                        AddNewPartInstruction(oPart, "Part Type", "Mull Reinforcement Cover")
                        AddNewPartInstruction(oPart, "Part Class", "Vinyl Extrusion")

                        ' The cover joins lcoMullPart, so it receives colour instructions and Part
                        ' Length in the final pass.
                        lcoMullPart.Add(oPart)

                        'Add New Bom
                        oMullReinforcementCoverBom = New MultilevelBom(oPart.Description, 1)
                        oMullReinforcementCoverBom.Parts.Add(oPart)
                        AddNewAssembyInstruction(oMullReinforcementCoverBom, "Unit Location ID", lcmMull.VisualIndicator)
                        oMullBom.Add(oMullReinforcementCoverBom)

                        ' The second rebar uses the fixed profile without the Tilt-Slide override.
                        ' The rebar assembly variable is reassigned below, but the first rebar
                        ' assembly stays attached to oMullBom.
                        oPart = New MultilevelBomPart("253157", 1)

                        oPart.Description = "Mull Reinforcement " & lcmMull.MullOrientation.ToString()
                        AddNewPartInstruction(oPart, "Quantity", 1)
                        AddNewPartInstruction(oPart, "Cut Length", sgnMullOrientationSpace)
                        AddNewPartInstruction(oPart, "Mull Width Option", strMullWidthOption)
                        AddNewPartInstruction(oPart, "Part Orientation", lcmMull.MullOrientation.ToString)
                        AddNewPartInstruction(oPart, "Part Type", "Mull Reinforcement")
                        AddNewPartInstruction(oPart, "Part Class", "Rebar")

                        lcoMullPart.Add(oPart)

                        'Add New Bom
                        oMullReinforcementRebarBom = New MultilevelBom(oPart.Description, 1)
                        oMullReinforcementRebarBom.Parts.Add(oPart)
                        AddNewAssembyInstruction(oMullReinforcementRebarBom, "Unit Location ID", lcmMull.VisualIndicator)
                        oMullBom.Add(oMullReinforcementRebarBom)
                    End If

                    ' Fastener quantities depend on the classification. Frame to Frame adds 2
                    ' frame clips, 2 mechanical joints and 8 frame screws. Frame to Mull adds 1
                    ' clip, 1 joint, 4 frame screws and 4 mull screws. Mull to Mull adds 2 joints
                    ' and 8 mull screws, with no frame clip. An empty classification adds none.
                    Select Case strNegotiatedOrientation 'Used the instruction member to find the type of window the Frame Profile and accessories are used for
                        Case "Frame to Frame"
                            dblFasteningClipCount = dblFasteningClipCount + 2
                            dblNumberOfMechanicalFasteners += 2
                            dblNumberOfScrewsFrameToMechanicalFastener = dblNumberOfScrewsFrameToMechanicalFastener + 8

                        Case "Frame to Mull"
                            dblFasteningClipCount = dblFasteningClipCount + 1
                            dblNumberOfMechanicalFasteners += 1
                            dblNumberOfScrewsFrameToMechanicalFastener = dblNumberOfScrewsFrameToMechanicalFastener + 4
                            dblNumberOfScrewsMullToMechanicalFastener = dblNumberOfScrewsMullToMechanicalFastener + 4

                        Case "Mull to Mull"
                            dblNumberOfMechanicalFasteners += 2
                            dblNumberOfScrewsMullToMechanicalFastener = dblNumberOfScrewsMullToMechanicalFastener + 8

                    End Select
                    'Add universal fixres to the mull bom
                    dblUniversalFixtureCount = dblUniversalFixtureCount + 2

                    ' Every mull that reaches this point adds 2 fixtures to a count that was reset
                    ' after the previous mull, so this part is written with quantity 2. Each
                    ' counter below becomes a part on the Mull Post assembly only when positive,
                    ' and is then zeroed. These parts go only to oMullBom.Parts, not to
                    ' lcoMullPart, so the final loop leaves them alone.
                    If dblUniversalFixtureCount > 0 Then
                        oPart = New MultilevelBomPart("268381", dblUniversalFixtureCount)
                        oPart.Description = "Universal Fixture"
                        AddNewPartInstruction(oPart, "Quantity", dblUniversalFixtureCount)
                        AddNewPartInstruction(oPart, "Part Type", "Universal Fixture")
                        AddNewPartInstruction(oPart, "Part Class", "Fasteners")
                        oMullBom.Parts.Add(oPart)
                        dblUniversalFixtureCount = 0
                    End If

                    ' Example: a Frame to Mull post yields 247608 x1, 261758 x1, 935070 x4 and
                    ' 935020 x4, plus the 2 universal fixtures above.
                    If dblFasteningClipCount > 0 Then
                        oPart = New MultilevelBomPart("247608", dblFasteningClipCount)
                        oPart.Description = "Mechanical Joint for T Mull Post to Frame"
                        AddNewPartInstruction(oPart, "Quantity", dblFasteningClipCount)
                        AddNewPartInstruction(oPart, "Part Type", "Mechanical Joint")
                        AddNewPartInstruction(oPart, "Part Class", "Fasteners")
                        oMullBom.Parts.Add(oPart)
                        dblFasteningClipCount = 0
                    End If

                    If dblNumberOfMechanicalFasteners > 0 Then
                        oPart = New MultilevelBomPart("261758", dblNumberOfMechanicalFasteners)
                        oPart.Description = "Mechanical Joint for T Mull Post to Mull Post"
                        AddNewPartInstruction(oPart, "Quantity", dblNumberOfMechanicalFasteners)
                        AddNewPartInstruction(oPart, "Part Type", "Mechanical Joint")
                        AddNewPartInstruction(oPart, "Part Class", "Fasteners")
                        oMullBom.Parts.Add(oPart)
                        dblNumberOfMechanicalFasteners = 0
                    End If

                    If dblNumberOfScrewsFrameToMechanicalFastener > 0 Then
                        oPart = New MultilevelBomPart("935070", dblNumberOfScrewsFrameToMechanicalFastener)
                        oPart.Description = "Screws for Frame to Mechanical Joint"
                        AddNewPartInstruction(oPart, "Quantity", dblNumberOfScrewsFrameToMechanicalFastener)
                        AddNewPartInstruction(oPart, "Part Type", "Mull Screw")
                        AddNewPartInstruction(oPart, "Part Class", "Fasteners")
                        oMullBom.Parts.Add(oPart)
                        dblNumberOfScrewsFrameToMechanicalFastener = 0
                    End If

                    If dblNumberOfScrewsMullToMechanicalFastener > 0 Then
                        oPart = New MultilevelBomPart("935020", dblNumberOfScrewsMullToMechanicalFastener)
                        oPart.Description = "Screws for Mull Post to Mechanical Joint"
                        AddNewPartInstruction(oPart, "Quantity", dblNumberOfScrewsMullToMechanicalFastener)
                        AddNewPartInstruction(oPart, "Part Type", "Mull Screw")
                        AddNewPartInstruction(oPart, "Part Class", "Fasteners")
                        oMullBom.Parts.Add(oPart)
                        dblNumberOfScrewsMullToMechanicalFastener = 0
                    End If

                    If dblNumberOfScrewsPerFastener > 0 Then
                        oPart = New MultilevelBomPart("935030", dblNumberOfScrewsPerFastener)
                        oPart.Description = "Screws for Mechanical Joint"
                        AddNewPartInstruction(oPart, "Quantity", dblNumberOfScrewsPerFastener)
                        AddNewPartInstruction(oPart, "Part Type", "Mull Screw")
                        AddNewPartInstruction(oPart, "Part Class", "Fasteners")
                        oMullBom.Parts.Add(oPart)
                        dblNumberOfScrewsPerFastener = 0
                    End If

                    'Add the code to create Sill Profile of the glazing shim from the
                    Dim strShimProfile As String = ""
                    Dim strShimProfileWeight As String = ""
                    Dim strShimColorInfo As String = ""
                    ' Reads the same product name as strProductName. Only the three door products
                    ' listed get a sloped glazing shim, and one shim is added per integral mull.
                    Dim strWindowProductName As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)
                    Dim strDoorSillStyle As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill", True, "")

                    If strWindowProductName = "Swinging Door" Or strWindowProductName = "Entrance Door" Or strWindowProductName = "Tilt-Slide Door" Then

                        ' The shim's profile number, weight and colour text all come from
                        ' GetPartProfileInfo_Teutonic, looked up by part name. The returned
                        ' profile also serves as the part ID.
                        strShimProfile = GetPartProfileInfo_Teutonic(oWindow, "Sill Slopped Glazing Shim", "Profile")
                        strShimProfileWeight = GetPartProfileInfo_Teutonic(oWindow, "Sill Slopped Glazing Shim", "Weight")
                        strShimColorInfo = GetPartProfileInfo_Teutonic(oWindow, "Sill Slopped Glazing Shim", "Color Information")

                        oPart = New MultilevelBomPart(strShimProfile, 1)
                        oPart.Description = "Slopped Glazing Shim"
                        AddNewPartInstruction(oPart, "Part Type", "Slopped Glazing Shim")
                        AddNewPartInstruction(oPart, "Part Class", "Vinyl Extrusion")
                        AddNewPartInstruction(oPart, "Color Informaiton", strShimColorInfo)
                        AddNewPartInstruction(oPart, "Profile Weight", strShimProfileWeight)
                        AddNewPartInstruction(oPart, "Profile", strShimProfile)
                        ' The shim length comes from the window, not the mull span: window width
                        ' less 3.543, so a width of 36 gives 32.457. The shim is added only to
                        ' oMullBom.Parts, so the final loop does not process it.
                        AddNewPartInstruction(oPart, "Cut length", oWindow.Width - 3.543)
                        oMullBom.Parts.Add(oPart)

                    End If

            End Select

        Next

        '----------------------------------------------------------------------
        ' Quantities and descriptions
        '----------------------------------------------------------------------
        For Each oPart In lcoMullPart
            ' Add profile color qty's to part and create appropriate color instructions
            If Not oWindow.QuestionGroups("Species-Finish-Color") Is Nothing Then  ' Added conditional to accomidate Posi-Shade projects
                ' Colour instructions go only to parts with a Color Orientation: here the T mull
                ' post and the cover, plus any such part from VinylAllocateMullParts. The outer
                ' check skips this whole step when the window has no Species-Finish-Color group.
                If Not oPart.Instructions("Color Orientation") Is Nothing Then
                    ' Each visible question's answer becomes text. Finite choice gives the chosen
                    ' answer's display name, a string question gives its text when non-empty, and
                    ' numeric gives the float value. An unanswered choice or any other type gives
                    ' empty text, which is still written where the orientation matches.
                    For Each lcqQuestion As Question In oWindow.QuestionGroups("Species-Finish-Color").Questions.VisibleQuestions
                        Dim strColorValue As String = ""
                        If lcqQuestion.QuestionType = QuestionTypes.FiniteMultipleChoice And Not lcqQuestion.CurrentAnswer Is Nothing Then
                            strColorValue = lcqQuestion.CurrentAnswer.DisplayName
                        Else
                            If lcqQuestion.QuestionType = QuestionTypes.String And lcqQuestion.CurrentStringValue.Length > 0 Then
                                strColorValue = lcqQuestion.CurrentStringValue
                            Else
                                If lcqQuestion.QuestionType = QuestionTypes.Numeric Then
                                    strColorValue = lcqQuestion.CurrentFloatValue
                                End If
                            End If
                        End If

                        ' Interior/Exterior takes every question; Exterior and Interior take only
                        ' questions whose display name contains that word. The question's display
                        ' name becomes the instruction name on the part.
                        Select Case oPart.Instructions("Color Orientation").Value
                            Case "Interior/Exterior"
                                AddNewPartInstruction(oPart, lcqQuestion.DisplayName, strColorValue)
                            Case "Exterior"
                                If lcqQuestion.DisplayName.Contains("Exterior") = True Then
                                    AddNewPartInstruction(oPart, lcqQuestion.DisplayName, strColorValue)
                                End If
                            Case "Interior"
                                If lcqQuestion.DisplayName.Contains("Interior") = True Then
                                    AddNewPartInstruction(oPart, lcqQuestion.DisplayName, strColorValue)
                                End If
                        End Select
                    Next
                End If
            End If

            ' GetInstructionValues reads the part's Part Type. Only T mull posts get a composed
            ' Color Information text.
            Dim strPartType As String = GetInstructionValues(oPart.Instructions("Part Type"))
            ' Create custom instruction information as per format 
            '   Exterior color w/ exterior feature color -$ exterior texture ( if applicable)
            '   Interior Color w/ interior feature color - $ interior texture ( if  applicable)
            '   w/ Interior Finish(if applciable)
            If strPartType.Contains("T Mull Post") = True Then

                Dim strColorInformation As String = ""
                Dim strExteriorColor As String = GetInstructionValues(oPart.Instructions("Custom Exterior Color"))
                Dim strExteriorFeatureColor As String = GetInstructionValues(oPart.Instructions("Exterior Feature Color"))

                Dim strInteriorColor As String = GetInstructionValues(oPart.Instructions("Interior Color"))
                Dim strInteriorFeatureColor As String = GetInstructionValues(oPart.Instructions("Custom Interior Color"))
                Dim strInteriorFinish As String = GetInstructionValues(oPart.Instructions("Interior Finish"))

                ' Starts from the exterior colour read at the top. Example: colour White, Exterior
                ' Feature Color Black and Interior Color Tan give "White with Black Exterior and
                ' Tan Interior ". An Interior Finish of No Interior Laminate then appends "/No
                ' Interior Laminate". When the feature colour is Custom, the Custom Exterior Color
                ' value is inserted after it.
                If Not strColor Is Nothing Then strColorInformation = strColor
                If Not strExteriorFeatureColor Is Nothing And strExteriorFeatureColor <> "" Then
                    If strExteriorFeatureColor = "Custom" Then
                        strColorInformation = strColor & " with " & strExteriorFeatureColor & " " & strExteriorColor & " Exterior "
                    Else
                        strColorInformation = strColor & " with " & strExteriorFeatureColor & " Exterior "
                    End If

                End If

                If Not strInteriorColor Is Nothing And strInteriorColor <> "" Then
                    ' When the interior colour is Custom, the Custom Interior Color value is
                    ' placed after it.
                    If strInteriorColor = "Custom" Then
                        strColorInformation = strColorInformation & "and " & strInteriorColor & " " & strInteriorFeatureColor & " Interior "

                    Else
                        strColorInformation = strColorInformation & "and " & strInteriorColor & " Interior "
                    End If

                End If
                If strInteriorFinish = "No Interior Laminate" Then
                    strColorInformation = strColorInformation & "/" & strInteriorFinish
                End If
                AddNewPartInstruction(oPart, "Color Information", strColorInformation)
            End If
            ' Only a numeric cut length produces a Profile instruction, set to the part ID, and a
            ' Part Length copied from the cut length.
            If Not oPart.Instructions("Cut Length") Is Nothing Then
                If IsNumeric(oPart.Instructions("Cut Length").Value) Then
                    AddNewPartInstruction(oPart, "Profile", oPart.ID)
                    AddNewPartInstruction(oPart, "Part Length", oPart.Instructions("Cut Length").Value)

                    If Not oPart.Instructions("Profile Weight") Is Nothing Then
                        If IsNumeric(oPart.Instructions("Profile Weight").Value) Then
                            Dim sngPartWeight As Single
                            ' Weight is the cut length divided by 12, times the profile weight: 48
                            ' and 0.5 give 2. The post, rebar and cover set no Profile Weight
                            ' here, so this step acts only on parts from VinylAllocateMullParts
                            ' that carry one.
                            sngPartWeight = CSng(oPart.Instructions("Cut Length").Value) / 12 * CSng(oPart.Instructions("Profile Weight").Value)
                            AddNewPartInstruction(oPart, "Total Part Weight", sngPartWeight)
                        End If
                    End If
                End If
            End If
            'if both part lenght and right cut length are update then eveluate the part value
            If Not oPart.Instructions("Part Length") Is Nothing And Not oPart.Instructions("Cut Length") Is Nothing Then
                ' Part Value is looked up through VinylGetPartInstructionInfo, with the frame
                ' assembly, only once both lengths are numeric. It must therefore run after Part
                ' Length is set just above.
                If IsNumeric(oPart.Instructions("Part Length").Value) = True And IsNumeric(oPart.Instructions("Cut Length").Value) = True Then
                    oPart.Value = VinylGetPartInstructionInfo(oWindow, oPart, oFrameAssembly, "Part Value")

                End If
            End If

        Next


    End Sub
    ''' <summary>
    ''' Looks only at the first mull on each of the four sides of oWindow. A side matches when that
    ''' mull's selected option backend name contains strMullOption as a substring, so "Integral
    ''' Mull" also matches "Integral Mull - Reinforced". The result is True when any side matched,
    ''' even if every match was already in the list, and False for a window with no mulls.
    ''' </summary>
    Private Function VerifyWindowsJoinedByMullType(ByVal oWindow As AWindow, ByVal oIntegralMullList As List(Of Mull), ByVal strMullOption As String) As Boolean
        Dim blnIntegralMullExists As Boolean = False

        'Checking the left side for integral mull
        If oWindow.LeftMulls.Count > 0 Then
            ' A side whose mull has no selected option is skipped, so BackendName is never read
            ' from Nothing.
            If Not oWindow.LeftMulls(0).SelectedMullOption Is Nothing Then
                If oWindow.LeftMulls(0).SelectedMullOption.BackendName.Contains(strMullOption) Then
                    ' The identity check means that calling this for several windows sharing one
                    ' mull adds that mull to the list only once.
                    If CheckIfMullAlreadyExistsInMullList(oWindow.LeftMulls(0), oIntegralMullList) = False Then
                        oIntegralMullList.Add(oWindow.LeftMulls(0))
                    End If
                    blnIntegralMullExists = True
                End If
            End If
        End If

        'Checking the right side for integral mull
        If oWindow.RightMulls.Count > 0 Then
            If Not oWindow.RightMulls(0).SelectedMullOption Is Nothing Then
                If oWindow.RightMulls(0).SelectedMullOption.BackendName.Contains(strMullOption) Then
                    If CheckIfMullAlreadyExistsInMullList(oWindow.RightMulls(0), oIntegralMullList) = False Then
                        oIntegralMullList.Add(oWindow.RightMulls(0))
                    End If
                    blnIntegralMullExists = True
                End If
            End If
        End If

        'Checking the top side for integral mull
        If oWindow.TopMulls.Count > 0 Then
            If Not oWindow.TopMulls(0).SelectedMullOption Is Nothing Then
                If oWindow.TopMulls(0).SelectedMullOption.BackendName.Contains(strMullOption) Then
                    If CheckIfMullAlreadyExistsInMullList(oWindow.TopMulls(0), oIntegralMullList) = False Then
                        oIntegralMullList.Add(oWindow.TopMulls(0))
                    End If
                    blnIntegralMullExists = True
                End If
            End If
        End If

        'Checking the bottom side for integral mull
        If oWindow.BottomMulls.Count > 0 Then
            If Not oWindow.BottomMulls(0).SelectedMullOption Is Nothing Then
                If oWindow.BottomMulls(0).SelectedMullOption.BackendName.Contains(strMullOption) Then
                    If CheckIfMullAlreadyExistsInMullList(oWindow.BottomMulls(0), oIntegralMullList) = False Then
                        oIntegralMullList.Add(oWindow.BottomMulls(0))
                    End If
                    blnIntegralMullExists = True
                End If
            End If
        End If

        VerifyWindowsJoinedByMullType = blnIntegralMullExists
    End Function
    ''' <summary>
    ''' Compares by object reference with Is, not by value, so a different Mull instance with equal
    ''' data counts as absent. An empty list returns False.
    ''' </summary>
    Private Function CheckIfMullAlreadyExistsInMullList(ByVal oMull As Mull, ByVal oMullList As List(Of Mull)) As Boolean
        CheckIfMullAlreadyExistsInMullList = False
        For Each lmlMull As Mull In oMullList
            If lmlMull Is oMull Then
                CheckIfMullAlreadyExistsInMullList = True
                ' Returns on the first match without scanning the rest of the list.
                Exit Function
            End If
        Next
    End Function

End Class
