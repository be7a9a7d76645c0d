' Gives every bill-of-materials item its lead-time routing instructions. For each item it takes
' each workstation in the item's Routing and passes the window, the item and the workstation's
' description to AddLeadTimeRoutingInstructionsToAssemblies. The first pass walks every window's
' MultiLevelBOM. It iterates each line as a MultilevelBom to reach its children, down to five
' levels. The second pass covers Common.MultiLevelBOM to two levels and always reports the first
' window.
Imports TormeVex
Imports TormeVex.Scheduling

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions : Inherits VSAPKLibrary

#Region " Private Helper Methods "

    '************ PK1029.683 Changed 07/23/09 In the AddLeadTimeRoutingInstructions, all the Assemblies that contain an BOMItem Id were getting the
    'Assembly instructions added. Not just the BOMItem Id. So we pass in the Assembly and make sure the instructions only get added to that Assembly.
    Private Sub AddLeadTimeRoutingInstructions(ByVal Common As VSACommon)
        Dim mainWinIndex As Integer
        Dim lineIndex As Integer
        Dim currentLine As MultilevelBom
        Dim rtgIdx As Integer
        ' Reused for each item's Routing, which the loops treat as a list of Workstation objects.
        Dim workstations As ArrayList
        Dim aWorkstation As Workstation
        Dim route As ArrayList

        For mainWinIndex = 0 To Common.Windows.Count - 1
            ' Each top-level line is handled first, and then its descendants. So a parent's
            ' instructions are requested before those of its children.
            For lineIndex = 0 To Common.Windows(mainWinIndex).MultiLevelBOM.Count - 1
                currentLine = Common.Windows(mainWinIndex).MultiLevelBOM(lineIndex)
                workstations = currentLine.Routing
                For Each aWorkstation In workstations
                    AddLeadTimeRoutingInstructionsToAssemblies(Common, Common.Windows.Item(mainWinIndex), currentLine, aWorkstation.Description)
                Next
                ' This is the same object as currentLine. Iterating it yields its direct child
                ' items, not its routing steps.
                For Each assyline2 As MultilevelBom In Common.Windows(mainWinIndex).MultiLevelBOM(lineIndex)
                    route = assyline2.Routing
                    For Each aWorkstation In route
                        AddLeadTimeRoutingInstructionsToAssemblies(Common, Common.Windows.Item(mainWinIndex), assyline2, aWorkstation.Description)
                    Next
                    '2nd level items after the parent
                    For Each assyline3 As MultilevelBom In assyline2
                        route = assyline3.Routing
                        For Each aWorkstation In route
                            AddLeadTimeRoutingInstructionsToAssemblies(Common, Common.Windows.Item(mainWinIndex), assyline3, aWorkstation.Description)
                        Next
                        '3rd level items after the parent
                        For Each assyline4 As MultilevelBom In assyline3
                            route = assyline4.Routing
                            For Each aWorkstation In route
                                AddLeadTimeRoutingInstructionsToAssemblies(Common, Common.Windows.Item(mainWinIndex), assyline4, aWorkstation.Description)
                            Next
                            '4th level items after the parent
                            For Each assyline5 As MultilevelBom In assyline4
                                ' The fifth level is the deepest the nesting reaches. Items below
                                ' assyline5 get no instructions from this method.
                                route = assyline5.Routing
                                For Each aWorkstation In route
                                    AddLeadTimeRoutingInstructionsToAssemblies(Common, Common.Windows.Item(mainWinIndex), assyline5, aWorkstation.Description)
                                Next
                            Next
                        Next
                    Next
                Next
            Next
        Next

        ' Common.MultiLevelBOM is handled only to its direct children. Each item here is tied to
        ' Common.Windows.Item(0), so this pass expects at least one window whenever the list is
        ' non-empty.
        For rtgIdx = 0 To Common.MultiLevelBOM.Count - 1
            currentLine = Common.MultiLevelBOM(rtgIdx)
            workstations = Common.MultiLevelBOM(rtgIdx).Routing
            For Each aWorkstation In workstations
                AddLeadTimeRoutingInstructionsToAssemblies(Common, Common.Windows.Item(0), currentLine, aWorkstation.Description)
            Next
            For Each assyline2 As MultilevelBom In currentLine
                route = assyline2.Routing
                For Each aWorkstation In route
                    ' Second-level items reuse the first window as well.
                    AddLeadTimeRoutingInstructionsToAssemblies(Common, Common.Windows.Item(0), assyline2, aWorkstation.Description)
                Next
            Next
        Next
    End Sub

#End Region

End Class 'BillOfMaterials_Routings_AssemblyInstructions
