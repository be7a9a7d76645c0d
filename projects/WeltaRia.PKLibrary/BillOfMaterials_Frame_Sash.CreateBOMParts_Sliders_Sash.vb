' Builds the bill-of-materials parts for one sash of a sliding window: wood rails and stiles,
' optional aluminum cladding, and bulb weatherstrip. The sash is identified by oAssembly.Name
' ("Sash - Left", "Sash - Right" or "Sash - Center"). That name picks the glass sub-unit whose
' first glass segments drive the part loop, and it also selects every part code and cut value.
' Species, color and finish are read back from instructions on the assembly and from the sash
' species/finish/color descriptions. Each wood or cladding part is made by
' CreatePartGeoBOM_GetCompSettings followed by CreatePartGeoBOM_CreatePart, and weatherstrip is
' made through CreatePartByLookup. One instruction list is shared by all parts, and the assembly's
' parts are sorted once the loop ends.
Imports TormeVex
Imports ZALDETIA.ClassLibrary
Imports ZALDETIA.WindowClassLibrary
Imports WeltaRia
Imports WeltaRia.PKLibrary.SharedLibrary.CalcComLengthHelpers
Partial Public Class BillOfMaterials_Frame_Sash : Inherits VSAPKLibrary


#Region "Bill Of Materials"

#Region "Create Parts"


    ''' <summary>
    ''' Parts are added to oAssembly. The three sash names above are the only assembly names the
    ''' branches below test for.
    ''' </summary>
    Private Sub CreateBOMParts_Sliders_Sash(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal oSegs() As CompSegment)

        Dim oCommon As VSACommon = oWindow.ParentCommon

        ' This list is shared by every part created below and is only ever appended to. Each
        ' CreatePartGeoBOM_CreatePart or CreatePartByLookup call therefore receives the
        ' instructions added for earlier segments as well as its own.
        Dim oInstructions As New MultilevelBomInstructionList

        'Species/Finish/Color Info
        Dim oExteriorInfo As CSSharedFunctions.MilenixSpeciesFinishColorInfo
        Dim oInteriorInfo As CSSharedFunctions.MilenixSpeciesFinishColorInfo
        Dim Interior_GlassStopSpecies As String
        Dim Exterior_GlassStopSpecies As String

        'Milenix Info
        Dim cExteriorMilenixColor As String
        Dim cExteriorMilenixColorAbbreviation As String
        Dim cExteriorMilenixColor_QA As String

        'PriceCode Info
        Dim cInteriorWoodPrice As String
        Dim cExteriorWoodPrice As String
        Dim cExteriorColorOptionPrice As String

        'Color Info
        Dim cInteriorColor As String
        Dim cExteriorColor As String

        'Finish Info
        Dim cInteriorFinish As String
        Dim cExteriorFinish As String

        'Other Part Info
        Dim mPartWidth As Single
        Dim cPartDescription As String
        Dim cPartCode As String
        Dim cPartCodeExtension As String
        Dim cPartType As String
        Dim cPartSpecies As String


        'Overlay Part String
        Dim cSeriesName As String
        Dim cSashMaterial As String
        Dim cPerformance As String
        Dim cHingeDirection As String
        Dim cReverseOperation As String
        Dim cSashBOMOverride As String
        Dim cWindowHardware As String
        Dim cSashPloughValue As String
        ' Computed once and passed unchanged to every weatherstrip lookup.
        Dim cSideLiteHandOption As String = CustomString("ReturnProductSequenceCodeSash", oWindow.ParentCommon, oWindow)

        Dim cProductFamily As String

        Dim isHeritageSeries As Boolean = oWindow.SeriesName.ToString = "Heritage Series"
        Dim isClassicSeries As Boolean = oWindow.SeriesName.ToString = "Classic Series"
        ' Of these series flags, only isUltraSeries drives a choice below. It swaps each cladding
        ' code from the B0 family to the matching BU code, e.g. B0022 to BU022.
        Dim isUltraSeries As Boolean = oWindow.SeriesName.ToString = "Ultra Series"
        ' Starts True and becomes False when the Reverse Operation answer is "No" or blank. It is
        ' therefore True only for some other answer, and every branch below reads it in that
        ' sense.
        Dim isNotReverseOperation As Boolean = True


        ' This is the Model back-end value, not oWindow.SeriesName. Only the value "Traditional"
        ' enables the sash hinging instruction.
        cSeriesName = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")  'THE SERIES
        cSashMaterial = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material", True, "")
        cPerformance = GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True, "")


        cHingeDirection = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")
        cReverseOperation = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Reverse Operation", True, "")

        If cReverseOperation = "No" Or cReverseOperation = "" Then
            ' VB's implicit conversion turns the string "False" into the Boolean False.
            isNotReverseOperation = "False"
        End If
        ' Compared with "Double Sliding Window" and "Triple Sliding Window" in the hinging
        ' override, in the Right sash's left stile code and in the reverse-operation cladding
        ' branch.
        cProductFamily = CustomString("ReturnWindowProductName", Nothing, oWindow)
        Dim i As Integer = 0
        Dim iFixedGlass As AWindow = Nothing


        ' For Traditional models a "Sash Hinging" instruction is always added. It stays empty
        ' unless the family and sash name match a case: e.g. a double slider's Left sash with
        ' isNotReverseOperation False gets "Operating - Primary Right". Triple sliders ignore the
        ' reverse-operation flag.
        If cSeriesName = "Traditional" Then
            cSashBOMOverride = ""
            Select Case cProductFamily
                Case "Double Sliding Window"
                    Select Case oAssembly.Name
                        Case "Sash - Left"
                            If isNotReverseOperation = False Then
                                cSashBOMOverride = "Operating - Primary Right"
                            Else
                                cSashBOMOverride = "Operating - Right"
                            End If
                        Case "Sash - Right"
                            If isNotReverseOperation = False Then
                                cSashBOMOverride = "Operating - Left"
                            Else
                                cSashBOMOverride = "Operating - Primary Left"
                            End If
                    End Select
                Case "Triple Sliding Window"
                    Select Case oAssembly.Name
                        Case "Sash - Left"
                            cSashBOMOverride = "Operating - Primary Right"
                        Case "Sash - Center"
                            cSashBOMOverride = "Stationary"
                        Case "Sash - Right"
                            cSashBOMOverride = "Operating - Primary Left"
                    End Select
            End Select
            AddNewAssembyInstruction(oAssembly, "Sash Hinging", cSashBOMOverride)
        End If

        ' Picks the glass sub-unit this sash frames by position: the first for Left, the second
        ' for Center, and for Right the one whose counter equals oWindow.glass.Count. With three
        ' glass units, Left takes item 1, Center item 2 and Right item 3.
        For Each iGlassSubUnit As AWindow In FindSubUnits(oWindow, "Glass")
            i += 1
            Select Case oAssembly.Name
                Case "Sash - Left"
                    If i = 1 Then
                        iFixedGlass = iGlassSubUnit
                        Exit For
                    End If
                Case "Sash - Right"
                    If i = oWindow.glass.Count Then
                        iFixedGlass = iGlassSubUnit
                        Exit For
                    End If
                Case "Sash - Center"
                    If i = 2 Then
                        iFixedGlass = iGlassSubUnit
                        Exit For
                    End If
            End Select
        Next

        ' Segments come from the selected glass unit's first glass element, so iFixedGlass must
        ' have been set by the loop above. These segments drive the part loop and are passed to
        ' every wood and cladding part.
        Dim iCompSegments() As CompSegment = CalcCompLengths(GetCompSegments(iFixedGlass.glass(0).GlassSegments, iFixedGlass.WindowType, iFixedGlass.Facing), Nothing)
        ' Runs before the reads below, which look up the species, color and finish instructions on
        ' this same assembly by key.
        AddSpeciesFinishAssemblyInstructions_WindowSash(iFixedGlass, oAssembly)


        'Interior Species 
        cInteriorColor = ""
        cExteriorColor = ""
        ' The glass-stop species read here become the wood parts' species instructions, and the
        ' interior one also goes into the wood part code.
        Interior_GlassStopSpecies = GetInstructionValues(oAssembly.Instructions.Item("Interior Species"))
        Exterior_GlassStopSpecies = GetInstructionValues(oAssembly.Instructions.Item("Exterior Species"))
        cExteriorColor = GetInstructionValues(oAssembly.Instructions.Item("Exterior Color"))
        ' The "Finish Type" value feeds only the cladding finish rule below, not the wood parts.
        cInteriorFinish = GetInstructionValues(oAssembly.Instructions.Item("Finish Type"))

        'Milenix Info
        oExteriorInfo = GetSpeciesFinishColorDescription(oWindow, "Sash", "Exterior", True)
        ' Exterior values supply the cladding color code, abbreviation and QA instructions. The
        ' interior ColorFinish replaces the blank cInteriorColor and becomes the wood parts'
        ' "Color".
        oInteriorInfo = GetSpeciesFinishColorDescription(oWindow, "Sash", "Interior", True)
        cExteriorMilenixColor = oExteriorInfo.ColorCode
        cExteriorMilenixColorAbbreviation = oExteriorInfo.ColorAbbreviation
        cExteriorMilenixColor_QA = oExteriorInfo.Color_QA

        cInteriorColor = oInteriorInfo.ColorFinish
        cExteriorFinish = oExteriorInfo.ColorFinish

        ' Heritage wood color joins both sides: e.g. interior "Natural" with exterior finish
        ' "Black" gives "Natural/Black".
        If oWindow.SeriesName = "Heritage Series" Then
            cInteriorColor = cInteriorColor & "/" & cExteriorFinish
        End If

        'CLADDING FINISH CHECK
        Dim cCladdingFinish = cExteriorColor
        ' cFinish starts as the interior finish and is later given as the cladding's "Finish
        ' Type". A Primed or Unfinished exterior color is checked first and forces "Primed".
        ' Otherwise a K-Kron2 exterior color, or a blank or Unfinished interior finish, gives "70%
        ' Fluoropolymer". Any other case keeps the interior finish, e.g. "Polyester".
        Dim cFinish = cInteriorFinish
        If cCladdingFinish.Contains(" K-Kron2") Then
            cCladdingFinish = cCladdingFinish.Replace(" K-Kron2", "")
        End If

        If cExteriorColor.Contains("Primed") Or cExteriorColor.Contains("Unfinished") Then
            cCladdingFinish = "Primed"
            cFinish = "Primed"
        ElseIf cExteriorColor.Contains("K-Kron2") Or cInteriorFinish = "" Or cInteriorFinish = "Unfinished" Then
            cFinish = "70% Fluoropolymer"
        End If

        'Get Window Hardware Questions 
        cWindowHardware = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Window Hardware", True, "")
        ' The Sash Plough answer is matched by substring. If it contains "No", or names the side
        ' opposite the stile, a 1393 stile becomes 1396.
        cSashPloughValue = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Sash Plough", True, "")


        'Empty Values
        cPartCodeExtension = ""
        ' Cleared before the loop. Each branch below reassigns the fields it uses, and fields not
        ' reassigned keep their value from the previous segment.
        cPartCode = ""
        cPartType = ""
        cPartDescription = ""
        mPartWidth = 0
        cPartSpecies = ""

        ' Handed to CreatePartGeoBOM_GetCompSettings and then to CreatePartGeoBOM_CreatePart for
        ' each part, and reused across all segments.
        Dim oSettingsCAD As CompSettings = Nothing

        'Rotate Comp Segments for alternate segments
        iCompSegments = RotateCompSegments(iCompSegments)

        'Create Parts Based On CompSegements
        For Each oSeg As CompSegment In iCompSegments
            ' The orientation name ("Head", "Sill", "LeftSide", "RightSide") selects part codes,
            ' offsets and cut adjustments. Any other name keeps the defaults set here, such as
            ' type "9998" and zero offsets and cuts.
            Dim OrientationText As String = oSeg.Orientation.ToString
            ' W, X, Y and Z are the four offsets passed, negated, to the wood part's comp
            ' settings. cutC, cutD, cutG and cutH are each offset plus 0.125 unless they are
            ' adjusted later.
            Dim W As Single = 0 'Top/out
            Dim X As Single = 0 'Left/in
            Dim Y As Single = 0 'Bottom/out
            Dim Z As Single = 0 'Right/in

            Dim cutC As Single = 0
            Dim cutD As Single = 0
            Dim cutG As Single = 0
            Dim cutH As Single = 0

            Dim BOMPartWidth_CadExt_Clad As Single = 0

            ' Rails and stiles both use 1.1444376 for W and Y, and it is also the rails' Part
            ' Width.
            Dim designExt_01875 As Single = 1.1444376
            Dim designExt_Clip_F14 As Single = 1.1444376
            Dim designExt_1125_F14 As Single = 1.1444376
            Const designExt_1125_F12 As Single = 1.046875
            Const designExt_1125_F16 As Single = 1.203125
            Const designExt_1125_F18 As Single = 1.359375
            ' BOMPartWidth stays 1.046875 for stiles. Only the rails of the Left and Right sashes
            ' raise it, to 1.203125 and 1.359375 respectively.
            Dim BOMPartWidth As Single = designExt_1125_F12
            Dim designExt_125area_F14 As Single = 1
            Dim BOMPartWidth_Clad As Single = designExt_01875

            'Get Cut Heights
            cPartType = "9998"
            Select Case oAssembly.Name
                Case "Sash - Left"
                    Select Case OrientationText
                        Case "Head"
                            cPartType = "1394"
                            BOMPartWidth = designExt_1125_F16
                        Case "Sill"
                            cPartType = "1394"
                            BOMPartWidth = designExt_1125_F16
                        Case "LeftSide"
                            cPartType = "1393"
                            ' Example: a plough answer of "Right" on the Left sash turns its left
                            ' stile from 1393 into 1396. The Right sash mirrors this with "Left".
                            If cSashPloughValue.Contains("No") Or cSashPloughValue.Contains("Right") Then
                                cPartType = "1396"
                            End If
                        Case "RightSide"
                            ' With the flag True this stile is 1305, and with it False it is 1391.
                            ' The Right sash's left stile reverses this pairing, and a triple
                            ' slider always gets 1391 there.
                            If isNotReverseOperation = True Then
                                cPartType = "1305"
                            Else
                                cPartType = "1391"
                            End If
                    End Select
                Case "Sash - Right"
                    Select Case OrientationText
                        Case "Head"
                            cPartType = "1394"
                            BOMPartWidth = designExt_1125_F18
                        Case "Sill"
                            cPartType = "1394"
                            BOMPartWidth = designExt_1125_F18
                        Case "LeftSide"
                            If isNotReverseOperation = True Or cProductFamily = "Triple Sliding Window" Then
                                cPartType = "1391"
                            Else
                                cPartType = "1305"
                            End If
                        Case "RightSide"
                            cPartType = "1393"
                            If cSashPloughValue.Contains("No") Or cSashPloughValue.Contains("Left") Then
                                cPartType = "1396"
                            End If
                    End Select
                ' The Center sash uses 1394 rails and 1305 on both stiles, whatever the
                ' reverse-operation flag or plough answer.
                Case "Sash - Center"
                    Select Case OrientationText
                        Case "Head"
                            cPartType = "1394"
                        Case "Sill"
                            cPartType = "1394"
                        Case "LeftSide"
                            cPartType = "1305"
                        Case "RightSide"
                            cPartType = "1305"
                    End Select
            End Select

            Select Case OrientationText
                Case "Head", "Sill"
                    cPartDescription = "Rail"
                    BOMPartWidth_Clad = designExt_01875
                    ' Center rails use 1 for X and Z, so cutD = cutH = 1.125. Other rails use
                    ' their BOMPartWidth, e.g. Left rails give cutD = 1.203125 + 0.125 = 1.328125.
                    ' W and Y are 1.1444376 on every rail, so cutC = cutG = 1.2694376.
                    If oAssembly.Name = "Sash - Center" Then
                        W = designExt_1125_F14
                        X = designExt_125area_F14
                        Y = designExt_Clip_F14
                        Z = designExt_125area_F14
                        cutC = W + 0.125
                        cutD = X + 0.125
                        cutG = Y + 0.125
                        cutH = Z + 0.125
                    Else
                        W = designExt_1125_F14
                        X = BOMPartWidth
                        Y = designExt_Clip_F14
                        Z = BOMPartWidth
                        cutC = W + 0.125
                        cutD = X + 0.125
                        cutG = Y + 0.125
                        cutH = Z + 0.125
                    End If

                Case "LeftSide", "RightSide"
                    cPartDescription = "Stile"
                    ' Stiles report Part Width 1.046875 and get cutD = cutH = 1.046875 + 0.125 =
                    ' 1.171875.
                    BOMPartWidth_Clad = BOMPartWidth
                    W = designExt_1125_F14
                    X = BOMPartWidth
                    Y = designExt_Clip_F14
                    Z = BOMPartWidth
                    cutC = W + 0.125
                    cutD = X + 0.125
                    cutG = Y + 0.125
                    cutH = Z + 0.125
            End Select

            'Create Part Code
            cPartCode = BOM_CreatePartDescription(cPartDescription, Interior_GlassStopSpecies, "", OrientationText, True)
            ' Part Width is the clad width (1.1444376) for rails and BOMPartWidth for stiles.
            oInstructions.Add(New MultilevelBomInstruction("Part Width", BOMPartWidth_Clad))
            oInstructions.Add(New MultilevelBomInstruction("Interior Species", Interior_GlassStopSpecies))
            oInstructions.Add(New MultilevelBomInstruction("Exterior Species", Exterior_GlassStopSpecies))
            oInstructions.Add(New MultilevelBomInstruction("Color", cInteriorColor))

            ' The Left sash's left stile and the Right sash's right stile lose 1/4 + 1/64 =
            ' 0.265625 from cutC and cutG. For example, 1.2694376 becomes 1.0038126.
            If (oAssembly.Name = "Sash - Left" And OrientationText = "LeftSide") Or (oAssembly.Name = "Sash - Right" And OrientationText = "RightSide") Then
                cutG = cutG - (1 / 4 + 1 / 64)
                cutC = cutC - (1 / 4 + 1 / 64)
            End If
            ' Rails pass "HD" and "SL" into the settings, while stiles pass "SD" in both
            ' positions. The wood offsets are passed negated.
            If OrientationText = "Head" Or OrientationText = "Sill" Then
                CreatePartGeoBOM_GetCompSettings(-W, -X, -Y, -Z, cutC, cutD, cutG, cutH, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oSettingsCAD)
            Else
                CreatePartGeoBOM_GetCompSettings(-W, -X, -Y, -Z, cutC, cutD, cutG, cutH, "", "", "", "SD", "", "", "", "", "", "", "SD", "", "", "", oSettingsCAD)
            End If
            ' The wood part is created before the cladding because the cladding reuses the same
            ' cut variables. It overwrites only the pair its case sets: cutD/cutH on rails and
            ' cutC/cutG on stiles.
            CreatePartGeoBOM_CreatePart(cPartCode, cPartType, "Wood Part", cPartDescription, 0, oSettingsCAD, oWindow, oAssembly, iCompSegments, oSeg, oInstructions)


            'CREATE AND ADD CLADDING
            If cSashMaterial = "Clad" Then
                cPartDescription = "Sash Cladding"
                cPartSpecies = "Aluminum Extrusion"

                ' Stiles coded B0026 use 1.2425025, and all other flag-dependent stile cases use
                ' 1.2305025.
                If isNotReverseOperation = True Then
                    If oAssembly.Name = "Sash - Left" Then
                        Select Case OrientationText
                            Case "Head"
                                cPartType = "B0022"
                                If isUltraSeries = True Then
                                    cPartType = "BU022"
                                End If
                                cutD = 1.446
                                cutH = 1.446
                            Case "Sill"
                                cPartType = "B0022"
                                If isUltraSeries = True Then
                                    cPartType = "BU022"
                                End If
                                cutD = 1.4215
                                cutH = 1.4215
                            Case "LeftSide"
                                cPartType = "B0024"
                                If isUltraSeries = True Then
                                    cPartType = "BU024"
                                End If
                                cutC = 1.2305025
                                cutG = 1.2305025
                            Case "RightSide"
                                cPartType = "B0026"
                                If isUltraSeries = True Then
                                    cPartType = "BU026"
                                End If
                                cutC = 1.2425025
                                cutG = 1.2425025
                        End Select
                    ElseIf oAssembly.Name = "Sash - Right" Then
                        Select Case OrientationText
                            Case "Head"
                                cPartType = "B0022"
                                If isUltraSeries = True Then
                                    cPartType = "BU022"
                                End If
                                cutD = 0.8795
                                cutH = 0.8795
                            Case "Sill"
                                cPartType = "B0022"
                                If isUltraSeries = True Then
                                    cPartType = "BU022"
                                End If
                                cutD = 0.8815
                                cutH = 0.8815
                            Case "LeftSide"
                                cPartType = "B0024"
                                If isUltraSeries = True Then
                                    cPartType = "BU024"
                                End If
                                cutC = 1.2305025
                                cutG = 1.2305025
                            Case "RightSide"
                                cPartType = "B0028"
                                If isUltraSeries = True Then
                                    cPartType = "BU028"
                                End If
                                cutC = 1.2305025
                                cutG = 1.2305025
                        End Select
                    End If
                Else
                    If oAssembly.Name = "Sash - Left" Then
                        Select Case OrientationText
                            Case "Head"
                                cPartType = "B0022"
                                If isUltraSeries = True Then
                                    cPartType = "BU022"
                                End If
                                cutD = 0.8795
                                cutH = 0.8795
                            Case "Sill"
                                cPartType = "B0022"
                                If isUltraSeries = True Then
                                    cPartType = "BU022"
                                End If
                                cutD = 0.8815
                                cutH = 0.8815
                            Case "LeftSide"
                                cPartType = "B0024"
                                If isUltraSeries = True Then
                                    cPartType = "BU024"
                                End If
                                cutC = 1.2305025
                                cutG = 1.2305025
                            Case "RightSide"
                                cPartType = "B0028"
                                If isUltraSeries = True Then
                                    cPartType = "BU028"
                                End If
                                cutC = 1.2305025
                                cutG = 1.2305025
                        End Select
                    ElseIf cProductFamily = "Triple Sliding Window" And oAssembly.Name = "Sash - Right" Then
                        Select Case OrientationText
                            Case "Head"
                                cPartType = "B0022"
                                If isUltraSeries = True Then
                                    cPartType = "BU022"
                                End If
                                cutD = 0.8795
                                cutH = 0.8795
                            Case "Sill"
                                cPartType = "B0022"
                                If isUltraSeries = True Then
                                    cPartType = "BU022"
                                End If
                                cutD = 0.8815
                                cutH = 0.8815
                            Case "LeftSide"
                                cPartType = "B0028"
                                If isUltraSeries = True Then
                                    cPartType = "BU028"
                                End If
                                cutC = 1.2305025
                                cutG = 1.2305025
                            Case "RightSide"
                                cPartType = "B0024"
                                If isUltraSeries = True Then
                                    cPartType = "BU024"
                                End If
                                cutC = 1.2305025
                                cutG = 1.2305025
                        End Select
                    ElseIf oAssembly.Name = "Sash - Right" Then
                        Select Case OrientationText
                            Case "Head"
                                cPartType = "B0022"
                                If isUltraSeries = True Then
                                    cPartType = "BU022"
                                End If
                                cutD = 1.446
                                cutH = 1.446
                            Case "Sill"
                                cPartType = "B0022"
                                If isUltraSeries = True Then
                                    cPartType = "BU022"
                                End If
                                cutD = 1.4215
                                cutH = 1.4215
                            Case "RightSide"
                                cPartType = "B0024"
                                If isUltraSeries = True Then
                                    cPartType = "BU024"
                                End If
                                cutC = 1.2305025
                                cutG = 1.2305025
                            Case "LeftSide"
                                cPartType = "B0026"
                                If isUltraSeries = True Then
                                    cPartType = "BU026"
                                End If
                                cutC = 1.2425025
                                cutG = 1.2425025
                        End Select
                    End If
                End If

                ' The Center sash is set here, after the flag branches, none of which name it. Its
                ' rails use 1.321, and both stiles are B0026 with 1.2425.
                If oAssembly.Name = "Sash - Center" Then
                    Select Case OrientationText
                        Case "Head"
                            cPartType = "B0022"
                            If isUltraSeries = True Then
                                cPartType = "BU022"
                            End If
                            cutD = 1.321
                            cutH = 1.321
                        Case "Sill"
                            cPartType = "B0022"
                            If isUltraSeries = True Then
                                cPartType = "BU022"
                            End If
                            cutD = 1.321
                            cutH = 1.321
                        Case "LeftSide"
                            cPartType = "B0026"
                            If isUltraSeries = True Then
                                cPartType = "BU026"
                            End If
                            cutC = 1.2425
                            cutG = 1.2425
                        Case "RightSide"
                            cPartType = "B0026"
                            If isUltraSeries = True Then
                                cPartType = "BU026"
                            End If
                            cutC = 1.2425
                            cutG = 1.2425
                    End Select
                End If

                Dim cSlidingSashFinish As String = cFinish
                ' Baked Enamel replaces Polyester only for B0 codes with a Hartford Green exterior
                ' color, which is compared in upper case. Ultra BU parts therefore keep Polyester.
                If cPartType.StartsWith("B0") = True And cFinish = "Polyester" And cExteriorColor.ToUpper = "HARTFORD GREEN" Then
                    cSlidingSashFinish = "Baked Enamel"
                End If

                ' The cladding part code uses the exterior color instead of the interior species.
                cPartCode = BOM_CreatePartDescription("Cladding", "", cExteriorColor, OrientationText, False)
                oInstructions.Add(New MultilevelBomInstruction("Color", cExteriorColor))
                oInstructions.Add(New MultilevelBomInstruction("Finish Type", cSlidingSashFinish))
                oInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", cExteriorMilenixColor))
                oInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", cExteriorMilenixColorAbbreviation))
                oInstructions.Add(New MultilevelBomInstruction("Color_QA", cExteriorMilenixColor_QA))

                ' Cladding passes zero offsets, so its geometry comes only from the cut values set
                ' above.
                CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, cutC, cutD, cutG, cutH, "", "", "", "SD", "", "", "", "", "", "", "SD", "", "", "", oSettingsCAD)
                CreatePartGeoBOM_CreatePart(cPartCode, cPartType, cPartSpecies, cPartDescription, 0, oSettingsCAD, oWindow, oAssembly, iCompSegments, oSeg, oInstructions)
            End If

            ' Weatherstrip B5046 is cut to glass height plus 2 1/32 (2.03125) or plus 2 17/32
            ' (2.53125), e.g. 40 gives 42.03125 or 42.53125. With the flag True, the Left sash
            ' gets both stiles (left +2.53125, right +2.03125) and the Right sash only its left
            ' stile (+2.03125). With the flag False, the Left sash gets only its left stile
            ' (+2.03125) and the Right sash both (left +2.53125, right +2.03125). The Center sash
            ' never gets weatherstrip.
            If isNotReverseOperation = True Then
                If oAssembly.Name = "Sash - Left" AndAlso (OrientationText = "LeftSide" Or OrientationText = "RightSide") Then
                    cPartDescription = "Wstp Bulb Alroc BK DH"
                    cPartType = "B5046"
                    If OrientationText = "RightSide" Then
                        mPartWidth = iFixedGlass.Height + (2 + 1 / 32)
                    Else
                        mPartWidth = iFixedGlass.Height + (2 + 17 / 32)
                    End If

                    cPartCode = BOM_CreatePartDescription(cPartDescription, "", "", OrientationText, False)
                    ' A Cut Length instruction is appended for each weatherstrip, so the shared
                    ' list ends up holding one such entry per weatherstrip already made.
                    oInstructions.Add(New MultilevelBomInstruction("Cut Length", mPartWidth))
                    CreatePartByLookup(oAssembly, "Weatherstrip", cPartType, "5002220", cPartCode, 1, "", cPartDescription, cSideLiteHandOption, oInstructions, Nothing)
                End If

                If oAssembly.Name = "Sash - Right" Then
                    If OrientationText = "LeftSide" Then
                        cPartDescription = "Wstp Bulb Alroc BK DH"
                        cPartType = "B5046"
                        mPartWidth = iFixedGlass.Height + (2 + 1 / 32)
                        cPartCode = BOM_CreatePartDescription(cPartDescription, "", "", OrientationText, False)
                        oInstructions.Add(New MultilevelBomInstruction("Cut Length", mPartWidth))
                        CreatePartByLookup(oAssembly, "Weatherstrip", cPartType, "5002220", cPartCode, 1, "", cPartDescription, cSideLiteHandOption, oInstructions, Nothing)
                    End If
                End If
            Else
                If oAssembly.Name = "Sash - Left" Then
                    If OrientationText = "LeftSide" Then
                        cPartDescription = "Wstp Bulb Alroc BK DH"
                        cPartType = "B5046"
                        mPartWidth = iFixedGlass.Height + (2 + 1 / 32)
                        cPartCode = BOM_CreatePartDescription(cPartDescription, "", "", OrientationText, False)
                        oInstructions.Add(New MultilevelBomInstruction("Cut Length", mPartWidth))
                        CreatePartByLookup(oAssembly, "Weatherstrip", cPartType, "5002220", cPartCode, 1, "", cPartDescription, cSideLiteHandOption, oInstructions, Nothing)
                    End If
                End If

                If oAssembly.Name = "Sash - Right" Then
                    If OrientationText = "LeftSide" Or OrientationText = "RightSide" Then
                        cPartDescription = "Wstp Bulb Alroc BK DH"
                        cPartType = "B5046"
                        If OrientationText = "RightSide" Then
                            mPartWidth = iFixedGlass.Height + (2 + 1 / 32)
                        Else
                            mPartWidth = iFixedGlass.Height + (2 + 17 / 32)
                        End If
                        cPartCode = BOM_CreatePartDescription(cPartDescription, "", "", OrientationText, False)
                        oInstructions.Add(New MultilevelBomInstruction("Cut Length", mPartWidth))
                        CreatePartByLookup(oAssembly, "Weatherstrip", cPartType, "5002220", cPartCode, 1, "", cPartDescription, cSideLiteHandOption, oInstructions, Nothing)
                    End If
                End If
            End If

        Next


        ' Sorts once, after every segment's parts have been added.
        oAssembly.Parts.Sort()


    End Sub

#End Region

#End Region
End Class
