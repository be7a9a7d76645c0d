' Builds the bill-of-materials entries for the vinyl mull posts of one window frame. For each mull
' in the list it adds a named sub-assembly to the frame assembly and records the mull's type and
' connection type on it as instructions. Only when the mull's selected connection is the narrow
' mull-post option does it attach cut extrusion, reinforcement, optional wood cladding, connector
' and gasket parts through CreatePartByLookup. Colours and descriptions come from the window's
' frame exterior and interior species-finish-colour answers, read through CSSharedFunctions. Cut
' lengths are the window's height or width less fixed allowances.
Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary

#Region "Frame Building Procedures"

#Region "Frame Part Create"

    ''' <summary>
    ''' Called with one window and the frame assembly it belongs to. oMullList and
    ''' oWindowsInSameFrame are both walked with For Each, so passing Nothing for either throws,
    ''' while an empty oMullList leaves oFrameAssembly unchanged. Nothing is returned: all output is
    ''' the sub-assemblies and parts added to oFrameAssembly.
    ''' </summary>
    Private Sub VinylAllocateMullPostParts_Forgent(ByVal oWindow As AWindow, ByVal oFrameAssembly As CommonLibrary.MultilevelBom, ByVal oMullList As MullList, ByVal oWindowsInSameFrame As WindowList)
        Dim bIsCasement, bIsAwning As Boolean
        Dim strFrameOutside As String
        Dim dMullHeight As Single
        Dim oParentMullPost As CommonLibrary.MultilevelBomPart = Nothing
        Dim oAllMullPostParts As CommonLibrary.MultilevelBomPartList = New CommonLibrary.MultilevelBomPartList
        ' A single list created once per call and passed to every CreatePartByLookup below, across
        ' all mulls. The method only ever adds to it, so each lookup call receives every
        ' instruction added earlier in this call as well as its own.
        Dim oMullPostPartInstructions As CommonLibrary.MultilevelBomInstructionList = New CommonLibrary.MultilevelBomInstructionList

        'add vinyl mull posts with cut length and width option as instructions on BOM - tied to MW052
        Dim strSpeciesFinishColorFrameExterior As String = CSSharedFunctions.CustomString("ReturnProductSequenceCodeFrame", oWindow.ParentCommon, oWindow)

        ' Depends only on oWindow, so it is read once per call. It is the colour handed to the
        ' extrusion lookup and the tail of the colour string built for each mull.
        Dim strFrameOutsideColor As String = CStr(CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True).BaseColor)
        Dim strOptionName As String
        Dim strOptionValue As String
        Dim strWindowLine As String

        Dim strCommentComp1 As String 'used for painted color comparison
        Dim strCommentComp2 As String 'used for non painted color comparison
        Dim strPartPaintedExteriorColor As String
        Dim strFrameExterior As String
        Dim strFrameInterior As String
        Dim strDoorHingeSide As String
        Dim strPerformance As String

        Dim strCustExteriorColor As String

        Dim strWindowModelName As String
        Dim sTierName As String
        Dim sDescription As String
        Dim sPartNumber As String
        Dim sProfile As String
        Dim oMull As WeltaRia.Mull

        strPerformance = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True)

        'get window model name to use as product name used with Lookups
        strWindowModelName = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)

        bIsCasement = CSSharedFunctions.CC_IsCasement(oWindow)
        bIsAwning = CSSharedFunctions.CC_IsAwning(oWindow)

        ' Model back-end value of the window, tested later with a case-sensitive Contains to
        ' decide whether wood cladding is added.
        strFrameOutside = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True)

        sPartNumber = ""
        dMullHeight = 0
        sDescription = ""
        sProfile = ""

        Dim sngStartX, sngStartY, sngEndX, sngEndY As Single
        sngStartX = oWindow.StartX
        sngStartY = oWindow.StartY
        sngEndX = oWindow.EndX
        sngEndY = oWindow.EndY

        For Each oWindowInSameFrame As AWindow In oWindowsInSameFrame
            'find startx and starty of the combined height of all the windows 
            If oWindowInSameFrame.StartX < sngStartX Then
                sngStartX = oWindowInSameFrame.StartX
            End If
            If oWindowInSameFrame.StartY < sngStartY Then
                sngStartY = oWindowInSameFrame.StartY
            End If
            'now find endx and endy
            If oWindowInSameFrame.EndX > sngEndX Then
                sngEndX = oWindowInSameFrame.EndX
            End If
            If oWindowInSameFrame.EndY > sngEndY Then
                sngEndY = oWindowInSameFrame.EndY
            End If
        Next

        'determine height of mull
        For Each oMull In oMullList
            ' Tier name is the text before the first colon of the visual indicator, trimmed; an
            ' indicator such as "A : 2" gives "A", and an indicator with no colon is used whole.
            sTierName = Trim(Split(oMull.VisualIndicator, ":")(0))
            'add assembly for Mull Post
            Dim oMullPostAssembly As CommonLibrary.MultilevelBom = New CommonLibrary.MultilevelBom("Mull Post  " & sTierName, 1)
            ' The assembly has quantity 1 and a name with two spaces before the tier name; the
            ' tier name is also stored as its own instruction.
            AddNewAssembyInstruction(oMullPostAssembly, "Mull Orientation Indicator", sTierName)
            'Add mull type to assembly - could be horizontal or Vertical - if doesn't exist then add it if it does exist and is different then add another and append to existing
            strOptionValue = oMull.MullType.ToString
            ' Left empty when the mull has no current answer, so every Mull Width Option
            ' instruction for this mull then carries an empty value.
            strOptionName = ""
            'Add optionName of mullWidth instruction (mull width options: MW001, MW002, AND MW052) to assembly - if doesn't exist then add it if it does exist and is different then add another and append to existing
            If Not oMull.CurrentAnswer Is Nothing Then
                strOptionName = oMull.CurrentAnswer.BackendName
            End If
            ' An empty connection type cannot match the narrow-post test below, so such a mull
            ' still gets its assembly and instructions but no parts.
            strWindowLine = ""
            'add backendvalue of selected mull connection type: receptor, standard or narrow to part instructions cross reference table
            If Not oMull.SelectedMullOption Is Nothing Then
                strWindowLine = oMull.SelectedMullOption.BackendName
            End If

            ' The assembly joins the frame before its type, connection and parts are attached, so
            ' every mull in the list gets an entry even when no parts follow.
            oFrameAssembly.Add(oMullPostAssembly)

            ' When the instruction already exists and lacks this type, the type is appended after
            ' a slash, e.g. "Vertical" becomes "Vertical/Horizontal"; a value that already
            ' contains the text is left unchanged.
            If oMullPostAssembly.Instructions("Mull Type") Is Nothing Then
                AddNewAssembyInstruction(oMullPostAssembly, "Mull Type", oMull.MullType.ToString)
            Else
                If oMullPostAssembly.Instructions("Mull Type").Value.Contains(oMull.MullType.ToString) = False Then
                    'this is in mull post now
                    oMullPostAssembly.Instructions("Mull Type").Value &= "/" & oMull.MullType.ToString
                End If
            End If
            ' Same append-with-slash rule as Mull Type, applied to the back-end name of the
            ' selected mull option.
            If oMullPostAssembly.Instructions("Mull Connection Type") Is Nothing Then
                AddNewAssembyInstruction(oMullPostAssembly, "Mull Connection Type", strWindowLine)
            Else
                If oMullPostAssembly.Instructions("Mull Connection Type").Value.Contains(strWindowLine) = False Then
                    'this is in mull post now
                    oMullPostAssembly.Instructions("Mull Connection Type").Value &= "/" & strWindowLine
                End If
            End If

            ' Finish, painted colour and interior colour-finish are read for each mull but depend
            ' only on oWindow, so every mull of the window gets the same colours.
            strFrameExterior = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True).Finish
            strPartPaintedExteriorColor = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True).Color

            strFrameInterior = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior", True).ColorFinish
            strDoorHingeSide = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True)
            strCommentComp1 = ""
            strCommentComp2 = ""
            strCustExteriorColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Custom Exterior Color", False)
            ' Colour text for the extrusion is just the base colour when the exterior finish is
            ' "None". Otherwise it is the painted colour and base colour joined by " | ", e.g.
            ' painted "Red" over base "White" gives "Red | White".
            If strFrameExterior = "None" Then
                strCommentComp1 = strFrameOutsideColor
            Else
                strCommentComp1 = strPartPaintedExteriorColor & " | " & strFrameOutsideColor
            End If
            If strCommentComp1 IsNot Nothing Then strCommentComp2 = strFrameOutsideColor
            If Not strFrameExterior = "None" Then strCommentComp2 = strCommentComp2 & " with " & strPartPaintedExteriorColor & " Exterior "
            If Not (strFrameInterior Is Nothing) And Not (strFrameInterior = "") Then strCommentComp2 = strCommentComp2 & " and " & strFrameInterior & " Interior "

            'Mull Post
            If strWindowLine = "Narrow (Mull Post)" Then
                ' Only a connection back-end value exactly equal to "Narrow (Mull Post)" produces
                ' parts; any other value, including empty, skips everything down to the end of the
                ' loop body.
                sProfile = "Mull Post"
                sDescription = CSSharedFunctions.BOM_CreatePartDescription(sProfile, "", strCommentComp1, "", False)
                sPartNumber = "MW005"

                ' Extrusion cut length is the window height less 0.28125; a height of 48 gives
                ' 47.71875, stored in the Cut Length instruction as text through CStr of a Single.
                dMullHeight = oWindow.Height - 0.28125

                oMullPostPartInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Mull Width Option", strOptionName))

                oMullPostPartInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CStr(dMullHeight)))
                oMullPostPartInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Part Orientation", oMull.MullOrientation.ToString))
                oMullPostPartInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Part Profile", sPartNumber))
                oMullPostPartInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", strCommentComp1))
                oMullPostPartInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", oMull.MullOrientation.ToString))

                'add part to mull post
                'link the mull id between window and bom
                oMullPostPartInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Parts for Mull", oMull.VisualIndicator))
                oMullPostPartInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", CStr(1)))
                ' The extrusion is looked up as a vinyl extrusion and coloured with the frame's
                ' base exterior colour. The combined painted/base text goes only into its
                ' description and Color instruction.
                CreatePartByLookup(oMullPostAssembly, "Vinyl Extrusion", sPartNumber, sPartNumber, sDescription, 1, strFrameOutsideColor, sProfile, strSpeciesFinishColorFrameExterior, oMullPostPartInstructions, Nothing)

                sProfile = "Mull Reinforcement"
                sDescription = CSSharedFunctions.BOM_CreatePartDescription(sProfile, "", "", "", False)
                sPartNumber = "MW051"
                ' Reinforcement is cut 3.25 shorter than the window height, so a height of 48
                ' gives 44.75.
                dMullHeight = oWindow.Height - 3.25

                oMullPostPartInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Mull Width Option", strOptionName))
                oMullPostPartInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CStr(dMullHeight)))
                oMullPostPartInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Part Orientation", oMull.MullOrientation.ToString))
                oMullPostPartInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Part Profile", sPartNumber))
                oMullPostPartInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color Orientation", "Interior/Exterior"))

                'link the mull id between window and bom
                oMullPostPartInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Parts for Mull", oMull.VisualIndicator))
                oMullPostPartInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", CStr(1)))
                ' The reinforcement lookup is given an empty colour, and its instructions name
                ' both faces through the Color Orientation value instead.
                CreatePartByLookup(oMullPostAssembly, "Rebar", sPartNumber, sPartNumber, sDescription, 1, "", sProfile, strSpeciesFinishColorFrameExterior, oMullPostPartInstructions, Nothing)

                'combine parts with same name
                CSSharedFunctions.CreatePartGeoBom_CombineGeoBomParts(oMullPostAssembly)


                ' Runs after the combine call above, so the cladding, connector and gasket parts
                ' added from here on are not passed through that step. Cladding is added only when
                ' the model value contains "Glastra/Wood".
                If strFrameOutside.Contains("Glastra/Wood") Then
                    sProfile = "Mull Post Cladding"
                    sDescription = CSSharedFunctions.BOM_CreatePartDescription(sProfile, "Pine", strFrameInterior, "", False)
                    sPartNumber = "4237" 'will need to change when speed to market is removed
                    'need to know with orientation of mull
                    If oMull.MullOrientation.ToString = "Vertical" Then
                        ' A vertical mull takes its cladding length from the window height, any
                        ' other orientation from the width, each less 2.375; a height of 48 gives
                        ' 45.625.
                        dMullHeight = oWindow.Height - 2.375
                    Else
                        dMullHeight = oWindow.Width - 2.375
                    End If
                    oMullPostPartInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Mull Width Option", strOptionName))

                    oMullPostPartInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CStr(dMullHeight)))
                    oMullPostPartInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Part Orientation", oMull.MullOrientation.ToString))
                    oMullPostPartInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Part Profile", sPartNumber))
                    oMullPostPartInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color Orientation", "Interior"))
                    oMullPostPartInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", strFrameInterior))
                    'link the mull id between window and bom
                    oMullPostPartInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Parts for Mull", oMull.VisualIndicator))
                    oMullPostPartInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", CStr(1)))
                    oMullPostPartInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Species", "Pine"))

                    ' Cladding is coloured with the interior colour-finish rather than an exterior
                    ' colour, in line with its Interior colour-orientation instruction and Pine
                    ' species.
                    CreatePartByLookup(oMullPostAssembly, "Wood Part", sPartNumber, sPartNumber, sDescription, 1, strFrameInterior, sProfile, strSpeciesFinishColorFrameExterior, oMullPostPartInstructions, Nothing)
                End If


                sProfile = "Mull Connector"
                sDescription = CSSharedFunctions.BOM_CreatePartDescription(sProfile, "", "", "", False)
                ' Connector and gasket share the lookup key BHDMW but pass different second
                ' part-number arguments to CreatePartByLookup, and each is created with quantity
                ' 2, matching its Quantity instruction.
                sPartNumber = "BHDMW"
                oMullPostPartInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Mull Width Option", strOptionName))
                oMullPostPartInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Part Orientation", oMull.MullOrientation.ToString))
                oMullPostPartInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Part Profile", sPartNumber))
                'link the mull id between window and bom
                oMullPostPartInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Parts for Mull", oMull.VisualIndicator))
                oMullPostPartInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", CStr(2)))
                CreatePartByLookup(oMullPostAssembly, "Hardware", sPartNumber, "1100000182", sDescription, 2, "", sProfile, strSpeciesFinishColorFrameExterior, oMullPostPartInstructions, Nothing)


                sProfile = "Mull Connector Gasket"
                ' Connector and gasket get no Cut Length or Color instruction of their own and are
                ' looked up with an empty colour.
                sDescription = CSSharedFunctions.BOM_CreatePartDescription(sProfile, "", "", "", False)
                sPartNumber = "BHDMW"
                oMullPostPartInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Mull Width Option", strOptionName))
                oMullPostPartInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Part Orientation", oMull.MullOrientation.ToString))
                oMullPostPartInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Part Profile", sPartNumber))
                'link the mull id between window and bom
                oMullPostPartInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Parts for Mull", oMull.VisualIndicator))
                oMullPostPartInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", CStr(2)))
                CreatePartByLookup(oMullPostAssembly, "Foam", sPartNumber, "1100000296", sDescription, 2, "", sProfile, strSpeciesFinishColorFrameExterior, oMullPostPartInstructions, Nothing)
            End If
        Next

    End Sub ' VinylAllocateMullPostParts_Forgent

#End Region

#End Region 'Frame Build Procedures


End Class
