''' <summary>
''' Keeps a grid manager in step with a window group. The group's GrowSize flag maps to KeepSize or
''' GrowSize. The grid has one row per windowset plus one per mull, and rows share the height
''' equally by percentage. Each sync and check method branches on the property names bound in
''' ResetPropertyBindings.
''' </summary>
Public Class WindowGroupGridManager
    Inherits AADPGridManager


    Protected Overrides Sub ResetPropertyBindings()
        MyBase.ResetPropertyBindings()
        Select Case AssignedType
            Case ADPAssignedItemTypes.WindowGroup
                PropertyToOther.Add("SizingMethod", AssignedWindowGroup.GrowSize)
                ' The bound value counts only windowsets, but the sync and check code use
                ' windowsets plus mulls.
                PropertyToOther.Add("RowCount", AssignedWindowGroup.WindowSets.Count)
        End Select
    End Sub

    Protected Overrides Sub SyncToAssignedOther(PropertyName As String, TargetObject As Object)
        MyBase.SyncToAssignedOther(PropertyName, TargetObject)
        Select Case PropertyName

            Case "SizingMethod"
                ' Only KeepSize and GrowSize change GrowSize; any other grid method leaves the
                ' flag untouched.
                Select Case SizingMethod
                    Case ADPGridSizingMethods.KeepSize
                        AssignedWindowGroup.GrowSize = False
                    Case ADPGridSizingMethods.GrowSize
                        AssignedWindowGroup.GrowSize = True
                End Select
        End Select
    End Sub

    Protected Overrides Sub SyncFromAssignedOther(PropertyName As String, TargetObject As Object)
        MyBase.SyncFromAssignedOther(PropertyName, TargetObject)
        Select Case PropertyName

            Case "SizingMethod"
                If AssignedWindowGroup.GrowSize Then
                    SizingMethod = ADPGridSizingMethods.GrowSize
                Else
                    SizingMethod = ADPGridSizingMethods.KeepSize
                End If

            Case "RowCount"
                ' For example, 3 windowsets and 2 mulls give 5 rows, each set to a percentage
                ' value of 0.2.
                RowCount = AssignedWindowGroup.WindowSets.Count + AssignedWindowGroup.mulls.Count

                For Each oRow As ADPGridManagerRow In RowDefinitions
                    oRow.SizingMethod = ADPGridManagerRowSizingMethods.Percentage
                    oRow.Value = 1 / RowCount
                Next
        End Select
    End Sub

    Protected Overrides Function IsSyncRequiredForOther(PropertyName As String, TargetOther As Object) As Boolean
        If MyBase.IsSyncRequiredForOther(PropertyName, TargetOther) = True Then Return True

        Select Case PropertyName
            Case "SizingMethod"
                If AssignedWindowGroup.GrowSize Then
                    If SizingMethod <> ADPGridSizingMethods.GrowSize Then Return True
                Else
                    If SizingMethod <> ADPGridSizingMethods.KeepSize Then Return True
                End If

            Case "RowCount"
                ' Compares the same windowset-plus-mull total that SyncFromAssignedOther assigns.
                If AssignedWindowGroup.WindowSets.Count + AssignedWindowGroup.mulls.Count <> RowCount Then Return True
        End Select
        Return False

    End Function


End Class
