' Pairs a window's bill-of-materials assemblies with its subunits, and builds glass assemblies
' under panel or sash assemblies. Matching is positional. The code walks each list in the window's
' multilevel BOM and numbers the assemblies whose names contain "Sash" or "Panel" in the order it
' meets them. The nth one is paired with the nth insert, vent or glass subunit, or with a panel
' number read from an instruction or an assembly name. CreateGlassAssemblies uses question answers
' and product type to decide whether glass is needed, then calls CreateGlassAssembliesAndPart once
' per glass subunit, which attaches a labelled "Glass" assembly holding one glass part to the
' chosen parent. Ordinal counters are not reset between outer BOM lists, so numbering runs across
' the whole window.
Imports WeltaRia
Imports TormeVex

Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

    ''' <summary>
    ''' Returns the insert or vent subunit in the same position as oAssembly among the window's
    ''' sash, panel and, for some vinyl units, frame assemblies; returns Nothing when no position
    ''' lines up.
    ''' </summary>
    Private Function GetMatchingSlabforSashAssembly(ByVal oWindow As AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom) As AWindow

        Dim iFoundSlab As Boolean = False
        Dim bRFDoor As Boolean = False

        ' Only vinyl single hung, single slider or picture slider units count an assembly named
        ' exactly "Frame" as holding a slab.
        If CC_IsVinyl(oWindow) = True And (CC_IsSingleHung(oWindow) = True Or _
            CC_IsSingleSlider(oWindow) = True Or _
            CC_IsPictureSlider(oWindow) = True) Then

            iFoundSlab = True
            ' A vinyl single slider whose sash answers "No" to reverse operation takes the
            ' shortcut below, which returns the first vent directly.
            If CC_IsSingleSlider(oWindow) = True And oAssembly.Name.Contains("Sash") Then

                Dim sAns As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Reverse Operation", True)
                If sAns = "No" Then
                    bRFDoor = True

                End If

            End If

        End If


        Dim iPartSlabNo As Integer = 0
        For Each oMultilevelBomList As MultilevelBom In oWindow.MultiLevelBOM
            For Each oMultilevelBom As MultilevelBom In oMultilevelBomList
                ' And binds tighter than Or here, so only the frame test needs iFoundSlab, while
                ' sash and panel names always count; the whole test is bypassed when bRFDoor is
                ' set.
                If (oMultilevelBom.Name.Contains("Sash") Or oMultilevelBom.Name.Contains("Panel") Or oMultilevelBom.Name = "Frame" And iFoundSlab = True) And bRFDoor = False Then
                    ' The ordinal keeps counting across outer lists, so it is the assembly's
                    ' position in the whole BOM, not within one list.
                    iPartSlabNo = iPartSlabNo + 1
                    If oMultilevelBom Is oAssembly Then
                        ' Inserts are numbered first and vents continue the same count; for
                        ' example, with two inserts the third counted assembly maps to the first
                        ' vent.
                        Dim iSlabNo = 0
                        If oWindow.SubUnits.GetByType(SubUnitTypes.swAluminumProduct_Subunit_Insert).Count > 0 Then
                            For Each oSlab As AWindow In oWindow.SubUnits.GetByType(SubUnitTypes.swAluminumProduct_Subunit_Insert)
                                iSlabNo = iSlabNo + 1

                                If iPartSlabNo = iSlabNo Then
                                    Return oSlab
                                End If
                            Next
                        End If

                        For Each oSlab As AWindow In oWindow.SubUnits.GetByType(SubUnitTypes.swAluminumProduct_Subunit_Vent)
                            iSlabNo = iSlabNo + 1

                            If iPartSlabNo = iSlabNo Then
                                Return oSlab
                            End If
                        Next

                    End If
                ElseIf bRFDoor = True Then

                    ' The first assembly reached returns the first vent; if the window has no
                    ' vents, the loops run out and Nothing is returned.
                    For Each oSlab As AWindow In oWindow.SubUnits.GetByType(SubUnitTypes.swAluminumProduct_Subunit_Vent)
                        Return oSlab
                    Next

                End If


            Next


        Next


        Return Nothing


    End Function

    ''' <summary>
    ''' Finds the sash or panel assembly whose ordinal equals the position of the matched glass
    ''' among the window's "Glass" subunits; for example, a glass found third by FindSubUnits pairs
    ''' with the third sash or panel assembly.
    ''' </summary>
    Private Function GetMatchingSashAssemblyforGlassAssembly(ByVal oWindow As AWindow, ByVal oGlassAssembly As CommonLibrary.MultilevelBom) As CommonLibrary.MultilevelBom

        Dim mGls As AWindow = GetMatchingGlassforGlassAssembly(oWindow, oGlassAssembly)
        Dim iPartGlsNo As Integer = 0

        For Each oMultilevelBomList As MultilevelBom In oWindow.MultiLevelBOM
            For Each oMultilevelBom As MultilevelBom In oMultilevelBomList
                If oMultilevelBom.Name.Contains("Sash") Or oMultilevelBom.Name.Contains("Panel") Then
                    iPartGlsNo = iPartGlsNo + 1

                    Dim iGlsNo As Integer = 0
                    ' The glass list is rescanned for every candidate assembly, and only a
                    ' reference match at the same ordinal returns.
                    For Each oLGls As AWindow In CommonConstants.FindSubUnits(oWindow, "Glass")
                        iGlsNo = iGlsNo + 1
                        If oLGls Is mGls Then
                            If iGlsNo = iPartGlsNo Then
                                Return oMultilevelBom
                            End If
                        End If
                    Next
                End If

            Next


            ' If no sash or panel in this list matched, the first assembly whose name contains
            ' "Frame" is returned, so a later list is reached only when this one has neither.
            For Each oMultilevelBom As MultilevelBom In oMultilevelBomList
                If oMultilevelBom.Name.Contains("Frame") Then
                    Return oMultilevelBom
                End If
            Next


        Next


        Return Nothing


    End Function

    ''' <summary>
    ''' Matches through the grille assembly's "Panel Label" instruction: the value is split on
    ''' spaces, and any token equal to the current sash or panel ordinal selects that assembly;
    ''' "Panel 2" yields the tokens "Panel" and "2" and picks the second one.
    ''' </summary>
    Private Function GetMatchingSashAssemblyforGrilleBarAssembly(ByVal oWindow As AWindow, ByVal oGrilleAssembly As CommonLibrary.MultilevelBom) As CommonLibrary.MultilevelBom

        Dim iPartGlsNo As Integer = 0

        For Each oMultilevelBomList As MultilevelBom In oWindow.MultiLevelBOM
            For Each oMultilevelBom As MultilevelBom In oMultilevelBomList
                If oMultilevelBom.Name.Contains("Sash") Or oMultilevelBom.Name.Contains("Panel") Then
                    iPartGlsNo = iPartGlsNo + 1

                    Dim iGlsNo As Integer = 0

                    Dim sPrevPanelNo As String = GetInstructionValues(oGrilleAssembly.Instructions("Panel Label"))
                    Dim bFound As Boolean = False
                    For Each sPNo As String In Split(sPrevPanelNo, " ")
                        If sPNo = CStr(iPartGlsNo) Then
                            bFound = True
                            Exit For
                        End If
                    Next

                    If bFound = True Then
                        Return oMultilevelBom
                    End If

                End If

            Next


            ' Same frame fallback as the glass matcher: the first frame in a list without a match
            ' is returned.
            For Each oMultilevelBom As MultilevelBom In oMultilevelBomList
                If oMultilevelBom.Name.Contains("Frame") Then
                    Return oMultilevelBom
                End If
            Next


        Next


        Return Nothing


    End Function


    ''' <summary>
    ''' Collects glass subunits: for most products by name among direct subunits only, and for
    ''' stile-and-rail and multi-sliding doors by subunit type down to five levels deep; glass
    ''' nested deeper than that is not collected.
    ''' </summary>
    Private Function GetGlassSubAssemblies(ByVal oWindow As AWindow) As WindowList

        Dim oSubUnits As New WindowList
        If Not oWindow.ProductType.ToString.Contains("StileAndRailDoor") And Not oWindow.ProductType.ToString.Contains("MultiSlidingDoor") Then

            For Each oSubUnit As Window In oWindow.SubUnits

                If oSubUnit.SubUnitName.Contains("Glass") Then
                    oSubUnits.Add(oSubUnit)

                End If


            Next

        ElseIf oWindow.ProductType.ToString.Contains("StileAndRailDoor") Or oWindow.ProductType.ToString.Contains("MultiSlidingDoor") Then


            ' The ElseIf condition is the exact complement of the If, so exactly one branch runs;
            ' each level is checked for glass and then descended into.
            For Each oSubUnit As Window In oWindow.SubUnits
                If oSubUnit.SubUnitType = SubUnitTypes.swAluminumProduct_Subunit_Glass Then
                    oSubUnits.Add(oSubUnit)

                End If
                For Each oSubUnit2 As Window In oSubUnit.SubUnits

                    If oSubUnit2.SubUnitType = SubUnitTypes.swAluminumProduct_Subunit_Glass Then
                        oSubUnits.Add(oSubUnit2)

                    End If
                    For Each oSubUnit3 As Window In oSubUnit2.SubUnits
                        If oSubUnit3.SubUnitType = SubUnitTypes.swAluminumProduct_Subunit_Glass Then
                            oSubUnits.Add(oSubUnit3)

                        End If

                        For Each oSubUnit4 As Window In oSubUnit3.SubUnits
                            If oSubUnit4.SubUnitType = SubUnitTypes.swAluminumProduct_Subunit_Glass Then
                                oSubUnits.Add(oSubUnit4)

                            End If

                            For Each oSubUnit5 As Window In oSubUnit4.SubUnits
                                If oSubUnit5.SubUnitType = SubUnitTypes.swAluminumProduct_Subunit_Glass Then
                                    oSubUnits.Add(oSubUnit5)

                                End If

                            Next


                        Next


                    Next


                Next


            Next

        End If

        Return oSubUnits


    End Function

    ''' <summary>
    ''' Adds a glass assembly for each glass subunit, placed under the matching panel or sash
    ''' assembly from oAssemblyList, or under oUnitAssembly when none is chosen.
    ''' </summary>
    Private Sub CreateGlassAssemblies(ByVal oWindow As AWindow, ByVal oUnitAssembly As MultilevelBom, ByVal oAssemblyList As MultilevelBomList)

        If CC_IsVistaLuxeAL(oWindow) = True Then Return

        Dim bIsOtherShape As Boolean = CC_IsOtherShape(oWindow)

        ' Only stile-and-rail, multi-sliding and entry doors, or other-shape units, go on to
        ' create glass.
        If Not oWindow.ProductType.ToString.Contains("StileAndRailDoor") And Not oWindow.ProductType.ToString.Contains("MultiSlidingDoor") And Not oWindow.ProductType.ToString.Contains("EntryDoor") And bIsOtherShape = False Then Return

        Dim sGlassAnswer As String = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass", True)
        If sGlassAnswer.StartsWith("No Glass") Then Return

        Dim sPanelStyle As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Style", True)
        If sPanelStyle = "Custom Panel Style w/o Glass" Then Return
        Dim bPanelWithGlass As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel With Glass", True)
        Dim sNoGls As String = GetQuestionCurrentBackEndValue(oWindow, "Item Information", "Number of Pieces of Glass Required", True)
        Dim sCompPartTyp As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Component Part Type", True)

        ' Stops when the panel has no glass, when an other-shape unit requires zero pieces, or for
        ' a saddle-only component.
        If bPanelWithGlass = "No Glass" Or (bIsOtherShape = True And sNoGls = "0") Or sCompPartTyp = "Saddle Only" Then Return

        Dim iPartSlabNo As Integer = 0
        ' Units with inserts pair each insert, by its 1-based position, with the panel or sash
        ' assembly whose name carries the same number.
        If bIsOtherShape = False And oWindow.SubUnits.GetByType(SubUnitTypes.swAluminumProduct_Subunit_Insert).Count <> 0 Then
            For Each oSlab As AWindow In oWindow.SubUnits.GetByType(SubUnitTypes.swAluminumProduct_Subunit_Insert)

                iPartSlabNo = iPartSlabNo + 1

                For Each oMultilevelBomList As MultilevelBom In oAssemblyList


                    ' bIsOtherShape is always False inside this branch, so only names starting
                    ' with "Panel " or "Sash" qualify.
                    If oMultilevelBomList.Name.StartsWith("Panel ") Or oMultilevelBomList.Name.StartsWith("Sash") Or bIsOtherShape = True Then

                        'Get Part No from Panel Assembly NAME
                        Dim iPartSlabNo_Temp As Integer = 1
                        ' The first numeric token wins, and the default is 1: "Panel 3" gives 3,
                        ' while "Sash" or "Panel A" gives 1, so several unnumbered sash assemblies
                        ' all pair with the first insert.
                        If oMultilevelBomList.Name.Contains(" ") Then
                            For Each sPanelNo As String In Split(oMultilevelBomList.Name, " ")
                                If sPanelNo.Length > 0 Then
                                    If IsNumeric(sPanelNo) Then
                                        iPartSlabNo_Temp = CInt(sPanelNo)
                                        Exit For
                                    End If

                                End If

                            Next

                        End If


                        If iPartSlabNo_Temp = iPartSlabNo Then
                            Dim iPartGlsNo As Integer = 0
                            ' Glass numbering restarts at 1 within each insert.
                            Dim oSlabGlsList As WindowList = GetAllSubUnitsInSlabByType(oSlab, SubUnitTypes.swAluminumProduct_Subunit_Glass)
                            For Each oGls As AWindow In oSlabGlsList
                                iPartGlsNo = iPartGlsNo + 1

                                CreateGlassAssembliesAndPart(oWindow, oMultilevelBomList, oGls, iPartGlsNo, iPartSlabNo_Temp)

                            Next


                        End If

                    End If

                Next

            Next

        ElseIf bIsOtherShape = True Or oWindow.SubUnits.GetByType(SubUnitTypes.swAluminumProduct_Subunit_Insert).Count = 0 Then

            ' Without inserts, or for other shapes, glass is taken from the whole window and
            ' numbered in one running sequence.
            Dim iPartGlsNo As Integer = 0
            Dim oSlabGlsList As WindowList = GetAllSubUnitsInSlabByType(oWindow, SubUnitTypes.swAluminumProduct_Subunit_Glass)
            For Each oGls As AWindow In oSlabGlsList
                iPartGlsNo = iPartGlsNo + 1

                ' The unit assembly is the default parent; it stays the parent for other shapes,
                ' or when no nth panel or sash assembly exists.
                Dim oPanelMultilevelBomList As MultilevelBom = oUnitAssembly

                If oWindow.SubUnits.GetByType(SubUnitTypes.swAluminumProduct_Subunit_Insert).Count = 0 And bIsOtherShape = False Then

                    ' The nth glass is treated as belonging to the nth assembly whose name starts
                    ' with "Panel" or "Sash"; for example, glass 2 goes under the second such
                    ' assembly and is labelled "Panel 2".
                    iPartSlabNo = iPartGlsNo

                    Dim iPartSlabNo2_Temp As Integer = 0
                    For Each oMultilevelBomList As MultilevelBom In oAssemblyList
                        If oMultilevelBomList.Name.StartsWith("Panel") Or oMultilevelBomList.Name.StartsWith("Sash") Then
                            iPartSlabNo2_Temp = iPartSlabNo2_Temp + 1

                            If iPartSlabNo2_Temp = iPartGlsNo Then
                                oPanelMultilevelBomList = oMultilevelBomList
                                Exit For
                            End If
                        End If
                    Next

                End If

                ' For other shapes iPartSlabNo is still 0 at this point, so the designation
                ' becomes "P0".
                CreateGlassAssembliesAndPart(oWindow, oPanelMultilevelBomList, oGls, iPartGlsNo, iPartSlabNo)

            Next

        End If

    End Sub

    ''' <summary>
    ''' Builds one "Glass" assembly carrying labelling instructions and a single special-order glass
    ''' part, and appends it to oPanelAssembly.
    ''' </summary>
    Private Sub CreateGlassAssembliesAndPart(ByVal oWindow As AWindow, ByVal oPanelAssembly As MultilevelBom, ByVal oGls As AWindow, ByVal iGlassNumber As Integer, ByVal iSlabNumber As Integer)

        'Get Pos Info
        Dim sPosID As String = ""
        ' The location lookup runs only when the glass subunit holds at least one Glass item, and
        ' it goes through the library's dispatcher by class and method name.
        If oGls.glass.Count > 0 Then
            Dim oGls0 As Glass = oGls.glass(0)
            Dim oLocation As Location = LibraryObject.RunPKLibraryClassFunction(1008, "GrilleAppQuestionFiltering_Grids", "GetGlassLocation", oWindow, oGls0)
            sPosID = oLocation.ToString
        End If


        Dim sPnlNo As String = ""
        Dim oGlsAssembly As MultilevelBom = New MultilevelBom("Glass", 1)
        oGlsAssembly.Description = "Glass"

        ' Example: slab 2 and glass 1 give Panel Label "Panel 2", Panel Designation "P2", Glass
        ' Label "Panel 2" and Glass Location "Glass 1".
        sPnlNo = "Panel " & iSlabNumber
        sPosID = "P" & iSlabNumber

        'CID subunit define as panels
        Dim bIsOtherShape As Boolean = CC_IsOtherShape(oWindow)
        ' Other-shape units label the panel with the glass subunit's own name instead of a panel
        ' number.
        If bIsOtherShape = True Then
            sPnlNo = oGls.SubUnitName
        End If

        AddNewAssembyInstruction(oGlsAssembly, "Panel Label", sPnlNo)
        AddNewAssembyInstruction(oGlsAssembly, "Panel Designation", sPosID)

        Dim sGlsLabel As String = "Glass " & iGlassNumber

        ' Swinging door transoms that are not other shapes get the fixed text "Glass" for both
        ' label and location.
        If Not CC_IsSwingingDoorTransom(oWindow) Or bIsOtherShape = True Then
            AddNewAssembyInstruction(oGlsAssembly, "Glass Label", sPnlNo)
            AddNewAssembyInstruction(oGlsAssembly, "Glass Location", sGlsLabel)
        Else
            AddNewAssembyInstruction(oGlsAssembly, "Glass Label", "Glass")
            AddNewAssembyInstruction(oGlsAssembly, "Glass Location", "Glass")
        End If

        Dim oGlass As MultilevelBomPart = New MultilevelBomPart("Glass", 1)
        oGlass.Description = "Special Order Glass"
        oGlsAssembly.Parts.Add(oGlass)

        oPanelAssembly.Add(oGlsAssembly)

    End Sub

    ''' <summary>
    ''' Creates one glass assembly per Glass item of the window, directly under oUnitAssembly, and
    ''' works out its panel either from the insert holding it or by estimate; it adds an inclusion
    ''' instruction but no glass part.
    ''' </summary>
    Private Sub CreateGlassAssemblies_OLD(ByVal oWindow As AWindow, ByVal oUnitAssembly As MultilevelBom)

        If Not oWindow.ProductType.ToString.Contains("StileAndRailDoor") And Not oWindow.ProductType.ToString.Contains("MultiSlidingDoor") And Not oWindow.ProductType.ToString.Contains("EntryDoor") Then Return

        Dim sAnswer As String = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass", True)
        If sAnswer.StartsWith("No Glass") Then Return


        Dim iPnlNo As Integer = 0
        For Each oGls As Glass In oWindow.glass
            iPnlNo = iPnlNo + 1

            'Get Pos Info
            Dim oLocation As Location = LibraryObject.RunPKLibraryClassFunction(1008, "GrilleAppQuestionFiltering_Grids", "GetGlassLocation", oWindow, oGls)
            Dim sPosID As String = oLocation.ToString

            Dim sPnlNo As String = ""
            Dim oGlsAssembly As MultilevelBom = New MultilevelBom("Glass", 1)
            oGlsAssembly.Description = "Glass"

            ' The assembly is attached before its instructions are added; the instructions still
            ' land on the same object.
            oUnitAssembly.Add(oGlsAssembly)

            'If multiple panels with 3 piece, get which panel the glass is in
            Dim iSlabIndex As Integer = 0
            Dim bFound As Boolean = False
            ' Each insert's Glass items are searched by reference, and the position of the insert
            ' that holds this glass becomes the panel number.
            For Each oSlab As AWindow In oWindow.SubUnits.GetByType(SubUnitTypes.swAluminumProduct_Subunit_Insert)
                iSlabIndex = iSlabIndex + 1

                For Each oGls2 As Glass In oSlab.glass
                    If oGls2 Is oGls Then
                        bFound = True
                        Exit For
                    End If

                Next

                If bFound = True Then
                    Exit For
                End If

            Next

            If bFound = True Then
                sPnlNo = "Panel " & iSlabIndex
                sPosID = "P" & iSlabIndex
            Else

                'Estimate which panel the glass is based on number of glass vs number of panels
                Dim iNoofPanels As Integer = 0
                If Not oWindow.ParentWindowset Is Nothing Then
                    If Not oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
                        iNoofPanels = CInt(oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue)
                    End If
                End If

                If iNoofPanels > 0 Then
                    ' Spreads the glass evenly across panels: with 6 glass and 3 panels each panel
                    ' holds 2, so glass 3 gives Ceiling(3 / 2) = 2, that is "Panel 2"; the Double
                    ' result is converted to Integer on assignment.
                    iSlabIndex = Math.Ceiling(iPnlNo / (oWindow.glass.Count / iNoofPanels))
                    sPnlNo = "Panel " & iSlabIndex
                    sPosID = "P" & iSlabIndex

                Else
                    ' With no panel count, each glass gets its own panel number and the
                    ' designation keeps the location text.
                    sPnlNo = "Panel " & iPnlNo

                End If


            End If


            AddNewAssembyInstruction(oGlsAssembly, "Panel Label", sPnlNo)
            AddNewAssembyInstruction(oGlsAssembly, "Panel Designation", sPosID)

            Dim sGlsLabel As String = "Glass " & iPnlNo

            If Not CC_IsSwingingDoorTransom(oWindow) Then
                AddNewAssembyInstruction(oGlsAssembly, "Glass Label", sPnlNo)
                AddNewAssembyInstruction(oGlsAssembly, "Glass Location", sGlsLabel)
            Else
                AddNewAssembyInstruction(oGlsAssembly, "Glass Label", "Glass")
                AddNewAssembyInstruction(oGlsAssembly, "Glass Location", "Glass")
            End If


            AddIsSubUnitIncludedAssemblyInstruction(oWindow, oGlsAssembly)


        Next

    End Sub
End Class
