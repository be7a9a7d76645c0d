' Builds the bill-of-materials parts for one transom, studio or picture sash. It first reads the
' model, sash material, geometry flag, weatherstrip color and profile from the window's questions,
' then takes the first sash subunit whose glass matches the assembly and turns each of its rotated
' compensation segments into parts. Each segment yields a wood part, then an extrusion or cladding
' part when the sash material is Extruded or Clad, then a weatherstrip part for the CSS family of
' profiles. Profiles UID134 and UID214 go through the geo-BOM path with rail and stile widths
' worked out here; every other profile takes offsets from GetOffsets_Sash_TransomsStudiosPictures
' and builds parts through CreatePartsWithDimensions, after which GeoBom values are written onto
' the newest part. Parts are appended to oAssembly in segment order, then combined where possible
' and sorted.
Imports System.Data.SqlClient

Imports TormeVex
Imports WeltaRia.PKLibrary.SharedLibrary.CalcComLengthHelpers

Partial Public Class BillOfMaterials_Frame_Sash
    Inherits WeltaRia.VSAPKLibrary


    '   **************************************************************************************************
    '   SECTION 13 - CREATE WOMD PARTS
    '   **************************************************************************************************

    ''' <summary>
    ''' This function will create the wood parts for this windows.
    ''' </summary>
    ''' <param name="oWindow">The window to be processed</param>
    ''' <param name="oAssembly">The assembly to which the parts need to be added </param>
    Private Sub CreateBOMParts_TransomsStudioPicture_Sash(ByVal oWindow As WeltaRia.AWindow, _
                                                     ByVal oAssembly As TormeVex.MultilevelBom, _
                                                     ByVal strProductTreeName As String)
        Dim strUnitLevel As String = "Unit"
        Dim strModelNumber As String = ""
        Dim strProfile As String = ""
        Dim strSashMaterial As String = ""
        Dim blnIsGeometric As Boolean = False
        Dim blnIsFlexTraK As Boolean = False
        Dim strWeatherstripBumperColor As String = ""
        Dim oCompSegs As CompSegment()

        strModelNumber = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True)
        strSashMaterial = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material", True)
        ' The geometric flag later decides whether Extruded sash parts get the "Geometric Ultra
        ' Sash" length rounding group.
        blnIsGeometric = CSSharedFunctions.CC_IsGeometric(oWindow)

        ' Read once for the whole unit; every weatherstrip part created below takes this value as
        ' its Color instruction.
        strWeatherstripBumperColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Weatherstrip Color", True)

        'Get the Profile for this window from the Window's front end question
        'If defined then get the Profile from the 'Profile' site-built question at the 'Unit' level and covert it to the profile to USE in the AutoCAD profiles
        strProfile = ""
        ' Each level is checked before it is indexed, so a missing group, a missing question or a
        ' hidden question all leave strProfile empty and fall through to the callout lookup below.
        If oWindow.QuestionGroups(strUnitLevel) IsNot Nothing Then
            If oWindow.QuestionGroups(strUnitLevel).Questions("Profile") IsNot Nothing Then
                If oWindow.QuestionGroups(strUnitLevel).Questions("Profile").Visible Then
                    strProfile = oWindow.QuestionGroups(strUnitLevel).Questions("Profile").CurrentStringValue.ToString
                End If
            End If
        End If
        If strProfile = "" Then
            ' Reached only when no visible Profile answer was found, so a visible front-end answer
            ' always wins over the product-tree callout.
            strProfile = GetTransomStudioProfileMilenixCallout(oWindow, strProductTreeName)
        End If

        ' Set to True only inside the segment loop, for profiles UID134 and UID214; once set it
        ' stays True for every later segment and part kind of this call.
        blnIsFlexTraK = False

        '   ------------------------------------------------------------------------------------------------
        '   READ IN ANY OTHER QUESTIONS HERE
        '   ------------------------------------------------------------------------------------------------

        Dim intNumberOfSashInFrame As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Number of Sash in Transom Frame", True)
        Dim strPerformance As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True)
        Dim strPanelStyle As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Style", True)


        '   *** Create the parts one by one
        Dim oSash As WeltaRia.Window
        Dim intCounter As Integer = 0
        Dim oMultiLevelBomInstructionList As New MultilevelBomInstructionList

        ' intCounter counts every sash subunit visited, including those whose glass does not
        ' match, so the number passed on is the sash's 1-based position among all sash subunits.
        For Each oSash In oWindow.SubUnits.GetByType(ParadigmPlus.SubUnitTypes.Sash)
            intCounter += 1
            ' Only a sash whose glass matches this assembly's name is turned into parts; the Exit
            ' For at the end of this block stops the loop after the first match, so at most one
            ' sash is processed per call.
            If IsCorrectGlassforSash(oWindow, oAssembly.Name, oSash.SubUnitName) Then

                AddTransomStudioSashAssemblyInstructions(oSash, oAssembly, intCounter)

                Dim strInteriorSash_Species As String = "Pine"
                Dim strInteriorSpecies As String = "Pine"
                Dim strExteriorSpecies As String = "Pine"
                Dim strExteriorColor As String = "Unfinished"

                ' Each species or color instruction already on the assembly overrides the "Pine"
                ' or "Unfinished" default; an absent instruction keeps the default.
                If oAssembly.Instructions("Sash Species") IsNot Nothing Then
                    strInteriorSash_Species = oAssembly.Instructions("Sash Species").Value
                End If
                If oAssembly.Instructions("Interior Species") IsNot Nothing Then
                    strInteriorSpecies = oAssembly.Instructions("Interior Species").Value
                End If
                If oAssembly.Instructions("Exterior Species") IsNot Nothing Then
                    strExteriorSpecies = oAssembly.Instructions("Exterior Species").Value
                End If
                If oAssembly.Instructions("Exterior Color") IsNot Nothing Then
                    strExteriorColor = oAssembly.Instructions("Exterior Color").Value
                End If

#Region "GET THE Sash Color INFO HERE"
                ' Both color records describe the sash level; the exterior record supplies finish,
                ' color code, abbreviation and QA values for cladding and extrusion parts, the
                ' interior one supplies the wood part color.
                Dim EXT_COLOR_INFO As CSSharedFunctions.MilenixSpeciesFinishColorInfo = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Sash", "Exterior", True)
                Dim INT_COLOR_INFO As CSSharedFunctions.MilenixSpeciesFinishColorInfo = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Sash", "Interior", True)
                Dim strExterior_Sash_Finish As String = EXT_COLOR_INFO.Finish
                Dim strExterior_Sash_ColorCode As String = EXT_COLOR_INFO.ColorCode
                Dim strExterior_Sash_ColorAbbreviation As String = EXT_COLOR_INFO.ColorAbbreviation
                Dim strExterior_Sash_Color_QA As String = EXT_COLOR_INFO.Color_QA
                Dim strInterior_Sash_ColorFinish As String = INT_COLOR_INFO.ColorFinish
                Dim strExterior_Sash_ColorFinish As String = EXT_COLOR_INFO.ColorFinish
#End Region

                Dim strSashHinging As String = ""
                If oAssembly.Instructions("Sash Hinging") IsNot Nothing Then
                    strSashHinging = oAssembly.Instructions("Sash Hinging").Value
                End If

                Dim dblGlassSeg_0 As Single
                dblGlassSeg_0 = oWindow.Glass.Count
                Dim sColor_Finish As String = strInterior_Sash_ColorFinish
                ' Heritage Series units carry both finishes in one Color value, interior first: an
                ' interior ColorFinish of "White" and an exterior of "Bronze" give "White/Bronze".
                ' Other series use the interior value alone.
                If oWindow.SeriesName = "Heritage Series" Then
                    sColor_Finish += "/" & strExterior_Sash_ColorFinish
                End If

                ' Instruction list for every part built through the offsets path and for all
                ' extrusion, cladding and weatherstrip parts of this sash.
                Dim oMultilevelBomInstructionListDimParts As New TormeVex.MultilevelBomInstructionList
                Dim strPartDesc, strPartOrientation, strPartProfile As String
                strPartProfile = ""
                strPartDesc = ""
                strPartOrientation = ""

                Dim dblPartThickness As Single = 0
                Dim oOffsets_SashParts, oOffsets_Stiles As CompSettings
                oOffsets_SashParts = Nothing
                oOffsets_Stiles = Nothing

                '   GET POSITION OF THE SASH IN THE FRAME FROM TRANSOMSTUDIO SASH DIMENSIONS
                If oWindow.QuestionGroups("Unit") IsNot Nothing Then
                    ' The designation is copied to the assembly only when the Unit group and its
                    ' "Sash Designation" question both exist.
                    If oWindow.QuestionGroups("Unit").Questions("Sash Designation") IsNot Nothing Then
                        Dim strSashDesignation As String = oWindow.QuestionGroups("Unit").Questions("Sash Designation").CurrentStringValue
                        AddNewAssembyInstruction(oAssembly, "Sash Designation", strSashDesignation)
                    End If
                End If

                ' Records the resolved profile, whether it came from the front-end question or
                ' from the callout lookup.
                AddNewAssembyInstruction(oAssembly, "Unit Profile Callout", strProfile)

                Dim eSubWindow_WindowType As WindowTypes = oSash.WindowType
                ' An L_Shape_X sash whose first glass has exactly four segments is handled as a
                ' plain L_Shape; with no glass, or any other segment count, the window type is
                ' kept.
                If eSubWindow_WindowType = WindowTypes.L_Shape_X AndAlso oSash.Glass.Count > 0 AndAlso oSash.Glass(0).GlassSegments.Count = 4 Then
                    eSubWindow_WindowType = WindowTypes.L_Shape
                End If

                'Primary Compensation Lengths
                'Get the Array of Segments for this SubWindow of type 'CompSegment()'. This includes all the segments by Orientation along with Extension for CW and SJ at joints
                Dim aCompLengths() As CompSegment = CalcCompLengths(GetCompSegments(oSash.Glass(0).GlassSegments, eSubWindow_WindowType, oSash.Facing))

                ' The rotated array is what every later step indexes, including the join-index
                ' lists built next and every part created from a segment.
                aCompLengths = CSSharedFunctions.RotateCompSegments(aCompLengths)

                Dim astrGeoBomSegJoinIndex_Top_Bottom As New List(Of String)
                Dim astrGeoBomSegJoinIndex_Left_Right As New List(Of String)
                ' The two lists are read by segment index in the loop below, so each must hold at
                ' least one entry per element of aCompLengths; a shorter list throws
                ' ArgumentOutOfRangeException on the List indexer.
                CreatePartGeoBom_CombineGeoBomParts_GetInfo(aCompLengths, astrGeoBomSegJoinIndex_Top_Bottom, astrGeoBomSegJoinIndex_Left_Right)

                For intCounter2 As Integer = 0 To aCompLengths.Length - 1
                    Dim oCompSegment As CompSegment
                    oCompSegment = aCompLengths(intCounter2)

                    ' An empty string in either list means the segment has no join index, and the
                    ' matching GeoBomSegJoinCWIndex instruction is skipped below.
                    Dim strGeoBomSegJoinCWIndex As String = astrGeoBomSegJoinIndex_Top_Bottom(intCounter2)
                    Dim strGeoBomSegJoinSJIndex As String = astrGeoBomSegJoinIndex_Left_Right(intCounter2)

                    Dim strRectangulationPosition As String = oCompSegment.Orientation.ToString
                    ' Head, Sill, LeftSide and RightSide become rail and stile names; any other
                    ' orientation keeps its enum name as the part description.
                    Select Case oCompSegment.Orientation.ToString
                        Case "Head"
                            strRectangulationPosition = "Top Rail"
                        Case "Sill"
                            strRectangulationPosition = "Bottom Rail"
                        Case "LeftSide"
                            strRectangulationPosition = "Left Stile"
                        Case "RightSide"
                            strRectangulationPosition = "Right Stile"
                    End Select
                    strPartDesc = strRectangulationPosition

                    Dim dblStileBottomLength As Single = 0
                    Dim dblStileLeftLength As Single = 0
                    Dim dblStileTopLength As Single = 0
                    Dim dblStileRightLength As Single = 0
                    Dim dblOffset_Bottom_Per_Glazing_Pocket As Single = 0
                    Dim dblOffset_Left_Per_Glazing_Pocket As Single = 0
                    Dim dblOffset_Top_Per_Glazing_Pocket As Single = 0
                    Dim dblOffset_Right_Per_Glazing_Pocket As Single = 0

                    '   SET DEFAULTS
                    dblStileBottomLength = 0
                    dblStileLeftLength = 0
                    dblStileTopLength = 0
                    dblStileRightLength = 0
                    dblOffset_Bottom_Per_Glazing_Pocket = 0
                    dblOffset_Left_Per_Glazing_Pocket = 0
                    dblOffset_Top_Per_Glazing_Pocket = 0
                    dblOffset_Right_Per_Glazing_Pocket = 0

                    'GET THE PART PROFILE FOR THE CURRENT PART
                    'Get the Profile for this line item
                    strPartProfile = GetPartProfile_Sash_TransomsStudioPicture(oSash, oAssembly, strPartDesc, strProfile, strProductTreeName)

                    ' strProfile does not change inside this call, so every segment of the sash
                    ' takes the same branch: UID134 and UID214 build geo-BOM parts with widths set
                    ' here, all other profiles use the offsets lookup in the Else branch.
                    If strProfile = "UID134" Or strProfile = "UID214" Then 'Picture FrameF

                        If strProfile = "UID134" Or strProfile = "UID214" Then
                            blnIsFlexTraK = True
                        End If

                        ' Only the four rail and stile names set a new orientation; any other
                        ' description keeps the previous value of strPartOrientation.
                        Select Case strRectangulationPosition
                            Case "Top Rail", "Bottom Rail"
                                strPartOrientation = "Rail"
                            Case "Left Stile", "Right Stile"
                                strPartOrientation = "Stile"
                        End Select

                        Dim blnIsRailsAndStilesWide_Question As Boolean = False
                        Dim blnIsRailsAndStilesWide As Boolean = False
                        Dim blnIsStandardSash As Boolean = False
                        ' "Yes" reads each rail and stile width from the sash's own dimensions,
                        ' "Wide Stiles" uses fixed wide stiles, and any other case with the
                        ' dimension visible gives standard widths. If the dimension is missing or
                        ' hidden, no flag is set, all four widths stay 0 and every glazing pocket
                        ' offset becomes 0 - 0.5 = -0.5.
                        Dim DIM_SASHPARTS As Dimension = oWindow.Dimensions("Modify Window Stiles and Rails")
                        If DIM_SASHPARTS IsNot Nothing AndAlso DIM_SASHPARTS.Visible Then
                            If DIM_SASHPARTS.CurrentAnswer IsNot Nothing AndAlso DIM_SASHPARTS.CurrentAnswer.Visible AndAlso DIM_SASHPARTS.CurrentAnswerBackEndName = "Yes" Then
                                blnIsRailsAndStilesWide_Question = True
                            ElseIf DIM_SASHPARTS.CurrentAnswer IsNot Nothing AndAlso DIM_SASHPARTS.CurrentAnswer.Visible AndAlso DIM_SASHPARTS.CurrentAnswerBackEndName = "Wide Stiles" Then
                                blnIsRailsAndStilesWide = True
                            Else
                                blnIsStandardSash = True
                            End If
                        End If
                        If blnIsRailsAndStilesWide_Question Then
                            ' These four sash dimensions are read without a null check, so this
                            ' path expects all of them to exist with an answer when the question
                            ' is "Yes".
                            dblStileTopLength = oSash.Dimensions("Window Top Rail").CurrentAnswer.FloatValue
                            dblStileBottomLength = oSash.Dimensions("Window Bottom Rail").CurrentAnswer.FloatValue
                            dblStileLeftLength = oSash.Dimensions("Window Left Stile").CurrentAnswer.FloatValue
                            dblStileRightLength = oSash.Dimensions("Window Right Stile").CurrentAnswer.FloatValue
                        ElseIf blnIsRailsAndStilesWide Then
                            ' Wide stiles widen only the left and right members; rails keep the
                            ' standard 2.625.
                            dblStileBottomLength = 2.625 '2 5/8
                            dblStileTopLength = 2.625 '2 5/8
                            dblStileLeftLength = 4.53125 '4 17/32
                            dblStileRightLength = 4.53125 '4 17/32
                        ElseIf blnIsStandardSash Then
                            dblStileBottomLength = 2.625 '2 5/8
                            dblStileTopLength = 2.625 '2 5/8
                            dblStileLeftLength = 2.625 '2 5/8
                            dblStileRightLength = 2.625 '2 5/8
                        End If

                        ' Each glazing pocket offset is the member width less 0.5: a standard
                        ' 2.625 member gives 2.125, a wide 4.53125 stile gives 4.03125. The
                        ' offsets are taken before the stile reduction below, so that reduction
                        ' does not change them.
                        dblOffset_Left_Per_Glazing_Pocket = dblStileLeftLength - 0.5
                        dblOffset_Right_Per_Glazing_Pocket = dblStileRightLength - 0.5
                        dblOffset_Bottom_Per_Glazing_Pocket = dblStileBottomLength - 0.5
                        dblOffset_Top_Per_Glazing_Pocket = dblStileTopLength - 0.5

                        ' Only stile segments shorten their left and right widths, by 0.625 plus
                        ' 0.096 for UID134. A standard 2.625 stile becomes 2.625 - 0.721 = 1.904
                        ' under UID134 and 2.625 - 0.625 = 2.0 under UID214; rail segments keep
                        ' full widths.
                        Select Case oCompSegment.Orientation
                            Case Orientation.LeftSide, Orientation.RightSide
                                Dim dblJoin_FudgeFactor As Single = 0
                                If strProfile = "UID134" Then
                                    dblJoin_FudgeFactor = 0.096
                                End If
                                dblStileLeftLength = dblStileLeftLength - (0.125 + dblJoin_FudgeFactor + 0.5)
                                dblStileRightLength = dblStileRightLength - (0.125 + dblJoin_FudgeFactor + 0.5)
                        End Select

                        ' The four widths, the four pocket offsets and two groups of seven
                        ' strings, each holding "SD" in its fourth place, go in with
                        ' oOffsets_SashParts; that variable is then handed to
                        ' CreatePartGeoBOM_CreatePart as the part's offsets.
                        CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(dblStileBottomLength, dblStileLeftLength, dblStileTopLength, dblStileRightLength _
                                                         , dblOffset_Bottom_Per_Glazing_Pocket, dblOffset_Left_Per_Glazing_Pocket, dblOffset_Top_Per_Glazing_Pocket, dblOffset_Right_Per_Glazing_Pocket _
                                                         , "", "", "", "SD", "", "", "" _
                                                         , "", "", "", "SD", "", "", "" _
                                                         , oOffsets_SashParts)

                        ' This list is created once, before the sash loop, and also carries the
                        ' interior species and the color built above.
                        oMultiLevelBomInstructionList.Add(New MultilevelBomInstruction("Interior Species", strInteriorSpecies))
                        oMultiLevelBomInstructionList.Add(New MultilevelBomInstruction("Color", sColor_Finish))

                        '   Create Part Here
                        strPartDesc = CSSharedFunctions.BOM_CreatePartDescription("", "", "", strRectangulationPosition, False)
                        ' The "Wood Part" class is passed directly here rather than added as a
                        ' Part Class instruction, as the Else branch does.
                        CSSharedFunctions.CreatePartGeoBOM_CreatePart(strPartDesc, strPartProfile, "Wood Part", strPartOrientation, 0, oOffsets_SashParts, oWindow, oAssembly, aCompLengths, oCompSegment, oMultiLevelBomInstructionList)

                    Else

                        '   GET THE PARTS OFFSETS
                        oOffsets_Stiles = GetOffsets_Sash_TransomsStudiosPictures(oWindow.ParentCommon, oWindow, strPartDesc, oCompSegment.Orientation.ToString, strProfile, strPartProfile, blnIsFlexTraK)

                        '    GET THE PROFILE WIDTH FOR THE PART
                        dblPartThickness = GetPartThicknessByPartOrienation(oCompSegment, oOffsets_Stiles)
                        ' Outside the picture-frame branch the orientation passed to the part is
                        ' the rail or stile description itself.
                        strPartOrientation = strPartDesc

                        Dim PartThickness As Single
                        ' Part Width is recorded only for Wood sash material, but dblPartThickness
                        ' is still passed to CreatePartsWithDimensions for every material and is
                        ' reused by the cladding and weatherstrip parts of the same segment.
                        If strSashMaterial = "Wood" Then
                            PartThickness = dblPartThickness
                            oMultilevelBomInstructionListDimParts.Add(New MultilevelBomInstruction("Part Width", PartThickness))
                        End If

                        '   FIR Check
                        Dim strPartExteriorSpecies As String = strExteriorSpecies
                        ' Fir replaces the exterior species only when all three hold: part profile
                        ' "1000", a performance value containing "High Performance", and width or
                        ' height over 72. For example, an 80 x 60 High Performance unit with
                        ' profile "1000" gets Fir; a 72 x 72 unit does not, since the test is
                        ' strictly greater.
                        If strPartProfile = "1000" And strPerformance.Contains("High Performance") And (oWindow.Width > 72 Or oWindow.Height > 72) Then
                            strPartExteriorSpecies = "Fir"
                        End If

                        oMultilevelBomInstructionListDimParts.Add(New MultilevelBomInstruction("Interior Species", strInteriorSpecies))
                        oMultilevelBomInstructionListDimParts.Add(New MultilevelBomInstruction("Exterior Species", strPartExteriorSpecies))
                        oMultilevelBomInstructionListDimParts.Add(New MultilevelBomInstruction("Exterior Color", strExteriorColor))
                        oMultilevelBomInstructionListDimParts.Add(New MultilevelBomInstruction("Color", sColor_Finish))

                        If blnIsGeometric And strSashMaterial = "Extruded" Then
                            oMultilevelBomInstructionListDimParts.Add(New MultilevelBomInstruction("Wood/Extrusion Length Rounding Group", "Geometric Ultra Sash"))
                        End If

                        ' Added only when the join list has a value for this segment.
                        If strGeoBomSegJoinSJIndex <> "" Then
                            oMultilevelBomInstructionListDimParts.Add(New MultilevelBomInstruction("GeoBomSegJoinCWIndex", strGeoBomSegJoinSJIndex))
                        End If

                        ' True only for UID134 and UID214. In that case the geo-BOM path creates
                        ' the part from the segment and offsets. Otherwise the part class goes in
                        ' as an instruction and the part is built from explicit sill, left, head
                        ' and right offsets.
                        If blnIsFlexTraK Then
                            '   Create Part Here
                            CSSharedFunctions.CreatePartGeoBOM_CreatePart(strPartDesc, strPartProfile, "Wood Part", strPartOrientation, 0, oOffsets_Stiles, oWindow, oAssembly, aCompLengths, oCompSegment, oMultilevelBomInstructionListDimParts)
                        Else
                            'Add the part class of wood part to MultilevelBOMinstructionListDimParts()
                            oMultilevelBomInstructionListDimParts.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                            ' Offsets are passed in sill, left side, head, right side order,
                            ' followed by the rectangular head and sill values as strings.
                            CreatePartsWithDimensions(strPartDesc, strPartProfile, oCompSegment.Orientation.ToString, dblPartThickness _
                                                   , oOffsets_Stiles.SillO, oOffsets_Stiles.LeftSideO, oOffsets_Stiles.HeadO, oOffsets_Stiles.RightSideO _
                                                   , oOffsets_Stiles.RectHead.ToString, oOffsets_Stiles.RectSill.ToString, strPartOrientation, oWindow, oAssembly, oMultilevelBomInstructionListDimParts)

                            'Create the CompSegment Object from the BOM parts json
                            Dim aCompLengths_ForRecord As CompSegment() = CalcCompLengths(aCompLengths, WoodGetSashGlazingBeadCompSettings(oAssembly, oAssembly.Parts(oAssembly.Parts.Count - 1)))
                            oCompSegs = CSSharedFunctions.RotateCompSegments(aCompLengths_ForRecord)
                            WoodPopulateGeoBomInstructionValues(oWindow, oAssembly, oAssembly.Parts(oAssembly.Parts.Count - 1), oCompSegs)
                        End If

                    End If

                    '   ADD CLADD ASSEMBLY
                    If strSashMaterial = "Extruded" Or strSashMaterial = "Clad" Then

                        ' The suffix makes the description unique per material, for example "Top
                        ' Rail Extrusion" or "Left Stile Cladding", and that description drives
                        ' the profile and offsets lookups below.
                        If strSashMaterial = "Extruded" Then
                            strPartDesc = strPartDesc & " Extrusion"
                            strPartOrientation = "Sash Extrusion"
                        ElseIf strSashMaterial = "Clad" Then
                            strPartDesc = strPartDesc & " Cladding"
                            strPartOrientation = "Sash Cladding"
                        End If

                        ' Head and Sill segments are sawn as rails, LeftSide and RightSide as
                        ' stiles; any other orientation gets no Saw Part Type.
                        If (oCompSegment.Orientation.ToString = "Sill" Or oCompSegment.Orientation.ToString = "Head") Then
                            oMultilevelBomInstructionListDimParts.Add(New MultilevelBomInstruction("Saw Part Type", "Rail"))
                        End If

                        If (oCompSegment.Orientation.ToString = "LeftSide" Or oCompSegment.Orientation.ToString = "RightSide") Then
                            oMultilevelBomInstructionListDimParts.Add(New MultilevelBomInstruction("Saw Part Type", "Stile"))
                        End If

                        ' Looked up again because the description now carries the Extrusion or
                        ' Cladding suffix.
                        strPartProfile = GetPartProfile_Sash_TransomsStudioPicture(oSash, oAssembly, strPartDesc, strProfile, strProductTreeName)

                        '   GET THE PARTS OFFSETS
                        oOffsets_Stiles = GetOffsets_Sash_TransomsStudiosPictures(oWindow.ParentCommon, oWindow, strPartDesc, oCompSegment.Orientation.ToString, strProfile, strPartProfile, blnIsFlexTraK)

                        ' Extrusion and cladding parts take the assembly's exterior color rather
                        ' than the combined interior and exterior value used for wood.
                        oMultilevelBomInstructionListDimParts.Add(New MultilevelBomInstruction("Color", strExteriorColor))


                        Dim strFinishType As String = strExterior_Sash_Finish
                        ' Only a Polyester exterior finish on a part profile starting with "BU"
                        ' switches to "70% Fluoropolymer"; for example, a profile "BU12" with
                        ' Polyester becomes "70% Fluoropolymer", while a Polyester finish on any
                        ' other profile is kept.
                        If strExterior_Sash_Finish = "Polyester" And strPartProfile.StartsWith("BU") Then
                            strFinishType = "70% Fluoropolymer"
                        End If

                        oMultilevelBomInstructionListDimParts.Add(New MultilevelBomInstruction("Finish Type", strFinishType))
                        oMultilevelBomInstructionListDimParts.Add(New MultilevelBomInstruction("Milenix Color Code", strExterior_Sash_ColorCode))
                        oMultilevelBomInstructionListDimParts.Add(New MultilevelBomInstruction("Color Abbreviation", strExterior_Sash_ColorAbbreviation))
                        oMultilevelBomInstructionListDimParts.Add(New MultilevelBomInstruction("Color_QA", strExterior_Sash_Color_QA))

                        If blnIsGeometric And strSashMaterial = "Extruded" Then
                            oMultilevelBomInstructionListDimParts.Add(New MultilevelBomInstruction("Wood/Extrusion Length Rounding Group", "Geometric Ultra Sash"))
                        End If

                        ' Unlike the wood part, the extrusion takes its join index from the
                        ' top-bottom list, and only for Extruded material; Clad parts get none.
                        If strSashMaterial = "Extruded" AndAlso strGeoBomSegJoinCWIndex <> "" Then
                            oMultilevelBomInstructionListDimParts.Add(New MultilevelBomInstruction("GeoBomSegJoinCWIndex", strGeoBomSegJoinCWIndex))
                        End If

                        ' Same split as for the wood part: geo-BOM creation for UID134 and UID214,
                        ' otherwise the class goes in as an instruction and dimensions come from
                        ' the offsets.
                        If blnIsFlexTraK Then
                            '   Create Part Here
                            CSSharedFunctions.CreatePartGeoBOM_CreatePart(strPartDesc, strPartProfile, "Aluminum Extrusion", strPartOrientation, 0, oOffsets_Stiles, oWindow, oAssembly, aCompLengths, oCompSegment, oMultilevelBomInstructionListDimParts)
                        Else
                            'Add the part class of aluminum extrusion to MultilevelBOMinstructionListDimParts()
                            oMultilevelBomInstructionListDimParts.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
                            CreatePartsWithDimensions(strPartDesc, strPartProfile, oCompSegment.Orientation.ToString, dblPartThickness _
                                                   , oOffsets_Stiles.SillO, oOffsets_Stiles.LeftSideO, oOffsets_Stiles.HeadO, oOffsets_Stiles.RightSideO _
                                                   , oOffsets_Stiles.RectHead.ToString, oOffsets_Stiles.RectSill.ToString, strPartOrientation, oWindow, oAssembly, oMultilevelBomInstructionListDimParts)

                            'Create the CompSegment Object from the BOM parts json
                            Dim aCompLengths_ForRecord As CompSegment() = CalcCompLengths(aCompLengths, WoodGetSashGlazingBeadCompSettings(oAssembly, oAssembly.Parts(oAssembly.Parts.Count - 1)))
                            ' As for the wood part, this reads the part that
                            ' CreatePartsWithDimensions just appended; the recomputed and rotated
                            ' lengths become that part's GeoBom values.
                            oCompSegs = CSSharedFunctions.RotateCompSegments(aCompLengths_ForRecord)

                            WoodPopulateGeoBomInstructionValues(oWindow, oAssembly, oAssembly.Parts(oAssembly.Parts.Count - 1), oCompSegs)
                        End If

                    End If


                    '   ADD WEATHERSTRIP ASSEMBLY
                    If strProfile = "CSS" Or strProfile = "CSSPO" Or strProfile = "UCSS" Or strProfile = "UCSSPO" Or strProfile = "UCSS706" Or strProfile = "UCSSPO706" Then

                        strPartOrientation = "Weatherstrip"
                        ' The description keeps the rail or stile name, for example "Bottom Rail
                        ' Weatherstrip", so each segment's weatherstrip gets its own profile and
                        ' offsets.
                        strPartDesc = strRectangulationPosition & " Weatherstrip"

                        strPartProfile = GetPartProfile_Sash_TransomsStudioPicture(oWindow, oAssembly, strPartDesc, strProfile, strProductTreeName)

                        '   GET THE PARTS OFFSETS
                        oOffsets_Stiles = GetOffsets_Sash_TransomsStudiosPictures(oWindow.ParentCommon, oWindow, strPartDesc, oCompSegment.Orientation.ToString, strProfile, strPartProfile, blnIsFlexTraK)

                        ' Takes the unit-level weatherstrip color read before the sash loop, the
                        ' same value for every segment.
                        oMultilevelBomInstructionListDimParts.Add(New MultilevelBomInstruction("Color", strWeatherstripBumperColor))

                        If blnIsFlexTraK Then
                            '   Create Part Here
                            CSSharedFunctions.CreatePartGeoBOM_CreatePart(strPartDesc, strPartProfile, "Vinyl Component", strPartOrientation, 0, oOffsets_Stiles, oWindow, oAssembly, aCompLengths, oCompSegment, oMultilevelBomInstructionListDimParts)
                        Else
                            'Add the part class of vinyl component to MultilevelBOMinstructionListDimParts()
                            oMultilevelBomInstructionListDimParts.Add(New MultilevelBomInstruction("Part Class", "Vinyl Component"))
                            ' The part thickness passed here is the same one worked out for this
                            ' segment's wood part.
                            CreatePartsWithDimensions(strPartDesc, strPartProfile, oCompSegment.Orientation.ToString, dblPartThickness _
                                                   , oOffsets_Stiles.SillO, oOffsets_Stiles.LeftSideO, oOffsets_Stiles.HeadO, oOffsets_Stiles.RightSideO _
                                                   , oOffsets_Stiles.RectHead.ToString, oOffsets_Stiles.RectSill.ToString, strPartOrientation, oWindow, oAssembly, oMultilevelBomInstructionListDimParts)

                            'Create the CompSegment Object from the BOM parts json
                            Dim aCompLengths_ForRecord As CompSegment() = CalcCompLengths(aCompLengths, WoodGetSashGlazingBeadCompSettings(oAssembly, oAssembly.Parts(oAssembly.Parts.Count - 1)))
                            ' Reads the last part appended, as for the wood and cladding parts, so
                            ' the GeoBom values land on this weatherstrip part.
                            oCompSegs = CSSharedFunctions.RotateCompSegments(aCompLengths_ForRecord)

                            WoodPopulateGeoBomInstructionValues(oWindow, oAssembly, oAssembly.Parts(oAssembly.Parts.Count - 1), oCompSegs)
                        End If
                    End If

                Next


                'If we get here then leave the FOR EACH LOOP since there is no reason to go over each sash
                Exit For

            End If
        Next

        '   Combine all geo bom parts that can be combined
        CSSharedFunctions.CreatePartGeoBom_CombineGeoBomParts(oAssembly)

        '   SORT THE PARTS here
        oAssembly.Parts.Sort()

    End Sub


End Class
