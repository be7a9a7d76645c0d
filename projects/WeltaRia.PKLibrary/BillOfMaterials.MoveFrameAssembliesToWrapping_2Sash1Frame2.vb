Imports WeltaRia.CommonDB
Imports WeltaRia.VSA.Common


Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials


    Private Sub MoveFrameAssembliesToWrapping_2Sash1Frame2(ByVal Common As VSACommon)
        Dim oCurrFrameInstr As TormeVex.MultilevelBom = Nothing
        ' One instruction instance is attached to every assembly flagged in this pass. The copy
        ' routines test only for the name "RemoveAssembly", so anything carrying it is left out of
        ' later copies.
        Dim oRemoveInstruction As New TormeVex.MultilevelBomInstruction("RemoveAssembly", "#$%&%")
        'Removes the frame assemblies from the main window and put them on the 2sash.
        Dim oMBOM As TormeVex.MultilevelBom
        ' Only top-level assemblies named exactly "Frame" are reworked. Each one gets its own copy
        ' and its own match window.
        For Each oMBOM In Common.MultiLevelBOM
            If oMBOM.Name = "Frame" Then
                Dim sWindowsInCurrentFrame As String = ""
                Dim oFrameMatlInstr As Object = Nothing

                sWindowsInCurrentFrame = GetInstructionValues(oMBOM.Instructions("Windows In Current Frame Summary"))

                'This will put the frame bom assemblies in the other windows that the frame assembly belongs in.
                oCurrFrameInstr = CopyBOMAssemblies(New TormeVex.MultilevelBom, oMBOM, True, True)

                Dim oWindow As AWindow
                Dim oMatchWindow As AWindow = Nothing
                For Each oWindow In Common.Windows
                    Dim sCurrentWid As String = oWindow.VisualIndicator
                    Dim bWidFound As Boolean = False
                    ' The summary must be separated by exactly ", ". An empty summary gives one
                    ' empty element, which matches only a window with an empty indicator.
                    Dim sWidArray As String() = Split(sWindowsInCurrentFrame, ", ")
                    Dim sWid As String
                    For Each sWid In sWidArray
                        If sWid = oWindow.VisualIndicator Then
                            bWidFound = True
                            Exit For
                        End If
                    Next


                    Dim oCurrentBOM As TormeVex.MultilevelBom
                    If bWidFound = True Then
                        'This is a window that is part of the unit that the frame bom assemblies need to be added to.

                        For Each oCurrentBOM In oWindow.MultiLevelBOM
                            ' This copies each of the window's top-level assemblies, with all
                            ' sub-assemblies, under the frame copy. The frame copy therefore ends
                            ' up holding the window's assemblies. The New argument only serves the
                            ' ByRef slot, because the copy is reached through its parent.
                            CopyBOMAssembliesWithAllSubAssemblies(New TormeVex.MultilevelBom, oCurrentBOM, True, oCurrFrameInstr)

                            'The frame assembly needs to be removed from all of the windows.
                            oCurrentBOM.Instructions.Add(oRemoveInstruction)

                            AddAssembyInstructionToAllSubassemblies(oCurrentBOM, oRemoveInstruction)
                        Next
                    End If


                    'Find the window that the frame assemblies need to be copied to.
                    If oMatchWindow Is Nothing AndAlso sWidArray(0) = sCurrentWid Then
                        oMatchWindow = oWindow
                    End If

                    'Remove AssemblyParts, Labor and Miscellaneous from unit windows.
                    AFilterUnitBOMAssemblies(oWindow)

                Next
                'This is being done outside of the windows loop so we do not have a problem with modifying the collections.
                oMBOM.Instructions.Add(oRemoveInstruction)


                'Put all of the bom assemblies for the frame on the 2sash and then remove them from the frame.
                If oMatchWindow IsNot Nothing AndAlso oMatchWindow.MultiLevelBOM("Frame") Is Nothing Then
                    oMatchWindow.MultiLevelBOM.Add(oCurrFrameInstr)

                    oFrameMatlInstr = oCurrFrameInstr.Instructions("Unit Location ID")
                End If

            End If
        Next
    End Sub

    Private Sub CopyBOMAssembliesWithAllSubAssembliesToMulilevelBOMList(ByRef oNewAssembly As TormeVex.MultilevelBom, ByVal oCopyAssembly As TormeVex.MultilevelBom, ByVal bCopyRoutings As Boolean, ByRef oAssemblyList As TormeVex.MultilevelBomList)
        oNewAssembly = New TormeVex.MultilevelBom
        oNewAssembly.Name = oCopyAssembly.Name
        oNewAssembly.Value = oCopyAssembly.Value
        oNewAssembly.PartNumber = oCopyAssembly.PartNumber
        oNewAssembly.BomAssemblyType = oCopyAssembly.BomAssemblyType
        oNewAssembly.Description = oCopyAssembly.Description
        oNewAssembly.Capacity = oCopyAssembly.Capacity
        oNewAssembly.DrawingReferenceID = oCopyAssembly.DrawingReferenceID
        oNewAssembly.Exist = oCopyAssembly.Exist
        oNewAssembly.Group = oCopyAssembly.Group
        oNewAssembly.LotNumber = oCopyAssembly.LotNumber
        oNewAssembly.LotNumber2 = oCopyAssembly.LotNumber2
        oNewAssembly.Machine = oCopyAssembly.Machine
        oNewAssembly.NewLot = oCopyAssembly.NewLot
        oNewAssembly.ReferenceID = oCopyAssembly.ReferenceID
        oNewAssembly.LotNumber2 = oCopyAssembly.LotNumber2
        oNewAssembly.Rush = oCopyAssembly.Rush
        oNewAssembly.ScriptHistory = oCopyAssembly.ScriptHistory
        oNewAssembly.SpecialOrder = oCopyAssembly.SpecialOrder
        oNewAssembly.WarehouseLocation = oCopyAssembly.WarehouseLocation
        oNewAssembly.Rush = oCopyAssembly.Rush
        oNewAssembly.RouteCode = oCopyAssembly.RouteCode

        Dim oCopy As TormeVex.MultilevelBomInstruction
        For Each oCopy In oCopyAssembly.Instructions
            Dim oNewCopy As TormeVex.MultilevelBomInstruction

            ' Export lines and the remove flag are never carried over, so a copy never starts out
            ' flagged.
            If oCopy.Name <> "Export Code" And oCopy.Name <> "Export Description" And oCopy.Name <> "RemoveAssembly" Then
                Dim sName As String = ""
                Dim sValue As String = ""
                sName = oCopy.Name
                sValue = oCopy.Value
                oNewCopy = New TormeVex.MultilevelBomInstruction(sName, sValue)
                oNewAssembly.Instructions.Add(oNewCopy)
            End If
        Next

        Dim oBomPart As TormeVex.MultilevelBomPart
        For Each oBomPart In oCopyAssembly.Parts
            If oBomPart.Instructions("RemoveAssembly") Is Nothing Then
                Dim oNewPart As New TormeVex.MultilevelBomPart
                oNewPart = Me.CopyBOMParts(oNewPart, oBomPart)
                oNewAssembly.Parts.Add(oNewPart)
            End If
        Next


        ' bCopyRoutings applies only to this top level, because every nested copy passes True.
        If bCopyRoutings = True Then
            Dim oWc As TormeVex.Scheduling.Workstation
            For Each oWc In oCopyAssembly.Routing
                oNewAssembly.Routing.Add(oWc)
            Next
        End If

        ' Only the top copy goes into the list. Its sub-assemblies are attached to it, not to the
        ' list.
        oAssemblyList.Add(oNewAssembly)

        'Do this is last. It will go through and populate all of the subassmebly stuff.
        Dim oAssembly As TormeVex.MultilevelBom
        ' Children flagged with RemoveAssembly are skipped together with their whole subtree.
        For Each oAssembly In oCopyAssembly
            If oAssembly.Instructions("RemoveAssembly") Is Nothing Then
                Me.CopyBOMAssembliesWithAllSubAssemblies(New TormeVex.MultilevelBom, oAssembly, True, oNewAssembly)
            End If
        Next
    End Sub

    ''' <summary>
    ''' This builds the same copy as the list version, but hangs the result under
    ''' oNewParentAssembly. The recursion depth follows the source tree.
    ''' </summary>
    Private Sub CopyBOMAssembliesWithAllSubAssemblies(ByRef oNewAssembly As TormeVex.MultilevelBom, ByVal oCopyAssembly As TormeVex.MultilevelBom, ByVal bCopyRoutings As Boolean, ByRef oNewParentAssembly As TormeVex.MultilevelBom)
        oNewAssembly = New TormeVex.MultilevelBom
        oNewAssembly.Name = oCopyAssembly.Name
        oNewAssembly.Value = oCopyAssembly.Value
        oNewAssembly.PartNumber = oCopyAssembly.PartNumber
        oNewAssembly.BomAssemblyType = oCopyAssembly.BomAssemblyType
        oNewAssembly.Description = oCopyAssembly.Description
        oNewAssembly.Capacity = oCopyAssembly.Capacity
        oNewAssembly.DrawingReferenceID = oCopyAssembly.DrawingReferenceID
        oNewAssembly.Exist = oCopyAssembly.Exist
        oNewAssembly.Group = oCopyAssembly.Group
        oNewAssembly.LotNumber = oCopyAssembly.LotNumber
        oNewAssembly.LotNumber2 = oCopyAssembly.LotNumber2
        oNewAssembly.Machine = oCopyAssembly.Machine
        oNewAssembly.NewLot = oCopyAssembly.NewLot
        oNewAssembly.ReferenceID = oCopyAssembly.ReferenceID
        oNewAssembly.LotNumber2 = oCopyAssembly.LotNumber2
        oNewAssembly.Rush = oCopyAssembly.Rush
        oNewAssembly.ScriptHistory = oCopyAssembly.ScriptHistory
        oNewAssembly.SpecialOrder = oCopyAssembly.SpecialOrder
        oNewAssembly.WarehouseLocation = oCopyAssembly.WarehouseLocation
        oNewAssembly.Rush = oCopyAssembly.Rush
        oNewAssembly.RouteCode = oCopyAssembly.RouteCode

        Dim oCopy As TormeVex.MultilevelBomInstruction
        For Each oCopy In oCopyAssembly.Instructions
            Dim oNewCopy As TormeVex.MultilevelBomInstruction

            If oCopy.Name <> "Export Code" And oCopy.Name <> "Export Description" And oCopy.Name <> "RemoveAssembly" Then
                Dim sName As String = ""
                Dim sValue As String = ""
                sName = oCopy.Name
                sValue = oCopy.Value
                oNewCopy = New TormeVex.MultilevelBomInstruction(sName, sValue)
                oNewAssembly.Instructions.Add(oNewCopy)
            End If
        Next

        Dim oBomPart As TormeVex.MultilevelBomPart
        For Each oBomPart In oCopyAssembly.Parts
            If oBomPart.Instructions("RemoveAssembly") Is Nothing Then
                Dim oNewPart As New TormeVex.MultilevelBomPart
                oNewPart = Me.CopyBOMParts(oNewPart, oBomPart)
                oNewAssembly.Parts.Add(oNewPart)
            End If
        Next


        If bCopyRoutings = True Then
            Dim oWc As TormeVex.Scheduling.Workstation
            For Each oWc In oCopyAssembly.Routing
                oNewAssembly.Routing.Add(oWc)
            Next
        End If

        ' The copy is attached before its children are filled in, so the parent already holds it
        ' if a later child copy throws.
        oNewParentAssembly.Add(oNewAssembly)

        'Do this is last. It will go through and populate all of the subassmebly stuff.
        Dim oAssembly As TormeVex.MultilevelBom
        For Each oAssembly In oCopyAssembly
            If oAssembly.Instructions("RemoveAssembly") Is Nothing Then
                Me.CopyBOMAssembliesWithAllSubAssemblies(New TormeVex.MultilevelBom, oAssembly, True, oNewAssembly)
            End If
        Next
    End Sub

    Private Sub RemoveUnitAssembliesCommonFrame(ByVal Common As VSACommon)
        Dim oRemoveInstruction As New TormeVex.MultilevelBomInstruction("RemoveAssembly", "#$%&%")

        'Removes the unit assemblies from the Common frame and put them on the unit windows.
        Dim oFrameGroups As FrameGroupCollection = Nothing
        ' Frame groups are taken from the first window only, so Common.Windows must hold at least
        ' one window.
        oFrameGroups = CSSharedFunctions.GetCommonFrameGroups(Common.Windows(0))

        If oFrameGroups IsNot Nothing AndAlso oFrameGroups.Count > 0 Then
            Dim numFrames As Integer = 0
            Dim numComplete As Integer = 0

            Dim oFrameGroup As FrameGroup
            For Each oFrameGroup In oFrameGroups
                numFrames = numFrames + 1

                Dim bWidsInCommonFrameGroup As Boolean = False

                'Confirm that all of the wids in the common frame are on the unit.
                Dim oWid As AWindow
                ' The flag turns true as soon as any one WID of the group is found among the
                ' unit's windows.
                For Each oWid In oFrameGroup.WIDs
                    Dim oCurrentWid As AWindow
                    For Each oCurrentWid In Common.Windows
                        If oCurrentWid Is oWid Then
                            bWidsInCommonFrameGroup = True
                            Exit For
                        End If
                    Next
                Next


                If bWidsInCommonFrameGroup = True Then
                    'We want to add all of the common frame assemlbies to each window that is part of the common frame group. 
                    'We need to remember the instruction for the bom assemlby so we can add them to all of the windows.
                    Dim oUnitLocationMultiBom As TormeVex.MultilevelBom = Nothing
                    Dim oFrameAssembly As TormeVex.MultilevelBom = Nothing

                    'Get the unit location where the common assemblies are currently at.
                    Dim oWindow As AWindow
                    For Each oWindow In oFrameGroup.WIDs
                        Dim oMultiBOMItem As TormeVex.MultilevelBom
                        For Each oMultiBOMItem In oWindow.MultiLevelBOM
                            ' The first top-level BOM holding a Frame child, searched window by
                            ' window, becomes the place the moved unit assemblies go.
                            If oMultiBOMItem("Frame") IsNot Nothing Then
                                oUnitLocationMultiBom = oMultiBOMItem
                                oFrameAssembly = oMultiBOMItem("Frame")

                                Exit For
                            End If
                        Next

                        If oUnitLocationMultiBom IsNot Nothing Then
                            Exit For
                        End If
                    Next


                    'Get every window that this common frame group has.
                    If oUnitLocationMultiBom IsNot Nothing And oFrameAssembly IsNot Nothing Then

                        For Each oWindow In oFrameGroup.WIDs
                            Dim bWindowFound As Boolean = False
                            Dim oCurrentWindow As AWindow
                            For Each oCurrentWindow In Common.Windows
                                If oWindow Is oCurrentWindow Then
                                    bWindowFound = True
                                    Exit For
                                End If
                            Next

                            If bWindowFound = True Then
                                'Copy the frame assemblies to all of the other windows and set the unit assemblies equal to what was copied in the previous step
                                Dim oBom As TormeVex.MultilevelBom
                                For Each oBom In oWindow.MultiLevelBOM
                                    ' Skipping the unit location keeps this loop from adding
                                    ' copies to the collection it is walking.
                                    If oBom IsNot oUnitLocationMultiBom Then
                                        Dim oBomAsm As TormeVex.MultilevelBom
                                        For Each oBomAsm In oBom
                                            Select Case oBomAsm.Name
                                                ' Glass goes under the frame assembly, and every
                                                ' other assembly goes under the unit location.
                                                Case "Glass"
                                                    'Move the glass assemblies to the frame assembly and remove them from the window.
                                                    Dim oGlassMultiBom As TormeVex.MultilevelBom = CopyBOMAssemblies(New TormeVex.MultilevelBom, oBomAsm, True, True)
                                                    oFrameAssembly.Add(oGlassMultiBom)
                                                    ' Flagging changes only Instructions, not the
                                                    ' collection being iterated, so the loop can
                                                    ' continue.
                                                    oBomAsm.Instructions.Add(oRemoveInstruction)

                                                Case Else 'This should be all other unit assemblies.
                                                    'Copy the common frame assemblies to the unit assemblies in all of the windows and remove the assembly from the common frame.
                                                    Dim oUnitMultiBom As TormeVex.MultilevelBom = CopyBOMAssemblies(New TormeVex.MultilevelBom, oBomAsm, True, True)
                                                    oUnitLocationMultiBom.Add(oUnitMultiBom)
                                                    oBomAsm.Instructions.Add(oRemoveInstruction)

                                                    ' Only two levels below each unit assembly are
                                                    ' rebuilt and flagged here. Each copy is attached to
                                                    ' the copy of its own parent.
                                                    Dim oSubBomAsm As TormeVex.MultilevelBom
                                                    For Each oSubBomAsm In oBomAsm
                                                        'Move the common asemblies from the frame to the unit asseblies.
                                                        Dim oSubUnitBomAsm As TormeVex.MultilevelBom = CopyBOMAssemblies(New TormeVex.MultilevelBom, oSubBomAsm, True, True)
                                                        oUnitMultiBom.Add(oSubUnitBomAsm)
                                                        oSubBomAsm.Instructions.Add(oRemoveInstruction)

                                                        Dim oSubSubBomAsm As TormeVex.MultilevelBom
                                                        For Each oSubSubBomAsm In oSubBomAsm
                                                            Dim oSubSubUnitBomAsm As TormeVex.MultilevelBom = CopyBOMAssemblies(New TormeVex.MultilevelBom, oSubSubBomAsm, True, True)
                                                            oSubUnitBomAsm.Add(oSubSubUnitBomAsm)
                                                            oSubSubBomAsm.Instructions.Add(oRemoveInstruction)
                                                        Next
                                                    Next
                                            End Select
                                        Next

                                    End If
                                Next
                                ' Filtering runs after the moves, so it sees this window's
                                ' assemblies already flagged.
                                AFilterUnitBOMAssemblies(oWindow)

                            End If
                        Next
                    End If

                    'Now remove the empty bom assemblies from each window.
                    Dim oWidGlass As AWindow
                    For Each oWidGlass In oFrameGroup.WIDs
                        Dim oCurrentMultiBom As TormeVex.MultilevelBom
                        For Each oCurrentMultiBom In oWidGlass.MultiLevelBOM
                            ' Count is the number of sub-assemblies, so an assembly with parts but
                            ' no sub-assemblies is flagged as empty too. This runs for every WID
                            ' of the group, even when nothing was moved above.
                            If oCurrentMultiBom.Count = 0 Then
                                oCurrentMultiBom.Instructions.Add(oRemoveInstruction)
                            End If
                        Next

                        ' This filters again, including windows already filtered during the move
                        ' step.
                        AFilterUnitBOMAssemblies(oWidGlass)
                    Next
                End If
            Next
        End If
    End Sub

End Class
