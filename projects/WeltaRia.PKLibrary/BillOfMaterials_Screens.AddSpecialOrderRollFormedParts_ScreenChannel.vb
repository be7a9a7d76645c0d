' Builds the screen channel extrusions for one window's screen and adds them as parts to a
' multilevel BOM assembly, along with crossbars, crossbrace clips and corner keys where they
' apply. Window-type flags and the screen color are read first. Vinyl screens then get mitred
' head, sill and side pieces built directly, cut from the "Screen OSM Width" and "Screen OSM
' Height" instructions already on the assembly, with profiles chosen from the flags or a screen
' product code. Every other screen walks the window's component segments, computing insets, shrink
' and spacer values for each segment. It then hands each segment to
' CreatePartGeoBOM_GetCompSettings and CreatePartGeoBOM_CreatePart, and adds the remaining
' hardware through CreatePartByLookup. Results reach the caller only through oAssembly.
Imports WeltaRia
Imports TormeVex

Partial Public Class BillOfMaterials_Screens
    Inherits VSAPKLibrary

#Region "Screens I"

    ''' <summary>
    ''' strScreen and strScreenFinish are copied into part instructions, while strProductSequence is
    ''' used only by the lookup-created parts in the non-vinyl path. The caller's strScreen can be
    ''' replaced in that path when the screen is a stand-alone component-parts screen, so later
    ''' comparisons use the replacement.
    ''' </summary>
    Private Function AddSpecialOrderRollFormedParts_ScreenChannel(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal strProductSequence As String, ByVal strScreen As String, ByVal strScreenFinish As String) As String
        ' Each window-type flag is read once here, and every branch below picks profiles, part
        ' numbers, shrink values and corner keys from these booleans. The hung, slider and pocket
        ' flags can still be switched on below for stand-alone component-parts screens.
        Dim bIsVinyl As Boolean = CC_IsVinyl(oWindow)
        Dim bIsLatitude As Boolean = CC_IsLatitude(oWindow)
        Dim bIsWindquest As Boolean = CC_IsWindquest(oWindow)
        Dim bIsDoubleHung As Boolean = CC_IsDoubleHung(oWindow)
        Dim bIsSingleHung As Boolean = CC_IsSingleHung(oWindow)
        Dim bIsPocketWindow As Boolean = CC_IsPocketWindow(oWindow)
        Dim bIsDoubleSlider As Boolean = CC_IsDoubleSlider(oWindow)
        Dim bIsTripleSlider As Boolean = CC_IsTripleSlider(oWindow)
        Dim bIsInswingCasement As Boolean = CC_IsInswingCasement(oWindow)
        Dim bIsInswingFrenchCasement As Boolean = CC_IsInswingFrenchCasement(oWindow)
        ' The same lookup is made four times with identical arguments, so the code, abbreviation,
        ' QA value and display color all describe one screen color. In the non-vinyl path a wood
        ' screen later replaces strScreenColor with the ColorFinish text from that same lookup.
        Dim strMilenixColorCode As String = GetSpeciesFinishColorDescription(oWindow, "Screen", "", True).ColorCode
        Dim strColorAbbreviation As String = GetSpeciesFinishColorDescription(oWindow, "Screen", "", True).ColorAbbreviation
        Dim strColor_QA As String = GetSpeciesFinishColorDescription(oWindow, "Screen", "", True).Color_QA
        Dim strScreenColor As String = GetSpeciesFinishColorDescription(oWindow, "Screen", "", True).Color
        Dim bIsVentingSidelite As Boolean = CC_IsVentingSidelite(oWindow)
        ' strScreenDesign matters only together with bIsVentingSidelite: the value "Inswing" puts
        ' a venting sidelite on the hung/inswing part numbers, shrink values and corner keys.
        Dim strScreenDesign As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation", True, "")
        Dim bIsStandAloneComponentPartsScreen As Boolean = CC_IsStandAloneComponentPartsScreen(oWindow)
        Dim bIsRadiusHead As Boolean = CC_IsRadiusHead(oWindow)
        Dim bIsGeometric As Boolean = CC_IsGeometric(oWindow)
        ' The purchase flag read here swaps extrusion numbers further down. Crossbar B1062 becomes
        ' B1123, side channel B1064 or B1060 becomes B1122, and the stock-color sill B5200 becomes
        ' B1124.
        Dim bScreenPurchasedFromQuanex As Boolean = CC_ScreenPurchasedFromQuanex(oWindow)

        ' A stand-alone component-parts screen takes its type from the text of the chosen
        ' component product rather than from the window itself. Flags are only ever set to True
        ' here, never cleared, and several can match one text.
        If bIsStandAloneComponentPartsScreen = True Then
            Dim strCompParts_Product As String = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Component Product", True, "")

            If strCompParts_Product.Contains("Double Hung") Then bIsDoubleHung = True
            If strCompParts_Product.Contains("Single Hung") Then bIsSingleHung = True
            If strCompParts_Product.Contains("Double Slider") Then bIsDoubleSlider = True
            If strCompParts_Product.Contains("Triple Slider") Then bIsTripleSlider = True
            If strCompParts_Product.Contains("Pocket Window") Then bIsPocketWindow = True
        End If
        ' The OSM sizes come from the assembly's own instructions, so they must be set before this
        ' call. A missing or non-numeric value leaves 0, which becomes a 0 cut length on vinyl
        ' parts and enters the inset math in the other path; "34.5" gives 34.5.
        Dim sSizeOSM_Width As Single = 0
        If Not oAssembly.Instructions("Screen OSM Width") Is Nothing AndAlso IsNumeric(oAssembly.Instructions("Screen OSM Width").Value) Then
            sSizeOSM_Width = CSng(oAssembly.Instructions("Screen OSM Width").Value)
        End If

        Dim sSizeOSM_Height As Single = 0
        If Not oAssembly.Instructions("Screen OSM Height") Is Nothing AndAlso IsNumeric(oAssembly.Instructions("Screen OSM Height").Value) Then
            sSizeOSM_Height = CSng(oAssembly.Instructions("Screen OSM Height").Value)
        End If

        ' Vinyl screens are assembled here from four mitred channel pieces plus an optional
        ' crossbar; every other material goes through the component-segment path in the outer
        ' Else.
        If bIsVinyl = True Then
            ' Hung and pocket windows pick profiles from the type flags; any other vinyl shape
            ' takes them from a screen product code in the inner Else.
            If bIsDoubleHung = True Or bIsSingleHung = True Or bIsPocketWindow = True Then
                ' Head and sill profile: RF102 by default, RF132 when bIsWindquest and the screen
                ' is "Full Screen", otherwise RF101 when bIsWindquest and single hung. The
                ' full-screen test comes first, so a single-hung bIsWindquest full screen gets
                ' RF132 here.
                Dim strScreenChannelProfile As String = "RF102"
                If bIsWindquest = True And strScreen = "Full Screen" Then
                    strScreenChannelProfile = "RF132"
                ElseIf bIsWindquest = True And bIsSingleHung = True Then
                    strScreenChannelProfile = "RF101"
                End If
                ' The part number is just the profile name, so each channel part is identified by
                ' its extrusion.
                Dim strScreenChannelPartNumber As String = strScreenChannelProfile

                'Screen Channel - Head, Sill, Left Side & Right Side

                Dim strProductColorParts As New MultilevelBomInstructionList
                strProductColorParts.Add(New MultilevelBomInstruction("Quantity", 1))
                strProductColorParts.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
                strProductColorParts.Add(New MultilevelBomInstruction("Part Type", "Screen Channel"))
                strProductColorParts.Add(New MultilevelBomInstruction("Screen", strScreen))
                strProductColorParts.Add(New MultilevelBomInstruction("Color", strScreenColor))
                strProductColorParts.Add(New MultilevelBomInstruction("Finish Type", strScreenFinish))
                strProductColorParts.Add(New MultilevelBomInstruction("Milenix Color Code", strMilenixColorCode))
                strProductColorParts.Add(New MultilevelBomInstruction("Color Abbreviation", strColorAbbreviation))
                strProductColorParts.Add(New MultilevelBomInstruction("Color_QA", strColor_QA))
                strProductColorParts.Add(New MultilevelBomInstruction("Cut Angle 1", "45"))
                strProductColorParts.Add(New MultilevelBomInstruction("Cut Angle 2", "45"))

                Dim strScreenPartSubDescriptor As String = ""

                'Head
                strScreenPartSubDescriptor = "Head"
                ' Head and sill are both cut to the OSM width, and the same unrounded value is
                ' stored under both Cut Length and Cut Length (Rounded).
                Dim headPart As MultilevelBomPart = New MultilevelBomPart(strScreenChannelPartNumber, 1)
                AddNewPartInstruction(headPart, "Profile", strScreenChannelProfile)
                AddNewPartInstruction(headPart, "Cut Length", sSizeOSM_Width)
                AddNewPartInstruction(headPart, "Cut Length (Rounded)", sSizeOSM_Width)
                AddNewPartInstruction(headPart, "Part Orientation", strScreenPartSubDescriptor)
                ' The description joins fixed text, color and orientation, e.g. "Screen Channel
                ' WHITE Head".
                headPart.Description = "Screen Channel " & strScreenColor & " " & strScreenPartSubDescriptor
                For Each instruction As MultilevelBomInstruction In strProductColorParts
                    AddNewPartInstruction(headPart, instruction.Name, instruction.Value)
                Next
                ' Parts are appended in head, sill, left side, right side, crossbar order, and
                ' that is their order in oAssembly.Parts.
                oAssembly.Parts.Add(headPart)

                'Sill
                strScreenPartSubDescriptor = "Sill"
                ' The sill repeats the head with the same profile and width; only the orientation
                ' text differs.
                Dim sillPart As MultilevelBomPart = New MultilevelBomPart(strScreenChannelPartNumber, 1)
                AddNewPartInstruction(sillPart, "Profile", strScreenChannelProfile)
                AddNewPartInstruction(sillPart, "Cut Length", sSizeOSM_Width)
                AddNewPartInstruction(sillPart, "Cut Length (Rounded)", sSizeOSM_Width)
                AddNewPartInstruction(sillPart, "Part Orientation", strScreenPartSubDescriptor)
                sillPart.Description = "Screen Channel " & strScreenColor & " " & strScreenPartSubDescriptor
                For Each instruction As MultilevelBomInstruction In strProductColorParts
                    AddNewPartInstruction(sillPart, instruction.Name, instruction.Value)
                Next
                oAssembly.Parts.Add(sillPart)

                ' Side profiles are chosen again from scratch: RF132 by default, RF101 for a
                ' bIsWindquest single hung, RF102 for a bIsLatitude single hung. So a bIsWindquest
                ' single-hung full screen ends with RF132 head and sill but RF101 sides.
                strScreenChannelProfile = "RF132"
                If bIsWindquest = True And bIsSingleHung = True Then
                    strScreenChannelProfile = "RF101"
                ElseIf bIsLatitude = True And bIsSingleHung = True Then
                    strScreenChannelProfile = "RF102"
                End If
                strScreenChannelPartNumber = strScreenChannelProfile

                'Left Side
                strScreenPartSubDescriptor = "Left Side"
                Dim leftSidePart As MultilevelBomPart = New MultilevelBomPart(strScreenChannelPartNumber, 1)
                AddNewPartInstruction(leftSidePart, "Profile", strScreenChannelProfile)
                ' Both sides are cut to the OSM height, e.g. 57.25 when the height instruction
                ' reads 57.25.
                AddNewPartInstruction(leftSidePart, "Cut Length", sSizeOSM_Height)
                AddNewPartInstruction(leftSidePart, "Cut Length (Rounded)", sSizeOSM_Height)
                AddNewPartInstruction(leftSidePart, "Part Orientation", strScreenPartSubDescriptor)
                leftSidePart.Description = "Screen Channel " & strScreenColor & " " & strScreenPartSubDescriptor
                For Each instruction As MultilevelBomInstruction In strProductColorParts
                    AddNewPartInstruction(leftSidePart, instruction.Name, instruction.Value)
                Next
                oAssembly.Parts.Add(leftSidePart)

                'Right Side
                strScreenPartSubDescriptor = "Right Side"
                Dim rightSidePart As MultilevelBomPart = New MultilevelBomPart(strScreenChannelPartNumber, 1)
                AddNewPartInstruction(rightSidePart, "Profile", strScreenChannelProfile)
                AddNewPartInstruction(rightSidePart, "Cut Length", sSizeOSM_Height)
                AddNewPartInstruction(rightSidePart, "Cut Length (Rounded)", sSizeOSM_Height)
                AddNewPartInstruction(rightSidePart, "Part Orientation", strScreenPartSubDescriptor)
                rightSidePart.Description = "Screen Channel " & strScreenColor & " " & strScreenPartSubDescriptor
                For Each instruction As MultilevelBomInstruction In strProductColorParts
                    AddNewPartInstruction(rightSidePart, instruction.Name, instruction.Value)
                Next
                oAssembly.Parts.Add(rightSidePart)

                ' Only a "Full Screen" gets a crossbar, a straight piece with 90-degree cuts at
                ' both ends.
                If strScreen = "Full Screen" Then
                    'Cross Bar
                    strScreenPartSubDescriptor = "Crossbar"
                    strScreenChannelProfile = "B1062"
                    If bScreenPurchasedFromQuanex = True Then
                        strScreenChannelProfile = "B1123"
                    End If
                    strScreenChannelPartNumber = strScreenChannelProfile
                    ' The crossbar spans the OSM width less 1.375; a width of 30 gives a cut
                    ' length of 28.625.
                    Dim dCutLength As Single = sSizeOSM_Width - 1.375
                    strProductColorParts.Add(New MultilevelBomInstruction("Profile", strScreenChannelProfile))
                    strProductColorParts.Add(New MultilevelBomInstruction("Quantity", 1))
                    strProductColorParts.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
                    strProductColorParts.Add(New MultilevelBomInstruction("Part Type", "Screen Channel"))
                    strProductColorParts.Add(New MultilevelBomInstruction("Screen", strScreen))
                    strProductColorParts.Add(New MultilevelBomInstruction("Color", strScreenColor))
                    strProductColorParts.Add(New MultilevelBomInstruction("Finish Type", strScreenFinish))
                    strProductColorParts.Add(New MultilevelBomInstruction("Milenix Color Code", strMilenixColorCode))
                    strProductColorParts.Add(New MultilevelBomInstruction("Color Abbreviation", strColorAbbreviation))
                    strProductColorParts.Add(New MultilevelBomInstruction("Color_QA", strColor_QA))
                    strProductColorParts.Add(New MultilevelBomInstruction("Cut Angle 1", "90"))
                    strProductColorParts.Add(New MultilevelBomInstruction("Cut Angle 2", "90"))

                    ' Crossbar part number B1062, or B1123 when the purchase flag is set.
                    Dim crossBarPart As MultilevelBomPart = New MultilevelBomPart(strScreenChannelPartNumber, 1)
                    AddNewPartInstruction(crossBarPart, "Cut Length", dCutLength)
                    AddNewPartInstruction(crossBarPart, "Cut Length (Rounded)", dCutLength)
                    AddNewPartInstruction(crossBarPart, "Part Orientation", strScreenPartSubDescriptor)
                    crossBarPart.Description = "Screen Channel " & strScreenColor & " " & strScreenPartSubDescriptor
                    For Each instruction As MultilevelBomInstruction In strProductColorParts
                        AddNewPartInstruction(crossBarPart, instruction.Name, instruction.Value)
                    Next
                    oAssembly.Parts.Add(crossBarPart)
                End If
            Else
                Dim strScreenProductCode As String = ""
                ' Other vinyl shapes read a screen product code from a custom string function.
                ' Assemblies named "Screen - Flanker Right" or "Screen - w/Astragal" call the
                ' second variant of that function instead.
                If oAssembly.Name = "Screen - Flanker Right" Or oAssembly.Name = "Screen - w/Astragal" Then
                    strScreenProductCode = CustomString("ReturnScreenProductCode2", oWindow.ParentCommon, oWindow)
                Else
                    strScreenProductCode = CustomString("ReturnScreenProductCode", oWindow.ParentCommon, oWindow)
                End If

                ' Head and sill profile from the code: VSV or VSR give RF102, VG1 or VG2 give
                ' RF133, and any other code, including an empty one, gives RF132.
                Dim strScreenChannelProfile As String = "RF132"
                If strScreenProductCode = "VSV" Or strScreenProductCode = "VSR" Then
                    strScreenChannelProfile = "RF102"
                ElseIf strScreenProductCode = "VG1" Or strScreenProductCode = "VG2" Then
                    strScreenChannelProfile = "RF133"
                End If
                Dim strScreenChannelPartNumber As String = strScreenChannelProfile

                'Screen Channel - Head, Sill, Left Side & Right Side

                Dim strProductColorParts As New MultilevelBomInstructionList
                strProductColorParts.Add(New MultilevelBomInstruction("Quantity", 1))
                strProductColorParts.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
                strProductColorParts.Add(New MultilevelBomInstruction("Part Type", "Screen Channel"))
                strProductColorParts.Add(New MultilevelBomInstruction("Screen", strScreen))
                strProductColorParts.Add(New MultilevelBomInstruction("Color", strScreenColor))
                strProductColorParts.Add(New MultilevelBomInstruction("Finish Type", strScreenFinish))
                strProductColorParts.Add(New MultilevelBomInstruction("Milenix Color Code", strMilenixColorCode))
                strProductColorParts.Add(New MultilevelBomInstruction("Color Abbreviation", strColorAbbreviation))
                strProductColorParts.Add(New MultilevelBomInstruction("Color_QA", strColor_QA))
                strProductColorParts.Add(New MultilevelBomInstruction("Cut Angle 1", "45"))
                strProductColorParts.Add(New MultilevelBomInstruction("Cut Angle 2", "45"))

                Dim strScreenPartSubDescriptor As String = ""

                'Head
                strScreenPartSubDescriptor = "Head"
                ' Same head and sill layout as the hung path, with the code-based profile and OSM
                ' width as cut length.
                Dim headPart As MultilevelBomPart = New MultilevelBomPart(strScreenChannelPartNumber, 1)
                AddNewPartInstruction(headPart, "Profile", strScreenChannelProfile)
                AddNewPartInstruction(headPart, "Cut Length", sSizeOSM_Width)
                AddNewPartInstruction(headPart, "Cut Length (Rounded)", sSizeOSM_Width)
                AddNewPartInstruction(headPart, "Part Orientation", strScreenPartSubDescriptor)
                headPart.Description = "Screen Channel " & strScreenColor & " " & strScreenPartSubDescriptor
                For Each instruction As MultilevelBomInstruction In strProductColorParts
                    AddNewPartInstruction(headPart, instruction.Name, instruction.Value)
                Next
                oAssembly.Parts.Add(headPart)

                'Sill
                strScreenPartSubDescriptor = "Sill"
                Dim sillPart As MultilevelBomPart = New MultilevelBomPart(strScreenChannelPartNumber, 1)
                AddNewPartInstruction(sillPart, "Profile", strScreenChannelProfile)
                AddNewPartInstruction(sillPart, "Cut Length", sSizeOSM_Width)
                AddNewPartInstruction(sillPart, "Cut Length (Rounded)", sSizeOSM_Width)
                AddNewPartInstruction(sillPart, "Part Orientation", strScreenPartSubDescriptor)
                sillPart.Description = "Screen Channel " & strScreenColor & " " & strScreenPartSubDescriptor
                For Each instruction As MultilevelBomInstruction In strProductColorParts
                    AddNewPartInstruction(sillPart, instruction.Name, instruction.Value)
                Next
                oAssembly.Parts.Add(sillPart)

                ' Left side: VVR, VSV, VSR and VKR give RF102, VG1 or VG2 give RF133, else RF132.
                ' The left and right lists differ, so code VVR yields an RF102 left side but an
                ' RF132 right side.
                strScreenChannelProfile = "RF132"
                If strScreenProductCode = "VVR" Or strScreenProductCode = "VSV" Or strScreenProductCode = "VSR" Or strScreenProductCode = "VKR" Then
                    strScreenChannelProfile = "RF102"
                ElseIf strScreenProductCode = "VG1" Or strScreenProductCode = "VG2" Then
                    strScreenChannelProfile = "RF133"
                End If
                strScreenChannelPartNumber = strScreenChannelProfile

                'Left Side
                strScreenPartSubDescriptor = "Left Side"
                Dim leftSidePart As MultilevelBomPart = New MultilevelBomPart(strScreenChannelPartNumber, 1)
                AddNewPartInstruction(leftSidePart, "Profile", strScreenChannelProfile)
                AddNewPartInstruction(leftSidePart, "Cut Length", sSizeOSM_Height)
                AddNewPartInstruction(leftSidePart, "Cut Length (Rounded)", sSizeOSM_Height)
                AddNewPartInstruction(leftSidePart, "Part Orientation", strScreenPartSubDescriptor)
                leftSidePart.Description = "Screen Channel " & strScreenColor & " " & strScreenPartSubDescriptor
                For Each instruction As MultilevelBomInstruction In strProductColorParts
                    AddNewPartInstruction(leftSidePart, instruction.Name, instruction.Value)
                Next
                oAssembly.Parts.Add(leftSidePart)

                ' Right side: VVL, VKL, VSV and VSR give RF102, VG1 or VG2 give RF133, else RF132.
                ' Code VVL therefore yields an RF132 left side and an RF102 right side.
                strScreenChannelProfile = "RF132"
                If strScreenProductCode = "VVL" Or strScreenProductCode = "VKL" Or strScreenProductCode = "VSV" Or strScreenProductCode = "VSR" Then
                    strScreenChannelProfile = "RF102"
                ElseIf strScreenProductCode = "VG1" Or strScreenProductCode = "VG2" Then
                    strScreenChannelProfile = "RF133"
                End If
                strScreenChannelPartNumber = strScreenChannelProfile

                'Right Side
                strScreenPartSubDescriptor = "Right Side"
                Dim rightSidePart As MultilevelBomPart = New MultilevelBomPart(strScreenChannelPartNumber, 1)
                AddNewPartInstruction(rightSidePart, "Profile", strScreenChannelProfile)
                AddNewPartInstruction(rightSidePart, "Cut Length", sSizeOSM_Height)
                AddNewPartInstruction(rightSidePart, "Cut Length (Rounded)", sSizeOSM_Height)
                AddNewPartInstruction(rightSidePart, "Part Orientation", strScreenPartSubDescriptor)
                rightSidePart.Description = "Screen Channel " & strScreenColor & " " & strScreenPartSubDescriptor
                For Each instruction As MultilevelBomInstruction In strProductColorParts
                    AddNewPartInstruction(rightSidePart, instruction.Name, instruction.Value)
                Next
                oAssembly.Parts.Add(rightSidePart)

                If strScreen = "Full Screen" Then
                    'Cross Bar
                    strScreenPartSubDescriptor = "Crossbar"
                    strScreenChannelProfile = "B1062"
                    If bScreenPurchasedFromQuanex = True Then
                        strScreenChannelProfile = "B1123"
                    End If
                    strScreenChannelPartNumber = strScreenChannelProfile
                    ' In this branch the crossbar is cut from the OSM height rather than the
                    ' width: a height of 48 gives 46.625.
                    Dim dCutLength As Single = sSizeOSM_Height - 1.375
                    strProductColorParts.Add(New MultilevelBomInstruction("Profile", strScreenChannelProfile))
                    strProductColorParts.Add(New MultilevelBomInstruction("Quantity", 1))
                    strProductColorParts.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
                    strProductColorParts.Add(New MultilevelBomInstruction("Part Type", "Screen Channel"))
                    strProductColorParts.Add(New MultilevelBomInstruction("Screen", strScreen))
                    strProductColorParts.Add(New MultilevelBomInstruction("Color", strScreenColor))
                    strProductColorParts.Add(New MultilevelBomInstruction("Finish Type", strScreenFinish))
                    strProductColorParts.Add(New MultilevelBomInstruction("Milenix Color Code", strMilenixColorCode))
                    strProductColorParts.Add(New MultilevelBomInstruction("Color Abbreviation", strColorAbbreviation))
                    strProductColorParts.Add(New MultilevelBomInstruction("Color_QA", strColor_QA))
                    strProductColorParts.Add(New MultilevelBomInstruction("Cut Angle 1", "90"))
                    strProductColorParts.Add(New MultilevelBomInstruction("Cut Angle 2", "90"))

                    Dim crossBarPart As MultilevelBomPart = New MultilevelBomPart(strScreenChannelPartNumber, 1)
                    AddNewPartInstruction(crossBarPart, "Cut Length", dCutLength)
                    AddNewPartInstruction(crossBarPart, "Cut Length (Rounded)", dCutLength)
                    AddNewPartInstruction(crossBarPart, "Part Orientation", strScreenPartSubDescriptor)
                    crossBarPart.Description = "Screen Channel " & strScreenColor & " " & strScreenPartSubDescriptor
                    For Each instruction As MultilevelBomInstruction In strProductColorParts
                        AddNewPartInstruction(crossBarPart, instruction.Name, instruction.Value)
                    Next
                    oAssembly.Parts.Add(crossBarPart)
                End If
            End If

        Else

            ' Non-vinyl path: channel pieces come from the window's component segments, one part
            ' per segment. After the loop a crossbar and clips, a miter corner key and colored
            ' corner keys are added by lookup.
            Dim bIsWoodScreen As Boolean = CC_IsWoodScreen(oWindow)

            If bIsStandAloneComponentPartsScreen = True Then
                ' The screen type is re-read from the hardware question for stand-alone screens,
                ' replacing the caller's value for the species, instructions and all "Full Screen"
                ' tests below.
                strScreen = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen", True, "")
            End If

            ' The component-product text is tested again below for inswing casement variants, in
            ' addition to the type flags.
            Dim strScreenComponentPartsProduct As String = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Component Product", True, "")
            Dim strScreenFrameFinish As String = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Frame Finish", True, "")
            ' The species is the screen text without " Wrap Screen": "Oak Wrap Screen" gives
            ' "Oak", while "Full Screen" stays as it is.
            Dim strScreenFrameSpecies As String = strScreen.Replace(" Wrap Screen", "")
            ' The cut-list value becomes "Paint Shop" only for a wood screen whose finish is
            ' anything other than "Unfinished"; all other screens keep "Standard Color".
            Dim strStandArd_PaintShop As String = "Standard Color"
            If (bIsWoodScreen = True And (Not strScreenFinish = "Unfinished")) Then
                strStandArd_PaintShop = "Paint Shop"
            End If
            Dim bIsStandardWoodColor As Boolean = False
            ' Marks the six stock channel colors by exact name. The test uses the color before any
            ' wood replacement, and the result chooses the sill part number, the settings call,
            ' the corner-key count and the colored corner keys.
            If strScreenColor = "BEIGE" Or strScreenColor = "COAL BLACK" Or strScreenColor = "RUSTIC" Or strScreenColor = "SAND" Or strScreenColor = "WHITE" Or strScreenColor = "CHESTNUT" Then
                bIsStandardWoodColor = True
            End If

            ' The single window is wrapped in a one-element array to form the WindowList the
            ' segment lookup takes. A Nothing result skips every channel piece, but the crossbar
            ' and corner keys below are still added.
            Dim aWindows(0) As AWindow
            aWindows(0) = oWindow
            Dim arrConfigCompSegs() As CompSegment = GetConfigurationsCompSegs_ADPTempWorkaround(New WindowList(aWindows), False, False, True)
            Dim oScreenPartsSettings As CompSettings = Nothing
            Dim strWoodenScreenPartsFactory As CompSettings = Nothing

            If Not arrConfigCompSegs Is Nothing Then
                ' The rotated array is used both for neighbour indexing here and as the segment
                ' set passed to CreatePartGeoBOM_CreatePart, so both work from the same order.
                arrConfigCompSegs = RotateCompSegments(arrConfigCompSegs)
                For i As Integer = 0 To arrConfigCompSegs.Length - 1
                    Dim currentCompSeg As CompSegment = arrConfigCompSegs(i)
                    Dim strCurrentCompSegOrientation As String = currentCompSeg.Orientation.ToString
                    ' Neighbours wrap around the closed frame: with four segments, index 0 has
                    ' previous index 3 and index 3 has next index 0. With a single segment, it is
                    ' its own previous and next.
                    Dim nPreviousCompSegIndex As Integer = i - 1
                    If nPreviousCompSegIndex < 0 Then nPreviousCompSegIndex = arrConfigCompSegs.Length - 1
                    Dim PreviousCompSeg As CompSegment = arrConfigCompSegs(nPreviousCompSegIndex)
                    Dim strPreviousCompSegOrientation As String = PreviousCompSeg.Orientation.ToString
                    Dim nNextCompSegIndex As Integer = i + 1
                    If nNextCompSegIndex > arrConfigCompSegs.Length - 1 Then nNextCompSegIndex = 0
                    Dim nextCompSeg As CompSegment = arrConfigCompSegs(nNextCompSegIndex)
                    Dim strNextCompSegOrientation As String = nextCompSeg.Orientation.ToString

                    ' Offsets and positions restart at 0 for each segment. Stand-alone screens
                    ' keep both geometric insets at 0 because the window-size math below is
                    ' skipped for them.
                    Dim dContactOffsetVertical As Single = 0
                    Dim dContactOffsetHorizontal_Left As Single = 0
                    Dim dContactOffsetHorizontal_Right As Single = 0
                    Dim dFrameMemberRotaton As Single = 0
                    Dim dPositionX_Left As Single = 0
                    Dim dPositionX_Right As Single = 0
                    Dim dPositionY_Top As Single = 0
                    Dim dCompSegRotation As Single = 0
                    Dim dPositionX_Left_Geometric As Single = 0
                    Dim dPositionY_Top_Geometric As Single = 0

                    If bIsStandAloneComponentPartsScreen = False Then
                        ' The screen is centered in the window width. A window 36 wide with OSM
                        ' width 34 gives a left inset of 1; height 60 with OSM height 57 then
                        ' gives a top inset of 60 - 57 - 1 = 2.
                        dPositionX_Left_Geometric = (oWindow.Width - sSizeOSM_Width) / 2
                        dPositionY_Top_Geometric = oWindow.Height - sSizeOSM_Height - dPositionX_Left_Geometric
                    End If


                    Dim dRadiusOffset As Single = 0
                    ' A nonzero head offset replaces the side inset in the top calculation. With
                    ' the numbers above and an offset of 0.5, the top inset is 60 - 57 - 0.5 = 2.5
                    ' and the left contact offset becomes -0.5.
                    dRadiusOffset = CustomValue("ReturnScreenHeadOffset", oWindow.ParentCommon, oWindow)
                    If bIsStandAloneComponentPartsScreen = False Then
                        If dRadiusOffset = 0 Then
                            dPositionX_Left_Geometric = (oWindow.Width - sSizeOSM_Width) / 2
                            dPositionY_Top_Geometric = oWindow.Height - sSizeOSM_Height - dPositionX_Left_Geometric
                        Else
                            dPositionX_Left_Geometric = (oWindow.Width - sSizeOSM_Width) / 2
                            dPositionY_Top_Geometric = oWindow.Height - sSizeOSM_Height - dRadiusOffset
                            dContactOffsetHorizontal_Left = -dRadiusOffset
                        End If
                    End If

                    ' The part number is chosen in steps, and later steps win. First the default
                    ' side channel, then the sill override for non-wood stock colors, then the
                    ' hung/slider/inswing override, which also replaces any sill choice.
                    Dim strScreenChannelPartNumber_IS As String = "B1064"
                    If bScreenPurchasedFromQuanex = True Then
                        strScreenChannelPartNumber_IS = "B1122"
                    End If
                    ' The orientation text is the name of the segment's Orientation value, so only
                    ' a segment whose name is exactly "Sill" takes B5200, or B1124 with the
                    ' purchase flag.
                    If (strCurrentCompSegOrientation = "Sill" And bIsWoodScreen = False And bIsStandardWoodColor = True) Then
                        strScreenChannelPartNumber_IS = "B5200"
                        If (bScreenPurchasedFromQuanex = True) Then strScreenChannelPartNumber_IS = "B1124"
                    End If

                    ' Default shrink is 0.75 with spacer -0.775, and a wood screen uses spacer 0.
                    ' One shrink value is passed for all four shrink arguments and one spacer for
                    ' all four spacer arguments.
                    Dim dShrinkHeight As Single = 0.75
                    Dim dSpacer As Single = -0.775
                    If bIsWoodScreen = True Then dSpacer = 0

                    ' Hung, slider and pocket screens, inswing venting sidelites, inswing
                    ' casements, and component parts naming an inswing casement all get B1060
                    ' (B1122 with the purchase flag), shrink 0.912 and spacer -0.917. This
                    ' overrides a wood screen's spacer of 0 as well.
                    If bIsSingleHung = True Or bIsDoubleHung = True Or bIsDoubleSlider = True Or bIsTripleSlider = True Or _
                    bIsPocketWindow = True Or _
                    ((bIsVentingSidelite = True) And (strScreenDesign = "Inswing")) Or _
                    bIsInswingCasement = True Or bIsInswingFrenchCasement = True Or strScreenComponentPartsProduct.Contains("Inswing Casement") Or _
                    strScreenComponentPartsProduct.Contains("Inswing French Casement") Then
                        strScreenChannelPartNumber_IS = "B1060"
                        If bScreenPurchasedFromQuanex = True Then strScreenChannelPartNumber_IS = "B1122"
                        dShrinkHeight = 0.912
                        dSpacer = -0.917
                    End If

                    ' A fresh instruction list is built for each segment, so punch numbers and
                    ' species entries never carry from one segment to the next.
                    Dim mBomList As MultilevelBomInstructionList = New MultilevelBomInstructionList
                    mBomList.Add(New MultilevelBomInstruction("1161W - Screen Channel Cut Parts List", strStandArd_PaintShop))
                    mBomList.Add(New MultilevelBomInstruction("1197W - Loose Screen Assembly Schedule", strScreen))

                    Dim strScreenChannelColor As String = ""
                    ' Wood screens add the species name for the item-master lookup. A screen text
                    ' outside the six cases leaves an empty string in that instruction.
                    If bIsWoodScreen = True Then
                        Select Case strScreen
                            Case "Pine Wrap Screen"
                                strScreenChannelColor = "Pine"
                            Case "Alder Wrap Screen"
                                strScreenChannelColor = "Alder"
                            Case "Oak Wrap Screen"
                                strScreenChannelColor = "Oak"
                            Case "Fir Wrap Screen"
                                strScreenChannelColor = "Fir"
                            Case "Mahogany Wrap Screen"
                                strScreenChannelColor = "Mahogany"
                            Case "Maple Wrap Screen"
                                strScreenChannelColor = "Maple"
                        End Select
                        mBomList.Add(New MultilevelBomInstruction("Lookup_ItemMasters_Field2", strScreenChannelColor))
                        ' Once replaced, strScreenColor keeps the ColorFinish text after the loop,
                        ' so the crossbar instructions and description and the colored corner-key
                        ' tests below compare against this value.
                        strScreenColor = GetSpeciesFinishColorDescription(oWindow, "Screen", "", True).ColorFinish 'This is only here for wood
                    End If
                    Dim strPartType As String = "Screen Channel"
                    ' The description takes the current segment's orientation, so each piece is
                    ' labelled by its own segment; for wood it already uses the replaced color.
                    Dim strWoodenScreenPartDescription As String = BOM_CreatePartDescription(strPartType, strScreenFrameSpecies, strScreenColor, strCurrentCompSegOrientation, False)

                    mBomList.Add(New MultilevelBomInstruction("Screen", strScreen))
                    mBomList.Add(New MultilevelBomInstruction("Color", strScreenColor))
                    mBomList.Add(New MultilevelBomInstruction("Finish Type", strScreenFinish))
                    mBomList.Add(New MultilevelBomInstruction("Milenix Color Code", strMilenixColorCode))
                    mBomList.Add(New MultilevelBomInstruction("Color Abbreviation", strColorAbbreviation))
                    mBomList.Add(New MultilevelBomInstruction("Color_QA", strColor_QA))
                    mBomList.Add(New MultilevelBomInstruction("Species", strScreenFrameSpecies))

                    ' Punch numbers: a wood head gets 198, a wood sill 197, and a radius-head or
                    ' geometric sill 198. Non-sill segments of radius or geometric screens get
                    ' none from the last test.
                    If bIsWoodScreen = True And strCurrentCompSegOrientation = "Head" Then
                        mBomList.Add(New MultilevelBomInstruction("Punch#", "198"))
                    End If
                    If bIsWoodScreen = True And strCurrentCompSegOrientation = "Sill" Then
                        mBomList.Add(New MultilevelBomInstruction("Punch#", "197"))
                    End If
                    If (bIsRadiusHead = True) Or (bIsGeometric = True) Then
                        If strCurrentCompSegOrientation = "Sill" Then
                            mBomList.Add(New MultilevelBomInstruction("Punch#", "198"))
                        End If
                    End If

                    ' Positions are passed negated. With a positive head offset, the left contact
                    ' offset keeps the -offset set above. Otherwise it is overwritten with the
                    ' negated left inset, so a negative offset ends with the same contact offset
                    ' as 0, though its top inset used the offset.
                    If dRadiusOffset > 0 Then
                        dPositionY_Top = -dPositionY_Top_Geometric
                        dPositionX_Left = -dPositionX_Left_Geometric
                        dPositionX_Right = -dPositionX_Left_Geometric
                    Else
                        dPositionY_Top = -dPositionY_Top_Geometric
                        dPositionX_Left = -dPositionX_Left_Geometric
                        dContactOffsetHorizontal_Left = -dPositionX_Left_Geometric
                        dPositionX_Right = -dPositionX_Left_Geometric
                    End If

                    ' Both calls fill strWoodenScreenPartsFactory from the same shrink, position
                    ' and spacer values. They differ only in one argument, passed as "T" for
                    ' non-wood screens in a stock color.
                    If (bIsWoodScreen = True) Or (bIsStandardWoodColor = False) Then
                        CreatePartGeoBOM_GetCompSettings(dShrinkHeight, dShrinkHeight, dShrinkHeight, dShrinkHeight, _
                        dPositionY_Top, dPositionX_Left, dContactOffsetHorizontal_Left, dPositionX_Right, _
                        "", "", "", "", "", "", "", "", "", "", "", "", "", "", strWoodenScreenPartsFactory, dSpacer, dSpacer, dSpacer, dSpacer)
                    Else
                        CreatePartGeoBOM_GetCompSettings(dShrinkHeight, dShrinkHeight, dShrinkHeight, dShrinkHeight, _
                        dPositionY_Top, dPositionX_Left, dContactOffsetHorizontal_Left, dPositionX_Right, _
                        "", "", "", "", "", "", "", "", "", "", "T", "", "", "", strWoodenScreenPartsFactory, dSpacer, dSpacer, dSpacer, dSpacer)
                    End If

                    ' Each segment yields one aluminum-extrusion part with the chosen number and a
                    ' quantity argument of 0. It receives the settings filled above, the segment
                    ' set, the current segment and this segment's instruction list.
                    CreatePartGeoBOM_CreatePart(strWoodenScreenPartDescription, strScreenChannelPartNumber_IS, "Aluminum Extrusion", strPartType, 0, strWoodenScreenPartsFactory, oWindow, oAssembly, arrConfigCompSegs, currentCompSeg, mBomList)
                Next
            End If

            ' This shared list goes to every lookup-created part. It is still empty when the
            ' crossbrace clips are created and only gains the assembly-schedule entry afterwards.
            Dim mScreensBomList As MultilevelBomInstructionList = New MultilevelBomInstructionList
            ' Only full screens on hung, slider or pocket windows get a crossbar here. It is cut
            ' to the OSM width less 1.375 as in the vinyl hung path, e.g. 34 gives 32.625.
            If strScreen = "Full Screen" And (bIsDoubleHung = True Or bIsSingleHung = True Or bIsDoubleSlider = True Or bIsTripleSlider = True Or bIsPocketWindow = True) Then

                Dim strScreenChannelPartDescriptor As String = "Crossbar"
                Dim strScreenChannelProfile As String = "B1062"
                If bScreenPurchasedFromQuanex = True Then strScreenChannelProfile = "B1123"
                Dim strScreenChannelPartNumber As String = strScreenChannelProfile
                Dim dCutLength As Single = sSizeOSM_Width - 1.375
                Dim crossBarPart As MultilevelBomPart = New MultilevelBomPart(strScreenChannelPartNumber, 1)
                AddNewPartInstruction(crossBarPart, "Profile", strScreenChannelProfile)
                AddNewPartInstruction(crossBarPart, "Part Class", "Aluminum Extrusion")
                AddNewPartInstruction(crossBarPart, "Part Type", "Screen Channel")
                AddNewPartInstruction(crossBarPart, "Screen", strScreen)
                AddNewPartInstruction(crossBarPart, "Color", strScreenColor)
                AddNewPartInstruction(crossBarPart, "Finish Type", strScreenFinish)
                AddNewPartInstruction(crossBarPart, "Milenix Color Code", strMilenixColorCode)
                AddNewPartInstruction(crossBarPart, "Color Abbreviation", strColorAbbreviation)
                AddNewPartInstruction(crossBarPart, "Color_QA", strColor_QA)
                AddNewPartInstruction(crossBarPart, "Cut Length", dCutLength)
                AddNewPartInstruction(crossBarPart, "Cut Length (Rounded)", dCutLength)
                AddNewPartInstruction(crossBarPart, "Cut Angle 1", "90")
                AddNewPartInstruction(crossBarPart, "Cut Angle 2", "90")
                AddNewPartInstruction(crossBarPart, "Part Orientation", strScreenChannelPartDescriptor)
                crossBarPart.Description = "Screen Channel " & strScreenColor & " " & strScreenChannelPartDescriptor
                oAssembly.Parts.Add(crossBarPart)
                ' Each crossbar is paired with two crossbrace clips looked up under the BSCDH
                ' code.
                CreatePartByLookup(oAssembly, "Screens", "BSCDH", "5108020", "Crossbrace Clip", 2, "", "Crossbrace Clip", strProductSequence, mScreensBomList, Nothing)


            End If

            ' Miter corner-key count: 2 normally, 4 for wood screens or non-stock colors.
            Dim dCornerKeyQty As Single = 2
            If (bIsWoodScreen = True) Or (bIsStandardWoodColor = False) Then
                dCornerKeyQty = 4
            End If

            mScreensBomList.Add(New MultilevelBomInstruction("1197W - Loose Screen Assembly Schedule", strScreen))

            ' Stock colors on hung, slider, pocket or inswing screens take the DH miter key. Other
            ' cases take the CS miter key unless the window is an isosceles trapezoid, which gets
            ' no miter key. A non-stock color always fails the first test, so it gets the CS key
            ' with a count of 4.
            If (bIsStandardWoodColor = True) And _
            (bIsDoubleHung = True Or bIsSingleHung = True Or bIsDoubleSlider = True Or bIsTripleSlider = True Or _
            bIsPocketWindow = True Or _
            ((bIsVentingSidelite = True) And (strScreenDesign = "Inswing")) Or _
             bIsInswingCasement = True Or bIsInswingFrenchCasement = True) Then

                CreatePartByLookup(oAssembly, "Screens", "BSCDH", "5107450", "Corner Key DH Miter", dCornerKeyQty, "", "Corner Key", strProductSequence, mScreensBomList, Nothing)

            ElseIf oWindow.Shape <> WindowTypes.IsoscelesTrapezoid Then
                CreatePartByLookup(oAssembly, "Screens", "BSCCS", "5108230", "Corner Key CS Miter", dCornerKeyQty, "", "Corner Key", strProductSequence, mScreensBomList, Nothing)
            End If

            ' Stock colors also get two colored corner keys, DH or CS by the same condition as the
            ' miter key, with the part number picked by the exact color name. A color that matches
            ' none of the listed names adds no colored key.
            If (bIsStandardWoodColor = True) And _
            (bIsDoubleHung = True Or bIsSingleHung = True Or bIsDoubleSlider = True Or bIsTripleSlider = True Or _
            bIsPocketWindow = True Or _
            ((bIsVentingSidelite = True) And (strScreenDesign = "Inswing")) Or _
             bIsInswingCasement = True Or bIsInswingFrenchCasement = True) Then
                mScreensBomList.Add(New MultilevelBomInstruction("1197W - Loose Screen Assembly Schedule", strScreen))

                If (strScreenColor = "BEIGE") Then
                    CreatePartByLookup(oAssembly, "Screens", "BSCDH", "5208005", "Corner Key DH BEIGE", 2, "BEIGE", "Corner Key", strProductSequence, mScreensBomList, Nothing)
                ElseIf (strScreenColor = "COAL BLACK") Then
                    CreatePartByLookup(oAssembly, "Screens", "BSCDH", "6231161", "Corner Key DH COAL BLACK", 2, "COAL BLACK", "Corner Key", strProductSequence, mScreensBomList, Nothing)
                ElseIf (strScreenColor = "RUSTIC") Then
                    CreatePartByLookup(oAssembly, "Screens", "BSCDH", "5208004", "Corner Key DH RUSTIC", 2, "RUSTIC", "Corner Key", strProductSequence, mScreensBomList, Nothing)
                ElseIf (strScreenColor = "SAND") Then
                    CreatePartByLookup(oAssembly, "Screens", "BSCDH", "5208006", "Corner Key DH SAND", 2, "SAND", "Corner Key", strProductSequence, mScreensBomList, Nothing)
                ElseIf (strScreenColor = "WHITE") Then
                    CreatePartByLookup(oAssembly, "Screens", "BSCDH", "5208003", "Corner Key DH WHITE", 2, "WHITE", "Corner Key", strProductSequence, mScreensBomList, Nothing)
                End If

            ElseIf (bIsStandardWoodColor = True) Then
                mScreensBomList.Add(New MultilevelBomInstruction("1197W - Loose Screen Assembly Schedule", strScreen))
                If (strScreenColor = "BEIGE") Then
                    CreatePartByLookup(oAssembly, "Screens", "BSCCS", "5215005", "Corner Key CS BEIGE", 2, "BEIGE", "Corner Key", strProductSequence, mScreensBomList, Nothing)
                ElseIf (strScreenColor = "COAL BLACK") Then
                    CreatePartByLookup(oAssembly, "Screens", "BSCCS", "6240161", "Corner Key CS COAL BLACK", 2, "COAL BLACK", "Corner Key", strProductSequence, mScreensBomList, Nothing)
                ElseIf (strScreenColor = "RUSTIC") Then
                    CreatePartByLookup(oAssembly, "Screens", "BSCCS", "5215004", "Corner Key CS RUSTIC", 2, "RUSTIC", "Corner Key", strProductSequence, mScreensBomList, Nothing)
                ElseIf (strScreenColor = "SAND") Then
                    CreatePartByLookup(oAssembly, "Screens", "BSCCS", "5215006", "Corner Key CS SAND", 2, "SAND", "Corner Key", strProductSequence, mScreensBomList, Nothing)
                ElseIf (strScreenColor = "WHITE") Then
                    CreatePartByLookup(oAssembly, "Screens", "BSCCS", "5215003", "Corner Key CS WHITE", 2, "WHITE", "Corner Key", strProductSequence, mScreensBomList, Nothing)
                End If
            End If
        End If

        ' The result is always Nothing; callers see the outcome only through the parts and lookups
        ' added to oAssembly.
        Return Nothing
    End Function
#End Region
End Class
