' Picks one mull label for one edge of a window: "Steel", "Standard", "Reinforced" or "Spread".
' The segment name chooses which of the window's four mull collections is scanned. The window's
' series name chooses between two rule sets. One rule set only looks for a steel stiffener option.
' The other also tells reinforced and spread options apart. In both, every real mull in the chosen
' collection is classified in turn and the last one classified decides the result.
Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary

    ''' <summary>
    ''' The label comes from the last mull in the chosen collection that is not a no-mull entry,
    ''' because each pass overwrites strMullType. For example, mulls in the order Steel, NoMull,
    ''' Standard yield "Standard". An empty string comes back when the segment name is not one of
    ''' the four handled values, when the collection is empty, or when every entry is a no-mull
    ''' placeholder.
    ''' </summary>
    Private Function GetMullType(ByVal oWindow As AWindow, ByVal strSegmentName As String) As String
        Dim strMullType As String = ""

        ' Every series except the one named here gets the two-way rule that looks only for the
        ' phrase "Steel Stiffener". The named series gets the four-way rule in the Else branch.
        If oWindow.SeriesName <> "Vivante Windows and Doors" Then
            If strSegmentName = "LeftSide" Then
                For Each oMull As Mull In oWindow.LeftMulls

                    ' Placeholder entries are skipped without touching strMullType, so they
                    ' neither reset the result nor count toward it.
                    If oMull.MullType = MullTypes.ssatNoMull Then
                        Continue For
                    Else
                        ' AndAlso short-circuits, so BackendName is never read when no option is
                        ' selected, and a mull with no option falls through to "Standard".
                        ' String.Contains is an ordinal, case-sensitive match, so a lower-case
                        ' "steel stiffener" would also give "Standard".
                        If oMull.SelectedMullOption Is Nothing = False AndAlso oMull.SelectedMullOption.BackendName.Contains("Steel Stiffener") Then
                            strMullType = "Steel"
                        Else
                            strMullType = "Standard"
                        End If
                    End If
                Next
            ElseIf strSegmentName = "RightSide" Then
                For Each oMull As Mull In oWindow.RightMulls

                    If oMull.MullType = MullTypes.ssatNoMull Then
                        Continue For
                    Else
                        If oMull.SelectedMullOption Is Nothing = False AndAlso oMull.SelectedMullOption.BackendName.Contains("Steel Stiffener") Then
                            strMullType = "Steel"
                        Else
                            strMullType = "Standard"
                        End If
                    End If
                Next
            ElseIf strSegmentName = "Head" Then
                ' Head reads TopMulls and Sill reads BottomMulls, while LeftSide and RightSide
                ' read the collections of the same names.
                For Each oMull As Mull In oWindow.TopMulls

                    If oMull.MullType = MullTypes.ssatNoMull Then
                        Continue For
                    Else
                        If oMull.SelectedMullOption Is Nothing = False AndAlso oMull.SelectedMullOption.BackendName.Contains("Steel Stiffener") Then
                            strMullType = "Steel"
                        Else
                            strMullType = "Standard"
                        End If
                    End If
                Next
            ElseIf strSegmentName = "Sill" Then
                For Each oMull As Mull In oWindow.BottomMulls

                    If oMull.MullType = MullTypes.ssatNoMull Then
                        Continue For
                    Else
                        If oMull.SelectedMullOption Is Nothing = False AndAlso oMull.SelectedMullOption.BackendName.Contains("Steel Stiffener") Then
                            strMullType = "Steel"
                        Else
                            strMullType = "Standard"
                        End If
                    End If
                Next
            End If
        Else
            ' In this branch a plain "Steel" substring is enough, so any option whose backend name
            ' contains Steel counts, not only stiffeners.
            If strSegmentName = "LeftSide" Then
                For Each oMull As Mull In oWindow.LeftMulls

                    If oMull.MullType = MullTypes.ssatNoMull Then
                        Continue For
                    Else
                        ' The checks run in the order Steel, Reinforced, Spread, so a backend name
                        ' containing both "Steel" and "Reinforced" is labeled "Steel". Reordering
                        ' these branches would change the result for such names.
                        If oMull.SelectedMullOption Is Nothing = False AndAlso oMull.SelectedMullOption.BackendName.Contains("Steel") Then
                            strMullType = "Steel"
                        ElseIf oMull.SelectedMullOption Is Nothing = False AndAlso oMull.SelectedMullOption.BackendName.Contains("Reinforced") Then
                            strMullType = "Reinforced"
                        ElseIf oMull.SelectedMullOption Is Nothing = False AndAlso oMull.SelectedMullOption.BackendName.Contains("Spread") Then
                            strMullType = "Spread"
                        Else
                            strMullType = "Standard"
                        End If
                    End If
                Next
            ElseIf strSegmentName = "RightSide" Then
                For Each oMull As Mull In oWindow.RightMulls

                    If oMull.MullType = MullTypes.ssatNoMull Then
                        Continue For
                    Else
                        If oMull.SelectedMullOption Is Nothing = False AndAlso oMull.SelectedMullOption.BackendName.Contains("Steel") Then
                            strMullType = "Steel"
                        ElseIf oMull.SelectedMullOption Is Nothing = False AndAlso oMull.SelectedMullOption.BackendName.Contains("Reinforced") Then
                            strMullType = "Reinforced"
                        ElseIf oMull.SelectedMullOption Is Nothing = False AndAlso oMull.SelectedMullOption.BackendName.Contains("Spread") Then
                            strMullType = "Spread"
                        Else
                            strMullType = "Standard"
                        End If
                    End If
                Next
            ElseIf strSegmentName = "Head" Then
                For Each oMull As Mull In oWindow.TopMulls

                    If oMull.MullType = MullTypes.ssatNoMull Then
                        Continue For
                    Else
                        If oMull.SelectedMullOption Is Nothing = False AndAlso oMull.SelectedMullOption.BackendName.Contains("Steel") Then
                            strMullType = "Steel"
                        ElseIf oMull.SelectedMullOption Is Nothing = False AndAlso oMull.SelectedMullOption.BackendName.Contains("Reinforced") Then
                            strMullType = "Reinforced"
                        ElseIf oMull.SelectedMullOption Is Nothing = False AndAlso oMull.SelectedMullOption.BackendName.Contains("Spread") Then
                            strMullType = "Spread"
                        Else
                            strMullType = "Standard"
                        End If
                    End If
                Next
            ElseIf strSegmentName = "Sill" Then
                ' The Sill loop follows the same four-way order as the other three edges, so all
                ' four segments of this series classify a given option the same way.
                For Each oMull As Mull In oWindow.BottomMulls

                    If oMull.MullType = MullTypes.ssatNoMull Then
                        Continue For
                    Else
                        If oMull.SelectedMullOption Is Nothing = False AndAlso oMull.SelectedMullOption.BackendName.Contains("Steel") Then
                            strMullType = "Steel"
                        ElseIf oMull.SelectedMullOption Is Nothing = False AndAlso oMull.SelectedMullOption.BackendName.Contains("Reinforced") Then
                            strMullType = "Reinforced"
                        ElseIf oMull.SelectedMullOption Is Nothing = False AndAlso oMull.SelectedMullOption.BackendName.Contains("Spread") Then
                            strMullType = "Spread"
                        Else
                            strMullType = "Standard"
                        End If
                    End If
                Next
            End If
        End If

        ' Returns the last label assigned in the loop, or the initial empty string when no loop
        ' assigned anything.
        Return strMullType
    End Function

End Class
