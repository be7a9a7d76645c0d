' Builds bill-of-materials subassemblies for one window and fills them in as trees of
' MultilevelBom nodes. CreateStormWindowCombinationAssemblies appends a fixed set of frame,
' insert, glass and screen nodes to a combination assembly that the caller passes in. It picks a
' two-insert or a three-insert layout from the triple-slider test.
' CreatePDLAssembliesForSpecialPatterns reads grille answers and material, color and finish data
' from the window. For each glass with a grille division it attaches one "Special PDL Bars"
' assembly to the matching sash, panel or frame node under the window's first MultiLevelBOM entry.
Imports TormeVex
Imports WeltaRia

Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

#Region "Storm Window Combination Subassemblies"
    ''' <summary>
    ''' Adds all nodes as children of oCombinationAssembly, in the order they are created, so the
    ''' insert and screen order of the tree follows this code. The non-triple layout is Frame,
    ''' Active Insert, Combination Screen, Stationary Insert. The triple-slider layout is Frame,
    ''' Active Insert (left), Screen, Stationary Insert, Active Insert (right), Screen. Each insert
    ''' gets one "Glass" child node that holds a single "Glass" part. Only its Description tells the
    ''' glass parts apart.
    ''' </summary>
    Private Sub CreateStormWindowCombinationAssemblies(ByVal oWindow As WeltaRia.AWindow, ByVal oCombinationAssembly As MultilevelBom)
        ' The triple-slider test is the only input that changes the shape of the tree. The window
        ' itself adds no part data here.
        Dim blnTripleSlider As Boolean = CSSharedFunctions.CC_IsTripleSlider(oWindow)
        Dim oCombinFrame As MultilevelBom = New MultilevelBom("Combination Frame")
        ' The frame node is added empty, before either branch, so it is always the first child in
        ' both layouts.
        oCombinationAssembly.Add(oCombinFrame)
        If blnTripleSlider = False Then
            Dim oCombinActiveInsert As MultilevelBom = New MultilevelBom("Active Insert")
            oCombinationAssembly.Add(oCombinActiveInsert)
            Dim oCombinActiveGlass As MultilevelBom = New MultilevelBom("Glass")
            oCombinActiveInsert.Add(oCombinActiveGlass)
            ' "Assembly Description" instructions go only on the glass nodes of the non-triple
            ' layout. The triple-slider glass nodes get none.
            AddNewAssembyInstruction(oCombinActiveGlass, "Assembly Description", "Combination Glass Active")
            Dim oCombinActiveGlassPart As MultilevelBomPart = New MultilevelBomPart("Glass")
            oCombinActiveGlassPart.Description = "Special Order Glass Active Insert"
            oCombinActiveGlass.Parts.Add(oCombinActiveGlassPart)
            'Screen will be based on BOEMs in Screen component of VSA
            Dim oCombinScreen As MultilevelBom = New MultilevelBom("Combination Screen")
            ' In the non-triple layout the screen node is named "Combination Screen". The
            ' triple-slider layout uses "Screen".
            oCombinationAssembly.Add(oCombinScreen)

            Dim oCombinStationaryInsert As MultilevelBom = New MultilevelBom("Stationary Insert")
            oCombinationAssembly.Add(oCombinStationaryInsert)
            Dim oCombinStationaryGlass As MultilevelBom = New MultilevelBom("Glass")
            oCombinStationaryInsert.Add(oCombinStationaryGlass)
            AddNewAssembyInstruction(oCombinStationaryGlass, "Assembly Description", "Combination Glass Stationary")
            Dim oCombinStationaryGlassPart As MultilevelBomPart = New MultilevelBomPart("Glass")
            oCombinStationaryGlassPart.Description = "Special Order Glass Stationary Insert"
            oCombinStationaryGlass.Parts.Add(oCombinStationaryGlassPart)
        Else
            ' Left and right active inserts share the node name "Active Insert". Only the
            ' descriptions of their glass parts, "Left Active" and "Right Active", tell them
            ' apart.
            Dim oCombinLeftActiveInsert As MultilevelBom = New MultilevelBom("Active Insert")
            oCombinationAssembly.Add(oCombinLeftActiveInsert)
            Dim oCombinLeftActiveInsertGlass As MultilevelBom = New MultilevelBom("Glass")
            oCombinLeftActiveInsert.Add(oCombinLeftActiveInsertGlass)
            Dim oCombinLeftActiveGlassPart As MultilevelBomPart = New MultilevelBomPart("Glass")
            oCombinLeftActiveGlassPart.Description = "Special Order Glass Left Active Insert"
            oCombinLeftActiveInsertGlass.Parts.Add(oCombinLeftActiveGlassPart)
            Dim oCombinScreen As MultilevelBom = New MultilevelBom("Screen")
            oCombinationAssembly.Add(oCombinScreen)

            Dim oCombinStationaryInsert As MultilevelBom = New MultilevelBom("Stationary Insert")
            oCombinationAssembly.Add(oCombinStationaryInsert)
            Dim oCombinStationaryInsertGlass As MultilevelBom = New MultilevelBom("Glass")
            oCombinStationaryInsert.Add(oCombinStationaryInsertGlass)
            Dim oCombinStationaryGlassPart As MultilevelBomPart = New MultilevelBomPart("Glass")
            oCombinStationaryGlassPart.Description = "Special Order Glass Stationary Insert"
            oCombinStationaryInsertGlass.Parts.Add(oCombinStationaryGlassPart)
            ' The right active insert and its screen are appended after the stationary insert, so
            ' the triple layout reads left to right: active, screen, stationary, active, screen.
            Dim oCobinRightActiveInsert As MultilevelBom = New MultilevelBom("Active Insert")
            oCombinationAssembly.Add(oCobinRightActiveInsert)
            Dim oCobinRightActiveInsertGlass As MultilevelBom = New MultilevelBom("Glass")
            oCobinRightActiveInsert.Add(oCobinRightActiveInsertGlass)
            Dim oCobinRightActiveInsertGlassPart As MultilevelBomPart = New MultilevelBomPart("Glass")
            oCobinRightActiveInsertGlassPart.Description = "Special Order Glass Right Active Insert"
            oCobinRightActiveInsertGlass.Parts.Add(oCobinRightActiveInsertGlassPart)
            Dim oCombinRightScreen As MultilevelBom = New MultilevelBom("Screen")
            oCombinationAssembly.Add(oCombinRightScreen)

        End If
    End Sub
#End Region

#Region "Create PDL Assemblies for special patterns"
    ''' <summary>
    ''' For each glass, finds one sash, panel or frame child of the window's first multilevel BOM
    ''' and adds a PDL assembly under it. The assembly holds one or two interior bars and one or two
    ''' exterior bars. A second bar of each kind is added only when "Second Bar Size" differs from
    ''' "Bar Size". Nothing is added when the window has no MultiLevelBOM entries, or for any glass
    ''' whose "Grille Division Type" is missing, unanswered or "None".
    ''' </summary>
    Private Sub CreatePDLAssembliesForSpecialPatterns(ByVal oWindow As WeltaRia.AWindow)

        ' The grille application's back-end value is later written to each PDL assembly as its
        ' "Divided Lites" instruction.
        Dim strProductLine As String = CSSharedFunctions.GetGrilleAppBackEndValue(oWindow.Grilleapp)
        'Fields used to create special pattern PDL parts
        Dim strInteriorPattern As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.Grilleapp.Questions.Item("Bar Size"), True)
        'If CC have quotes they are nedded to make part id in VSA match part id in Legacy
        If strInteriorPattern.EndsWith(Chr(34)) Then
            strInteriorPattern = strInteriorPattern.Replace(Chr(34), "")
        End If

        Dim bIsVinyl As Boolean = CSSharedFunctions.CC_IsVinyl(oWindow)
        ' The second bar size is cleaned the same way. Later it is compared with the first size to
        ' decide whether second interior and exterior bars are added.
        Dim strInteriorPattern2 As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.Grilleapp.Questions.Item("Second Bar Size"), True)
        If strInteriorPattern2.EndsWith(Chr(34)) Then
            strInteriorPattern2 = strInteriorPattern2.Replace(Chr(34), "")
        End If

        ' These four flags only matter in the child-node filter below. They decide whether a node
        ' named "Frame" may receive the PDL assembly.
        Dim bIsDirectSet As Boolean = CSSharedFunctions.CC_IsDirectSet(oWindow)
        Dim bIsVistaLuxeDirectSet As Boolean = CSSharedFunctions.CC_IsVistaLuxeDirectSet(oWindow)
        Dim bIsVistaLuxeCasementAwningDirectSet As Boolean = CSSharedFunctions.CC_IsVistaLuxeCasementAwningDirectSet(oWindow)
        Dim blnMiteredCorner As Boolean = CSSharedFunctions.CC_IsMiteredCorner(oWindow)
        Dim blnLeftSideMiteredCorner As Boolean = CSSharedFunctions.CC_IsMiteredCornerOnLeftSide(oWindow)
        Dim blnRightSideMiteredCorner As Boolean = CSSharedFunctions.CC_IsMiteredCornerOnRightSide(oWindow)
        ' bIsLooseGlazing is set once for the whole window, not per glass. When True, each bar
        ' part gets a "Loose Corner Glazing Kit" = "Yes" instruction.
        Dim bIsLooseGlazing As Boolean = False

        ' On a side that has a mitered corner, any single mull of type Glazing is enough to set
        ' the flag. Mulls on other sides are ignored.
        If blnLeftSideMiteredCorner = True Then
            Dim oLeftSideMull As Mull
            For Each oLeftSideMull In oWindow.LeftMulls
                If oLeftSideMull.MullType = MullTypes.Glazing Then
                    bIsLooseGlazing = True
                End If
            Next
        End If
        If blnRightSideMiteredCorner = True Then
            Dim oRightSideMull As Mull
            For Each oRightSideMull In oWindow.RightMulls
                If oRightSideMull.MullType = MullTypes.Glazing Then
                    bIsLooseGlazing = True
                End If
            Next
        End If
        'var to see if Unit has multilevelBOM
        If oWindow.MultiLevelBOM Is Nothing = False AndAlso oWindow.MultiLevelBOM.Count > 0 Then
            Dim oSashPanelUnitBOM As MultilevelBom = oWindow.MultiLevelBOM.Item(0)
            If oSashPanelUnitBOM Is Nothing = False Then
                Dim nGlassCount As Integer = 0
                ' nGlassCount becomes the 1-based position of the current glass in oWindow.glass.
                ' It is used both for panel labels and for the positional fallback match below.
                For Each oGlass As Glass In oWindow.glass
                    nGlassCount += 1
                    'New Panel Label should be based on Glass location on CC for multi-pattern purpose
                    'When there are many sash we may use SashPanelID property to retrieve the panel location
                    'Previously, SashLocation was the same as the Glass Location.  There is special logic to manage this in VSA now
                    Dim oCurrSashPanel As AWindow = Nothing
                    ' Matching is by reference on the first glass of each "Glass" sub-unit. If no
                    ' sub-unit matches, oCurrSashPanel stays Nothing and is passed on in that
                    ' state to the included-grille test.
                    For Each oSashPanelUnit As AWindow In CommonConstants.FindSubUnits(oWindow, "Glass")
                        If oSashPanelUnit.glass.Item(0) Is oGlass Then
                            oCurrSashPanel = oSashPanelUnit
                            Exit For
                        End If
                    Next
                    Dim strGlassLocation As String
                    ' AndAlso short-circuits, so the question's CurrentAnswer is only read when
                    ' the question exists. Glasses that fail any of the three checks are skipped
                    ' but still counted in nGlassCount.
                    If oGlass.Questions.VisibleQuestions.Item("Grille Division Type") Is Nothing = False AndAlso _
                        oGlass.Questions.VisibleQuestions.Item("Grille Division Type").CurrentAnswer Is Nothing = False AndAlso _
                        oGlass.Questions.VisibleQuestions.Item("Grille Division Type").CurrentAnswer.DisplayName <> "None" Then
                        ' The Location returned by the library call is kept as text. It survives
                        ' as the assembly name prefix only when neither way of finding a panel
                        ' below succeeds.
                        strGlassLocation = CType(LibraryObject.RunPKLibraryClassFunction(1008, "GrilleAppQuestionFiltering_Grids", "GetGlassLocation", New Object() {oWindow, oGlass}), Location).ToString()
                        Dim strPanelLabel As String = ""
                        Dim nCurrentSubUnitCount As Integer = 0
                        Dim bIsPanelFound As Boolean = False
                        ' nCurrentSubUnitCount ends as the 1-based position of the Panel sub-unit
                        ' that holds this glass. If no panel holds it, the count is the number of
                        ' panels, and it is recomputed or ignored below.
                        For Each oSubUnit As AWindow In oWindow.SubUnits.GetByType(SubUnitTypes.Panel)
                            nCurrentSubUnitCount += 1
                            'oGlass.Parent.Type is the category of the the glass which is SubUnit.  We need Panel.
                            For Each oSubUnitGlass As Glass In oSubUnit.glass
                                If oSubUnitGlass Is oGlass Then
                                    bIsPanelFound = True
                                    Exit For
                                End If
                            Next
                            ' The inner loop's Exit For only leaves the glass loop, so this second
                            ' check is needed to stop the panel loop at the panel that was found.
                            If bIsPanelFound = True Then
                                Exit For
                            End If
                        Next

                        ' When a panel holds the glass, the location is replaced with a short
                        ' panel code. For example, the second panel gives "Panel 2" and "P2".
                        If bIsPanelFound = True Then
                            strPanelLabel = "Panel " & nCurrentSubUnitCount
                            strGlassLocation = "P" & nCurrentSubUnitCount
                        Else
                            'Try to set the PanelLabel based on
                            'If there is more than 1 SubUnit
                            Dim nNumPanels As Integer = 0
                            If Not oWindow.ParentWindowset Is Nothing AndAlso Not oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
                                ' The float answer is assigned to an Integer, so Visual Basic
                                ' converts it implicitly and rounds it.
                                nNumPanels = oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
                            End If
                            If nNumPanels > 0 Then
                                ' Splits the glasses evenly across the panels and takes the
                                ' ceiling. For example, 6 glasses and 3 panels give 2 lites per
                                ' panel, so glass 3 gives Ceiling(3 / 2) = 2, which is "Panel 2"
                                ' and "P2". Glass 5 gives Ceiling(2.5) = 3.
                                nCurrentSubUnitCount = Math.Ceiling(CDbl(nGlassCount) / (CDbl(oWindow.glass.Count) / CDbl(nNumPanels)))
                                strPanelLabel = "Panel " & nCurrentSubUnitCount
                                strGlassLocation = "P" & nCurrentSubUnitCount
                            Else
                                'Default to Panel based on the GlassCount
                                strPanelLabel = "Panel " & nGlassCount
                            End If
                        End If
                        'Look for 1 sash panel
                        Dim oPDLAssembly As MultilevelBom = New MultilevelBom
                        ' Counts only the children that pass the name filter. This allows the
                        ' positional fallback to pair the Nth qualifying node with the Nth glass.
                        Dim nCurrSashPanelCount = 0
                        For Each oSBOM As MultilevelBom In oSashPanelUnitBOM
                            ' In Visual Basic And binds tighter than Or. So any name containing
                            ' "Panel" or "Sash" qualifies. A name containing only "Frame"
                            ' qualifies only when the window is direct set, mitered corner, or one
                            ' of the two VistaLuxe direct-set kinds.
                            If oSBOM.Name.Contains("Panel") Or oSBOM.Name.Contains("Sash") Or oSBOM.Name.Contains("Frame") And (bIsDirectSet Or blnMiteredCorner Or bIsVistaLuxeDirectSet Or bIsVistaLuxeCasementAwningDirectSet) Then
                                'sash/panels in order
                                nCurrSashPanelCount += 1
                                Dim bAddSashPanel As Boolean = False
                                ' The first test matches the child's "Panel Label" instruction
                                ' against the label worked out above. A window with a single glass
                                ' takes the first qualifying child no matter what its label is.
                                If GetInstructionValues(oSBOM.Instructions.Item("Panel Label")) = strPanelLabel Or oWindow.glass.Count = 1 Then
                                    'Find the sash panel by the multi-pattern count
                                    bAddSashPanel = True
                                ElseIf nGlassCount = nCurrSashPanelCount Then
                                    bAddSashPanel = True
                                End If
                                ' Only the first matching child receives the assembly. The Exit
                                ' For at the end of this block stops the search, so each
                                ' qualifying glass adds at most one PDL assembly.
                                If bAddSashPanel = True Then
                                    'Gets Part information from CC required and builds part ID
                                    Dim pdlProfInfoInt As CSSharedFunctions.MilenixSpeciesFinishColorInfo
                                    Dim pdlProfInfoExt As CSSharedFunctions.MilenixSpeciesFinishColorInfo
                                    'If IsVinyl, we have operator done creation of codes, except for PDL Color. We use Milenix Color code and 
                                    'Species like in lookup table at legacy. 
                                    pdlProfInfoInt = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "PDL", "Interior", True)
                                    pdlProfInfoExt = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "PDL", "Exterior", True)

                                    Dim strPDLIntProd As String
                                    Dim strPDLExtProd As String
                                    Dim strPDLIntColor As String = pdlProfInfoInt.Color
                                    Dim StrPDLExtColor As String = pdlProfInfoExt.Color
                                    strPDLIntProd = pdlProfInfoInt.DW_Material
                                    strPDLExtProd = pdlProfInfoExt.DW_Material    'Ext_DW_Material is used for Metal products.

                                    Dim strFinishType As String = pdlProfInfoExt.Finish
                                    Dim strMilenixColorCode As String = pdlProfInfoExt.ColorCode
                                    Dim strKoleColAbrev As String = pdlProfInfoExt.ColorAbbreviation
                                    Dim strColRep As String = pdlProfInfoExt.Color_QA

                                    Dim strPartClass As String
                                    strPartClass = "Wood Part"
                                    ' Default class for interior bars is "Wood Part". Vinyl with
                                    ' aluminum interior material becomes "Aluminum Extrusion". The
                                    ' profile and PVC tests below may still change it.
                                    If bIsVinyl = True AndAlso strPDLIntProd = "Aluminum" Then
                                        strPartClass = "Aluminum Extrusion"
                                    End If

                                    'Create new assembly for PDL for Track Pocket and add PartNum and PartClass
                                    oPDLAssembly = New MultilevelBom(strGlassLocation & " Special PDL Bars")

                                    AddNewAssembyInstruction(oPDLAssembly, "Assembly Description", strGlassLocation & " Special PDL Bars")
                                    AddNewAssembyInstruction(oPDLAssembly, "Panel Label", strPanelLabel)
                                    AddNewAssembyInstruction(oPDLAssembly, "Divided Lites", strProductLine)
                                    ' The bar count instructions are fixed at 1 whatever the
                                    ' pattern, including when a second bar pair is added below.
                                    AddNewAssembyInstruction(oPDLAssembly, "PDL Bar Count", CStr(1))
                                    AddNewAssembyInstruction(oPDLAssembly, "PDL Bar Count Interior", CStr(1))
                                    AddNewAssembyInstruction(oPDLAssembly, "PDL Bar Count Exterior", CStr(1))
                                    ' "Is Subunit Included" is written only when the test returns
                                    ' False. Otherwise the instruction is absent, not "True".
                                    If CSSharedFunctions.CC_IsSubUnitIncludedGrille(oCurrSashPanel) = False Then
                                        AddNewAssembyInstruction(oPDLAssembly, "Is Subunit Included", "False")
                                    End If

                                    'add instructions from Glass Grill questions
                                    For Each oQuestion As Question In oGlass.Questions.VisibleQuestions
                                        If oQuestion.QuestionType = QuestionTypes.ListQuestion Then
                                            If Not oQuestion.CurrentAnswer Is Nothing Then
                                                AddNewAssembyInstruction(oPDLAssembly, oQuestion.BackendName, oQuestion.CurrentAnswer.DisplayName)
                                            End If
                                        ElseIf oQuestion.QuestionType = QuestionTypes.StringQuestion Then
                                            If oQuestion.CurrentStringValue.Length > 0 Then
                                                AddNewAssembyInstruction(oPDLAssembly, oQuestion.BackendName, oQuestion.CurrentStringValue)
                                            End If
                                        ElseIf oQuestion.QuestionType = QuestionTypes.ValueQuestion Then
                                            ' The float value is passed as-is, without the CStr
                                            ' conversion used for the bar counts above.
                                            AddNewAssembyInstruction(oPDLAssembly, oQuestion.BackendName, oQuestion.CurrentFloatValue)
                                        End If
                                    Next

                                    'Add missing instructions
                                    For Each oInstruction As MultilevelBomInstruction In oSBOM.Instructions
                                        Select Case oInstruction.Name
                                            Case "Interior Color", "Interior Species", "Glass Label", "Glass Location", "Product Sequence", "Grille Pattern", "Sash Material", "Exterior Color", "Panel Sticking Width", "Panel Sticking Width (Fractional Inches)", "Panel Species", "Panel Designation", "Bar Size", "Bar Size 2"
                                                If oPDLAssembly.Instructions.Item(oInstruction.Name) Is Nothing Then
                                                    AddNewAssembyInstruction(oPDLAssembly, oInstruction.Name, oInstruction.Value)
                                                End If
                                        End Select
                                    Next
                                    Dim strProductionLine As String = ""

                                    If bIsVinyl = True Then
                                        strProductionLine = LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "GetProductionLine_Units_Vinyl", New Object() {oWindow})
                                    Else
                                        strProductionLine = LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "GetProductionLine_Units_Wood", New Object() {oWindow, "Unit"})
                                    End If

                                    'Add Final PDL Interior Bar
                                    Dim oSpecialInteriorPDLBar As New MultilevelBomPart("SpecialInteriorPDLBar")
                                    oSpecialInteriorPDLBar.Description = "Interior PDL Bar Special Pattern"
                                    'boxing PDL Profile
                                    'Get the Species and Part for specie/profile pair
                                    Dim pdlProf As String = ""
                                    'Build the Interior/Exterior Profile for special PDL patterns based on the ProductLine
                                    If bIsVinyl = True Then
                                        pdlProf = LibraryObject.RunPKLibraryClassFunction(1008, "GrilleAppQuestionFiltering_Grids", "GetGrillePartInformation_VinylProducts", New Object() {oWindow, "Profile", "Interior", strInteriorPattern})
                                        ' A vinyl profile beginning with "MW" forces "Aluminum
                                        ' Extrusion", whatever the interior material.
                                        If pdlProf.StartsWith("MW") = True Then
                                            strPartClass = "Aluminum Extrusion"
                                        End If
                                    Else
                                        pdlProf = LibraryObject.RunPKLibraryClassFunction(1008, "GrilleAppQuestionFiltering_Grids", "GetGrillePDLPartProfile_WoodProducts", New Object() {oWindow, "Interior", strInteriorPattern, "Performance Divided Lites"})
                                    End If
                                    'Need to div product line by IsVinyl.  For wood use 1.5 W interior bar W / 3/4_D 72_L, for vinyl use 1.5_l_wm_bar_int - 72
                                    If strPDLIntProd.Contains("PVC") Then
                                        pdlProf = pdlProf & " - PVC"
                                        strPartClass = "PVC Component"

                                    End If
                                    oSpecialInteriorPDLBar.ID = pdlProf
                                    AddNewPartInstruction(oSpecialInteriorPDLBar, "Part Class", strPartClass)
                                    AddNewPartInstruction(oSpecialInteriorPDLBar, "Profile", pdlProf)
                                    AddNewPartInstruction(oSpecialInteriorPDLBar, "Part Type", "PDL Bar")
                                    ' Every PDL bar in this method, interior or exterior, first or
                                    ' second, gets the same fixed cut length of 72.
                                    AddNewPartInstruction(oSpecialInteriorPDLBar, "Cut Length", 72)
                                    AddNewPartInstruction(oSpecialInteriorPDLBar, "Species", strPDLIntProd)
                                    AddNewPartInstruction(oSpecialInteriorPDLBar, "Bar Location", "Interior")
                                    ' "Match Bars ID" is 1 for bars built from the first bar size
                                    ' and 2 for bars built from the second, pairing interior and
                                    ' exterior bars of the same pattern.
                                    AddNewPartInstruction(oSpecialInteriorPDLBar, "Match Bars ID", CStr(1))
                                    If bIsVinyl = False Then
                                        AddNewPartInstruction(oSpecialInteriorPDLBar, "1181W - PDL Drawing Required Interior", "Per Drawing")
                                    End If
                                    ' The part is added to the assembly before its loose-glazing
                                    ' instruction is written. The instruction is still written to
                                    ' the same part object.
                                    oPDLAssembly.Parts.Add(oSpecialInteriorPDLBar)
                                    If bIsLooseGlazing = True Then
                                        AddNewPartInstruction(oSpecialInteriorPDLBar, "Loose Corner Glazing Kit", "Yes")
                                    End If
                                    'Add the second interior bar only if there is an intergral light or rectangular bar
                                    If strInteriorPattern2 <> strInteriorPattern And strInteriorPattern2 <> "None" And strInteriorPattern2 <> "" Then
                                        ' The variable is reused, but the first interior bar was
                                        ' already added to Parts, so this creates a separate
                                        ' second part.
                                        oSpecialInteriorPDLBar = New MultilevelBomPart("SpecialInteriorPDLBar")
                                        oSpecialInteriorPDLBar.Description = "Interior PDL Bar Special Pattern"

                                        'Build the Interior/Exterior Profile for special PDL patterns based on the ProductLine
                                        If bIsVinyl = True Then
                                            pdlProf = LibraryObject.RunPKLibraryClassFunction(1008, "GrilleAppQuestionFiltering_Grids", "GetGrillePartInformation_VinylProducts", New Object() {oWindow, "Profile", "Interior", strInteriorPattern2})
                                            strPartClass = "Wood Part"
                                            If strPDLIntProd = "Aluminum" OrElse pdlProf.StartsWith("MW") = True Then
                                                strPartClass = "Aluminum Extrusion"
                                            End If
                                        Else
                                            pdlProf = LibraryObject.RunPKLibraryClassFunction(1008, "GrilleAppQuestionFiltering_Grids", "GetGrillePDLPartProfile_WoodProducts", New Object() {oWindow, "Interior", strInteriorPattern2, "Performance Divided Lites"})

                                        End If

                                        If strPDLIntProd.Contains("PVC") Then
                                            pdlProf = pdlProf & " - PVC"
                                            ' For vinyl, strPartClass is set again above from this
                                            ' bar's own profile; otherwise it carries over from the
                                            ' first interior bar. The PVC test can still change
                                            ' it.
                                            strPartClass = "PVC Component"
                                        End If
                                        oSpecialInteriorPDLBar.ID = pdlProf
                                        AddNewPartInstruction(oSpecialInteriorPDLBar, "Part Class", strPartClass)
                                        AddNewPartInstruction(oSpecialInteriorPDLBar, "Profile", pdlProf)
                                        AddNewPartInstruction(oSpecialInteriorPDLBar, "Part Type", "PDL Bar")
                                        AddNewPartInstruction(oSpecialInteriorPDLBar, "Cut Length", 72)
                                        AddNewPartInstruction(oSpecialInteriorPDLBar, "Species", strPDLIntProd)
                                        AddNewPartInstruction(oSpecialInteriorPDLBar, "Bar Location", "Interior")
                                        'If frg part use matchedbarsid = 1 / else bar direction vertical 3 else 2
                                        AddNewPartInstruction(oSpecialInteriorPDLBar, "Match Bars ID", CStr(2))
                                        If bIsVinyl = False Then
                                            AddNewPartInstruction(oSpecialInteriorPDLBar, "1181W - PDL Drawing Required Interior", "Per Drawing")
                                        End If
                                        oPDLAssembly.Parts.Add(oSpecialInteriorPDLBar)
                                        If bIsLooseGlazing = True Then
                                            AddNewPartInstruction(oSpecialInteriorPDLBar, "Loose Corner Glazing Kit", "Yes")
                                        End If

                                    End If
                                    ' Exterior bars always use the first-pattern profile here.
                                    ' Their material, color and finish come from exterior data,
                                    ' not from the interior values used above.
                                    Dim oSpecialExteriorPDLBar As New MultilevelBomPart("SpecialExteriorPDLBar")
                                    oSpecialExteriorPDLBar.Description = "Exterior PDL Bar Special Pattern"
                                    'boxing PDL Profile
                                    'Get the Species and Part for specie/profile pair
                                    pdlProf = ""
                                    'Build the Interior/Exterior Profile for special PDL patterns based on the ProductLine
                                    If bIsVinyl = True Then
                                        pdlProf = LibraryObject.RunPKLibraryClassFunction(1008, "GrilleAppQuestionFiltering_Grids", "GetGrillePartInformation_VinylProducts", New Object() {oWindow, "Profile", "Exterior", strInteriorPattern})
                                    Else
                                        pdlProf = LibraryObject.RunPKLibraryClassFunction(1008, "GrilleAppQuestionFiltering_Grids", "GetGrillePDLPartProfile_WoodProducts", New Object() {oWindow, "Exterior", strInteriorPattern, "Performance Divided Lites"})
                                    End If
                                    oSpecialExteriorPDLBar.ID = pdlProf
                                    'Need to div product line by IsVinyl.  For wood use 1.5 W interior bar W / 3/4_D 72_L, for vinyl use 1.5_l_wm_bar_int - 72
                                    strPartClass = "Aluminum Extrusion"
                                    ' For example, "Metal" keeps "Aluminum Extrusion" and "Pine"
                                    ' becomes "Wood Part".
                                    If strPDLExtProd.Contains("PVC") Then
                                        strPartClass = "PVC Component"
                                    ElseIf strPDLExtProd.Contains("Aluminum") = False And strPDLExtProd <> "Metal" Then
                                        strPartClass = "Wood Part"
                                    End If
                                    AddNewPartInstruction(oSpecialExteriorPDLBar, "Part Class", strPartClass)
                                    AddNewPartInstruction(oSpecialExteriorPDLBar, "Profile", pdlProf)
                                    AddNewPartInstruction(oSpecialExteriorPDLBar, "Part Type", "PDL Bar")
                                    AddNewPartInstruction(oSpecialExteriorPDLBar, "Cut Length", 72)
                                    AddNewPartInstruction(oSpecialExteriorPDLBar, "Bar Location", "Exterior")
                                    AddNewPartInstruction(oSpecialExteriorPDLBar, "Match Bars ID", CStr(1))
                                    ' Exterior bars carry the full color set (color, finish,
                                    ' Milenix code, abbreviation, QA color) and the bar material.
                                    ' Interior bars get only the species.
                                    AddNewPartInstruction(oSpecialExteriorPDLBar, "Color", StrPDLExtColor)
                                    AddNewPartInstruction(oSpecialExteriorPDLBar, "Finish Type", strFinishType)
                                    AddNewPartInstruction(oSpecialExteriorPDLBar, "Milenix Color Code", strMilenixColorCode)
                                    AddNewPartInstruction(oSpecialExteriorPDLBar, "Color Abbreviation", strKoleColAbrev)
                                    AddNewPartInstruction(oSpecialExteriorPDLBar, "Color_QA", strColRep)
                                    AddNewPartInstruction(oSpecialExteriorPDLBar, "Bar Material", strPDLExtProd)
                                    If bIsVinyl = False Then
                                        AddNewPartInstruction(oSpecialExteriorPDLBar, "1182W - PDL Drawing Required Exterior", "Per Drawing")
                                    End If
                                    oPDLAssembly.Parts.Add(oSpecialExteriorPDLBar)
                                    If bIsLooseGlazing = True Then
                                        AddNewPartInstruction(oSpecialExteriorPDLBar, "Loose Corner Glazing Kit", "Yes")
                                    End If

                                    'Add the second exterior bar only if there is an intergral light or rectangular bar
                                    If strInteriorPattern2 <> strInteriorPattern And strInteriorPattern2 <> "None" And strInteriorPattern2 <> "" Then
                                        Dim oSpecialExteriorPDLBar2 = New MultilevelBomPart("SpecialExteriorPDLBar")
                                        oSpecialExteriorPDLBar2.Description = "Exterior PDL Bar Special Pattern"
                                        If bIsVinyl = True Then
                                            ' The profile for the second exterior bar comes from
                                            ' the second bar size. No " - PVC" suffix is ever
                                            ' added to exterior profiles.
                                            pdlProf = LibraryObject.RunPKLibraryClassFunction(1008, "GrilleAppQuestionFiltering_Grids", "GetGrillePartInformation_VinylProducts", New Object() {oWindow, "Profile", "Exterior", strInteriorPattern2})
                                        Else
                                            pdlProf = LibraryObject.RunPKLibraryClassFunction(1008, "GrilleAppQuestionFiltering_Grids", "GetGrillePDLPartProfile_WoodProducts", New Object() {oWindow, "Exterior", strInteriorPattern2, "Performance Divided Lites"})
                                        End If
                                        oSpecialExteriorPDLBar2.ID = pdlProf

                                        'Need to div product line by IsVinyl.  For wood use 1.5 W interior bar W / 3/4_D 72_L, for vinyl use 1.5_l_wm_bar_int - 72
                                        AddNewPartInstruction(oSpecialExteriorPDLBar2, "Part Class", strPartClass)
                                        AddNewPartInstruction(oSpecialExteriorPDLBar2, "Profile", pdlProf)
                                        AddNewPartInstruction(oSpecialExteriorPDLBar2, "Part Type", "PDL Bar")
                                        AddNewPartInstruction(oSpecialExteriorPDLBar2, "Cut Length", 72)
                                        AddNewPartInstruction(oSpecialExteriorPDLBar2, "Bar Location", "Exterior")
                                        'If frg part use matchedbarsid = 1 / else bar direction vertical 3 else 2
                                        AddNewPartInstruction(oSpecialExteriorPDLBar2, "Match Bars ID", CStr(2))
                                        AddNewPartInstruction(oSpecialExteriorPDLBar2, "Color", StrPDLExtColor)
                                        AddNewPartInstruction(oSpecialExteriorPDLBar2, "Finish Type", strFinishType)
                                        AddNewPartInstruction(oSpecialExteriorPDLBar2, "Milenix Color Code", strMilenixColorCode)
                                        AddNewPartInstruction(oSpecialExteriorPDLBar2, "Color Abbreviation", strKoleColAbrev)
                                        AddNewPartInstruction(oSpecialExteriorPDLBar2, "Color_QA", strColRep)
                                        AddNewPartInstruction(oSpecialExteriorPDLBar2, "Bar Material", strPDLExtProd)
                                        If bIsVinyl = False Then
                                            AddNewPartInstruction(oSpecialExteriorPDLBar2, "1182W - PDL Drawing Required Exterior", "Per Drawing")
                                        End If
                                        oPDLAssembly.Parts.Add(oSpecialExteriorPDLBar2)
                                        If bIsLooseGlazing = True Then
                                            AddNewPartInstruction(oSpecialExteriorPDLBar2, "Loose Corner Glazing Kit", "Yes")
                                        End If
                                    End If

                                    ' The bar tape color is added to the assembly last, after all
                                    ' bar parts, so it appears after the copied question and sash
                                    ' instructions.
                                    AddNewAssembyInstruction(oPDLAssembly, "Bar Tape Color", CSSharedFunctions.CustomString("ReturnPDLBarTapeColor", Nothing, oWindow))
                                    If oPDLAssembly Is Nothing = False Then
                                        ' The finished assembly becomes a child of the matched
                                        ' sash/panel/frame node, not of the unit BOM itself.
                                        oSBOM.Add(oPDLAssembly)
                                    End If
                                    ' Stops after the first matched child, so later qualifying
                                    ' children cannot receive a second copy for the same glass.
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                Next
            End If
        End If
    End Sub

#End Region

End Class
