' Builds one mull-post sub-assembly for each mull and attaches it to the frame assembly. Each
' sub-assembly gets mull instructions, and a part is added only for a "Standard Mull" whose
' outside frames touch. For each mull, the last right-hand window that belongs to the same frame
' supplies the species, finish, colour and model answers and the comp segments. For every LeftSide
' comp segment, the series, exterior finish and model pick a part profile, a length and offsets.
' These values go into a CompSettings object, which is handed to CreatePartGeoBOM_CreatePart
' together with the mull's instruction list. Outside Heritage Series, a second aluminium cover
' part follows each wood post.
Imports WeltaRia
Imports System.Reflection
Imports TormeVex
Imports TormeVex.Enumerations
Partial Public Class BillOfMaterials_Frame_Sash
    Inherits WeltaRia.VSAPKLibrary


    ''' <summary>
    ''' Walks oMullList in order and adds one sub-assembly per mull to oFrameAssembly.
    ''' oWindowsInSameFrame limits which of a mull's right windows may drive its parts. Most locals
    ''' are declared once here and reassigned for each mull or segment, so any value that is not
    ''' reset below carries over from the previous iteration.
    ''' </summary>
    Private Sub WoodAllocateMullPostParts(ByVal oFrameAssembly As TormeVex.MultilevelBom, ByVal oMullList As WeltaRia.MullList, ByVal oWindowsInSameFrame As WindowList)
        Dim bOutsideFramesTouch As Boolean, bIsFieldService As Boolean
        Dim bIsClassicSeries As Boolean, bIsUltraSeries As Boolean, bIsHeritageSeries As Boolean
        Dim oCompSettings As New CompSettings
        Dim oInstructions As TormeVex.MultilevelBomInstructionList
        Dim oPart As TormeVex.MultilevelBomPart
        Dim oMullPart As TormeVex.MultilevelBom
        Dim oCompSegs() As CompSegment
        Dim oSpeciesFinishColorExterior As CSSharedFunctions.MilenixSpeciesFinishColorInfo
        Dim oSpeciesFinishColorInterior As CSSharedFunctions.MilenixSpeciesFinishColorInfo
        Dim oWindow As WeltaRia.AWindow
        Dim nProfileRadialHeight As Single, sInteriorFinish As String, sLocateFrameRetainingPartNumber As String, sSpecies As String, sInteriorSpecies As String, sExteriorSpecies As String
        Dim sExteriorColor As String, sExteriorFinish As String, sHingeStiles As String, sPart As String, sQuantityPerAssembly As String
        Dim sMullSize As String, sMullOrientation As String, sMullOrientationIndicator As String, sMullOption As String, sMullType As String
        Dim sCUDirection As String, sCrankOutOperator As String, sOutsideMullPartNumber As String, sConfiguration As String, sExteriorColorCode As String
        Dim sExteriorColorAbbreviation As String, sExteriorColor_QA As String, sCustomExteriorColor As String, sChangeSpecies As String
        Dim sReplacementProduct As String, sMiscFinish As String
        Dim oWindowStiledOn As WeltaRia.AWindow
        Dim nPartOfAssemblyLoop As Integer
        Dim oCompSeg As CompSegment
        Dim dOffsetHeight As Double, dOffsetLeftWidth As Double, dOffsetRightWidth As Double, dChannelDepth As Double, dMullLength As Double, dMullWidth As Double
        Dim sPartIndicator As String, sFinishType As String, sOrientation As String

        For Each oMull As WeltaRia.Mull In oMullList

            ' Keeps the trimmed text before the first colon of the visual indicator; for "A: B"
            ' this gives "A". With no colon, the whole trimmed value is kept.
            sMullOrientationIndicator = Trim(Split(oMull.VisualIndicator, ":")(0))
            ' The indicator becomes part of the sub-assembly name, so mulls with the same
            ' indicator produce assemblies with the same name.
            oMullPart = New TormeVex.MultilevelBom("Mull Post  " & sMullOrientationIndicator, 1)

            Me.AddNewAssembyInstruction(oMullPart, "Mull Orientation Indicator", sMullOrientationIndicator)

            sMullType = oMull.MullType.ToString
            ' Reset to empty for each mull so that a mull with no current answer does not inherit
            ' the previous mull's size.
            sMullSize = ""
            If Not oMull.CurrentAnswer Is Nothing Then
                sMullSize = oMull.CurrentAnswer.BackendName
            End If
            ' Reset in the same way, so a mull with no selected option gets an empty connection
            ' type rather than the previous mull's option.
            sMullOption = ""
            If Not oMull.SelectedMullOption Is Nothing Then
                sMullOption = oMull.SelectedMullOption.BackendName
            End If

            'Add Mull BOM parts to the unit assembly
            oFrameAssembly.Add(oMullPart)

            'Instructions
            If oMullPart.Instructions.Item("Mull Type") Is Nothing Then
                ' Adds the instruction when it is absent; otherwise the new type is merged in. For
                ' an existing "A" and a new "B", the merge gives "A/B".
                Me.AddNewAssembyInstruction(oMullPart, "Mull Type", oMull.MullType.ToString)
            Else
                ' The check is a substring test, so a type already contained in the stored text,
                ' even inside a longer name, is not appended again.
                If Not oMullPart.Instructions.Item("Mull Type").Value.Contains(oMull.MullType.ToString) Then
                    oMullPart.Instructions.Item("Mull Type").Value += "/" & oMull.MullType.ToString
                End If
            End If

            ' The same add-or-merge rule applies here. String.Contains("") is True, so an empty
            ' option is never appended in the merge branch.
            If oMullPart.Instructions.Item("Mull Connection Type") Is Nothing Then
                Me.AddNewAssembyInstruction(oMullPart, "Mull Connection Type", sMullOption)
            Else
                If Not oMullPart.Instructions.Item("Mull Connection Type").Value.Contains(sMullOption) Then
                    oMullPart.Instructions.Item("Mull Connection Type").Value += "/" & sMullOption
                End If
            End If

            ' Cleared before the search so a window from the previous mull can never be used for
            ' this one.
            oWindowStiledOn = Nothing

            ' Every right window is checked, and each match overwrites the previous one, so the
            ' last qualifying window in RightWindows is chosen.
            For Each oWindow In oMull.RightWindows
                If oWindowsInSameFrame.Contains(oWindow) Then
                    oWindowStiledOn = oWindow
                End If
            Next
            ' The sub-assembly and its instructions were already added to the frame, so a mull
            ' with no right window in this frame still appears there, but without species
            ' instructions or parts.
            If oWindowStiledOn Is Nothing Then Continue For

            'Call Species
            AddSpeciesFinishAssemblyInstructions_Frames_All(oWindowStiledOn, oMullPart)

            'Get comp segs 
            oCompSegs = CSSharedFunctions.GetConfigurationsCompSegs_ADPTempWorkaround(New WeltaRia.WindowList(New WeltaRia.AWindow() {oWindowStiledOn}))
            ' The comp segments come from a one-window list holding only the chosen window and are
            ' rotated before the Nothing check below.
            oCompSegs = CSSharedFunctions.RotateCompSegments(oCompSegs)

            If Not oCompSegs Is Nothing Then 'Verify there are comp segs to build off of

                'Check for outside frames touching
                bOutsideFramesTouch = False
                ' Unit Type is used by default; for field-service units the Replacement Item
                ' answer is read instead. "Complete Unit" or "Frame Only" sets the flag.
                sReplacementProduct = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindowStiledOn, "Unit", "Unit Type")
                If CSSharedFunctions.CC_IsFieldService(oWindowStiledOn) = True Then
                    sReplacementProduct = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindowStiledOn, "Unit", "Replacement Item")
                End If
                If sReplacementProduct = "Complete Unit" Or sReplacementProduct = "Frame Only" Then
                    bOutsideFramesTouch = True
                End If

                oInstructions = New TormeVex.MultilevelBomInstructionList()
                ' The series flags are exact string comparisons, so a series name that matches
                ' none of the three leaves all of them False.
                bIsHeritageSeries = (oWindowStiledOn.SeriesName.ToString = "Heritage Series")
                bIsClassicSeries = (oWindowStiledOn.SeriesName.ToString = "Classic Series")
                bIsUltraSeries = (oWindowStiledOn.SeriesName.ToString = "Ultra Series")
                ' The model answer is only tested by substring further down, to pick the Ultra
                ' Series profile.
                sCUDirection = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindowStiledOn, "Unit", "Model")
                sConfiguration = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindowStiledOn, "Unit", "Clad Profile")
                sSpecies = ""
                nProfileRadialHeight = 0
                sExteriorColorCode = ""
                sExteriorColorAbbreviation = ""
                sMiscFinish = ""
                ' The flag tested by the Standard Mull branch comes from this call on the parent
                ' windowset, and it replaces the value derived from the replacement product above.
                bOutsideFramesTouch = CSSharedFunctions.BB_DoOutsideFramesTouch(oWindowStiledOn.ParentWindowset)
                sExteriorFinish = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindowStiledOn, "Frame", "Exterior", True).Finish
                sExteriorColor = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindowStiledOn, "Frame", "Exterior", True).Color
                sInteriorFinish = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindowStiledOn, "Frame", "Interior", True).Finish
                ' These species values are read from instructions already present on the frame
                ' assembly, not from the window's answers.
                sInteriorSpecies = GetInstructionValues(oFrameAssembly.Instructions.Item("Interior Species"))
                sExteriorSpecies = GetInstructionValues(oFrameAssembly.Instructions.Item("Exterior Species"))

                sHingeStiles = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindowStiledOn, "Unit", "Hinging")
                sLocateFrameRetainingPartNumber = sExteriorFinish
                ' The full exterior descriptor supplies the colour code, abbreviation and QA
                ' colour written into the cover part instructions.
                oSpeciesFinishColorExterior = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindowStiledOn, "Frame", "Exterior", True)
                oSpeciesFinishColorInterior = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindowStiledOn, "Frame", "Interior", True)
                sExteriorColorCode = oSpeciesFinishColorExterior.ColorCode
                sExteriorColorAbbreviation = oSpeciesFinishColorExterior.ColorAbbreviation
                sExteriorColor_QA = oSpeciesFinishColorExterior.Color_QA
                sCustomExteriorColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindowStiledOn, "Species-Finish-Color", "Custom Exterior Color")
                sChangeSpecies = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindowStiledOn, "Species-Finish-Color", "Change Species")
                sCrankOutOperator = ""
                ' A new CompSettings is made for each mull and then filled again before every part
                ' created for that mull.
                oCompSettings = New CompSettings
                ' Parts are created only for a "Standard Mull" whose outside frames touch; every
                ' other mull keeps only its instructions.
                If sMullOption = "Standard Mull" Then
                    If bOutsideFramesTouch Then
                        ' Every comp segment is visited, but only LeftSide segments create parts:
                        ' one wood post each, plus one cover outside Heritage Series.
                        For nPartOfAssemblyLoop = 0 To oCompSegs.Length - 1
                            oCompSeg = oCompSegs(nPartOfAssemblyLoop)
                            sOrientation = oCompSeg.Orientation.ToString
                            ' Offsets, length and sMiscFinish are reset for each segment because
                            ' the cover step below changes them. Without the reset, the next
                            ' segment's wood post would inherit the cover's values.
                            dOffsetHeight = 0
                            dOffsetLeftWidth = 0
                            dOffsetRightWidth = 0
                            dChannelDepth = 0
                            dMullLength = 0
                            dMullWidth = 0
                            sMiscFinish = "Mull Post"

                            If sOrientation = "LeftSide" Then
                                ' This branch is tested first, so a Pine exterior finish takes it
                                ' whatever the series, including Heritage and Ultra windows.
                                If bIsClassicSeries Or sExteriorFinish = "Pine" Then 'Pine 2034
                                    sPartIndicator = "2034"
                                    dMullLength = 2.125
                                    If bOutsideFramesTouch Then
                                        ' This code runs only when bOutsideFramesTouch is True, so
                                        ' the profile always ends as 2032 here.
                                        sPartIndicator = "2032"
                                    End If
                                    ' 2.125/2 − 2.8928125/2 = −0.38390625, and each width offset
                                    ' is −0.4117 + 0.39195 = −0.01975.
                                    dOffsetHeight = 2.125 / 2 - 2.8928125 / 2
                                    dOffsetLeftWidth = -0.8234 / 2 + 0.7839 / 2
                                    dOffsetRightWidth = -0.8234 / 2 + 0.7839 / 2
                                    sSpecies = "Pine"
                                ElseIf bIsHeritageSeries Then
                                    '3620 changing 4554 to 4749
                                    sPartIndicator = "4749"
                                    dMullLength = 2.125
                                    If bOutsideFramesTouch Then
                                        '3620 changing 4554 to 4749
                                        sPartIndicator = "4749"
                                    End If
                                    ' 1.0625 − 1.4009 = −0.3384, and each width offset is 0.42165
                                    ' − 0.3846 = 0.03705. sSpecies keeps the value it was reset to
                                    ' for this mull.
                                    dOffsetHeight = 2.125 / 2 - 2.8018 / 2
                                    dOffsetLeftWidth = 0.8433 / 2 - 0.7692 / 2
                                    dOffsetRightWidth = 0.8433 / 2 - 0.7692 / 2
                                ElseIf bIsUltraSeries Then
                                    ' The Contains checks run in order, so a model naming "EP Push
                                    ' Out" gets 2298 even if it also contains another phrase. Both
                                    ' EP models get 2298 at 2.875 with zero offsets.
                                    If sCUDirection.Contains("EP Push Out") Then
                                        sPartIndicator = "2298"
                                        dMullLength = 2.875
                                        dOffsetHeight = 0.84375 / 2 - 0.84375 / 2
                                        dOffsetLeftWidth = 0.84375 / 2 - 0.84375 / 2
                                        dOffsetRightWidth = 0.84375 / 2 - 0.84375 / 2
                                    ElseIf sCUDirection.Contains("EP Crank Out") Then
                                        sPartIndicator = "2298"
                                        dMullLength = 2.875
                                        dOffsetHeight = 0.84375 / 2 - 0.84375 / 2
                                        dOffsetLeftWidth = 0.84375 / 2 - 0.84375 / 2
                                        dOffsetRightWidth = 0.84375 / 2 - 0.84375 / 2
                                    ElseIf sCUDirection.Contains("XL Crank Out") Then
                                        sPartIndicator = "2107"
                                        dMullLength = 3.25
                                        dOffsetHeight = 0.84375 / 2 - 0.84375 / 2
                                        dOffsetLeftWidth = 0.84375 / 2 - 0.84375 / 2
                                        dOffsetRightWidth = 0.84375 / 2 - 0.84375 / 2
                                    Else
                                        ' This is the default Ultra profile at 2.25. A
                                        ' SingleCasementByPass shape switches it to 2298 with zero
                                        ' offsets, but the length stays at 2.25.
                                        sPartIndicator = "2093"
                                        dMullLength = 2.25
                                        If oWindowStiledOn.Shape <> WindowTypes.SingleCasementByPass Then
                                            ' 0.84375/2 − 1.125/2 = 0.421875 − 0.5625 = −0.140625,
                                            ' applied to the height and both widths.
                                            dOffsetHeight = 0.84375 / 2 - 1.125 / 2 'ZALDETIA 2093 - .84375" + .265625" (1/4" chamfer each side) = 1.125"
                                            dOffsetLeftWidth = 0.84375 / 2 - 1.125 / 2
                                            dOffsetRightWidth = 0.84375 / 2 - 1.125 / 2
                                        Else
                                            sPartIndicator = "2298"
                                            dOffsetHeight = 0.84375 / 2 - 0.84375 / 2
                                            dOffsetLeftWidth = 0.84375 / 2 - 0.84375 / 2
                                            dOffsetRightWidth = 0.84375 / 2 - 0.84375 / 2
                                        End If

                                    End If
                                    ' Ultra posts are set to Pine unless Change Species is exactly
                                    ' "Visible and Non Visible"; in that case sSpecies keeps its
                                    ' earlier value.
                                    If sChangeSpecies <> "Visible and Non Visible" Then
                                        sSpecies = "Pine"
                                    End If

                                End If
                                ' oInstructions is created once per mull, so every part of this
                                ' mull, across all segments and covers, is built with this same
                                ' list. What a repeated name does is decided by
                                ' AddNewAssembyInstruction.
                                AddNewAssembyInstruction(oInstructions, "Mull Width Option", sMullSize)
                                AddNewAssembyInstruction(oInstructions, "Part Profile", sPartIndicator)
                                AddNewAssembyInstruction(oInstructions, "Species", sSpecies)
                                AddNewAssembyInstruction(oInstructions, "Orientation", oMull.MullOrientation.ToString)
                                AddNewAssembyInstruction(oInstructions, "Parts for Mull", oMull.VisualIndicator)
                                AddNewAssembyInstruction(oInstructions, "Quantity", 1)

                                ' The description is built from "Mull Post" and the chosen
                                ' species.
                                sPart = CSSharedFunctions.BOM_CreatePartDescription(sMiscFinish, sSpecies)
                                ' The length, height offset, half the length and the left width
                                ' offset are passed in as the second, fifth, sixth and seventh
                                ' arguments. For a Classic post these are 2.125, −0.38390625,
                                ' 1.0625 and −0.01975.
                                Call CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0, dMullLength, 0, 0, dOffsetHeight, dMullLength / 2, dOffsetLeftWidth, 0, "", "", "", "HD", "HD", "HD", "HD", "HD", , , "SL", , , , oCompSettings)
                                ' Creates the wood part under oMullPart for this comp segment,
                                ' using the settings just filled and the shared instruction list.
                                Call CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPart, sPartIndicator, TormeVex.Enumerations.BOMPartType.WoodPart, sMiscFinish, 0.0, oCompSettings, oWindowStiledOn, oMullPart, oCompSegs, oCompSeg, oInstructions)

                                ' Heritage Series mulls get only the wood post, with no cover
                                ' part.
                                If Not bIsHeritageSeries Then
                                    '3370/ 3380 - Add mull post cover
                                    sMiscFinish = "Mull Post Cover"

                                    ' An Ultra window with a Pine finish took the Pine branch
                                    ' above but still gets the BU109 cover here.
                                    If bIsUltraSeries Then
                                        sPartIndicator = "BU109"
                                        dMullLength = 1.5625
                                        If oMull.MullOrientation.ToString = "Vertical" Then
                                            '3891-3878 adjusting the offset heights
                                            dOffsetHeight = -1.5625 / 2 + 2.51125 / 2
                                            dOffsetLeftWidth = 0.4825 / 2 - 0.9375 / 2
                                            dOffsetRightWidth = dOffsetLeftWidth
                                        Else
                                            dOffsetHeight = -1.5625 / 2 + 2.51125 / 2
                                            dOffsetLeftWidth = 0.4825 / 2 - 0.9375 / 2
                                            dOffsetRightWidth = dOffsetLeftWidth
                                        End If

                                        ' The cover description is built from the exterior colour
                                        ' with no species.
                                        sPart = CSSharedFunctions.BOM_CreatePartDescription(sMiscFinish, , sExteriorColor)
                                        AddNewAssembyInstruction(oInstructions, "Mull Width Option", sMullSize)
                                        AddNewAssembyInstruction(oInstructions, "Part Orientation", oMull.MullOrientation.ToString)
                                        AddNewAssembyInstruction(oInstructions, "Part Profile", sPartIndicator)
                                        AddNewAssembyInstruction(oInstructions, "Color Orientation", "Exterior")
                                        AddNewAssembyInstruction(oInstructions, "Color", sExteriorColor)
                                        AddNewAssembyInstruction(oInstructions, "Finish Type", sExteriorFinish)
                                        AddNewAssembyInstruction(oInstructions, "Milenix Color Code", sExteriorColorCode)
                                        AddNewAssembyInstruction(oInstructions, "Color Abbreviation", sExteriorColorAbbreviation)
                                        AddNewAssembyInstruction(oInstructions, "Color_QA", sExteriorColor_QA)
                                        AddNewAssembyInstruction(oInstructions, "Parts for Mull", oMull.VisualIndicator)
                                        AddNewAssembyInstruction(oInstructions, "Quantity", 1)

                                        AddNewAssembyInstruction(oInstructions, "Wood/Extrusion Length Rounding Group", 0) 'No need to round for mull posts
                                        Call CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0, dMullLength, 0, 0, dOffsetHeight, dMullLength / 2, dOffsetLeftWidth, 0, "", "", "", "HD", "HD", "HD", "HD", "HD", , , "SL", , , , oCompSettings)
                                        ' Only when creation succeeds does the code take the last
                                        ' entry of oMullPart.Parts as the new cover. It then
                                        ' changes that part's Part Orientation from the mull
                                        ' orientation to "Side".
                                        If CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPart, sPartIndicator, TormeVex.Enumerations.BOMPartType.AluminumExtrusion, sMiscFinish, 0.0, oCompSettings, oWindowStiledOn, oMullPart, oCompSegs, oCompSeg, oInstructions) Then
                                            If Not oMullPart.Parts(oMullPart.Parts.Count - 1).Instructions("Part Orientation") Is Nothing Then
                                                oMullPart.Parts(oMullPart.Parts.Count - 1).Instructions("Part Orientation").Value = "Side"
                                            End If
                                        End If
                                    ElseIf bIsClassicSeries Then '2442 - I realized that this part number is only in other ZALDETIA open series though

                                        ' B0018 is used whether or not the outside frames touch.
                                        sPartIndicator = "B0018"
                                        If bOutsideFramesTouch Then
                                            sPartIndicator = "B0018"
                                        End If
                                        dMullLength = 2.129 'They don't give me a jambs center length - they give me the length of the flat part that would be off of the mullpost which is ultimately equal to 2.129x1.0608
                                        sCustomExteriorColor = sExteriorFinish
                                        ' For B0018 the prefix test always passes, so only a
                                        ' Polyester finish with Hartford Green in any letter case
                                        ' switches the finish type to "Baked Enamel".
                                        If sPartIndicator.StartsWith("B0") And sExteriorFinish = "Polyester" And sExteriorColor.ToUpper = "HARTFORD GREEN" Then
                                            sCustomExteriorColor = "Baked Enamel"
                                        End If
                                        ' A vertical mull uses −0.1175 for the height and both
                                        ' widths; any other orientation keeps the height but uses
                                        ' −0.51525 for the widths.
                                        If oMull.MullOrientation.ToString = "Vertical" Then
                                            dOffsetHeight = -0.1175
                                            dOffsetLeftWidth = -0.1175
                                            dOffsetRightWidth = dOffsetLeftWidth 'Not sure why these are different (direction) but they are copied from the normal mullposts which are the same...
                                        Else
                                            dOffsetHeight = -0.1175
                                            dOffsetLeftWidth = -0.51525
                                            dOffsetRightWidth = dOffsetLeftWidth
                                        End If
                                        ' The description says "Cladding", while sMiscFinish,
                                        ' passed to the create call, is still "Mull Post Cover".
                                        sPart = CSSharedFunctions.BOM_CreatePartDescription("Cladding", , sExteriorColor)
                                        AddNewAssembyInstruction(oInstructions, "Mull Width Option", sMullSize)
                                        AddNewAssembyInstruction(oInstructions, "Part Orientation", oMull.MullOrientation.ToString)
                                        AddNewAssembyInstruction(oInstructions, "Part Profile", sPartIndicator)
                                        AddNewAssembyInstruction(oInstructions, "Color Orientation", "Exterior")
                                        AddNewAssembyInstruction(oInstructions, "Color", sExteriorColor)
                                        ' Unlike the Ultra cover, Finish Type here holds the
                                        ' exterior finish or its "Baked Enamel" replacement.
                                        AddNewAssembyInstruction(oInstructions, "Finish Type", sCustomExteriorColor)
                                        AddNewAssembyInstruction(oInstructions, "Milenix Color Code", sExteriorColorCode)
                                        AddNewAssembyInstruction(oInstructions, "Color Abbreviation", sExteriorColorAbbreviation)
                                        AddNewAssembyInstruction(oInstructions, "Color_QA", sExteriorColor_QA)
                                        AddNewAssembyInstruction(oInstructions, "Parts for Mull", oMull.VisualIndicator)
                                        AddNewAssembyInstruction(oInstructions, "Quantity", 1)

                                        Call CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0, dMullLength, 0, 0, dOffsetHeight, dMullLength / 2, dOffsetLeftWidth, 0, "", "", "", "HD", "HD", "HD", "HD", "HD", , , "SL", , , , oCompSettings)
                                        ' The same last-part rule applies: after a successful
                                        ' creation, the newest part's Part Orientation is set to
                                        ' "Side".
                                        If CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPart, sPartIndicator, TormeVex.Enumerations.BOMPartType.AluminumExtrusion, sMiscFinish, 0.0, oCompSettings, oWindowStiledOn, oMullPart, oCompSegs, oCompSeg, oInstructions) Then
                                            If Not oMullPart.Parts(oMullPart.Parts.Count - 1).Instructions("Part Orientation") Is Nothing Then
                                                oMullPart.Parts(oMullPart.Parts.Count - 1).Instructions("Part Orientation").Value = "Side"
                                            End If
                                        End If
                                    End If
                                End If

                            End If

                        Next
                    End If
                End If
            End If
        Next

    End Sub

End Class
