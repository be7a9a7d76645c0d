' Moves glazing bead parts out of the frame and sash assemblies of a bill of materials into a
' separate "Glazing Bead" assembly, and orders the parts and instructions of an assembly. Each
' bead part is copied into the new assembly, and the original is tagged with a shared
' "RemoveAssembly" instruction rather than deleted. The routing and instructions of each source
' assembly that gave up a part are merged into the new assembly. The sort routines rebuild a list
' from string sort keys and then look each item up again; parts get a temporary "Temp ID"
' instruction during sorting, and it is stripped once the part is placed.
Imports TormeVex
Imports TormeVex.Scheduling
Imports TormeVex.Constants
Imports ZALDETIA.PKLibrary.Constants
Imports WeltaRia
Imports ZALDETIA.WindowClassLibrary.ParadigmWinLibrary
Imports ZALDETIA.WindowClassLibrary.ParadigmWinLibrary.ExtensionFunctions
Imports ZALDETIA.WindowClassLibrary.ParadigmWinLibrary.DerivedWinProperties

Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials


    ''' <summary>
    ''' Builds one loose glazing bead assembly for the first window only (common.Windows.Item(0))
    ''' and appends it to that window's first BOM entry.
    ''' </summary>
    Private Sub AddLooseGlazingBeadAssembly(ByVal common As VSACommon)
        Dim strUnitType As String = GetQuestionCurrentBackEndValue(common.Windows.Item(0), "Unit", "Unit Type", True, "")
        'CR 2473 Start
        Dim strGlazingBeadType As String = GetQuestionCurrentBackEndValue(common.Windows.Item(0), "Glass", "Glazing Bead", True, "")
        'CR 2473 End
        Dim strSubUnitType As String = GetQuestionCurrentBackEndValue(common.Windows.Item(0), "Unit", "Sub Unit Type", True, "")
        Dim strReverseOperation As String = ""
        ' Continues only when the unit type is "Glass Only" or "Frame Only" and the glazing bead
        ' answer is "Included". Any other combination returns before anything is changed.
        If Not (strUnitType = "Glass Only" Or strUnitType = "Frame Only") Or Not strGlazingBeadType = "Included" Then Return
        ' An empty multilevel BOM returns here, so the later MultiLevelBOM(0) access always has an
        ' entry.
        If common.Windows.Item(0).MultiLevelBOM.Count = 0 Then Return
        Dim oNewAssembly As New MultilevelBom("Glazing Bead", 1.0F)
        oNewAssembly.Description = "Glazing Bead"
        Dim isPictureSlider As Boolean = CC_IsPictureSlider(common.Windows.Item(0))
        Dim isSingleSlider As Boolean = CC_IsSingleSlider(common.Windows.Item(0))
        Dim isSwingingDoorTransom As Boolean = CC_IsSwingingDoorTransom(common.Windows.Item(0))
        Dim isExteriorDoor As Boolean = CC_IsExteriorDoor(common.Windows.Item(0))
        strReverseOperation = GetQuestionCurrentBackEndValue(common.Windows.Item(0), "Unit", "Reverse Operation", True, "")
        ' BOM_AddRouteCodes and the loop below add routes through this list, which is taken from
        ' the new assembly's Routing.
        Dim colRoutings As ArrayList = oNewAssembly.Routing
        ' Holds the IDs of the routes already added, as a "/"-terminated list. For example, after
        ' IDs 10 and 20 it is "10/20/", so "/10/20/" contains "/20/" and a second route 20 is
        ' skipped.
        Dim strSpecies As String = ""
        Dim strGlazingBeadSpecFinishColor As String = GetQuestionCurrentBackEndValue(common.Windows.Item(0), "Species-Finish-Color", "Exterior Coating", True, "")
        ' A single instruction object is shared by every original part that is marked for removal.
        Dim oRemoveInstruction As New MultilevelBomInstruction("RemoveAssembly", "#$%&%")
        Dim strSeries As String = common.Windows(0).SeriesName
        Dim blnUserOnDevServer As Boolean = CC_IsUserOnDevServer(common.Windows.Item(0))
        ' Only top-level assemblies whose names contain "Frame" or "Sash" are considered.
        For Each oAssembly As MultilevelBom In common.Windows.Item(0).MultiLevelBOM(0)
            If oAssembly.Name.Contains("Frame") Or oAssembly.Name.Contains("Sash") Then
                Dim blnCheck As Boolean = False

                ' The sub unit type decides which frame and sash assemblies may give up bead
                ' parts. An unrecognised value falls to Case Else and accepts every assembly.
                Select Case strSubUnitType
                    Case "All"
                        blnCheck = True
                    Case "Left & Right"
                        Select Case oAssembly.Name
                            Case "Sash - Left", "Sash - Right"
                                blnCheck = True
                            Case Else
                        End Select
                    Case "Left & Left Center"
                        Select Case oAssembly.Name
                            Case "Sash - Left", "Sash - Center/Left"
                                blnCheck = True
                            Case Else
                        End Select
                    Case "Right Center & Right"
                        Select Case oAssembly.Name
                            Case "Sash - Right", "Sash - Center/Right"
                                blnCheck = True
                            Case Else
                        End Select
                    Case "Top"
                        Select Case oAssembly.Name
                            Case "Sash - Top", "Frame"
                                blnCheck = True
                            Case Else
                        End Select
                    Case "Left"
                        Select Case oAssembly.Name 'EN-4199 Removed Latitude Series condition.
                            Case "Sash - Left", "Frame"
                                ' For a single slider, "Sash - Left" always qualifies and "Frame"
                                ' qualifies only when Reverse Operation is "Yes". A picture slider
                                ' takes only the sash. Any other unit takes both.
                                If isSingleSlider And ((oAssembly.Name = "Frame" And strReverseOperation = "Yes") Or (oAssembly.Name = "Sash - Left")) Then 'EN-4199 Added this condition for SDLs.
                                    blnCheck = True
                                ElseIf isPictureSlider And Not oAssembly.Name = "Frame" Then
                                    blnCheck = True
                                ElseIf Not isSingleSlider And Not isPictureSlider Then 'EN-4199
                                    blnCheck = True
                                End If
                            Case Else
                        End Select
                    Case "Left Center"
                        Select Case oAssembly.Name
                            Case "Sash - Center/Left"
                                blnCheck = True
                            Case Else
                        End Select
                    Case "Center"
                        Select Case oAssembly.Name 'Scr#636 Modified code to allow center sashes
                            Case "Sash - Center", "Frame"
                                blnCheck = True
                            Case Else
                        End Select
                    Case "Right Center"
                        Select Case oAssembly.Name
                            Case "Sash - Center/Right"
                                blnCheck = True
                            Case Else
                        End Select
                    Case "Right"
                        Select Case oAssembly.Name 'EN-4199 Removed Latitude Series condition
                            Case "Sash - Right", "Frame"
                                ' This mirrors the "Left" case, but "Frame" qualifies for a single
                                ' slider only when Reverse Operation is "No".
                                If isSingleSlider And ((oAssembly.Name = "Frame" And strReverseOperation = "No") Or (oAssembly.Name = "Sash - Right")) Then 'EN-4199 Added this condition for SDL modification
                                    blnCheck = True
                                ElseIf isPictureSlider And Not oAssembly.Name = "Frame" Then 'EN-4199
                                    blnCheck = True
                                ElseIf Not isSingleSlider And Not isPictureSlider Then
                                    blnCheck = True
                                End If
                            Case Else
                        End Select
                    Case "Bottom"
                        ' "Bottom" takes only the bottom sash; the frame is never included here.
                        Select Case oAssembly.Name
                            Case "Sash - Bottom"
                                blnCheck = True
                        End Select
                    Case Else
                        blnCheck = True
                End Select


                If blnCheck Then
                    Dim blnAssemblyExists As Boolean = False
                    ' Matches on a Part Type of exactly "Glazing Bead"; parts without a Part Type
                    ' instruction are skipped.
                    For Each oPart As MultilevelBomPart In oAssembly.Parts
                        If Not oPart.Instructions.Item("Part Type") Is Nothing Then
                            If oPart.Instructions.Item("Part Type").Value = "Glazing Bead" Then
                                blnAssemblyExists = True
                                ' The label is added to the original part before CopyBOMParts
                                ' runs, so it is already on the part when the copy is made and the
                                ' source assembly name is recorded.
                                Dim oNewInstruction As New MultilevelBomInstruction("Assembly Label", oAssembly.Name)
                                oPart.Instructions.Add(oNewInstruction)
                                ' Both unit types take the same steps: copy the part into the new
                                ' assembly, then tag the original with the shared remove
                                ' instruction.
                                If strUnitType = "Frame Only" Then
                                    Dim oNewPart As New MultilevelBomPart
                                    oNewPart = CopyBOMParts(oNewPart, oPart)
                                    oPart.Instructions.Add(oRemoveInstruction)
                                    oNewAssembly.Parts.Add(oNewPart)
                                Else

                                    Dim oNewPart As New MultilevelBomPart

                                    oNewPart = CopyBOMParts(oNewPart, oPart)
                                    oPart.Instructions.Add(oRemoveInstruction)
                                    oNewAssembly.Parts.Add(oNewPart)

                                End If
                            End If
                        End If
                    Next

                    ' Routing and instructions are merged only from assemblies that gave up at
                    ' least one bead part.
                    If blnAssemblyExists Then
                        For Each oRoute As Workstation In oAssembly.Routing
                            If Not ("/" & strSpecies).Contains("/" & oRoute.ID & "/") Then
                                colRoutings.Add(oRoute)
                                strSpecies &= oRoute.ID & "/"
                            End If
                        Next

                        'CR 2473 Start
                        Select Case strSeries
                            ' The loose route code is added once for every contributing assembly.
                            ' Its name and code value depend on the series.
                            Case Is = "Teutonic Series", "Forgent Series"
                                BOM_AddRouteCodes(colRoutings, "Manawa Loose 2", 182, 0, 0.0)
                            Case Else
                                'EN-2505 Changed the assembly name for Next Gen
                                BOM_AddRouteCodes(colRoutings, "Manawa Loose", 62, 0, 0.0)
                        End Select
                        'CR 2473 End
                        If strGlazingBeadSpecFinishColor = "Yes" AndAlso Not oAssembly.Instructions.Item("1067M - Paint Label") Is Nothing Then
                            BOM_AddRouteCodes(colRoutings, "Manawa Paint Shop", 8, 0, 0.0)
                        End If

                        ' Instructions are merged first come, first kept: a name already present
                        ' on the new assembly is not added again. "Is Subunit Included" is never
                        ' copied.
                        For Each oInstruction As MultilevelBomInstruction In oAssembly.Instructions
                            If Not oInstruction.Name = "Is Subunit Included" Then
                                If oNewAssembly.Instructions.Item(oInstruction.Name) Is Nothing Then
                                    If Not strUnitType = "Frame Only" Then

                                        oNewAssembly.Instructions.Add(oInstruction)
                                    ElseIf strUnitType = "Frame Only" Then
                                        ' For "Frame Only" units, instructions whose names start
                                        ' with "1018M" or "1036M" are left behind.
                                        If Not oInstruction.Name.StartsWith("1018M") And Not oInstruction.Name.StartsWith("1036M") Then
                                            oNewAssembly.Instructions.Add(oInstruction)
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
            End If
        Next
        ' A Latitude Series exterior door gets no separate assembly unless it is also a swinging
        ' door transom, although its original parts were already tagged above. The assembly is
        ' added only if it holds at least one part.
        If Not (common.Windows.Item(0).SeriesName = "Latitude Series" And isExteriorDoor) Or isSwingingDoorTransom Then
            If oNewAssembly.Parts.Count > 0 Then common.Windows.Item(0).MultiLevelBOM(0).Add(oNewAssembly)
        End If
    End Sub

    ''' <summary>
    ''' For Fen-Tech units in the Windquest Series, moves the glazing bead parts of the frame
    ''' into a separate assembly and marks the originals for removal. For grid units,
    ''' marks the frame head, sides, sash stop head and top glazing bead parts for removal.
    ''' </summary>
    Private Sub AddAssembliesThatVendorDoesNotProvide(ByVal Common As VSACommon)

        ' As in the method above, one instruction object is shared by every part and assembly
        ' tagged in this call.
        Dim oRemoveInstruction As New MultilevelBomInstruction("RemoveAssembly", "#$%&%")
        ' Every window is visited, but the series test reads the series of window 0 for all of
        ' them.
        For intCounter As Integer = 0 To Common.Windows.Count - 1
            Dim blnFenTechUnit As Boolean = CC_IsFenTechUnit(Common.Windows.Item(intCounter))
            If blnFenTechUnit And Common.Windows.Item(0).SeriesName.ToString = "Windquest Series" And Not Common.Windows(intCounter).ProductType = ProductTypes.Grid Then

                ' Each qualifying non-grid window gets its own new assembly.
                Dim oNewAssembly As New MultilevelBom("Glazing Bead", 1.0F)
                oNewAssembly.Description = "Glazing Bead"
                Dim colRoutings As ArrayList = oNewAssembly.Routing

                For Each oAssembly As MultilevelBom In Common.Windows(intCounter).MultiLevelBOM(0)
                    If oAssembly.Name = "Frame" Then
                        For Each oPart As MultilevelBomPart In oAssembly.Parts
                            If Not oPart.Instructions.Item("Part Type") Is Nothing Then
                                ' Uses Contains rather than equality, so any Part Type that
                                ' includes "Glazing Bead" is moved.
                                If oPart.Instructions.Item("Part Type").Value.Contains("Glazing Bead") Then
                                    Dim oNewPart As New MultilevelBomPart
                                    oNewPart = CopyBOMParts(oNewPart, oPart)
                                    oNewAssembly.Parts.Add(oNewPart)
                                    oPart.Instructions.Add(oRemoveInstruction)
                                End If
                            End If
                        Next
                        ' Runs after the bead parts are copied and tagged, so it sees the remove
                        ' instructions.
                        FilterMultiLevelBOMPartList(oAssembly.Parts)

                        'AR-2510
                        BOM_AddRouteCodes(colRoutings, "Manawa Specials", 67, 0, 0.0)
                        ' params(3) declares four elements, indices 0 to 3. The first three stay
                        ' fixed, and index 3 is overwritten with each route's description before
                        ' the call.
                        Dim params(3) As Object
                        params(0) = Common
                        params(1) = Common.Windows(intCounter)
                        params(2) = oAssembly
                        'add Routing Codes

                        For Each r As Workstation In colRoutings
                            params(3) = r.Description
                            ' Library class function 1029 is called once for each route in
                            ' colRoutings, including the "Specials" code added just above.
                            DirectCast(Me, ParadigmPlus.VSAPKLibrary).LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "AddLeadTimeRoutingInstructionsToAssemblies", params)
                        Next
                        ' All frame instructions are copied without checking names, and then the
                        ' frame assembly itself is tagged for removal.
                        For Each oInstruction As MultilevelBomInstruction In oAssembly.Instructions
                            oNewAssembly.Instructions.Add(oInstruction)
                        Next
                        oAssembly.Instructions.Add(oRemoveInstruction)
                    End If
                Next
                ' Unlike AddLooseGlazingBeadAssembly, the new assembly is added even when no bead
                ' parts were found.
                Common.Windows(intCounter).MultiLevelBOM(0).Add(oNewAssembly)
            ElseIf blnFenTechUnit And Common.Windows.Item(0).SeriesName.ToString = "Windquest Series" And Common.Windows(intCounter).ProductType = ProductTypes.Grid Then
                For Each oAssembly As MultilevelBom In Common.Windows(intCounter).MultiLevelBOM(0)
                    If oAssembly.Name = "Frame" Then
                        For Each oPart As MultilevelBomPart In oAssembly.Parts
                            ' VB's And binds tighter than Or, so the last test needs both "Glazing
                            ' Bead" and "Top" in the description, while the first four match
                            ' alone.
                            If oPart.Description.Contains("Frame Head") Or oPart.Description.Contains("Frame Left Side") _
                            Or oPart.Description.Contains("Frame Right Side") Or oPart.Description.Contains("Sash Stop Head") _
                            Or oPart.Description.Contains("Glazing Bead") And oPart.Description.Contains("Top") Then
                                oPart.Instructions.Add(oRemoveInstruction)
                            End If
                        Next
                    End If
                Next

            End If
        Next
    End Sub

    ''' <summary>
    ''' Reorders the instructions of an assembly using numeric sort keys looked up per instruction
    ''' name, and then replaces the instruction list.
    ''' </summary>
    Private Sub SortAssemblyInstructions(ByVal Common As VSACommon, ByVal oAssembly As MultilevelBom)
        Dim intCounter As Integer
        Dim colSortData As New ArrayList
        For Each oInstruction As MultilevelBomInstruction In oAssembly.Instructions
            Dim strName As String = oInstruction.Name
            Dim strSortKey As String = "0"
            ' Looks up the instruction name in attribute table "242", with "-" as the default. A
            ' result that is not numeric, such as that default, leaves the key at "0".
            Dim strTempKey = CommonConstants.PK_LookupAttribute(Common.Windows.Item(0), "242", "SortAssemblyInstructions", strName, "-")
            If IsNumeric(strTempKey) Then
                strSortKey = strTempKey
            End If
            ' The entries are strings, so the order follows text rather than numbers: "10,Cut"
            ' comes before "2,Bore". Equal keys fall back to ordering by name.
            colSortData.Add(strSortKey & "," & strName)
        Next
        colSortData.Sort()
        Dim colNewInstructions As New MultilevelBomInstructionList
        For intCounter = 0 To colSortData.Count - 1
            ' A split limit of 2 keeps any commas inside an instruction name as part of
            ' arValues(1).
            Dim arValues() As String = Split(colSortData.Item(intCounter), ",", 2)
            Dim strName As String = arValues(1)
            ' Each sorted entry is fetched again from the original list by name.
            colNewInstructions.Add(oAssembly.Instructions.Item(strName))
        Next
        oAssembly.Instructions = colNewInstructions
    End Sub

    ''' <summary>
    ''' Orders parts by the text "ID|Description|TempID" and rebuilds the part list in that order.
    ''' </summary>
    Private Sub SortPartsList(ByVal Common As VSACommon, ByVal oAssembly As MultilevelBom)
        Dim intCounter As Integer
        ' Temp IDs are numbered after this first Sort, so they follow its order and set apart
        ' parts with the same ID and description.
        oAssembly.Parts.Sort()
        Dim colSortData As New ArrayList
        Dim intID As Integer = 0
        For Each oPart As MultilevelBomPart In oAssembly.Parts
            ' The temporary instruction lets the loop below find exactly the part each sorted
            ' entry stands for.
            AddNewPartInstruction(oPart, "Temp ID", intID)
            Dim strDescription As String = oPart.Description
            colSortData.Add(oPart.ID & "|" & strDescription & "|" & intID)
            intID += 1
        Next
        colSortData.Sort()
        Dim colNewParts As New MultilevelBomPartList
        For intCounter = 0 To colSortData.Count - 1
            Dim arValues() As String = Split(colSortData.Item(intCounter), "|", 3)
            Dim strID As String = arValues(0)
            Dim strDescription As String = arValues(1)
            Dim strTempID As String = arValues(2)
            ' Scans every part for every sorted entry, so the work grows with the square of the
            ' part count.
            For Each oPart As MultilevelBomPart In oAssembly.Parts
                If oPart.ID = strID And oPart.Description = strDescription Then
                    If Not oPart.Instructions.Item("Temp ID") Is Nothing Then
                        If oPart.Instructions.Item("Temp ID").Value = strTempID Then
                            colNewParts.Add(oPart)
                            ' The temporary instruction is removed as soon as the part is placed
                            ' in the new list.
                            RemoveSortInstruction(oPart.Instructions)
                        End If
                    End If
                End If
            Next
        Next
        ' The new list is attached to a throwaway assembly and then assigned to the target's
        ' Parts.
        Dim oTempAssembly As New MultilevelBom("Sort", 0.0F)
        oTempAssembly.Parts = colNewParts
        oAssembly.Parts = oTempAssembly.Parts
    End Sub

    ''' <summary>
    ''' Removes the last instruction when the Temp ID value equals that last entry's value, so it
    ''' relies on Temp ID having been appended last. The checks read a clone, and the removal acts
    ''' on the original list.
    ''' </summary>
    Private Sub RemoveSortInstruction(ByRef oList As TormeVex.MultilevelBomInstructionList)
        Dim oCloneList As MultilevelBomInstructionList = CloneMultiLevelBOMInstructionList(oList)
        Dim cnt As Integer = 0
        If Not oCloneList.Item("Temp ID") Is Nothing Then
            ' cnt is still 0 here, so the index removed is always Count - 1.
            If oCloneList.Item("Temp ID").Value = oCloneList.Item(oCloneList.Count - 1).Value Then
                Dim i As Integer = oCloneList.Count - 1
                oList.RemoveAt(i - cnt)
                cnt += 1
            End If


        End If

    End Sub


    ''' <summary>
    ''' Removes every instruction with the given name. The scan runs over a clone so that removals
    ''' do not disturb the loop.
    ''' </summary>
    Private Sub RemovePartInstruction(ByRef oList As TormeVex.MultilevelBomInstructionList, ByVal strInstructionName As String)
        Dim intCounter As Integer
        Dim oCloneList As MultilevelBomInstructionList = CloneMultiLevelBOMInstructionList(oList)
        Dim cnt As Integer = 0
        ' A clone that is Nothing or empty leaves the list unchanged.
        If Not oCloneList Is Nothing AndAlso oCloneList.Count > 0 Then
            For intCounter = 0 To oCloneList.Count - 1
                Dim strName As String = oCloneList(intCounter).Name
                If strName = strInstructionName Then

                    ' Each earlier removal shifts later items down by one. For example, matches at
                    ' clone indices 1 and 3 remove index 1, then index 3 - 1 = 2.
                    oList.RemoveAt(intCounter - cnt)
                    cnt += 1
                End If
            Next
        End If
    End Sub

End Class
