' These two methods assign the assemblies of an 1100W/1081W order to shipping crates.
' Add_1100W_AssemblyShippingLabel flattens the BOM trees into one list and gives each assembly a
' crate label, a description, and for frame-type items a label quantity and a sort key. Frame-type
' assemblies share one crate label, while most panel or sash assemblies advance a crate counter.
' Add_1081W_CratePartsList reads back the "1100K - Assembly Shipping Label" instruction and builds
' one crate parts-list BOM per new label, so it has nothing to group on unless that instruction is
' already present. Both methods branch on the "Frame Assembly" answer of the first window.
Imports WeltaRia
Imports ZALDETIA.DataAccessInterface
Imports TormeVex

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits VSAPKLibrary

#Region "Bradedor Specific"

#Region "DC - 1100W"

    Private Sub Add_1100W_AssemblyShippingLabel(ByVal Common)
        ' Only the first window's answer is read, and it steers every assembly below. It is
        ' matched exactly against "Frame Setup" and "Frame Setup and Stationary Panel(s)
        ' Installed", and by substring against "Setup" and "Knocked Down".
        Dim craten As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.windows(0), "Unit", "Frame Assembly", True)
        ' For sliding doors, screens get no label, frame labels come from "Setup"/"Knocked Down",
        ' and panels may take their "Panel Label" text.
        Dim isfd = CSSharedFunctions.CC_IsSlidingDoor(Common.Windows(0))
        ' This is the shared crate for frame-type assemblies. Once a frame-type item is labelled,
        ' it holds the suffixed label that later items reuse.
        Dim crate As String = "Crate 1"

        Dim wdw As WeltaRia.AWindow
        Dim bom1, bom2 As TormeVex.MultilevelBom
        Dim bomName As String
        Dim extensionNumber As Integer
        Dim sortAssemblies As Integer
        Dim tempCrate As String

        Dim mbl As New MultilevelBomList


        'the breakdown of the BOM tree must be done first before instructions can be added
        For Each wdw In Common.Windows
            ' Only the children of each window's top-level BOM nodes are collected, not the
            ' top-level nodes themselves.
            For Each bom1 In wdw.MultiLevelBOM
                For Each bom2 In bom1
                    mbl.Add(bom2)
                Next
            Next
        Next
        ' Top-level nodes of the common BOM are added whole. They come after all window children,
        ' so they are labelled last.
        For Each bom1 In Common.MultiLevelBOM
            'skip Window BOM object; from earlier Add 1100W code
            If bom1.Name <> "Parent Window Assembly Instructions" Then
                mbl.Add(bom1)
            End If
        Next
        ' The counter starts at 1, so the first counted panel lands in "Crate 2" while frame-type
        ' items sit in crate 1.
        extensionNumber = 1
        For Each bom1 In mbl
            bomName = bom1.Name
            ' Any jamb variant is folded into one name so it matches the "Extension Jambs" case;
            ' the real name is still used below.
            If bom1.Name.Contains("Extension Jamb") Then bomName = "Extension Jambs"
            Select Case bomName
                Case "Frame", "Exterior Casing/Accessories", "Extension Jambs", "Accessory Pack", "Screen", "Screen w/Astragal", "Mull Components", "Screen - w/Astragal"
                    ' Sliding-door screens are skipped entirely and receive no instructions.
                    If isfd And bom1.Name.Contains("Screen") Then Continue For
                    tempCrate = crate

                    ' Example: "Frame Setup" gives "Frame Setup - Installation Instructions
                    ' Enclosed". A sliding door answered "...Knocked Down..." gives "Frame Knocked
                    ' Down - ...". Any other answer keeps the current crate label.
                    If craten = "Frame Setup" Then
                        tempCrate = "Frame Setup"
                    ElseIf isfd Then
                        If craten.Contains("Setup") Then
                            tempCrate = "Frame Setup"
                        ElseIf craten.Contains("Knocked Down") Then
                            tempCrate = "Frame Knocked Down"
                        End If
                    End If

                    ' Because crate is overwritten with the suffixed text, the second frame-type
                    ' item starts from an already-suffixed label. This check keeps the suffix from
                    ' being appended twice.
                    If Not tempCrate.Contains("Installation Instructions Enclosed") Then
                        tempCrate = tempCrate + " - Installation Instructions Enclosed"
                    End If

                    crate = tempCrate
                    AddNewAssemblyInstruction(bom1, "1100K - Assembly Shipping Label", crate)
                    AddNewAssemblyInstruction(bom1, "Assembly Shipping Description", bom1.Name)
                    AddNewAssemblyInstruction(bom1, "Shipping Label Quantity", 2)

                    ' Sort keys: Frame 1, casing 2, any jamb 3, any screen (including astragal
                    ' screens) 4, accessory pack 5, and everything else (such as Mull Components)
                    ' 10.
                    sortAssemblies = 0
                    If bom1.Name = "Frame" Then
                        sortAssemblies = 1
                    ElseIf bom1.Name = "Exterior Casing/Accessories" Then
                        sortAssemblies = 2
                    ElseIf bom1.Name.Contains("Extension Jamb") Then
                        sortAssemblies = 3
                    ElseIf bom1.Name.Contains("Screen") Then
                        sortAssemblies = 4
                    ElseIf bom1.Name = "Accessory Pack" Then
                        sortAssemblies = 5
                    Else
                        sortAssemblies = 10
                    End If

                    AddNewAssemblyInstruction(bom1, "Sort Assemblies", sortAssemblies)
                Case Else
                    ' When stationary panels ship installed, Fixed, Stat and Sidelite panels ride
                    ' in whatever crate currently holds. That is "Crate 1" unless a frame-type
                    ' item was already labelled. They do not advance the counter and get no sort
                    ' key. The inner AndAlso keeps the value lookups from running when "Panel
                    ' Hinging" is absent.
                    If craten = "Frame Setup and Stationary Panel(s) Installed" And (bom1.Instructions("Panel Hinging") IsNot Nothing AndAlso (bom1.Instructions("Panel Hinging").Value = "Fixed" Or bom1.Instructions("Panel Hinging").Value = "Stat" Or bom1.Instructions("Panel Hinging").Value = "Sidelite")) Then
                        tempCrate = crate
                        AddNewAssemblyInstruction(bom1, "1100K - Assembly Shipping Label", tempCrate)
                        AddNewAssemblyInstruction(bom1, "Assembly Shipping Description", bom1.Name)
                        AddNewAssemblyInstruction(bom1, "Shipping Label Quantity", 2)

                    Else

                        'panel assemblies is "standard", crate is incremented for each panel
                        If craten = "Frame Setup" And (bom1.Name = "Panel 1" Or bom1.Name = "Sash" Or bom1.Name = "Sash - Left") Then
                            'skip the loading of panel #1 into crate #2
                        Else
                            ' Example: with "Frame Setup" the frame is labelled "Frame Setup -
                            ' ...", so Panel 1 stays in "Crate 1" and the next panel gets "Crate
                            ' 2". Otherwise the first panel gets "Crate 2".
                            extensionNumber += 1
                        End If
                        tempCrate = "Crate " & extensionNumber
                        'add installation order to part
                        If Not (bom1.Instructions("Panel Installation Order") Is Nothing) Then
                            ' Example: counter 3 with order "2" gives "Crate 3 - 2".
                            tempCrate = tempCrate + " - " + bom1.Instructions("Panel Installation Order").Value
                        End If
                        If isfd And bom1.Instructions("Panel Label") IsNot Nothing Then
                            ' For sliding doors the panel's own label replaces the whole text,
                            ' crate number included, although the counter has still advanced.
                            tempCrate = bom1.Instructions("Panel Label").Value
                        End If
                        ' Panels get no label quantity or sort key here, unlike frame-type
                        ' assemblies.
                        AddNewAssemblyInstruction(bom1, "1100K - Assembly Shipping Label", tempCrate)
                        AddNewAssemblyInstruction(bom1, "Assembly Shipping Description", bom1.Name)
                    End If


            End Select
        Next

    End Sub


#End Region


#Region "DC - 1081W"

    ''' <summary>
    ''' Builds one crate parts-list child per new label and nests it under the first assembly found
    ''' with that label.
    ''' </summary>
    Private Sub Add_1081W_CratePartsList(ByVal Common)
        Dim bwc As TormeVex.MultilevelBomList
        bwc = New TormeVex.MultilevelBomList
        Dim tempPartNumber As String
        Dim tempCrate, craten As String
        Dim wdw As WeltaRia.AWindow
        Dim bom1, bom2 As TormeVex.MultilevelBom
        Dim partslist_new As TormeVex.MultilevelBom
        Dim route As System.Collections.ArrayList
        Dim [global] As TormeVex.MultilevelBomInstruction
        Dim crateNumber As Integer
        Dim setting As String
        Dim accessoryPackageCrate As Single
        Dim partslist As TormeVex.MultilevelBomPart
        Dim exteriorCasingApplied, jambApplied As String
        Dim screenType As String

        ' The product tree name picks the frame's accessory components, the route, and the Multi
        ' Slide frame handling.
        screenType = CSSharedFunctions.CustomString("ReturnProductTreeName", Nothing, Common.Windows(0))

        craten = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.windows(0), "Unit", "Frame Assembly", True)


        'the breakdown of the BOM tree must be done first before instructions can be added
        For Each wdw In Common.Windows
            For Each bom1 In wdw.MultiLevelBOM
                For Each bom2 In bom1
                    ' Only window BOM children are scanned, minus automation kits. Common-BOM
                    ' assemblies labelled by the 1100W method are not visited.
                    If bom2.Name <> "Automation Kit" Then
                        bwc.Add(bom2)
                    End If
                Next
            Next
        Next

        ' Labels already used are appended here with ", ". A new label is detected by a substring
        ' test against this accumulated text.
        tempCrate = ""
        ' This is the sort key for assemblies that are neither frame nor panel. It is not reset
        ' per assembly, so such an item keeps the last value set: 100, 10 after a panel, or 5
        ' after a frame.
        crateNumber = 100
        For Each bom1 In bwc

            If Not (bom1.Instructions("1100K - Assembly Shipping Label") Is Nothing) Then
                ' In setup mode the frame is skipped and its label is not recorded, so a later
                ' assembly with the same label still gets a parts list.
                If Not (tempCrate.Contains(bom1.Instructions("1100K - Assembly Shipping Label").Value)) Then
                    'frame setups instrux are different

                    If (bom1.Name = "Frame" And craten.Contains("Setup")) Then
                        'NAME is in 1100K step
                    Else
                        tempCrate = tempCrate & bom1.Instructions("1100K - Assembly Shipping Label").Value & ", "
                        'Step #1 done, add to part list
                        partslist_new = New CommonLibrary.MultilevelBom(bom1.Instructions("1100K - Assembly Shipping Label").Value, 1)
                        ' Only Multi Slide Door frames have crate parts moved into the new list
                        ' before components are added.
                        If screenType = "Multi Slide Door" And bom1.Name = "Frame" Then
                            MoveSlideWorksCratePartToCrate1(Common.windows(0), bom1, partslist_new)
                        End If


                        setting = bom1.Name
                        ' Example: "Panel 2" whose "Astragal Location" contains "Stile" becomes
                        ' "Panel w/Astragal". Any sash becomes "Panel".
                        If bom1.Name.Contains("Panel") Or bom1.Name.Contains("Sash") Then
                            setting = "Panel"
                            crateNumber = 10
                            If bom1.Name.Contains("Panel") And Not (bom1.Instructions("Astragal Location") Is Nothing) Then
                                If bom1.Instructions("Astragal Location").Value.Contains("Stile") Then setting = "Panel w/Astragal"
                            End If
                        End If

                        If bom1.Name = "Frame" Then
                            'frame accessories: story pole or accessory pkg, retractable screen, handle, exterior casing, extension jambs
                            accessoryPackageCrate = 1
                            ' Components are numbered in order. For folding products this is Story
                            ' Pole 1 and Accessory Package 2, then screen, handle, casing and
                            ' jambs continue from 3. Multi Slide starts with Accessory Package 1,
                            ' and other types start with the screen.
                            If screenType = "Folding Door" Or screenType = "Folding Window" Or screenType = "Multi Slide Door" Then
                                If screenType = "Folding Door" Or screenType = "Folding Window" Then
                                    AddNewAssemblyInstruction(partslist_new, "Crate Component " & accessoryPackageCrate, "Story Pole (2)")
                                    accessoryPackageCrate += 1
                                End If
                                AddNewAssemblyInstruction(partslist_new, "Crate Component " & accessoryPackageCrate, "Accessory Package")
                                accessoryPackageCrate += 1
                            End If


                            Dim screen As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Hardware-Accessories", "Screen", True)
                            ' A screen counts only when the answer is non-empty and does not
                            ' mention "No Screen".
                            If Not screen.Contains("No Screen") And screen.Length <> 0 Then
                                AddNewAssemblyInstruction(partslist_new, "Crate Component " & accessoryPackageCrate, "Retractable Screen")
                                accessoryPackageCrate += 1
                            End If

                            'handle type
                            Dim handletype As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.windows(0), "Hardware-Accessories", "Door Handle Type", True)
                            If handletype.Length > 0 Then
                                AddNewAssemblyInstruction(partslist_new, "Crate Component " & accessoryPackageCrate, "Handle")
                                accessoryPackageCrate += 1
                            End If


                            ' Casing and jambs not applied at the factory, or on back-order, are
                            ' listed as loose crate components.
                            exteriorCasingApplied = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Apply Exterior Casing/Accessories", True)
                            If exteriorCasingApplied = "No" Or exteriorCasingApplied = "Component Back-Order" Then
                                AddNewAssemblyInstruction(partslist_new, "Crate Component " & accessoryPackageCrate, "Exterior Casing")
                                accessoryPackageCrate += 1
                            End If

                            jambApplied = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Jambs Applied", True)
                            If jambApplied = "No" Or jambApplied = "Component Back-Order" Then
                                AddNewAssemblyInstruction(partslist_new, "Crate Component " & accessoryPackageCrate, "Extension Jambs")
                                accessoryPackageCrate += 1
                            End If
                            ' Frames sort ahead of panels (10) and other assemblies (100).
                            crateNumber = 5
                        End If

                        'Step #2, setting order
                        AddNewAssemblyInstruction(partslist_new, "Sort Assemblies", crateNumber)

                        'build 'Crate Parts List' global
                        tempPartNumber = "1081W - Crate Parts List"

                        ' A single instruction object is created per crate and attached to every
                        ' part in its list.
                        [global] = New TormeVex.MultilevelBomInstruction(tempPartNumber, setting)
                        'part global
                        For Each partslist In partslist_new.Parts
                            partslist.Instructions.Add([global])
                        Next

                        'Step #3.. create routes for crate assembly
                        route = partslist_new.Routing
                        ' Products not listed here get no crate assembly route.
                        Select Case screenType
                            Case "Folding Door", "Folding Window"
                                CSSharedFunctions.BOM_AddRouteCodes(route, "Bradedor Folding Door Assembly", 65, 0, 0)
                            Case "Sliding Door"
                                CSSharedFunctions.BOM_AddRouteCodes(route, "Bradedor Sliding Patio Assembly", 78, 0, 0)
                            Case "Lift & Slide Door"
                                CSSharedFunctions.BOM_AddRouteCodes(route, "Bradedor Lift & Slide Assembly", 78, 0, 0)
                            Case "Multi Slide Door"
                                CSSharedFunctions.BOM_AddRouteCodes(route, "Bradedor MultiSlide Door Assembly", 98, 0, 0)
                        End Select

                        'Step #4
                        If Not (bom1.Instructions("Panel Installation Order") Is Nothing) Then
                            AddNewAssemblyInstruction(partslist_new, "Panel Installation Order", bom1.Instructions("Panel Installation Order").Value)
                        End If

                        ' The crate number instruction repeats the list name, which is the 1100K
                        ' label value.
                        AddNewAssemblyInstruction(partslist_new, "Crate #", partslist_new.Name)
                        If Not (bom1.Instructions("Is Subunit Included") Is Nothing) Then partslist_new.Instructions.Add(bom1.Instructions("Is Subunit Included"))
                        ' The parts list becomes a child of the assembly it was created from.
                        bom1.Add(partslist_new)

                    End If
                End If 'contains
            End If
        Next

    End Sub

#End Region

#End Region


End Class
