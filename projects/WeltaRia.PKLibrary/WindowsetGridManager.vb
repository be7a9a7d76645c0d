''' <summary>
''' Binds a grid layout to an assigned windowset, translating between the grid's interleaved rows
''' and columns and the windowset's window counts, sizing flag, sizing dimension and window and mull
''' objects. ResetPropertyBindings registers which properties map to the windowset's dimension or to
''' other objects. The inherited sync machinery then calls the SyncTo, SyncFrom and IsSyncRequired
''' overrides by property name. Windows occupy even grid indices and the odd indices between them
''' hold mulls, so n windows across become 2n - 1 grid columns. The dimension's four answers each
''' encode a pair of row and column sizing methods, mapped consistently in both directions.
''' </summary>
Public Class WindowsetGridManager
    Inherits AADPGridManager

#Region " Property Bindings "

    Protected Overrides Sub ResetPropertyBindings()
        MyBase.ResetPropertyBindings()

        Dim TempDimension As Dimension = Nothing

        Select Case AssignedType
            Case ADPAssignedItemTypes.Windowset
                ' The dimension is looked up by name, and the SizingMethod dimension binding is
                ' added only when the windowset has that dimension.
                TempDimension = AssignedWindowset.Dimensions("Sizing Method")
                If TempDimension IsNot Nothing Then PropertyToDimension.Add("SizingMethod", TempDimension)

                ' Cells is registered with no target object; its sync reads the windowset's window
                ' grid directly.
                PropertyToOther.Add("Cells", Nothing)

                ' SizingMethod is bound both to the dimension, when present, and to the GrowSize
                ' flag.
                PropertyToOther.Add("SizingMethod", AssignedWindowset.GrowSize)
                ' The stored objects are the values as read now; the SyncTo and SyncFrom overrides
                ' read and write the windowset properties directly instead of using them.
                PropertyToOther.Add("RowCount", AssignedWindowset.NumberHigh)
                PropertyToOther.Add("ColumnCount", AssignedWindowset.NumberWide)
        End Select
    End Sub

#End Region

#Region " Sync Methods "

#Region " Sync To "

    Protected Overrides Sub SyncToAssignedDimension(PropertyName As String, TargetDimension As Dimension)
        MyBase.SyncToAssignedDimension(PropertyName, TargetDimension)

        Select Case PropertyName
            Case "SizingMethod"
                Dim TargetAnswer As Answer = Nothing
                ' Equal row and column methods map to the two uniform answers. Otherwise the row
                ' method alone picks a mixed answer; for example, row KeepSize with column
                ' GrowSize gives Grow Width / Keep Height.
                If RowSizingMethod = ColumnSizingMethod Then
                    Select Case RowSizingMethod
                        Case ADPGridSizingMethods.KeepSize
                            TargetAnswer = TargetDimension.Answers("Keep Size")

                        Case ADPGridSizingMethods.GrowSize
                            TargetAnswer = TargetDimension.Answers("Grow As Needed")
                    End Select
                Else
                    Select Case RowSizingMethod
                        Case ADPGridSizingMethods.KeepSize
                            TargetAnswer = TargetDimension.Answers("Grow Width / Keep Height")

                        Case ADPGridSizingMethods.GrowSize
                            TargetAnswer = TargetDimension.Answers("Keep Width / Grow Height")
                    End Select
                End If

                ' No matching answer, or a method outside the two handled values, leaves the
                ' dimension's current answer unchanged.
                If TargetAnswer IsNot Nothing Then TargetDimension.CurrentAnswer = TargetAnswer
        End Select
    End Sub

    Protected Overrides Sub SyncToAssignedOther(PropertyName As String, TargetObject As Object)
        MyBase.SyncToAssignedOther(PropertyName, TargetObject)

        Select Case PropertyName
            Case "SizingMethod"
                ' SizingMethod is a single combined value here; any value other than KeepSize or
                ' GrowSize leaves GrowSize untouched.
                Select Case SizingMethod
                    Case ADPGridSizingMethods.KeepSize
                        AssignedWindowset.GrowSize = False

                    Case ADPGridSizingMethods.GrowSize
                        AssignedWindowset.GrowSize = True
                End Select

            Case "RowCount"
                ' Converts interleaved grid rows back to window rows. Five grid rows (three
                ' windows and two mull rows) give (5 + 1) \ 2 = 3; integer division also maps an
                ' even count such as 4 to 2.
                AssignedWindowset.NumberHigh = (RowCount + 1) \ 2

            Case "ColumnCount"
                ' Same conversion for columns, the inverse of the 2n - 1 rule used when syncing
                ' from the windowset.
                AssignedWindowset.NumberWide = (ColumnCount + 1) \ 2
        End Select
    End Sub

#End Region

#Region " Sync From "

    Protected Overrides Sub SyncFromAssignedDimension(PropertyName As String, TargetDimension As Dimension)
        MyBase.SyncFromAssignedDimension(PropertyName, TargetDimension)

        Select Case PropertyName
            Case "SizingMethod"
                ' With no current answer, or an answer name not listed below, the row and column
                ' methods keep their values.
                If TargetDimension.CurrentAnswer IsNot Nothing Then
                    Select Case TargetDimension.CurrentAnswer.BackendName
                        Case "Keep Size"
                            RowSizingMethod = ADPGridSizingMethods.KeepSize
                            ColumnSizingMethod = ADPGridSizingMethods.KeepSize

                        ' Width growth is the column method and height growth is the row method,
                        ' matching the answers chosen in SyncToAssignedDimension.
                        Case "Grow Width / Keep Height"
                            RowSizingMethod = ADPGridSizingMethods.KeepSize
                            ColumnSizingMethod = ADPGridSizingMethods.GrowSize

                        Case "Keep Width / Grow Height"
                            RowSizingMethod = ADPGridSizingMethods.GrowSize
                            ColumnSizingMethod = ADPGridSizingMethods.KeepSize

                        Case "Grow As Needed"
                            RowSizingMethod = ADPGridSizingMethods.GrowSize
                            ColumnSizingMethod = ADPGridSizingMethods.GrowSize

                    End Select
                End If
        End Select
    End Sub

    Protected Overrides Sub SyncFromAssignedOther(PropertyName As String, TargetObject As Object)
        MyBase.SyncFromAssignedOther(PropertyName, TargetObject)

        Select Case PropertyName
            ' SizingMethod takes no value from the GrowSize flag here; the sizing methods are set
            ' by the dimension sync.
            Case "SizingMethod"

            Case "RowCount"
                ' Uses 2n - 1 grid rows for n windows. Three windows high gives 3 + 2 = 5 rows,
                ' with windows at 0, 2 and 4 and mulls at 1 and 3.
                RowCount = AssignedWindowset.NumberHigh + (AssignedWindowset.NumberHigh - 1)

                ' Only window rows at even indices become percentage-sized; the mull rows between
                ' them get absolute sizes from the Cells sync.
                For i As Integer = 0 To RowCount - 1 Step 2
                    RowDefinitions(i).SizingMethod = ADPGridManagerRowSizingMethods.Percentage
                Next

            Case "ColumnCount"
                ColumnCount = AssignedWindowset.NumberWide + (AssignedWindowset.NumberWide - 1)

                ' Window columns sit at even indices and are made percentage-sized.
                For i As Integer = 0 To ColumnCount - 1 Step 2
                    ColumnDefinitions(i).SizingMethod = ADPGridManagerColumnSizingMethods.Percentage
                Next

            Case "Cells"
                ' RowIndex and ColumnIndex count windows while GridRow and GridColumn step by two
                ' over the grid, so window (1, 2) lands in grid cell (2, 4).
                Dim ColumnIndex As Integer = 0
                Dim RowIndex As Integer = 0
                Dim TempADP As AAdvacnedDrawingParametric
                Dim TempMull As WeltaRia.Mull

                ' The counts are set again here so the loops below cover the windowset's current
                ' layout even when RowCount and ColumnCount were not synced first.
                ColumnCount = AssignedWindowset.NumberWide + (AssignedWindowset.NumberWide - 1)
                RowCount = AssignedWindowset.NumberHigh + (AssignedWindowset.NumberHigh - 1)

                For GridRow As Integer = 0 To RowCount - 1 Step 2
                    ColumnIndex = 0
                    For GridColumn As Integer = 0 To ColumnCount - 1 Step 2
                        TempADP = Nothing

                        ' If there is no window at this position, the cell is set to Nothing.
                        Dim TempWindow As WeltaRia.AWindow = AssignedWindowset.WindowsGrid.GetWindow(New WeltaRia.GridPosition(RowIndex, ColumnIndex))
                        If TempWindow IsNot Nothing Then TempADP = TempWindow.ADP

                        ' A cell is replaced only when its reference differs, which avoids
                        ' needless SetCellADP calls.
                        If Cells(GridRow, GridColumn) IsNot TempADP Then
                            SetCellADP(GridRow, GridColumn, TempADP)
                        End If

                        ' Every window cell except the last column has a mull cell to its right,
                        ' filled from the window's RightMull.
                        If GridColumn < ColumnCount - 1 Then
                            TempADP = Nothing

                            TempMull = If(TempWindow Is Nothing, Nothing, TempWindow.RightMull)
                            If TempMull IsNot Nothing Then
                                TempADP = TempMull.ADP

                                ' For a segmented mull, the segment bounded by this grid replaces
                                ' the whole mull when such a segment exists.
                                Dim TempSegmentedMullADP As ASegmentedMullADP = TryCast(TempMull.ADP, ASegmentedMullADP)

                                If TempSegmentedMullADP IsNot Nothing Then
                                    Dim mullSeg As AMullSegmentADP = TempSegmentedMullADP.GetSegmentByBoundingADP(Me)

                                    If mullSeg IsNot Nothing Then
                                        TempADP = mullSeg
                                    End If
                                End If
                            End If

                            If Cells(GridRow, GridColumn + 1) IsNot TempADP Then
                                SetCellADP(GridRow, GridColumn + 1, TempADP)

                                ' Mull columns get a fixed, locked width: the placed object's
                                ' Width, or 0 when no mull is there. This happens only when the
                                ' cell changes, so an unchanged mull keeps its existing
                                ' definition.
                                ColumnDefinitions(GridColumn + 1).SizingMethod = ADPGridManagerColumnSizingMethods.Absolute
                                If TempADP IsNot Nothing Then
                                    ColumnDefinitions(GridColumn + 1).Value = TempADP.Width
                                Else
                                    ColumnDefinitions(GridColumn + 1).Value = 0
                                End If
                                ColumnDefinitions(GridColumn + 1).Locked = True
                            End If
                        End If

                        ' Every window row except the last is followed by a mull row. Its cell at
                        ' GridRow + 1 is filled from the window's TopMull, with the same segment
                        ' lookup.
                        If GridRow < RowCount - 1 Then
                            TempADP = Nothing

                            TempMull = If(TempWindow Is Nothing, Nothing, TempWindow.TopMull)
                            If TempMull IsNot Nothing Then
                                TempADP = TempMull.ADP

                                Dim TempSegmentedMullADP As ASegmentedMullADP = TryCast(TempMull.ADP, ASegmentedMullADP)

                                If TempSegmentedMullADP IsNot Nothing Then
                                    Dim mullSeg As AMullSegmentADP = TempSegmentedMullADP.GetSegmentByBoundingADP(Me)

                                    If mullSeg IsNot Nothing Then
                                        TempADP = mullSeg
                                    End If
                                End If
                            End If

                            If Cells(GridRow + 1, GridColumn) IsNot TempADP Then
                                SetCellADP(GridRow + 1, GridColumn, TempADP)

                                ' Mull rows get a fixed, locked height from the placed object's
                                ' Height, or 0 when the cell is empty.
                                RowDefinitions(GridRow + 1).SizingMethod = ADPGridManagerRowSizingMethods.Absolute
                                If TempADP IsNot Nothing Then
                                    RowDefinitions(GridRow + 1).Value = TempADP.Height
                                Else
                                    RowDefinitions(GridRow + 1).Value = 0
                                End If
                                RowDefinitions(GridRow + 1).Locked = True
                            End If
                        End If

                        ColumnIndex += 1
                    Next
                    RowIndex += 1
                Next
        End Select
    End Sub

#End Region

    Protected Overrides Function IsSyncRequiredForDimension(PropertyName As String, TargetDimension As Dimension) As Boolean
        ' Any base reason to sync wins. Otherwise a sync is needed only when the current answer
        ' differs from the answer SyncToAssignedDimension would choose.
        If MyBase.IsSyncRequiredForDimension(PropertyName, TargetDimension) Then Return True

        Select Case PropertyName
            Case "SizingMethod"
                ' An empty Then branch means the answer matches. Matching answers, or no current
                ' answer, fall through to the default False result.
                If TargetDimension.CurrentAnswer IsNot Nothing Then
                    If RowSizingMethod = ColumnSizingMethod Then
                        Select Case RowSizingMethod
                            Case ADPGridSizingMethods.KeepSize
                                If TargetDimension.CurrentAnswer.BackendName = "Keep Size" Then
                                Else
                                    Return True
                                End If

                            Case ADPGridSizingMethods.GrowSize
                                If TargetDimension.CurrentAnswer.BackendName = "Grow As Needed" Then
                                Else
                                    Return True
                                End If

                        End Select
                    Else
                        Select Case RowSizingMethod
                            Case ADPGridSizingMethods.KeepSize
                                If TargetDimension.CurrentAnswer.BackendName = "Grow Width / Keep Height" Then
                                Else
                                    Return True
                                End If

                            Case ADPGridSizingMethods.GrowSize
                                If TargetDimension.CurrentAnswer.BackendName = "Keep Width / Grow Height" Then
                                Else
                                    Return True
                                End If
                        End Select
                    End If
                End If
        End Select
    End Function

    Protected Overrides Function IsSyncRequiredForOther(PropertyName As String, TargetOther As Object) As Boolean
        If MyBase.IsSyncRequiredForOther(PropertyName, TargetOther) Then Return True

        Select Case PropertyName
            Case "SizingMethod"
                ' The GrowSize flag is compared with the combined SizingMethod: True requires
                ' GrowSize and False requires KeepSize.
                If AssignedWindowset.GrowSize Then
                    If SizingMethod = ADPGridSizingMethods.GrowSize Then
                    Else
                        Return True
                    End If
                Else
                    If SizingMethod = ADPGridSizingMethods.KeepSize Then
                    Else
                        Return True
                    End If
                End If

            Case "RowCount"
                ' Uses the same 2n - 1 rule as SyncFromAssignedOther; for example, 4 windows high
                ' needs 7 grid rows.
                If (AssignedWindowset.NumberHigh + (AssignedWindowset.NumberHigh - 1)) = RowCount Then
                Else
                    Return True
                End If

            Case "ColumnCount"
                If (AssignedWindowset.NumberWide + (AssignedWindowset.NumberWide - 1)) = ColumnCount Then
                Else
                    Return True
                End If

            Case "Cells"
                Dim ColumnIndex As Integer = 0
                Dim RowIndex As Integer = 0
                Dim TempADP As AAdvacnedDrawingParametric
                Dim TempMull As WeltaRia.Mull
                Dim TestColumnCount As Integer = 0
                Dim TestRowCount As Integer = 0

                TestColumnCount += AssignedWindowset.NumberWide + (AssignedWindowset.NumberWide - 1)
                TestRowCount += AssignedWindowset.NumberHigh + (AssignedWindowset.NumberHigh - 1)

                ' A size mismatch returns early, so the walk below runs only when the grid already
                ' has the windowset's dimensions.
                If (ColumnCount <> TestColumnCount) Or (RowCount <> TestRowCount) Then
                    Return True
                End If

                ' Walks the grid exactly as the Cells branch of SyncFromAssignedOther does. It
                ' reports a sync at the first cell whose object differs from what that sync would
                ' place; column and row definitions are not checked.
                For GridRow As Integer = 0 To RowCount - 1 Step 2
                    ColumnIndex = 0
                    For GridColumn As Integer = 0 To ColumnCount - 1 Step 2
                        TempADP = Nothing

                        Dim TempWindow As WeltaRia.AWindow = AssignedWindowset.WindowsGrid.GetWindow(New WeltaRia.GridPosition(RowIndex, ColumnIndex))
                        If TempWindow IsNot Nothing Then TempADP = TempWindow.ADP

                        If Cells(GridRow, GridColumn) IsNot TempADP Then Return True

                        If GridColumn < ColumnCount - 1 Then
                            TempADP = Nothing

                            TempMull = If(TempWindow Is Nothing, Nothing, TempWindow.RightMull)
                            If TempMull IsNot Nothing Then
                                TempADP = TempMull.ADP

                                Dim TempSegmentedMullADP As ASegmentedMullADP = TryCast(TempMull.ADP, ASegmentedMullADP)

                                If TempSegmentedMullADP IsNot Nothing Then
                                    Dim mullSeg As AMullSegmentADP = TempSegmentedMullADP.GetSegmentByBoundingADP(Me)

                                    If mullSeg IsNot Nothing Then
                                        TempADP = mullSeg
                                    End If
                                End If
                            End If

                            If Cells(GridRow, GridColumn + 1) IsNot TempADP Then Return True
                        End If

                        If GridRow < RowCount - 1 Then
                            TempADP = Nothing

                            TempMull = If(TempWindow Is Nothing, Nothing, TempWindow.TopMull)
                            If TempMull IsNot Nothing Then
                                TempADP = TempMull.ADP

                                Dim TempSegmentedMullADP As ASegmentedMullADP = TryCast(TempMull.ADP, ASegmentedMullADP)

                                If TempSegmentedMullADP IsNot Nothing Then
                                    Dim mullSeg As AMullSegmentADP = TempSegmentedMullADP.GetSegmentByBoundingADP(Me)

                                    If mullSeg IsNot Nothing Then
                                        TempADP = mullSeg
                                    End If
                                End If
                            End If

                            If Cells(GridRow + 1, GridColumn) IsNot TempADP Then Return True
                        End If

                        ColumnIndex += 1
                    Next
                    RowIndex += 1
                Next
        End Select

        ' Reached when every check matched, or for property names this class does not handle.
        Return False
    End Function

#End Region

    Public Overrides Function IsValidToRecalculate() As Boolean
        ' Recalculation is allowed only when both the base validity check and the shape check
        ' pass.
        If MyBase.IsValidToRecalculate = False Then Return False
        If IsShapeValidToRecalculate() = True Then Return True

        Return False
    End Function
End Class
