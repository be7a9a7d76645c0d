' Adds the special-order aluminium extrusion parts for a unit's screen to a bill-of-materials
' assembly. A single private function reads the unit's type flags and configuration answers, and
' can override them for stand-alone component screens. It then follows at most one of four
' branches: doors, XL Sterling or Majesta hung units, non-retractable sliders, and retractable
' sliders. Each branch builds a shared list of color and finish instructions and creates head,
' sill and jamb parts, cut from the assembly's screen OSM size or the window size. Every part is
' stamped with that list and appended to oAssembly.Parts. A unit that matches no branch gets no
' parts.
Imports WeltaRia
Imports TormeVex


Partial Public Class BillOfMaterials_Screens
    Inherits VSAPKLibrary

#Region "   ..Extrusion Parts"
    ''' <summary>
    ''' Works only by changing oAssembly: it appends parts and, in the non-vinyl branches, may add a
    ''' Finish Type assembly instruction. strProductSequence is used only when forwarded to
    ''' CreatePartByLookup in the retractable branch. The declared String result carries no data, so
    ''' callers must read the assembly rather than the return value.
    ''' </summary>
    Private Function AddSpecialOrderExtrusionParts_ScreenChannel(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, Optional ByVal strProductSequence As String = "") As String
        ' The unit-type flags start from the window's own configuration. The stand-alone component
        ' block below can only switch more of them on, never off. The final If/ElseIf chain tests
        ' the door flags first, so a unit flagged as both a door and a slider always takes the
        ' door branch.
        Dim bSlidingDoor As Boolean = CC_IsSlidingDoor(oWindow)
        Dim bWoodDoor As Boolean = CC_IsExteriorDoor(oWindow)
        Dim bDoubleHungScreen As Boolean = CC_IsDoubleHung(oWindow)
        Dim bSingleHungScreen As Boolean = CC_IsSingleHung(oWindow)
        Dim bSingleSlidingScreen As Boolean = CC_IsSingleSliding(oWindow)
        Dim bDoubleSlidingScreen As Boolean = CC_IsDoubleSliding(oWindow)
        Dim bTripleSlidingScreen As Boolean = CC_IsTripleSliding(oWindow)
        Dim bQuadSlidingScreen As Boolean = CC_IsQuadSliding(oWindow)
        ' bVinyl matters only inside the door branch, where it picks the fixed vinyl channel set
        ' over the configurable one.
        Dim bVinyl As Boolean = CC_IsVinyl(oWindow)
        ' bRadius and bGeo are read only in the XL Sterling/Majesta branch, where either one adds
        ' the cut-parts-list instruction to every channel part.
        Dim bRadius As Boolean = CC_IsRadiusHead(oWindow)
        Dim bGeo As Boolean = CC_IsGeometric(oWindow)
        ' bQuanex is consulted only when the full-screen crossbar is built, where it swaps the
        ' crossbar profile from B1062 to B1123.
        Dim bQuanex As Boolean = CC_ScreenPurchasedFromQuanex(oWindow)

        ' strModel gates the hung-unit branch, which requires exactly "XL Sterling" or "Majesta".
        ' strScreenType drives the swinging, full and retractable cases. strScreenSubType matters
        ' only when it equals "French", which halves the swinging-screen widths.
        Dim strModel As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True)
        Dim strScreenType As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen", True)
        Dim strScreenSubType As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen Operation", True)
        ' The four color fields come from four separate calls with identical arguments, each
        ' reading one property of the returned description.
        Dim strScreenColorCode As String = GetSpeciesFinishColorDescription(oWindow, "Screen", "", True).ColorCode
        Dim strScreenColorAbbreviation As String = GetSpeciesFinishColorDescription(oWindow, "Screen", "", True).ColorAbbreviation
        Dim strScreenColor_QA As String = GetSpeciesFinishColorDescription(oWindow, "Screen", "", True).Color_QA
        Dim strScreenColor As String = GetSpeciesFinishColorDescription(oWindow, "Screen", "", True).Color
        Dim dblOverallScreenWidth As Single
        Dim dblOverallScreenHeight As Single
        Dim listInstructions As MultilevelBomInstructionList
        Dim sngCutLength As Single
        Dim strORF As String
        Dim partNew As MultilevelBomPart
        Dim sngQuantity As Object
        Dim screenStockItem As String
        Dim strLocation As String
        Dim curInstruction As MultilevelBomInstruction
        Dim bHingePartNew As Boolean
        Dim bHingeOrf As Boolean
        Dim strScreenFinishType As String
        Dim strUltraScreen As String
        Dim strSpecialMaterialCode As String
        Dim newInstruction As MultilevelBomInstruction
        Dim strQuanexCode As String
        Dim sngOverallScreenWidth As Single
        Dim listInstructionsFix As MultilevelBomInstructionList
        Dim partFix As MultilevelBomPart
        Dim sngCutLengthFix As Single
        Dim strOrientationFix As String
        Dim sngQuantityFix As Object
        Dim strColor As String
        Dim sngOverallScreenHeight As Single
        Dim partSill As MultilevelBomPart

        Dim strProductCode As String
        Dim listInstructionsHead As MultilevelBomInstructionList
        Dim listInstructionsSide As MultilevelBomInstructionList
        Dim partHead As MultilevelBomPart
        Dim partFrame As MultilevelBomPart
        Dim strHinging As String


        ''***Special Order Extrusion - Screens (Jamb, Header, Sill)***

        'First - Determine extrusion part number and cut lengths based on Screen Width and Height.

        If CC_IsStandAloneComponentPartsScreen(oWindow) Then
            ' For stand-alone component screens, the model and screen type come from the
            ' "Component Parts" answers. The screen type is chosen by the first matching
            ' substring, in the order Swinging, Retractable, Half, Full. If none of these
            ' substrings is found, strScreenType keeps the Hardware-Accessories value read above.
            Dim strModelWindowString As String = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Component Product", True)
            strModel = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Model", True)
            If strModelWindowString.Contains("Swinging Screen") Then
                strScreenType = "Swinging Screen"
            ElseIf strModelWindowString.Contains("Retractable Screen") Then
                strScreenType = "Retractable Screen"
            ElseIf strModelWindowString.Contains("Half Screen") Then
                strScreenType = "Half Screen"
            ElseIf strModelWindowString.Contains("Full Screen") Then
                strScreenType = "Full Screen"
            End If
            'Test what window we are working with
            If strModelWindowString.Contains("Double Hung") Then
                ' Each window-type test is independent, so one product string can set several
                ' flags. The quad test needs the full phrase "Quad Sliding Window"; a string with
                ' only "Quad Sliding" leaves bQuadSlidingScreen as the configuration set it.
                bDoubleHungScreen = True
            End If
            If strModelWindowString.Contains("Single Hung") Then
                bSingleHungScreen = True
            End If
            If strModelWindowString.Contains("Single Sliding") Then
                bSingleSlidingScreen = True
            End If
            If strModelWindowString.Contains("Triple Sliding") Then
                bTripleSlidingScreen = True
            End If
            If strModelWindowString.Contains("Double Sliding") Then
                bDoubleSlidingScreen = True
            End If
            If strModelWindowString.Contains("Quad Sliding Window") Then
                bQuadSlidingScreen = True
            End If
            If strModelWindowString.Contains("Exterior Door") Then
                bWoodDoor = True
            End If
            If strModelWindowString.Contains("Sliding Door") Then
                bSlidingDoor = True
            End If

        End If
        ' strColor is read from the same description field as strScreenColor. The non-vinyl
        ' branches use it for the Color instruction and the cut-parts-list value, while part
        ' descriptions mostly use strScreenColor.
        strColor = GetSpeciesFinishColorDescription(oWindow, "Screen", "", True).Color
        'Screen stock items in OSM Width and Height are not adjusted... We must calculate these here using PK Method

        If bSlidingDoor = True Or bWoodDoor = True Then

            ' A missing or non-numeric "Screen OSM Width" leaves the width at 0. Every width-based
            ' cut below then starts from 0, so a swinging-screen head would get a cut length of
            ' -0.5625. The height read that follows falls back the same way.
            dblOverallScreenWidth = 0
            If oAssembly.Instructions.Item("Screen OSM Width") IsNot Nothing Then
                If IsNumeric(oAssembly.Instructions.Item("Screen OSM Width").Value) Then
                    dblOverallScreenWidth = oAssembly.Instructions.Item("Screen OSM Width").Value
                End If
            End If

            dblOverallScreenHeight = 0
            If oAssembly.Instructions.Item("Screen OSM Height") IsNot Nothing Then
                If IsNumeric(oAssembly.Instructions.Item("Screen OSM Height").Value) Then
                    dblOverallScreenHeight = oAssembly.Instructions.Item("Screen OSM Height").Value
                End If
            End If

            sngCutLength = 0
            ' The vinyl door path uses a fixed profile family (16289 plain, 16282 with
            ' weatherstrip) and ignores Ultra Screen and swinging-screen answers. It also never
            ' adds a Finish Type instruction to the assembly.
            If bVinyl Then

                ''***NEW Head and Sill***

                listInstructions = New MultilevelBomInstructionList
                ' This shared list is appended to every part built in the vinyl path. Its Finish
                ' Type is always "70% Fluoropolymer", whatever finish the window's screen answer
                ' holds, and its Color uses strScreenColor.
                listInstructions.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
                listInstructions.Add(New MultilevelBomInstruction("Part Type", "Screen Channel"))
                listInstructions.Add(New MultilevelBomInstruction("Color", strScreenColor))
                listInstructions.Add(New MultilevelBomInstruction("Finish Type", "70% Fluoropolymer"))
                listInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", strScreenColorCode))
                listInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", strScreenColorAbbreviation))
                listInstructions.Add(New MultilevelBomInstruction("Color_QA", strScreenColor_QA))
                strORF = ""
                ' Head and sill share the 16289 profile, a cut length equal to the OSM width,
                ' quantity 1 and 45° mitres at both ends. For example, a 36 in OSM width gives two
                ' 36-length channels.
                screenStockItem = "16289"
                sngCutLength = dblOverallScreenWidth
                sngQuantity = 1

                'HEAD
                strORF = "Head"
                partNew = New MultilevelBomPart(screenStockItem, 1)
                partNew.SpecialOrder = True
                ' Part-specific instructions (profile, quantity, lengths, orientation, angles) are
                ' added before the shared list, so the shared color and finish entries always
                ' follow them on each part.
                AddNewPartInstruction(partNew, "Profile", screenStockItem)
                AddNewPartInstruction(partNew, "Quantity", sngQuantity)
                AddNewPartInstruction(partNew, "Cut Length", sngCutLength)
                AddNewPartInstruction(partNew, "Cut Length (Rounded)", sngCutLength)
                AddNewPartInstruction(partNew, "Part Orientation", strORF)
                AddNewPartInstruction(partNew, "Cut Angle 1", 45)
                AddNewPartInstruction(partNew, "Cut Angle 2", 45)
                partNew.Description = "Screen Channel " & strScreenColor & " " & strORF
                For Each curInstruction In listInstructions
                    AddNewPartInstruction(partNew, curInstruction.Name, curInstruction.Value)
                Next
                oAssembly.Parts.Add(partNew)

                'Sill
                strORF = "Sill"
                partNew = New MultilevelBomPart(screenStockItem, 1)
                partNew.SpecialOrder = True
                AddNewPartInstruction(partNew, "Profile", screenStockItem)
                AddNewPartInstruction(partNew, "Quantity", sngQuantity)
                AddNewPartInstruction(partNew, "Cut Length", sngCutLength)
                AddNewPartInstruction(partNew, "Cut Length (Rounded)", sngCutLength)
                AddNewPartInstruction(partNew, "Part Orientation", strORF)
                AddNewPartInstruction(partNew, "Cut Angle 1", 45)
                AddNewPartInstruction(partNew, "Cut Angle 2", 45)
                partNew.Description = "Screen Channel " & strScreenColor & " " & strORF
                For Each curInstruction In listInstructions
                    AddNewPartInstruction(partNew, curInstruction.Name, curInstruction.Value)
                Next
                oAssembly.Parts.Add(partNew)


                bHingePartNew = False
                bHingeOrf = False
                ' The Hinging answer decides which jamb carries the weatherstrip channel. For
                ' example, "AF" (length 2, starts with A) or "XAF" (length 3, ends with AF) puts
                ' it on the left. "AFA" does so only when the assembly name contains "Left", and
                ' "FAAF" only when it contains "Right". Any other code, such as "FA", sets
                ' bHingeOrf and puts it on the right.
                strLocation = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True)
                If strLocation.Length = 2 And strLocation.StartsWith("A") Then bHingePartNew = True
                If strLocation.Length = 3 And strLocation.EndsWith("AF") Then bHingePartNew = True
                If strLocation = "AFA" And oAssembly.Name.Contains("Left") Then bHingePartNew = True
                If strLocation = "FAAF" And oAssembly.Name.Contains("Right") Then bHingePartNew = True
                ' bHingeOrf is always the opposite of bHingePartNew, so exactly one of the two
                ' jambs gets the 16282 weatherstrip profile and the other gets plain 16289.
                If bHingePartNew = True Then bHingeOrf = False Else bHingeOrf = True

                ''Jamb - Left & Right Instructions
                strORF = "Left Side"
                ' The part is created with whatever screenStockItem held before this jamb. The
                ' profile chosen just after is written into partNew.Id and the Profile
                ' instruction, so the constructor argument is replaced before the part is added.
                partNew = New MultilevelBomPart(screenStockItem, 1)
                partNew.SpecialOrder = True
                If bHingePartNew Then
                    partNew.Description = "Screen Channel w/Weatherstrip " & strScreenColor & " " & strORF
                    screenStockItem = "16282"
                Else
                    partNew.Description = "Screen Channel " & strScreenColor & " " & strORF
                    screenStockItem = "16289"
                End If
                partNew.Id = screenStockItem
                ' Jambs are cut to the OSM height. The right jamb below reuses this same
                ' sngCutLength, so both sides get identical lengths.
                sngCutLength = dblOverallScreenHeight
                AddNewPartInstruction(partNew, "Profile", screenStockItem)
                AddNewPartInstruction(partNew, "Quantity", sngQuantity)
                AddNewPartInstruction(partNew, "Cut Length", sngCutLength)
                AddNewPartInstruction(partNew, "Cut Length (Rounded)", sngCutLength)
                AddNewPartInstruction(partNew, "Part Orientation", strORF)
                AddNewPartInstruction(partNew, "Cut Angle 1", 45)
                AddNewPartInstruction(partNew, "Cut Angle 2", 45)
                For Each curInstruction In listInstructions
                    AddNewPartInstruction(partNew, curInstruction.Name, curInstruction.Value)
                Next
                oAssembly.Parts.Add(partNew)

                strORF = "Right Side"
                ' As with the left jamb, the constructor receives the left jamb's profile, and
                ' partNew.Id is reassigned once the right side's hinge rule picks its own profile.
                partNew = New MultilevelBomPart(screenStockItem, 1)
                partNew.SpecialOrder = True
                If bHingeOrf = True Then
                    partNew.Description = "Screen Channel w/Weatherstrip " & strScreenColor & " " & strORF
                    screenStockItem = "16282"
                Else
                    partNew.Description = "Screen Channel " & strScreenColor & " " & strORF
                    screenStockItem = "16289"
                End If
                partNew.Id = screenStockItem
                AddNewPartInstruction(partNew, "Profile", screenStockItem)
                AddNewPartInstruction(partNew, "Quantity", sngQuantity)
                AddNewPartInstruction(partNew, "Cut Length", sngCutLength)
                AddNewPartInstruction(partNew, "Cut Length (Rounded)", sngCutLength)
                AddNewPartInstruction(partNew, "Part Orientation", strORF)
                AddNewPartInstruction(partNew, "Cut Angle 1", 45)
                AddNewPartInstruction(partNew, "Cut Angle 2", 45)
                For Each curInstruction In listInstructions
                    AddNewPartInstruction(partNew, curInstruction.Name, curInstruction.Value)
                Next
                oAssembly.Parts.Add(partNew)

            Else
                'SCREEN FINISH TYPE

                ''***ORIGINAL Head and Sill***
                strUltraScreen = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Ultra Screen", True)

                ' A "Custom" screen finish is recorded as "70% Fluoropolymer"; any other finish
                ' name passes through unchanged into the shared list.
                strScreenFinishType = GetSpeciesFinishColorDescription(oWindow, "Screen", "", True).Finish
                If strScreenFinishType = "Custom" Then
                    strScreenFinishType = "70% Fluoropolymer"
                End If
                ' The Finish Type assembly instruction is written only when the assembly has no
                ' "Exterior Finish" instruction, so an existing exterior finish is not joined by a
                ' second finish entry.
                If oAssembly.Instructions.Item("Exterior Finish") Is Nothing Then
                    AddNewAssembyInstruction(oAssembly, "Finish Type", strScreenFinishType)
                End If

                listInstructions = New MultilevelBomInstructionList
                listInstructions.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
                listInstructions.Add(New MultilevelBomInstruction("Part Type", "Screen Channel"))
                listInstructions.Add(New MultilevelBomInstruction("Color", strColor))
                listInstructions.Add(New MultilevelBomInstruction("Finish Type", strScreenFinishType))
                listInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", strScreenColorCode))
                listInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", strScreenColorAbbreviation))
                listInstructions.Add(New MultilevelBomInstruction("Color_QA", strScreenColor_QA))

                strORF = ""
                ' Head and sill profile precedence is 16289 by default, 17010 when Ultra Screen is
                ' "Yes", and 47771 for any swinging screen, which overrides both.
                screenStockItem = "16289"

                If strUltraScreen = "Yes" Then
                    screenStockItem = "17010"
                End If

                'This condition must override anything above
                If strScreenType = "Swinging Screen" Then screenStockItem = "47771"
                sngCutLength = dblOverallScreenWidth
                If strScreenType = "Swinging Screen" Then
                    ' Swinging-screen head and sill lengths: a 36 in width gives 36 - 0.5625 =
                    ' 35.4375. For a French pair each leaf spans half the width, so 18 - 0.59375 =
                    ' 17.40625. Other screen types keep the full width.
                    sngCutLength = (dblOverallScreenWidth - 0.5625)
                    If strScreenSubType = "French" Then sngCutLength = (dblOverallScreenWidth / 2) - (0.8125 - 0.21875)
                End If
                sngQuantity = 1
                ' A swinging screen needs two of each channel. sngQuantity is not reset
                ' afterwards, so the jambs and the expander sill further down also carry a
                ' quantity of 2.
                If strScreenType = "Swinging Screen" Then sngQuantity = 2

                '*****HEAD*****

                'Head
                strORF = "Head"
                partNew = New MultilevelBomPart(screenStockItem, 1)
                partNew.SpecialOrder = True
                AddNewPartInstruction(partNew, "Profile", screenStockItem)
                AddNewPartInstruction(partNew, "Quantity", sngQuantity)
                AddNewPartInstruction(partNew, "Cut Length", sngCutLength)
                AddNewPartInstruction(partNew, "Cut Length (Rounded)", sngCutLength)
                AddNewPartInstruction(partNew, "Part Orientation", strORF)
                AddNewPartInstruction(partNew, "Cut Angle 1", 45)
                AddNewPartInstruction(partNew, "Cut Angle 2", 45)
                partNew.Description = "Screen Channel " & strScreenColor & " " & strORF
                For Each curInstruction In listInstructions
                    AddNewPartInstruction(partNew, curInstruction.Name, curInstruction.Value)
                Next
                oAssembly.Parts.Add(partNew)

                '*****SILL*****
                strORF = "Sill"
                partNew = New MultilevelBomPart(screenStockItem, 1)
                partNew.SpecialOrder = True
                AddNewPartInstruction(partNew, "Profile", screenStockItem)
                AddNewPartInstruction(partNew, "Quantity", sngQuantity)
                AddNewPartInstruction(partNew, "Cut Length", sngCutLength)
                AddNewPartInstruction(partNew, "Cut Length (Rounded)", sngCutLength)
                AddNewPartInstruction(partNew, "Part Orientation", strORF)
                AddNewPartInstruction(partNew, "Cut Angle 1", 45)
                AddNewPartInstruction(partNew, "Cut Angle 2", 45)
                partNew.Description = "Screen Channel " & strScreenColor & " " & strORF
                For Each curInstruction In listInstructions
                    AddNewPartInstruction(partNew, curInstruction.Name, curInstruction.Value)
                Next
                oAssembly.Parts.Add(partNew)

                bHingePartNew = False
                bHingeOrf = False
                ' Same hinge-side rule as the vinyl path. For non-swinging screens it picks which
                ' jamb gets the weatherstrip profile; swinging screens skip it below.
                strLocation = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True)
                If strLocation.Length = 2 And strLocation.StartsWith("A") Then bHingePartNew = True
                If strLocation.Length = 3 And strLocation.EndsWith("AF") Then bHingePartNew = True
                If strLocation = "AFA" And oAssembly.Name.Contains("Left") Then bHingePartNew = True
                If strLocation = "FAAF" And oAssembly.Name.Contains("Right") Then bHingePartNew = True
                If bHingePartNew = True Then bHingeOrf = False Else bHingeOrf = True
                ''Jamb - Left & Right Instructions
                strORF = "Left Side"
                partNew = New MultilevelBomPart(screenStockItem, 1)
                partNew.SpecialOrder = True

                '********************SWINGING SCREEN**************************'

                If strScreenType = "Swinging Screen" Then
                    screenStockItem = "47771"
                    partNew.Description = "Screen Channel " & strScreenColor & " " & strORF
                ElseIf bHingePartNew Then
                    partNew.Description = "Screen Channel w/Weatherstrip " & strScreenColor & " " & strORF
                    screenStockItem = "16282"
                    If strUltraScreen = "Yes" Then
                        screenStockItem = "17011"
                    End If
                Else
                    partNew.Description = "Screen Channel " & strScreenColor & " " & strORF
                    screenStockItem = "16289"
                    If strUltraScreen = "Yes" Then
                        screenStockItem = "17010"
                    End If
                End If
                partNew.Id = screenStockItem
                sngCutLength = dblOverallScreenHeight

                'This condition must override anything above
                If strScreenType = "Swinging Screen" Then
                    ' Swinging jambs are shortened by 1.25, so an 80 in OSM height gives 78.75.
                    ' Every other screen type uses the full height. The right jamb inherits the
                    ' same value.
                    sngCutLength = dblOverallScreenHeight - 1.25
                End If

                AddNewPartInstruction(partNew, "Profile", screenStockItem)
                AddNewPartInstruction(partNew, "Quantity", sngQuantity)
                AddNewPartInstruction(partNew, "Cut Length", sngCutLength)
                AddNewPartInstruction(partNew, "Cut Length (Rounded)", sngCutLength)
                AddNewPartInstruction(partNew, "Part Orientation", strORF)
                AddNewPartInstruction(partNew, "Cut Angle 1", 45)
                AddNewPartInstruction(partNew, "Cut Angle 2", 45)
                For Each curInstruction In listInstructions
                    AddNewPartInstruction(partNew, curInstruction.Name, curInstruction.Value)
                Next
                oAssembly.Parts.Add(partNew)

                strORF = "Right Side"
                partNew = New MultilevelBomPart(screenStockItem, 1)
                partNew.SpecialOrder = True
                If strScreenType = "Swinging Screen" Then
                    screenStockItem = "47771"
                    partNew.Description = "Screen Channel " & strScreenColor & " " & strORF
                ElseIf bHingeOrf = True Then
                    partNew.Description = "Screen Channel w/Weatherstrip " & strScreenColor & " " & strORF
                    screenStockItem = "16282"
                    If strUltraScreen = "Yes" Then
                        screenStockItem = "17011"
                    End If
                Else
                    partNew.Description = "Screen Channel " & strScreenColor & " " & strORF
                    screenStockItem = "16289"
                    If strUltraScreen = "Yes" Then
                        screenStockItem = "17010"
                    End If
                End If
                partNew.Id = screenStockItem
                AddNewPartInstruction(partNew, "Profile", screenStockItem)
                AddNewPartInstruction(partNew, "Quantity", sngQuantity)
                AddNewPartInstruction(partNew, "Cut Length", sngCutLength)
                AddNewPartInstruction(partNew, "Cut Length (Rounded)", sngCutLength)
                AddNewPartInstruction(partNew, "Part Orientation", strORF)
                AddNewPartInstruction(partNew, "Cut Angle 1", 45)
                AddNewPartInstruction(partNew, "Cut Angle 2", 45)
                For Each curInstruction In listInstructions
                    AddNewPartInstruction(partNew, curInstruction.Name, curInstruction.Value)
                Next
                oAssembly.Parts.Add(partNew)

                'After creating Jamb Channels

                If strScreenType = "Swinging Screen" Then

                    '*****ZBars*****
                    'Create Part
                    screenStockItem = "M1301"
                    ' Three Z-bars frame a swinging screen, each with quantity 1 independent of
                    ' sngQuantity. The head is width + 0.875 with 45° mitres, for example 36.875
                    ' for a 36 in width. The two sides are height + 0.3125, for example 80.3125,
                    ' cut 90° at one end and 45° at the other.
                    strORF = "Head"
                    partNew = New MultilevelBomPart(screenStockItem, 1)
                    partNew.SpecialOrder = True
                    AddNewPartInstruction(partNew, "Profile", screenStockItem)
                    AddNewPartInstruction(partNew, "Quantity", 1)
                    AddNewPartInstruction(partNew, "Cut Length", dblOverallScreenWidth + 0.875)
                    AddNewPartInstruction(partNew, "Cut Length (Rounded)", dblOverallScreenWidth + 0.875)
                    AddNewPartInstruction(partNew, "Part Orientation", strORF)
                    AddNewPartInstruction(partNew, "Cut Angle 1", 45)
                    AddNewPartInstruction(partNew, "Cut Angle 2", 45)
                    partNew.Description = "Screen Z-Bar " & strScreenColor & " " & strORF
                    For Each curInstruction In listInstructions
                        AddNewPartInstruction(partNew, curInstruction.Name, curInstruction.Value)
                    Next
                    oAssembly.Parts.Add(partNew)
                    'Second ZBar

                    strORF = "Left Side"
                    partNew = New MultilevelBomPart(screenStockItem, 1)
                    partNew.SpecialOrder = True
                    partNew.Id = screenStockItem
                    AddNewPartInstruction(partNew, "Profile", screenStockItem)
                    AddNewPartInstruction(partNew, "Quantity", 1)
                    AddNewPartInstruction(partNew, "Cut Length", dblOverallScreenHeight + 0.3125)
                    AddNewPartInstruction(partNew, "Cut Length (Rounded)", dblOverallScreenHeight + 0.3125)
                    AddNewPartInstruction(partNew, "Part Orientation", strORF)
                    AddNewPartInstruction(partNew, "Cut Angle 1", 90)
                    AddNewPartInstruction(partNew, "Cut Angle 2", 45)
                    partNew.Description = "Screen Z-Bar " & strScreenColor & " " & strORF
                    For Each curInstruction In listInstructions
                        AddNewPartInstruction(partNew, curInstruction.Name, curInstruction.Value)
                    Next
                    oAssembly.Parts.Add(partNew)

                    strORF = "Right Side"
                    partNew = New MultilevelBomPart(screenStockItem, 1)
                    partNew.SpecialOrder = True
                    partNew.Id = screenStockItem
                    AddNewPartInstruction(partNew, "Profile", screenStockItem)
                    AddNewPartInstruction(partNew, "Quantity", 1)
                    AddNewPartInstruction(partNew, "Cut Length", dblOverallScreenHeight + 0.3125)
                    AddNewPartInstruction(partNew, "Cut Length (Rounded)", dblOverallScreenHeight + 0.3125)
                    AddNewPartInstruction(partNew, "Part Orientation", strORF)
                    AddNewPartInstruction(partNew, "Cut Angle 1", 90)
                    AddNewPartInstruction(partNew, "Cut Angle 2", 45)
                    partNew.Description = "Screen Z-Bar " & strScreenColor & " " & strORF
                    For Each curInstruction In listInstructions
                        AddNewPartInstruction(partNew, curInstruction.Name, curInstruction.Value)
                    Next
                    oAssembly.Parts.Add(partNew)

                    screenStockItem = "B4552"
                    ' The expander sill reuses the swinging head length formula, including the
                    ' French half-width case, and keeps sngQuantity at 2. It is cut square at both
                    ' ends.
                    sngCutLength = (dblOverallScreenWidth - 0.5625)
                    If strScreenSubType = "French" Then sngCutLength = (dblOverallScreenWidth / 2) - (0.8125 - 0.21875)

                    strORF = "Sill"
                    partNew = New MultilevelBomPart(screenStockItem, 1)
                    partNew.SpecialOrder = True
                    AddNewPartInstruction(partNew, "Profile", screenStockItem)
                    AddNewPartInstruction(partNew, "Quantity", sngQuantity)
                    AddNewPartInstruction(partNew, "Cut Length", sngCutLength)
                    AddNewPartInstruction(partNew, "Cut Length (Rounded)", sngCutLength)
                    AddNewPartInstruction(partNew, "Part Orientation", strORF)
                    AddNewPartInstruction(partNew, "Cut Angle 1", 90)
                    AddNewPartInstruction(partNew, "Cut Angle 2", 90)
                    partNew.Description = "Screen Expander " & strScreenColor & " " & strORF
                    For Each curInstruction In listInstructions
                        AddNewPartInstruction(partNew, curInstruction.Name, curInstruction.Value)
                    Next
                    oAssembly.Parts.Add(partNew)
                    'The Astragal
                    If strScreenSubType = "French" Then
                        ' Only French swinging pairs get an astragal. It is a single square-cut
                        ' piece of height - 0.375 (79.625 for an 80 in height) with a blank
                        ' orientation.
                        screenStockItem = "47778"
                        strORF = ""
                        partNew = New MultilevelBomPart(screenStockItem, 1)
                        partNew.SpecialOrder = True
                        partNew.Id = screenStockItem
                        AddNewPartInstruction(partNew, "Profile", screenStockItem)
                        AddNewPartInstruction(partNew, "Quantity", 1)
                        AddNewPartInstruction(partNew, "Cut Length", dblOverallScreenHeight - 0.375)
                        AddNewPartInstruction(partNew, "Cut Length (Rounded)", dblOverallScreenHeight - 0.375)
                        AddNewPartInstruction(partNew, "Part Orientation", strORF)
                        AddNewPartInstruction(partNew, "Cut Angle 1", 90)
                        AddNewPartInstruction(partNew, "Cut Angle 2", 90)
                        partNew.Description = "Screen Astragal " & strScreenColor & " " & strORF
                        For Each curInstruction In listInstructions
                            AddNewPartInstruction(partNew, curInstruction.Name, curInstruction.Value)
                        Next
                        oAssembly.Parts.Add(partNew)
                    End If
                    'Hinge Channel
                    screenStockItem = "D5557"
                    strORF = ""
                    ' The hinge channel pieces are a fixed 3 long. The count is 4, or 5 once the
                    ' OSM height reaches 86, and it doubles for French pairs, giving 8 or 10.
                    sngQuantity = 4
                    If dblOverallScreenHeight >= 86 Then sngQuantity = 5
                    If strScreenSubType = "French" Then sngQuantity *= 2
                    partNew = New MultilevelBomPart(screenStockItem, 1)
                    partNew.SpecialOrder = True
                    partNew.Id = screenStockItem
                    AddNewPartInstruction(partNew, "Profile", screenStockItem)
                    AddNewPartInstruction(partNew, "Quantity", sngQuantity)
                    AddNewPartInstruction(partNew, "Cut Length", 3)
                    AddNewPartInstruction(partNew, "Cut Length (Rounded)", 3)
                    AddNewPartInstruction(partNew, "Part Orientation", strORF)
                    AddNewPartInstruction(partNew, "Cut Angle 1", 90)
                    AddNewPartInstruction(partNew, "Cut Angle 2", 90)
                    partNew.Description = "Screen Hinge Channel " & strScreenColor & " " & strORF
                    For Each curInstruction In listInstructions
                        AddNewPartInstruction(partNew, curInstruction.Name, curInstruction.Value)
                    Next
                    oAssembly.Parts.Add(partNew)
                End If
            End If

        ElseIf (bDoubleHungScreen = True Or bSingleHungScreen = True) And (strModel = "XL Sterling" Or strModel = "Majesta") Then


            ''***Sterling - Set custom length****
            sngOverallScreenWidth = 0
            ' The XL Sterling/Majesta hung branch reads the OSM width and height with the same
            ' fallback to 0 when they are missing or non-numeric.
            If oAssembly.Instructions.Item("Screen OSM Width") IsNot Nothing Then
                If IsNumeric(oAssembly.Instructions.Item("Screen OSM Width").Value) Then
                    sngOverallScreenWidth = oAssembly.Instructions.Item("Screen OSM Width").Value
                End If
            End If

            sngOverallScreenHeight = 0
            If oAssembly.Instructions.Item("Screen OSM Height") IsNot Nothing Then
                If IsNumeric(oAssembly.Instructions.Item("Screen OSM Height").Value) Then
                    sngOverallScreenHeight = oAssembly.Instructions.Item("Screen OSM Height").Value
                End If
            End If

            sngCutLengthFix = 0
            strScreenFinishType = GetSpeciesFinishColorDescription(oWindow, "Screen", "", True).Finish

            ' The screen color name overrides the stored finish. Listed plain and anodized metal
            ' colors become "Anodized", and the listed mica colors become "Mica 70%
            ' Fluoropolymer". Any other color keeps its finish, except that "Vendor Finish"
            ' becomes "70% Fluoropolymer". Hazelnut is listed in both letter cases so that either
            ' spelling matches.
            Select Case strScreenColor
                Case "Clear", "Auburn", "Black", "Champagne", "Dark Bronze", "Light Bronze", "Medium Bronze"
                    strScreenFinishType = "Anodized"
                Case "Clear Anodized", "Auburn Anodized", "Black Anodized", "Champagne Anodized", "Dark Bronze Anodized", "Light Bronze Anodized", "Medium Bronze Anodized"
                    strScreenFinishType = "Anodized"
                Case "Autumn Spice", "Cafe Noir", "Cashmere Pearl", "Cosmic Gray", "Driftwood", "Espresso", "Galaxy Silver", "Golden Harvest", "Hazelnut", "HAZELNUT", "Night Sky", "Pearlescent White", "Pesto", "Silverstorm"
                    strScreenFinishType = "Mica 70% Fluoropolymer"
                Case Else
                    If strScreenFinishType = "Vendor Finish" Then
                        strScreenFinishType = "70% Fluoropolymer"
                    End If
            End Select
            ' As in the door branch, the finish goes onto the assembly only when no "Exterior
            ' Finish" instruction is already present.
            If oAssembly.Instructions.Item("Exterior Finish") Is Nothing Then
                AddNewAssembyInstruction(oAssembly, "Finish Type", strScreenFinishType)
            End If

            listInstructionsFix = New MultilevelBomInstructionList
            listInstructionsFix.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
            listInstructionsFix.Add(New MultilevelBomInstruction("Part Type", "Screen Channel"))
            listInstructionsFix.Add(New MultilevelBomInstruction("Color", strColor))
            listInstructionsFix.Add(New MultilevelBomInstruction("Finish Type", strScreenFinishType))
            listInstructionsFix.Add(New MultilevelBomInstruction("Milenix Color Code", strScreenColorCode))
            listInstructionsFix.Add(New MultilevelBomInstruction("Color Abbreviation", strScreenColorAbbreviation))
            listInstructionsFix.Add(New MultilevelBomInstruction("Color_QA", strScreenColor_QA))

            strOrientationFix = ""
            ' All four sides of the hung screen use profile M1767 with 45° mitres and quantity 1.
            ' Head and sill are cut to the OSM width and the jambs to the OSM height.
            screenStockItem = "M1767"
            sngCutLengthFix = sngOverallScreenWidth
            sngQuantityFix = 1
            strOrientationFix = "Head"
            partFix = New MultilevelBomPart(screenStockItem, 1)
            partFix.SpecialOrder = True
            AddNewPartInstruction(partFix, "Profile", screenStockItem)
            AddNewPartInstruction(partFix, "Quantity", sngQuantityFix)
            AddNewPartInstruction(partFix, "Cut Length", sngCutLengthFix)
            AddNewPartInstruction(partFix, "Cut Length (Rounded)", sngCutLengthFix)
            AddNewPartInstruction(partFix, "Part Orientation", strOrientationFix)
            AddNewPartInstruction(partFix, "Cut Angle 1", 45)
            AddNewPartInstruction(partFix, "Cut Angle 2", 45)

            'Add the Cut Parts List for radius and geometric units
            If bRadius Or bGeo Then
                ' For radius-head or geometric units, each channel also carries the cut-parts-list
                ' instruction valued with the color. It is added before the shared list entries.
                AddNewPartInstruction(partFix, "1161W - Screen Channel Cut Parts List", strColor)
            End If

            partFix.Description = "Screen Channel " & strScreenColor & " " & strOrientationFix
            For Each curInstruction In listInstructionsFix
                AddNewPartInstruction(partFix, curInstruction.Name, curInstruction.Value)
            Next
            oAssembly.Parts.Add(partFix)
            'Sill
            strOrientationFix = "Sill"
            partFix = New MultilevelBomPart(screenStockItem, 1)
            partFix.SpecialOrder = True
            AddNewPartInstruction(partFix, "Profile", screenStockItem)
            AddNewPartInstruction(partFix, "Quantity", sngQuantityFix)
            AddNewPartInstruction(partFix, "Cut Length", sngCutLengthFix)
            AddNewPartInstruction(partFix, "Cut Length (Rounded)", sngCutLengthFix)
            AddNewPartInstruction(partFix, "Part Orientation", strOrientationFix)
            AddNewPartInstruction(partFix, "Cut Angle 1", 45)
            AddNewPartInstruction(partFix, "Cut Angle 2", 45)

            'Add the Cut Parts List for radius and geometric units
            If bRadius Or bGeo Then
                AddNewPartInstruction(partFix, "1161W - Screen Channel Cut Parts List", strColor)
            End If

            partFix.Description = "Screen Channel " & strScreenColor & " " & strOrientationFix
            For Each curInstruction In listInstructionsFix
                AddNewPartInstruction(partFix, curInstruction.Name, curInstruction.Value)
            Next
            oAssembly.Parts.Add(partFix)


            strOrientationFix = "Left Side"
            partFix = New MultilevelBomPart(screenStockItem, 1)
            partFix.SpecialOrder = True
            partFix.Description = "Screen Channel " & strScreenColor & " " & strOrientationFix
            partFix.Id = screenStockItem
            sngCutLengthFix = sngOverallScreenHeight
            AddNewPartInstruction(partFix, "Profile", screenStockItem)
            AddNewPartInstruction(partFix, "Quantity", sngQuantityFix)
            AddNewPartInstruction(partFix, "Cut Length", sngCutLengthFix)
            AddNewPartInstruction(partFix, "Cut Length (Rounded)", sngCutLengthFix)
            AddNewPartInstruction(partFix, "Part Orientation", strOrientationFix)
            AddNewPartInstruction(partFix, "Cut Angle 1", 45)
            AddNewPartInstruction(partFix, "Cut Angle 2", 45)

            'Add the Cut Parts List for radius and geometric units
            If bRadius Or bGeo Then
                AddNewPartInstruction(partFix, "1161W - Screen Channel Cut Parts List", strColor)
            End If

            For Each curInstruction In listInstructionsFix
                AddNewPartInstruction(partFix, curInstruction.Name, curInstruction.Value)
            Next
            oAssembly.Parts.Add(partFix)
            strOrientationFix = "Right Side"
            partFix = New MultilevelBomPart(screenStockItem, 1)
            partFix.SpecialOrder = True
            partFix.Description = "Screen Channel " & strScreenColor & " " & strOrientationFix
            partFix.Id = screenStockItem
            AddNewPartInstruction(partFix, "Profile", screenStockItem)
            AddNewPartInstruction(partFix, "Quantity", sngQuantityFix)
            AddNewPartInstruction(partFix, "Cut Length", sngCutLengthFix)
            AddNewPartInstruction(partFix, "Cut Length (Rounded)", sngCutLengthFix)
            AddNewPartInstruction(partFix, "Part Orientation", strOrientationFix)
            AddNewPartInstruction(partFix, "Cut Angle 1", 45)
            AddNewPartInstruction(partFix, "Cut Angle 2", 45)

            'Add the Cut Parts List for radius and geometric units
            If bRadius Or bGeo Then
                AddNewPartInstruction(partFix, "1161W - Screen Channel Cut Parts List", strColor)
            End If
            For Each curInstruction In listInstructionsFix
                AddNewPartInstruction(partFix, curInstruction.Name, curInstruction.Value)
            Next
            oAssembly.Parts.Add(partFix)

            ' Only full screens get a crossbar. Its length is width - 1.375, so a 36 in width
            ' gives 34.625.
            If strScreenType = "Full Screen" Then 'Add new logic for full screen- Only create 1 Crossbar "ASCRT /B1062/20/Crossbar"

                strOrientationFix = "Crossbar"
                screenStockItem = "B1062"
                If bQuanex Then
                    screenStockItem = "B1123"
                End If
                strQuanexCode = screenStockItem
                sngCutLengthFix = sngOverallScreenWidth - 1.375
                ' The crossbar's entries are appended to listInstructionsFix itself, after the
                ' seven channel entries added earlier. The crossbar part therefore receives both
                ' sets through the loop below, and the list is not used again after it.
                listInstructionsFix.Add(New MultilevelBomInstruction("Profile", screenStockItem))
                listInstructionsFix.Add(New MultilevelBomInstruction("Quantity", 1))

                listInstructionsFix.Add(New MultilevelBomInstruction("Part Class", "Screen Channel"))
                listInstructionsFix.Add(New MultilevelBomInstruction("Part Type", "Screen Channel"))
                listInstructionsFix.Add(New MultilevelBomInstruction("Screen", strScreenType))

                listInstructionsFix.Add(New MultilevelBomInstruction("Color", strColor))
                listInstructionsFix.Add(New MultilevelBomInstruction("Finish Type", strScreenFinishType))
                listInstructionsFix.Add(New MultilevelBomInstruction("Milenix Color Code", strScreenColorCode))
                listInstructionsFix.Add(New MultilevelBomInstruction("Color Abbreviation", strScreenColorAbbreviation))
                listInstructionsFix.Add(New MultilevelBomInstruction("Color_QA", strScreenColor_QA))

                listInstructionsFix.Add(New MultilevelBomInstruction("Cut Angle 1", "90"))
                listInstructionsFix.Add(New MultilevelBomInstruction("Cut Angle 2", "90"))

                'Create Part
                partFix = New MultilevelBomPart(strQuanexCode, 1)
                ' Only cut length, rounded length and orientation are set directly on the
                ' crossbar. Its Profile, Quantity and 90° cut angles reach it through the appended
                ' list entries.
                AddNewPartInstruction(partFix, "Cut Length", sngCutLengthFix)
                AddNewPartInstruction(partFix, "Cut Length (Rounded)", sngCutLengthFix)
                AddNewPartInstruction(partFix, "Part Orientation", strOrientationFix)

                'Add the Cut Parts List for radius and geometric units
                If bRadius Or bGeo Then
                    AddNewPartInstruction(partFix, "1161W - Screen Channel Cut Parts List", strColor)
                End If

                partFix.Description = "Screen Channel " & strScreenColor & " " & strOrientationFix
                For Each newInstruction In listInstructionsFix
                    AddNewPartInstruction(partFix, newInstruction.Name, newInstruction.Value)

                Next
                oAssembly.Parts.Add(partFix)

            End If

        ElseIf (bSingleSlidingScreen = True Or bDoubleSlidingScreen = True Or bTripleSlidingScreen = True Or bQuadSlidingScreen = True) And _
            strScreenType <> "Retractable Screen" Then

            ''***SLIDING Screen - Set custom length****

            strProductCode = ""
            ' Flanker-right and astragal screen assemblies take their product code from a
            ' different custom-string key. The code decides below whether either jamb switches to
            ' profile M1873.
            If oAssembly.Name = "Screen - Flanker Right" Or oAssembly.Name = "Screen - w/Astragal" Then
                strProductCode = CustomString("ReturnScreenProductCode2", oWindow.ParentCommon, oWindow)
            Else
                strProductCode = CustomString("ReturnScreenProductCode", oWindow.ParentCommon, oWindow)
            End If


            'NEW LOGIC CREATE SLIDING SCREEN ASSEMBLY, NO PARTS PULLED IN VIA WORKSHEET 
            Dim dblCutLen As Single

            ''HEAD***
            dblCutLen = 0
            If oAssembly.Instructions.Item("Screen OSM Width") IsNot Nothing Then
                If IsNumeric(oAssembly.Instructions.Item("Screen OSM Width").Value) Then
                    ' In the sliding branch the head and sill length is the raw OSM width, with
                    ' the same fallback to 0 when the instruction is missing or not numeric.
                    dblCutLen = oAssembly.Instructions.Item("Screen OSM Width").Value
                End If
            End If

            dblOverallScreenHeight = 0
            If oAssembly.Instructions.Item("Screen OSM Height") IsNot Nothing Then
                If IsNumeric(oAssembly.Instructions.Item("Screen OSM Height").Value) Then
                    dblOverallScreenHeight = oAssembly.Instructions.Item("Screen OSM Height").Value
                End If
            End If

            'Screen stock items in OSM Width and Height are not adjusted... We must calculate these here using PK Method

            sngCutLengthFix = 0
            strScreenFinishType = GetSpeciesFinishColorDescription(oWindow, "Screen", "", True).Finish

            ' The same color-to-finish mapping as the hung branch, so sliding channels record the
            ' same finish for a given color name.
            Select Case strScreenColor
                Case "Clear", "Auburn", "Black", "Champagne", "Dark Bronze", "Light Bronze", "Medium Bronze"
                    strScreenFinishType = "Anodized"
                Case "Clear Anodized", "Auburn Anodized", "Black Anodized", "Champagne Anodized", "Dark Bronze Anodized", "Light Bronze Anodized", "Medium Bronze Anodized"
                    strScreenFinishType = "Anodized"
                Case "Autumn Spice", "Cafe Noir", "Cashmere Pearl", "Cosmic Gray", "Driftwood", "Espresso", "Galaxy Silver", "Golden Harvest", "Hazelnut", "HAZELNUT", "Night Sky", "Pearlescent White", "Pesto", "Silverstorm"
                    strScreenFinishType = "Mica 70% Fluoropolymer"
                Case Else
                    If strScreenFinishType = "Vendor Finish" Then
                        strScreenFinishType = "70% Fluoropolymer"
                    End If
            End Select
            If oAssembly.Instructions.Item("Exterior Finish") Is Nothing Then
                AddNewAssembyInstruction(oAssembly, "Finish Type", strScreenFinishType)
            End If

            listInstructionsHead = New MultilevelBomInstructionList
            listInstructionsHead.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
            listInstructionsHead.Add(New MultilevelBomInstruction("Part Type", "Screen Channel"))
            listInstructionsHead.Add(New MultilevelBomInstruction("Color", strColor))
            listInstructionsHead.Add(New MultilevelBomInstruction("Finish Type", strScreenFinishType))
            listInstructionsHead.Add(New MultilevelBomInstruction("Milenix Color Code", strScreenColorCode))
            listInstructionsHead.Add(New MultilevelBomInstruction("Color Abbreviation", strScreenColorAbbreviation))
            listInstructionsHead.Add(New MultilevelBomInstruction("Color_QA", strScreenColor_QA))

            strOrientationFix = ""
            ' Head and sill both use profile M1773, cut to the OSM width with 45° mitres and
            ' quantity 1.
            screenStockItem = "M1773"
            sngCutLengthFix = dblCutLen
            sngQuantityFix = 1
            strOrientationFix = "Head"
            partFix = New MultilevelBomPart(screenStockItem, 1)
            partFix.SpecialOrder = True
            AddNewPartInstruction(partFix, "Profile", screenStockItem)
            AddNewPartInstruction(partFix, "Quantity", sngQuantityFix)
            AddNewPartInstruction(partFix, "Cut Length", sngCutLengthFix)
            AddNewPartInstruction(partFix, "Cut Length (Rounded)", sngCutLengthFix)
            AddNewPartInstruction(partFix, "Part Orientation", strOrientationFix)
            AddNewPartInstruction(partFix, "Cut Angle 1", 45)
            AddNewPartInstruction(partFix, "Cut Angle 2", 45)
            partFix.Description = "Screen Channel " & strScreenColor & " " & strOrientationFix
            For Each curInstruction In listInstructionsHead
                AddNewPartInstruction(partFix, curInstruction.Name, curInstruction.Value)
            Next
            oAssembly.Parts.Add(partFix)
            'SILL
            strOrientationFix = "Sill"
            partFix = New MultilevelBomPart(screenStockItem, 1)
            partFix.SpecialOrder = True
            AddNewPartInstruction(partFix, "Profile", screenStockItem)
            AddNewPartInstruction(partFix, "Quantity", sngQuantityFix)
            AddNewPartInstruction(partFix, "Cut Length", sngCutLengthFix)
            AddNewPartInstruction(partFix, "Cut Length (Rounded)", sngCutLengthFix)
            AddNewPartInstruction(partFix, "Part Orientation", strOrientationFix)
            AddNewPartInstruction(partFix, "Cut Angle 1", 45)
            AddNewPartInstruction(partFix, "Cut Angle 2", 45)
            partFix.Description = "Screen Channel " & strScreenColor & " " & strOrientationFix
            For Each curInstruction In listInstructionsHead
                AddNewPartInstruction(partFix, curInstruction.Name, curInstruction.Value)
            Next
            oAssembly.Parts.Add(partFix)

            'LEFT AND RIGHT JAMBS
            strOrientationFix = "Left Side"
            ' Product codes KNS and KNL take profile M1873 on the left jamb; every other code
            ' keeps M1773. The jamb length is the OSM height.
            If strProductCode = "KNS" Or strProductCode = "KNL" Then
                screenStockItem = "M1873"
            Else
                screenStockItem = "M1773"
            End If
            partFix = New MultilevelBomPart(screenStockItem, 1)
            partFix.SpecialOrder = True
            partFix.Description = "Screen Channel " & strScreenColor & " " & strOrientationFix
            partFix.Id = screenStockItem
            sngCutLengthFix = dblOverallScreenHeight
            AddNewPartInstruction(partFix, "Profile", screenStockItem)
            AddNewPartInstruction(partFix, "Quantity", sngQuantityFix)
            AddNewPartInstruction(partFix, "Cut Length", sngCutLengthFix)
            AddNewPartInstruction(partFix, "Cut Length (Rounded)", sngCutLengthFix)
            AddNewPartInstruction(partFix, "Part Orientation", strOrientationFix)
            AddNewPartInstruction(partFix, "Cut Angle 1", 45)
            AddNewPartInstruction(partFix, "Cut Angle 2", 45)
            For Each curInstruction In listInstructionsHead
                AddNewPartInstruction(partFix, curInstruction.Name, curInstruction.Value)
            Next
            oAssembly.Parts.Add(partFix)


            'RIGHT JAMB
            strOrientationFix = "Right Side"
            ' Only product code KNR switches the right jamb to M1873. The right jamb reuses the
            ' left jamb's height-based sngCutLength.
            If strProductCode = "KNR" Then
                screenStockItem = "M1873"
            Else
                screenStockItem = "M1773"
            End If
            partFix = New MultilevelBomPart(screenStockItem, 1)
            partFix.SpecialOrder = True
            partFix.Description = "Screen Channel " & strScreenColor & " " & strOrientationFix
            partFix.Id = screenStockItem
            AddNewPartInstruction(partFix, "Profile", screenStockItem)
            AddNewPartInstruction(partFix, "Quantity", sngQuantityFix)
            AddNewPartInstruction(partFix, "Cut Length", sngCutLengthFix)
            AddNewPartInstruction(partFix, "Cut Length (Rounded)", sngCutLengthFix)
            AddNewPartInstruction(partFix, "Part Orientation", strOrientationFix)
            AddNewPartInstruction(partFix, "Cut Angle 1", 45)
            AddNewPartInstruction(partFix, "Cut Angle 2", 45)
            For Each curInstruction In listInstructionsHead
                AddNewPartInstruction(partFix, curInstruction.Name, curInstruction.Value)
            Next
            oAssembly.Parts.Add(partFix)

        ElseIf (bSingleSlidingScreen = True Or bDoubleSlidingScreen = True Or bTripleSlidingScreen = True Or bQuadSlidingScreen = True) And _
                strScreenType = "Retractable Screen" Then

            'Test what window we are working with to set the properties on the screen parts.
            strHinging = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True)

            'Retractable has a different header component
            sngCutLength = 0
            ' Retractable sliders size every part from oWindow.Width and oWindow.Height, not from
            ' the screen OSM instructions read by the other branches.
            strScreenFinishType = GetSpeciesFinishColorDescription(oWindow, "Screen", "", True).Finish

            Select Case strScreenColor
                Case "Clear", "Auburn", "Black", "Champagne", "Dark Bronze", "Light Bronze", "Medium Bronze"
                    strScreenFinishType = "Anodized"
                Case "Clear Anodized", "Auburn Anodized", "Black Anodized", "Champagne Anodized", "Dark Bronze Anodized", "Light Bronze Anodized", "Medium Bronze Anodized"
                    strScreenFinishType = "Anodized"
                Case "Autumn Spice", "Cafe Noir", "Cashmere Pearl", "Cosmic Gray", "Driftwood", "Espresso", "Galaxy Silver", "Golden Harvest", "Hazelnut", "HAZELNUT", "Night Sky", "Pearlescent White", "Pesto", "Silverstorm"
                    strScreenFinishType = "Mica 70% Fluoropolymer"
                Case Else
                    If strScreenFinishType = "Vendor Finish" Then
                        strScreenFinishType = "70% Fluoropolymer"
                    End If
            End Select

            ' The finish is mapped from the color exactly as in the other sliding branch before it
            ' is written to the assembly and the shared list.
            If oAssembly.Instructions.Item("Exterior Finish") Is Nothing Then
                AddNewAssembyInstruction(oAssembly, "Finish Type", strScreenFinishType)
            End If

            listInstructionsHead = New MultilevelBomInstructionList
            listInstructionsHead.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
            listInstructionsHead.Add(New MultilevelBomInstruction("Part Type", "Screen Channel"))
            listInstructionsHead.Add(New MultilevelBomInstruction("Color", strColor))
            listInstructionsHead.Add(New MultilevelBomInstruction("Finish Type", strScreenFinishType))
            listInstructionsHead.Add(New MultilevelBomInstruction("Milenix Color Code", strScreenColorCode))
            listInstructionsHead.Add(New MultilevelBomInstruction("Color Abbreviation", strScreenColorAbbreviation))
            listInstructionsHead.Add(New MultilevelBomInstruction("Color_QA", strScreenColor_QA))

            ' Retractable parts also carry the frame-assembly instruction. Anodized finishes add a
            ' length rounding group, which replaces the "Cut Length (Rounded)" entry the other
            ' branches write.
            listInstructionsHead.Add(New MultilevelBomInstruction("1203W - Double Hung Frame Assembly", "10 Frame"))
            If strScreenFinishType = "Anodized" Then
                listInstructionsHead.Add(New MultilevelBomInstruction("Wood/Extrusion Length Rounding Group", "Anodized Cut To Length"))
            End If

            'HEAD
            strORF = ""
            strSpecialMaterialCode = "BSCRT"
            strORF = "Head"
            strSpecialMaterialCode = "B1073"

            ' The housing part keeps B1073 as its profile instruction, but its Id is set to
            ' "5135050". The sill and jambs below follow the same pattern with their own Ids.
            partHead = New MultilevelBomPart(strSpecialMaterialCode, 1)
            partHead.SpecialOrder = True
            partHead.Description = "Screen Housing " & strColor & " " & strORF
            partHead.Id = "5135050"

            ' Head housing length by window type. For a 72 in window, single sliding gives 36 -
            ' 2.9375 = 33.0625 and quad sliding gives 36 - 4.40625 = 31.59375. The quad assignment
            ' runs last, so it sets the value for every quad unit.
            If bSingleSlidingScreen Then sngCutLength = (oWindow.Width / 2) - 2.9375
            If bTripleSlidingScreen Or (bQuadSlidingScreen And strHinging = "ASSA") Then sngCutLength = (oWindow.Width / 4) - 3.0625
            If bQuadSlidingScreen Then sngCutLength = (oWindow.Width / 2) - 4.40625

            AddNewPartInstruction(partHead, "Profile", strSpecialMaterialCode)
            AddNewPartInstruction(partHead, "Quantity", 1)
            AddNewPartInstruction(partHead, "Cut Length", sngCutLength)
            AddNewPartInstruction(partHead, "Part Orientation", strORF)
            AddNewPartInstruction(partHead, "Screen", strScreenType)
            AddNewPartInstruction(partHead, "Color", strColor)
            AddNewPartInstruction(partHead, "Finish Type", strScreenFinishType)
            AddNewPartInstruction(partHead, "Cut Angle 1", 90)
            AddNewPartInstruction(partHead, "Cut Angle 2", 90)
            For Each newInstruction In listInstructionsHead
                AddNewPartInstruction(partHead, newInstruction.Name, newInstruction.Value)
            Next
            oAssembly.Parts.Add(partHead)

            'SILL
            strORF = "Sill"

            strSpecialMaterialCode = "B1076"

            partSill = New MultilevelBomPart(strSpecialMaterialCode, 1)
            partSill.SpecialOrder = True
            partSill.Description = "Screen Pull Bar " & strColor & " " & strORF
            partSill.Id = "5149480"

            ' The pull-bar sill uses slightly larger deductions than the head. For a 72 in single
            ' sliding window it is 36 - 3.0625 = 32.9375, and for quad 36 - 4.53125 = 31.46875.
            If bSingleSlidingScreen Then sngCutLength = (oWindow.Width / 2) - 3.0625
            If bTripleSlidingScreen Or (bQuadSlidingScreen And strHinging = "ASSA") Then sngCutLength = (oWindow.Width / 4) - 3.1875
            If bQuadSlidingScreen Then sngCutLength = (oWindow.Width / 2) - 4.53125

            AddNewPartInstruction(partSill, "Profile", strSpecialMaterialCode)
            AddNewPartInstruction(partSill, "Quantity", 1)
            AddNewPartInstruction(partSill, "Cut Length", sngCutLength)
            AddNewPartInstruction(partSill, "Part Orientation", strORF)
            AddNewPartInstruction(partSill, "Screen", strScreenType)
            AddNewPartInstruction(partSill, "Color", strColor)
            AddNewPartInstruction(partSill, "Finish Type", strScreenFinishType)
            AddNewPartInstruction(partSill, "Cut Angle 1", 90)
            AddNewPartInstruction(partSill, "Cut Angle 2", 90)
            For Each newInstruction In listInstructionsHead
                AddNewPartInstruction(partSill, newInstruction.Name, newInstruction.Value)
            Next
            oAssembly.Parts.Add(partSill)

            'LEFT JAMB
            strORF = "Left Side"

            strSpecialMaterialCode = "B1077"

            partFrame = New MultilevelBomPart(strSpecialMaterialCode, 1)
            partFrame.SpecialOrder = True
            partFrame.Description = "Screen Guide Rail " & strColor & " " & strORF
            partFrame.Id = "5149600"
            ' Guide rails on both sides are window height - 5.609375, so an 80 in window gives
            ' 74.390625.
            sngCutLength = (oWindow.Height) - 5.609375

            AddNewPartInstruction(partFrame, "Profile", strSpecialMaterialCode)
            AddNewPartInstruction(partFrame, "Quantity", 1)
            AddNewPartInstruction(partFrame, "Cut Length", sngCutLength)
            AddNewPartInstruction(partFrame, "Part Orientation", strORF)
            AddNewPartInstruction(partFrame, "Screen", strScreenType)
            AddNewPartInstruction(partFrame, "Color", strColor)
            AddNewPartInstruction(partFrame, "Finish Type", strScreenFinishType)
            AddNewPartInstruction(partFrame, "Cut Angle 1", 90)
            AddNewPartInstruction(partFrame, "Cut Angle 2", 90)
            For Each newInstruction In listInstructionsHead
                AddNewPartInstruction(partFrame, newInstruction.Name, newInstruction.Value)
            Next
            oAssembly.Parts.Add(partFrame)

            'RIGHT JAMB
            strORF = "Right Side"

            strSpecialMaterialCode = "B1077"


            partFrame = New MultilevelBomPart(strSpecialMaterialCode, 1)
            partFrame.SpecialOrder = True
            partFrame.Description = "Screen Guide Rail " & strColor & " " & strORF
            partFrame.Id = "5149600"
            sngCutLength = (oWindow.Height) - 5.609375

            AddNewPartInstruction(partFrame, "Profile", strSpecialMaterialCode)
            AddNewPartInstruction(partFrame, "Quantity", 1)
            AddNewPartInstruction(partFrame, "Cut Length", sngCutLength)
            AddNewPartInstruction(partFrame, "Part Orientation", strORF)
            AddNewPartInstruction(partFrame, "Cut Angle 1", 90)
            AddNewPartInstruction(partFrame, "Cut Angle 2", 90)
            For Each newInstruction In listInstructionsHead
                AddNewPartInstruction(partFrame, newInstruction.Name, newInstruction.Value)
            Next
            oAssembly.Parts.Add(partFrame)


            'Create Weatherstrip and Accessory Misc Parts
            listInstructionsSide = New MultilevelBomInstructionList
            '***UPDATE THE SCREEN LENGTHS AT THIS POINT IN CODE***

            If bSingleSlidingScreen Then sngCutLength = (oWindow.Width / 2) - 3.0625
            If bTripleSlidingScreen Or (bQuadSlidingScreen And strHinging = "ASSA") Then sngCutLength = (oWindow.Width / 4) - 3.1875
            If bQuadSlidingScreen Then sngCutLength = (oWindow.Width / 2) - 4.53125

            ' listInstructionsSide is created once and only ever appended to. Each
            ' CreatePartByLookup call below receives every entry added to it so far, in the order
            ' added.
            listInstructionsSide.Add(New MultilevelBomInstruction("Cut Length", sngCutLength))
            listInstructionsSide.Add(New MultilevelBomInstruction("Quantity", 1))
            listInstructionsSide.Add(New MultilevelBomInstruction("1203W - Double Hung Frame Assembly", "10 Frame"))

            'Screen Mesh Tube Kit
            CreatePartByLookup(oAssembly, "Screens", "BSCRT", "5149720", "Screen Mesh Tube", 1, "", "Screen Mesh", strProductSequence, listInstructionsSide, Nothing)
            ' The accessory kit is looked up after the mesh tube with quantity 1, receiving the
            ' same list plus these two further entries.
            listInstructionsSide.Add(New MultilevelBomInstruction("Quantity", 1))
            listInstructionsSide.Add(New MultilevelBomInstruction("1203W - Double Hung Frame Assembly", "10 Frame"))
            CreatePartByLookup(oAssembly, "Screens", "BSCRT", "5149830", "Accessory Kit", 1, "", "Screen Kit", strProductSequence, listInstructionsSide, Nothing)


            'WEATHERSTRIP
            'Top and Bottom
            sngCutLength = (oWindow.Height) - 5.609375
            listInstructionsSide.Add(New MultilevelBomInstruction("Cut Length", sngCutLength))
            listInstructionsSide.Add(New MultilevelBomInstruction("Quantity", 2))
            listInstructionsSide.Add(New MultilevelBomInstruction("1203W - Double Hung Frame Assembly", "10 Frame"))
            ' The anti-wind pile quantity is the rail length divided by 12, times two for both
            ' sides. For a 74.390625 rail this is about 12.4.
            CreatePartByLookup(oAssembly, "Weatherstrip", "BSCRT", "5134890", "Anti-Wind Pile Weatherstrip", (sngCutLength / 12) * 2, "", "Screen Weatherstrip", strProductSequence, listInstructionsSide, Nothing)


            'The Two side Screen Size
            If bSingleSlidingScreen Then sngCutLength = (oWindow.Width / 2) - 3.0625
            If bTripleSlidingScreen Or (bQuadSlidingScreen And strHinging = "ASSA") Then sngCutLength = (oWindow.Width / 4) - 3.1875
            If bQuadSlidingScreen Then sngCutLength = (oWindow.Width / 2) - 4.53125

            listInstructionsSide.Add(New MultilevelBomInstruction("Cut Length", sngCutLength))
            listInstructionsSide.Add(New MultilevelBomInstruction("Quantity", 1))
            listInstructionsSide.Add(New MultilevelBomInstruction("1203W - Double Hung Frame Assembly", "10 Frame"))
            ' The wool pile length goes back to the width-based pull-bar length. Its quantity is
            ' that length divided by 12, for example 32.9375 / 12 ≈ 2.74 for a 72 in single
            ' sliding window.
            CreatePartByLookup(oAssembly, "Weatherstrip", "BSCRT", "5149660", "Wool Pile Weatherstrip", (sngCutLength / 12), "", "Screen Weatherstrip", strProductSequence, listInstructionsSide, Nothing)

            'The Top and Bottom Screen Size
            sngCutLength = (oWindow.Height) - 5.609375

            listInstructionsSide.Add(New MultilevelBomInstruction("Cut Length", sngCutLength))
            listInstructionsSide.Add(New MultilevelBomInstruction("Quantity", 2))
            listInstructionsSide.Add(New MultilevelBomInstruction("1203W - Double Hung Frame Assembly", "10 Frame"))
            ' The pile weatherstrip repeats the anti-wind sizing: height-based length, quantity of
            ' twice the length over 12.
            CreatePartByLookup(oAssembly, "Weatherstrip", "BSCRT", "5155260", "Pile Weatherstrip", (sngCutLength / 12) * 2, "", "Screen Weatherstrip", strProductSequence, listInstructionsSide, Nothing)

            'The L-SEAL
            If bSingleSlidingScreen Then sngCutLength = (oWindow.Width / 2) - 3.0625
            If bTripleSlidingScreen Or (bQuadSlidingScreen And strHinging = "ASSA") Then sngCutLength = (oWindow.Width / 4) - 3.1875
            If bQuadSlidingScreen Then sngCutLength = (oWindow.Width / 2) - 4.53125

            listInstructionsSide.Add(New MultilevelBomInstruction("Cut Length", sngCutLength))
            listInstructionsSide.Add(New MultilevelBomInstruction("Quantity", 1))
            listInstructionsSide.Add(New MultilevelBomInstruction("1203W - Double Hung Frame Assembly", "10 Frame"))
            ' The L-seal uses the width-based length again, with a single length-over-12 quantity.
            CreatePartByLookup(oAssembly, "Weatherstrip", "BSCRT", "5148010", "L-Seal Weatherstrip", (sngCutLength / 12), "", "Screen Weatherstrip", strProductSequence, listInstructionsSide, Nothing)


        End If

        ' Always returns Nothing; callers get all results through the parts and instructions added
        ' to oAssembly.
        Return Nothing

    End Function

#End Region '   ...Special Order Extrusion Parts


End Class
