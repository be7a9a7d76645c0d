' Arranges child drawing parametrics in a row-and-column grid. Each row height and column width is
' Absolute (a length), FixedPercentage (a fraction of the whole grid) or Percentage (an equal
' share of whatever the other two leave). The class also builds nested grids out of loose
' drawings. Setting RowCount or ColumnCount reallocates the four parallel cell arrays, keeps the
' overlapping entries and fills empty slots with blank shapes, so counts must be set before
' definitions or cells are indexed. GenerateFromRawADPs repeatedly merges drawings whose edges
' line up into one-row or one-column grids, through CreateRowForADPs and CreateColumnForADPs,
' until a single grid holds everything. EUEFManagerRecalculate reconciles the definitions with the
' sizing of a changed child, enforces the row and column sizing modes, grows the grid where asked,
' and places every cell in its computed rectangle starting at the top-left corner.
Imports TormeVex
Imports System.Globalization.CultureInfo

''' <summary>
''' Base low-level grid manager class.
''' </summary>
Public MustInherit Class AADPGridManager
    Inherits AEUEFParametric

#Region " Events "

    ''' <summary>Raised when the row count is changed.</summary>
    Public Event RowCountChanged(ByVal sender As Object, ByVal e As EventArgs)

    ''' <summary>Raised when the column count is changed.</summary>
    Public Event ColumnCountChanged(ByVal sender As Object, ByVal e As EventArgs)

    ''' <summary>Raised when the sizing method is changed.</summary>
    Public Event SizingMethodChanged(ByVal sender As Object, ByVal e As EventArgs)

#End Region

#Region " Properties "

    ''' <summary>Holds the internal RowCount property value.</summary>
    Private iRowCount As Integer = 0

    ''' <summary>Gets or sets the number of rows.</summary>
    Public Property RowCount() As Integer
        Get
            Return Me.iRowCount
        End Get
        Set(ByVal value As Integer)
            ' The setter acts only on a real change. OnRowCountChanged runs before the
            ' property-change notification, so by the time listeners hear of "RowCount" the cell
            ' arrays and row definitions already have the new size.
            If Me.iRowCount <> value Then
                Me.iRowCount = value
                Me.OnRowCountChanged()
                Me.OnPropertyChanged("RowCount")
            End If
        End Set
    End Property

    ''' <summary>Holds the internal ColumnCount property value.</summary>
    Private iColumnCount As Integer = 0

    ''' <summary>Gets or sets the number of columns.</summary>
    Public Property ColumnCount() As Integer
        Get
            Return Me.iColumnCount
        End Get
        Set(ByVal value As Integer)
            ' Same order as RowCount: OnColumnCountChanged resizes the cell arrays and column
            ' definitions first, then the "ColumnCount" notification is raised.
            If Me.iColumnCount <> value Then
                Me.iColumnCount = value
                Me.OnColumnCountChanged()
                Me.OnPropertyChanged("ColumnCount")
            End If
        End Set
    End Property

    ''' <summary>Holds the internal RowDefinitions property value.</summary>
    Private oRowDefinitions() As ADPGridManagerRow = Nothing

    ''' <summary>Gets or sets the row definitions.</summary>
    Public Property RowDefinitions() As ADPGridManagerRow()
        Get
            Return Me.oRowDefinitions
        End Get
        Protected Set(ByVal value() As ADPGridManagerRow)
            ' The comparison is by reference, so assigning the same array instance again raises
            ' nothing, and changing a definition inside the array in place never raises
            ' "RowDefinitions".
            If Me.oRowDefinitions IsNot value Then
                Me.oRowDefinitions = value
                Me.OnPropertyChanged("RowDefinitions")
            End If
        End Set
    End Property

    ''' <summary>Holds the internal ColumnDefinitions property value.</summary>
    Private oColumnDefinitions() As ADPGridManagerColumn = Nothing

    ''' <summary>Gets or sets the column definitions.</summary>
    Public Property ColumnDefinitions() As ADPGridManagerColumn()
        Get
            Return Me.oColumnDefinitions
        End Get
        Protected Set(ByVal value() As ADPGridManagerColumn)
            ' As with RowDefinitions, only a different array instance counts as a change; edits to
            ' the elements go unnoticed by this setter.
            If Me.oColumnDefinitions IsNot value Then
                Me.oColumnDefinitions = value
                Me.OnPropertyChanged("ColumnDefinitions")
            End If
        End Set
    End Property

    ''' <summary>Holds the internal Cells property value.</summary>
    Private oCells(,) As AAdvacnedDrawingParametric = Nothing

    ''' <summary>Gets or sets the cells.</summary>
    Protected Property Cells() As AAdvacnedDrawingParametric(,)
        Get
            ' The cell array is protected; outside code reaches cells through SetCellADP,
            ' GetCellADP and GetADPPosition, which index against this array's dimensions.
            Return Me.oCells
        End Get
        Set(ByVal value(,) As AAdvacnedDrawingParametric)
            If Me.oCells IsNot value Then
                Me.oCells = value
                Me.OnPropertyChanged("Cells")
            End If
        End Set
    End Property

    ''' <summary>Holds the internal CellOptions property value.</summary>
    Private oCellOptions(,) As ADPCellOptions = Nothing

    ''' <summary>Gets or sets the cell options.</summary>
    Public Property CellOptions() As ADPCellOptions(,)
        Get
            Return Me.oCellOptions
        End Get
        Protected Set(ByVal value(,) As ADPCellOptions)
            ' Cells, CellOptions, CellWidthDeltas and CellHeightDeltas are parallel arrays with
            ' one entry per cell. The count handlers and SetCellADP write all four at the same
            ' indexes.
            If Me.oCellOptions IsNot value Then
                Me.oCellOptions = value
                Me.OnPropertyChanged("CellOptions")
            End If
        End Set
    End Property

    ''' <summary>Holds the internal CellWidthDeltas property value.</summary>
    Private oCellWidthDeltas(,) As Double = Nothing

    ''' <summary>Gets or sets the cell width deltas.</summary>
    Protected Property CellWidthDeltas() As Double(,)
        Get
            Return Me.oCellWidthDeltas
        End Get
        Set(ByVal value(,) As Double)
            ' "Is value = False" reads as (oCellWidthDeltas Is value) = False, the same reference
            ' test as IsNot. Each entry is the child's width divided by its column's slot width
            ' from the last layout; 1 means the child fills the slot.
            If Me.oCellWidthDeltas Is value = False Then
                Me.oCellWidthDeltas = value
                Me.OnPropertyChanged("CellWidthDeltas")
            End If
        End Set
    End Property

    ''' <summary>Holds the internal CellHeightDeltas property value.</summary>
    Private oCellHeightDeltas(,) As Double = Nothing

    ''' <summary>Gets or sets the cell height deltas.</summary>
    Protected Property CellHeightDeltas() As Double(,)
        Get
            Return Me.oCellHeightDeltas
        End Get
        Set(ByVal value(,) As Double)
            ' Same reference test as the width deltas. Each entry is the child's height over its
            ' row's slot height from the last layout, and it starts at 1 when a cell is set.
            If Me.oCellHeightDeltas Is value = False Then
                Me.oCellHeightDeltas = value
                Me.OnPropertyChanged("CellHeightDeltas")
            End If
        End Set
    End Property

    ''' <summary>Holds the internal LastAbsoluteWidthPercentage property value.</summary>
    Private dLastAbsoluteWidthPercentage As Double = 0

    ''' <summary>Gets or sets the last absolute width percentage.</summary>
    Protected Property LastAbsoluteWidthPercentage() As Double
        Get
            ' Holds the share of Width taken by Absolute columns, as returned by
            ' GetAbsoluteWidthPercentage at the end of each recalculation. The next recalculation
            ' that does not come from a child compares it with the current share to shift
            ' FixedPercentage columns.
            Return Me.dLastAbsoluteWidthPercentage
        End Get
        Set(ByVal value As Double)
            If Me.dLastAbsoluteWidthPercentage <> value Then
                Me.dLastAbsoluteWidthPercentage = value
                Me.OnPropertyChanged("LastAbsoluteWidthPercentage")
            End If
        End Set
    End Property

    ''' <summary>Holds the internal LastAbsoluteHeightPercentage property value.</summary>
    Private dLastAbsoluteHeightPercentage As Double = 0

    ''' <summary>Gets or sets the last absolute height percentage.</summary>
    Protected Property LastAbsoluteHeightPercentage() As Double
        Get
            ' Height counterpart: the Absolute rows' share of Height from the previous
            ' recalculation, used to rebalance FixedPercentage rows after the grid is resized from
            ' outside.
            Return Me.dLastAbsoluteHeightPercentage
        End Get
        Set(ByVal value As Double)
            If Me.dLastAbsoluteHeightPercentage <> value Then
                Me.dLastAbsoluteHeightPercentage = value
                Me.OnPropertyChanged("LastAbsoluteHeightPercentage")
            End If
        End Set
    End Property

    ''' <summary>Holds the internal SizingMethod property value.</summary>
    Private oSizingMethod As ADPGridSizingMethods = ADPGridSizingMethods.KeepSize

    ''' <summary>Gets or sets the sizing method.</summary>
    Public Property SizingMethod() As ADPGridSizingMethods
        Get
            Return Me.oSizingMethod
        End Get
        Set(ByVal value As ADPGridSizingMethods)
            ' Of the three sizing-mode properties, only this one raises a dedicated event through
            ' OnSizingMethodChanged. RowSizingMethod and ColumnSizingMethod report changes solely
            ' through OnPropertyChanged.
            If Me.oSizingMethod <> value Then
                Me.oSizingMethod = value
                Me.OnSizingMethodChanged()
                Me.OnPropertyChanged("SizingMethod")
            End If
        End Set
    End Property

    ''' <summary>Holds the internal RowSizingMethod property value.</summary>
    Private oRowSizingMethod As ADPGridSizingMethods = ADPGridSizingMethods.KeepSize

    ''' <summary>Gets or sets the row sizing method.</summary>
    Public Property RowSizingMethod() As ADPGridSizingMethods
        Get
            ' Under GrowSize the recalculation sets Height to the sum of the row heights; under
            ' KeepSize the rows must fit the current Height. IsRowSizingMethodValid checks which
            ' mode the current row definitions allow.
            Return Me.oRowSizingMethod
        End Get
        Set(ByVal value As ADPGridSizingMethods)
            If Me.oRowSizingMethod <> value Then
                Me.oRowSizingMethod = value
                Me.OnPropertyChanged("RowSizingMethod")
            End If
        End Set
    End Property

    ''' <summary>Holds the internal ColumnSizingMethod property value.</summary>
    Private oColumnSizingMethod As ADPGridSizingMethods = ADPGridSizingMethods.KeepSize

    ''' <summary>Gets or sets the column sizing method.</summary>
    Public Property ColumnSizingMethod() As ADPGridSizingMethods
        Get
            ' Column counterpart of RowSizingMethod: GrowSize makes Width the sum of the column
            ' widths during recalculation, and KeepSize makes the columns fit Width.
            Return Me.oColumnSizingMethod
        End Get
        Set(ByVal value As ADPGridSizingMethods)
            If Me.oColumnSizingMethod <> value Then
                Me.oColumnSizingMethod = value
                Me.OnPropertyChanged("ColumnSizingMethod")
            End If
        End Set
    End Property

#End Region

#Region " Methods "

    ''' <summary>
    ''' Generates a grid manager and its related ADPs from an overall drawing and its sub ADPs.
    ''' </summary>
    ''' <param name="SourceADPs">The ADPs to put into the grid.</param>
    ''' <param name="OverallADP">The overall ADP that contains all of the SourceADPs.</param>
    ''' <param name="ADPLockedStates">The locked states for the items in the SourceADPs if known.</param>
    ''' <returns>The drawing inside the grid manager.</returns>
    Public Shared Function GenerateFromRawADPs(ByVal SourceADPs As IEnumerable(Of AAdvacnedDrawingParametric), ByVal OverallADP As AAdvacnedDrawingParametric, ByVal ADPLockedStates As IDictionary(Of AAdvacnedDrawingParametric, Boolean)) As AADPGridManager
        ' Defaults ResetParentADPs to True, so every drawing placed in a generated grid has its
        ' ParentADP set to the grid that holds it.
        Return GenerateFromRawADPs(SourceADPs, OverallADP, ADPLockedStates, True)
    End Function

    ''' <summary>
    ''' Generates a grid manager and its related ADPs from an overall drawing and its sub ADPs.
    ''' </summary>
    ''' <param name="SourceADPs">The ADPs to put into the grid.</param>
    ''' <param name="OverallADP">The overall ADP that contains all of the SourceADPs.</param>
    ''' <param name="ADPLockedStates">The locked states for the items in the SourceADPs if known.</param>
    ''' <param name="ResetParentADPs">Should the parent ADPs for the SourceADPs be reset after being added?</param>
    ''' <returns>The drawing inside the grid manager.</returns>
    Public Shared Function GenerateFromRawADPs(ByVal SourceADPs As IEnumerable(Of AAdvacnedDrawingParametric), ByVal OverallADP As AAdvacnedDrawingParametric, ByVal ADPLockedStates As IDictionary(Of AAdvacnedDrawingParametric, Boolean), ByVal ResetParentADPs As Boolean) As AADPGridManager
        ' Works on a private copy: the merge loop adds new grids to this list and removes the
        ' drawings they absorb, so the caller's sequence is not altered. An empty sequence yields
        ' Nothing at once.
        Dim oADPs As New List(Of AAdvacnedDrawingParametric)(SourceADPs)
        If oADPs.Count = 0 Then
            Return Nothing
        Else
            Dim bKeepGoing As Boolean = True

            ' Bounding box of all inputs, seeded from the first item and widened by each later
            ' one. Example: drawings spanning x 0–10 and 10–30, with y 5–20 and 0–20, give left 0,
            ' right 30, top 0 and bottom 20, so dWidth is 30 and dHeight 20. These serve as
            ' denominators when choosing between row and column merges.
            Dim dLeft As Double = oADPs.Item(0).StartX
            Dim dTop As Double = oADPs.Item(0).StartY
            Dim dRight As Double = oADPs.Item(0).EndX
            Dim dBottom As Double = oADPs.Item(0).EndY
            For lIndex As Integer = 1 To oADPs.Count - 1
                Dim oADP As AAdvacnedDrawingParametric = oADPs.Item(lIndex)
                If dRight < oADP.EndX Then dRight = oADP.EndX
                If dBottom < oADP.EndY Then dBottom = oADP.EndY
                If dLeft > oADP.StartX Then dLeft = oADP.StartX
                If dTop > oADP.StartY Then dTop = oADP.StartY
            Next lIndex
            Dim dWidth As Double = dRight - dLeft
            Dim dHeight As Double = dBottom - dTop

            ' A lone drawing has no partner to merge with, so it is wrapped in a 1x1 grid of its
            ' own position and size, and clearing bKeepGoing skips the merge loop. The list is
            ' emptied and refilled from SourceADPs, which at this point holds exactly that one
            ' drawing.
            If oADPs.Count = 1 Then
                bKeepGoing = False
                oADPs.Clear()
                For Each oSourceADP As AAdvacnedDrawingParametric In SourceADPs
                    Dim oGridManager As New GenericADPGridManager
                    oGridManager.Shape = ExtendedShapes.Rectangle
                    oGridManager.StartX = oSourceADP.StartX
                    oGridManager.StartY = oSourceADP.StartY
                    oGridManager.Width = oSourceADP.Width
                    oGridManager.Height = oSourceADP.Height
                    oGridManager.SizingMethod = ADPGridSizingMethods.KeepSize
                    ' Setting both counts allocates the cell arrays and creates the single row and
                    ' column definitions through the count handlers, so it must precede the
                    ' ColumnDefinitions(0) and RowDefinitions(0) accesses below.
                    oGridManager.RowCount = 1
                    oGridManager.ColumnCount = 1
                    ' A width measured as Fixed becomes an Absolute column of the drawing's width.
                    ' Any other sizing, or no width measurement at all, gives a Percentage column
                    ' with Value 1, which takes all of the unfixed width.
                    If oSourceADP.IsMeasurementInfoAvailable(ExtendedMeasurementTypes.Width) Then
                        If oSourceADP.GetMeasurementInfo(ExtendedMeasurementTypes.Width).SizingMethod = MeasurementSizingMethods.Fixed Then
                            oGridManager.ColumnDefinitions(0).SizingMethod = ADPGridManagerColumnSizingMethods.Absolute
                            oGridManager.ColumnDefinitions(0).Value = oSourceADP.Width
                        Else
                            oGridManager.ColumnDefinitions(0).SizingMethod = ADPGridManagerColumnSizingMethods.Percentage
                            oGridManager.ColumnDefinitions(0).Value = 1
                        End If
                    Else
                        oGridManager.ColumnDefinitions(0).SizingMethod = ADPGridManagerColumnSizingMethods.Percentage
                        oGridManager.ColumnDefinitions(0).Value = 1
                    End If
                    ' Same rule for the height: Fixed gives an Absolute row of the drawing's
                    ' height, and anything else gives a Percentage row of value 1.
                    If oSourceADP.IsMeasurementInfoAvailable(ExtendedMeasurementTypes.Height) Then
                        If oSourceADP.GetMeasurementInfo(ExtendedMeasurementTypes.Height).SizingMethod = MeasurementSizingMethods.Fixed Then
                            oGridManager.RowDefinitions(0).SizingMethod = ADPGridManagerRowSizingMethods.Absolute
                            oGridManager.RowDefinitions(0).Value = oSourceADP.Height
                        Else
                            oGridManager.RowDefinitions(0).SizingMethod = ADPGridManagerRowSizingMethods.Percentage
                            oGridManager.RowDefinitions(0).Value = 1
                        End If
                    Else
                        oGridManager.RowDefinitions(0).SizingMethod = ADPGridManagerRowSizingMethods.Percentage
                        oGridManager.RowDefinitions(0).Value = 1
                    End If
                    oGridManager.SetCellADP(0, 0, oSourceADP, ResetParentADPs)
                    oADPs.Add(oGridManager)
                Next oSourceADP
            End If

            ' Each pass looks for runs of drawings that share both side edges (stacked vertically)
            ' or both top and bottom edges (side by side) and that touch end to start. It keeps
            ' only the longest runs found and replaces them with new one-column or one-row grids.
            ' The loop ends when a pass finds no run or fewer than two items remain.
            Do While bKeepGoing = True
                bKeepGoing = False

                Dim oWidthGroups As List(Of List(Of AAdvacnedDrawingParametric)) = Nothing
                Dim oHeightGroups As List(Of List(Of AAdvacnedDrawingParametric)) = Nothing
                ' These totals are read only after the matching group list has been created; by
                ' then they hold the span of the first run kept.
                Dim dWidth_Total As Double = Double.MinValue
                Dim dHeight_Total As Double = Double.MinValue

                ' Drawings already taken into a row group or column group this pass. Each drawing
                ' joins at most one row group and one column group per pass, whether it seeded the
                ' group or was found as a partner.
                Dim oMatchedRowADPs As New List(Of AAdvacnedDrawingParametric)(oADPs.Count)
                Dim oMatchedColumnADPs As New List(Of AAdvacnedDrawingParametric)(oADPs.Count)
                For Each oADP As AAdvacnedDrawingParametric In oADPs
                    ' A drawing with a negative width or height never seeds a group. The inner
                    ' loop below does not test sizes, though, and can still take such a drawing as
                    ' another drawing's partner.
                    If oADP.Width < 0 Or oADP.Height < 0 Then
                        Continue For
                    Else
                        Dim dADPStartX As Double = oADP.StartX
                        Dim dADPSTartY As Double = oADP.StartY
                        ' Right and bottom edges here are StartX + Width and StartY + Height,
                        ' while the run splitting below compares EndX and EndY.
                        Dim dADPEndX As Double = oADP.StartX + oADP.Width
                        Dim dADPEndY As Double = oADP.StartY + oADP.Height

                        ' Each flag is True when the drawing is not yet in the corresponding
                        ' matched list. The first flag means it may still seed a row group this
                        ' pass, the second a column group.
                        Dim bADPMatchesARow As Boolean = oMatchedRowADPs.Contains(oADP) = False
                        Dim bADPMatchesAColumn As Boolean = oMatchedColumnADPs.Contains(oADP) = False

                        If bADPMatchesARow = False And bADPMatchesAColumn = False Then
                            Continue For
                        Else
                            Dim oColumnGroup As New List(Of AAdvacnedDrawingParametric)
                            Dim oRowGroup As New List(Of AAdvacnedDrawingParametric)
                            oColumnGroup.Add(oADP)
                            oRowGroup.Add(oADP)
                            ' Every other item is tested as a partner. A column partner has left
                            ' and right edges within 0.001 of this drawing's; a row partner has
                            ' top and bottom edges within 0.001; neither may already be matched.
                            ' Example: items at y 0–5 and y 0–5.0004 are row partners, but items
                            ' at y 0–5 and 0–5.01 are not.
                            For Each oOtherADP As AAdvacnedDrawingParametric In oADPs
                                If oADP Is oOtherADP Then
                                    Continue For
                                Else
                                    Dim dOtherADPStartX As Double = oOtherADP.StartX
                                    Dim dOtherADPStartY As Double = oOtherADP.StartY
                                    Dim dOtherADPEndX As Double = oOtherADP.StartX + oOtherADP.Width
                                    Dim dOtherADPEndY As Double = oOtherADP.StartY + oOtherADP.Height

                                    If bADPMatchesAColumn = True _
                                            AndAlso oMatchedColumnADPs.Contains(oOtherADP) = False _
                                            AndAlso GeneralMath.EqualWithinTolerance(dADPStartX, dOtherADPStartX, 0.001) = True _
                                            AndAlso GeneralMath.EqualWithinTolerance(dADPEndX, dOtherADPEndX, 0.001) = True Then
                                        oColumnGroup.Add(oOtherADP)
                                    End If

                                    If bADPMatchesARow = True _
                                            AndAlso oMatchedRowADPs.Contains(oOtherADP) = False _
                                            AndAlso GeneralMath.EqualWithinTolerance(dADPSTartY, dOtherADPStartY, 0.001) = True _
                                            AndAlso GeneralMath.EqualWithinTolerance(dADPEndY, dOtherADPEndY, 0.001) = True Then
                                        oRowGroup.Add(oOtherADP)
                                    End If
                                End If
                            Next oOtherADP
                            ' Both groups are marked as matched even if no usable run comes out of
                            ' them. These drawings then neither seed nor join another group of the
                            ' same kind until the next pass rebuilds the lists.
                            oMatchedColumnADPs.AddRange(oColumnGroup)
                            oMatchedRowADPs.AddRange(oRowGroup)

                            Dim oWidthGroupChunks As New List(Of List(Of AAdvacnedDrawingParametric))(oRowGroup.Count - 1)
                            ' A group holding only its seed cannot form a run, so the flag is
                            ' cleared and this seed produces no row merge.
                            If oRowGroup.Count = 1 Then
                                bADPMatchesARow = False
                            ElseIf bADPMatchesARow = True Then
                                ' The row group is sorted left to right and cut into runs wherever
                                ' one item's EndX misses the next item's StartX by more than
                                ' 0.001; single-item runs are discarded. Example: items at x 0–10,
                                ' 10–20, 25–35 and 35–40 give two runs, [0–10, 10–20] and [25–35,
                                ' 35–40]. A further item at 50–60 would stand alone and be
                                ' dropped.
                                oRowGroup.Sort(AddressOf AAdvacnedDrawingParametric.CompareStartX)
                                Dim oWidthGroup As New List(Of AAdvacnedDrawingParametric)(oRowGroup.Count)
                                oWidthGroup.Add(oRowGroup.Item(0))
                                For lADPIndex As Integer = 1 To oRowGroup.Count - 1
                                    If GeneralMath.EqualWithinTolerance(oRowGroup.Item(lADPIndex - 1).EndX, oRowGroup.Item(lADPIndex).StartX, 0.001) = False Then
                                        If oWidthGroup.Count > 1 Then oWidthGroupChunks.Add(oWidthGroup)
                                        oWidthGroup = New List(Of AAdvacnedDrawingParametric)(oRowGroup.Count - lADPIndex)
                                    End If
                                    oWidthGroup.Add(oRowGroup.Item(lADPIndex))
                                Next lADPIndex
                                If oWidthGroup.Count > 1 Then oWidthGroupChunks.Add(oWidthGroup)
                                ' The flag now says whether at least one run of two or more
                                ' touching items was found.
                                bADPMatchesARow = oWidthGroupChunks.Count <> 0
                            End If
                            ' Across all seeds in this pass, only the widest runs survive. A run
                            ' whose span equals the current best within five decimals is added, a
                            ' wider run replaces the whole list, and a narrower one is ignored.
                            ' Example: runs spanning 20, then 15, then 20.000001 leave the first
                            ' and the third.
                            If bADPMatchesARow = True Then
                                bKeepGoing = True
                                For Each oWidthGroup As List(Of AAdvacnedDrawingParametric) In oWidthGroupChunks
                                    ' Span of the run, from the first item's StartX to the last
                                    ' item's EndX after the left-to-right sort.
                                    Dim dTempTotal As Double = oWidthGroup.Item(oWidthGroup.Count - 1).EndX - oWidthGroup.Item(0).StartX
                                    If oWidthGroups Is Nothing Then
                                        oWidthGroups = New List(Of List(Of AAdvacnedDrawingParametric))
                                        oWidthGroups.Add(oWidthGroup)
                                        dWidth_Total = dTempTotal
                                    ElseIf GeneralMath.EqualWithinFiveDecimals(dTempTotal, dWidth_Total) = True Then
                                        oWidthGroups.Add(oWidthGroup)
                                    ElseIf dTempTotal > dWidth_Total Then
                                        oWidthGroups.Clear()
                                        oWidthGroups.Add(oWidthGroup)
                                        dWidth_Total = dTempTotal
                                    End If
                                Next oWidthGroup
                            End If

                            Dim oHeightGroupChunks As New List(Of List(Of AAdvacnedDrawingParametric))(oColumnGroup.Count - 1)
                            If oColumnGroup.Count = 1 Then
                                bADPMatchesAColumn = False
                            ElseIf bADPMatchesAColumn = True Then
                                ' Vertical counterpart: the column group is sorted top to bottom
                                ' and cut wherever one item's EndY misses the next item's StartY
                                ' by more than 0.001, keeping runs of two or more.
                                oColumnGroup.Sort(AddressOf AAdvacnedDrawingParametric.CompareStartY)
                                Dim oHeightGroup As New List(Of AAdvacnedDrawingParametric)(oColumnGroup.Count)
                                oHeightGroup.Add(oColumnGroup.Item(0))
                                For lADPIndex As Integer = 1 To oColumnGroup.Count - 1
                                    If GeneralMath.EqualWithinTolerance(oColumnGroup.Item(lADPIndex - 1).EndY, oColumnGroup.Item(lADPIndex).StartY, 0.001) = False Then
                                        If oHeightGroup.Count > 1 Then oHeightGroupChunks.Add(oHeightGroup)
                                        oHeightGroup = New List(Of AAdvacnedDrawingParametric)(oColumnGroup.Count - lADPIndex)
                                    End If
                                    oHeightGroup.Add(oColumnGroup.Item(lADPIndex))
                                Next lADPIndex
                                If oHeightGroup.Count > 1 Then oHeightGroupChunks.Add(oHeightGroup)
                                bADPMatchesAColumn = oHeightGroupChunks.Count <> 0
                            End If
                            ' Keeps only the tallest vertical runs across the pass, with the same
                            ' five-decimal tie rule as the horizontal runs.
                            If bADPMatchesAColumn = True Then
                                bKeepGoing = True
                                For Each oHeightGroup As List(Of AAdvacnedDrawingParametric) In oHeightGroupChunks
                                    Dim dTempTotal As Double = oHeightGroup.Item(oHeightGroup.Count - 1).EndY - oHeightGroup.Item(0).StartY
                                    If oHeightGroups Is Nothing Then
                                        oHeightGroups = New List(Of List(Of AAdvacnedDrawingParametric))
                                        oHeightGroups.Add(oHeightGroup)
                                        dHeight_Total = dTempTotal
                                    ElseIf GeneralMath.EqualWithinFiveDecimals(dTempTotal, dHeight_Total) = True Then
                                        oHeightGroups.Add(oHeightGroup)
                                    ElseIf dTempTotal > dHeight_Total Then
                                        oHeightGroups.Clear()
                                        oHeightGroups.Add(oHeightGroup)
                                        dHeight_Total = dTempTotal
                                    End If
                                Next oHeightGroup
                            End If
                        End If
                    End If
                Next oADP

                ' When bUseRow is True, the vertical runs in oHeightGroups become one-column
                ' grids; otherwise the horizontal runs become one-row grids. A side with no runs
                ' loses. A non-positive bounding height picks horizontal and a non-positive width
                ' picks vertical. Otherwise each side's run span as a fraction of the bounding box
                ' decides, and the run count breaks a tie. Example: dHeight_Total 50 of 100 (0.5)
                ' against dWidth_Total 80 of 200 (0.4) merges the vertical runs.
                If bKeepGoing = True Then
                    Dim bUseRow As Boolean
                    If oWidthGroups Is Nothing Then
                        bUseRow = True
                    ElseIf oHeightGroups Is Nothing Then
                        bUseRow = False
                    ElseIf dHeight <= 0 Then
                        bUseRow = False
                    ElseIf dWidth <= 0 Then
                        bUseRow = True
                    Else
                        Dim dHeightGroupPercentage As Double = dHeight_Total / dHeight
                        Dim dWidthGroupPercentage As Double = dWidth_Total / dWidth
                        If GeneralMath.EqualWithinFiveDecimals(dHeightGroupPercentage, dWidthGroupPercentage) = True Then
                            bUseRow = oHeightGroups.Count > oWidthGroups.Count
                        Else
                            bUseRow = dHeightGroupPercentage > dWidthGroupPercentage
                        End If
                    End If

                    If bUseRow = True Then
                        For Each oHeightGroup As List(Of AAdvacnedDrawingParametric) In oHeightGroups
                            ' The new grid is appended and its members removed, so the next pass
                            ' treats the whole run as one drawing and can merge it again, which
                            ' builds nested grids.
                            Dim oGridManager As AADPGridManager = AADPGridManager.CreateColumnForADPs(oHeightGroup, ADPLockedStates, ResetParentADPs)
                            oADPs.Add(oGridManager)
                            For Each oADP As AAdvacnedDrawingParametric In oHeightGroup
                                oADPs.Remove(oADP)
                            Next oADP
                        Next oHeightGroup
                    Else
                        For Each oWidthGroup As List(Of AAdvacnedDrawingParametric) In oWidthGroups
                            Dim oGridManager As AADPGridManager = AADPGridManager.CreateRowForADPs(oWidthGroup, ADPLockedStates, ResetParentADPs)
                            oADPs.Add(oGridManager)
                            For Each oADP As AAdvacnedDrawingParametric In oWidthGroup
                                oADPs.Remove(oADP)
                            Next oADP
                        Next oWidthGroup
                    End If

                    ' With one item left everything has been merged; with none or one, nothing
                    ' further can pair.
                    If oADPs.Count < 2 Then bKeepGoing = False
                End If
            Loop

            ' Exactly one remaining item means every input ended up inside one grid tree. If
            ' several remain because no more runs could be formed, Nothing is returned.
            If oADPs.Count = 1 Then
                Dim oTargetADP As AAdvacnedDrawingParametric = oADPs.Item(0)

                ' A rectangle probe with the final grid's bounds is intersected with the overall
                ' drawing. When the result has components, the grid takes that outline through
                ' SimpleCopyFromExisting; otherwise it stays a plain rectangle.
                Dim oADPSearcher As New GeneralShapeParametric()
                oADPSearcher.Shape = ExtendedShapes.Rectangle
                oADPSearcher.StartX = oTargetADP.StartX
                oADPSearcher.StartY = oTargetADP.StartY
                oADPSearcher.Width = oTargetADP.Width
                oADPSearcher.Height = oTargetADP.Height
                oADPSearcher.Recalculate()
                Dim oResultADP As AAdvacnedDrawingParametric = OverallADP.GetIntersectionObject(oADPSearcher)
                If oResultADP IsNot Nothing AndAlso oResultADP.Components.Count > 0 Then
                    oTargetADP.SimpleCopyFromExisting(oResultADP)
                End If

                ' The source drawings are passed as exceptions, so the recursive sizing update
                ' descends only through generated grids and does not recurse into a source drawing
                ' that is itself a grid.
                UpdateGeneratedGridSizing(oTargetADP, SourceADPs)

                Return oTargetADP
            Else
                Return Nothing
            End If
        End If
    End Function

    ''' <summary>Creates a grid manager for ADPs in one row.</summary>
    ''' <param name="rowADPs">The ADPs to use with the manager.</param>
    ''' <param name="ADPLockedStates">The locked state of the ADPs.</param>
    ''' <returns>The grid manager.</returns>
    Private Shared Function CreateRowForADPs(ByVal rowADPs As List(Of AAdvacnedDrawingParametric), ByVal ADPLockedStates As IDictionary(Of AAdvacnedDrawingParametric, Boolean), ByVal ResetParentADPs As Boolean) As AADPGridManager
        ' Expects a non-empty run sorted left to right with touching edges, as built in
        ' GenerateFromRawADPs. The grid starts at the first item, spans to the last item's EndX
        ' and takes the first item's height. Its single row starts as Percentage 1, filling the
        ' grid height.
        Dim oGridManager As New GenericADPGridManager
        oGridManager.Shape = ExtendedShapes.Rectangle
        oGridManager.StartX = rowADPs.Item(0).StartX
        oGridManager.StartY = rowADPs.Item(0).StartY
        oGridManager.Width = rowADPs.Item(rowADPs.Count - 1).EndX - rowADPs.Item(0).StartX
        oGridManager.Height = rowADPs.Item(0).Height
        oGridManager.SizingMethod = ADPGridSizingMethods.KeepSize
        oGridManager.RowCount = 1
        oGridManager.ColumnCount = rowADPs.Count
        oGridManager.RowDefinitions(0).SizingMethod = ADPGridManagerRowSizingMethods.Percentage
        oGridManager.RowDefinitions(0).Value = 1
        For lRowADPIndex As Integer = 0 To rowADPs.Count - 1
            Dim oADP As AAdvacnedDrawingParametric = rowADPs.Item(lRowADPIndex)
            Dim oWidthMeasureInfo As IMeasurementInfo = oADP.GetMeasurementInfo(ExtendedMeasurementTypes.Width)
            Dim oHeightMeasureInfo As IMeasurementInfo = oADP.GetMeasurementInfo(ExtendedMeasurementTypes.Height)

            ' Each column follows its drawing's width sizing. Fixed gives Absolute at the
            ' drawing's width. Proportional gives FixedPercentage of the grid width, so a 30-wide
            ' item in a 120-wide grid gives 0.25. Standard gives Percentage 1. Any other sizing
            ' leaves the column as it was created.
            Select Case oWidthMeasureInfo.SizingMethod
                Case MeasurementSizingMethods.Fixed
                    oGridManager.ColumnDefinitions(lRowADPIndex).SizingMethod = ADPGridManagerColumnSizingMethods.Absolute
                    oGridManager.ColumnDefinitions(lRowADPIndex).Value = oADP.Width
                Case MeasurementSizingMethods.Proportional
                    oGridManager.ColumnDefinitions(lRowADPIndex).SizingMethod = ADPGridManagerColumnSizingMethods.FixedPercentage
                    oGridManager.ColumnDefinitions(lRowADPIndex).Value = oADP.Width / oGridManager.Width
                Case MeasurementSizingMethods.Standard
                    oGridManager.ColumnDefinitions(lRowADPIndex).SizingMethod = ADPGridManagerColumnSizingMethods.Percentage
                    oGridManager.ColumnDefinitions(lRowADPIndex).Value = 1
            End Select

            ' The row turns Absolute at the height of the first item whose height is Fixed; once
            ' it is Absolute, later Fixed items leave it alone.
            If oHeightMeasureInfo.SizingMethod = MeasurementSizingMethods.Fixed AndAlso oGridManager.RowDefinitions(0).SizingMethod <> ADPGridManagerRowSizingMethods.Absolute Then
                oGridManager.RowDefinitions(0).SizingMethod = ADPGridManagerRowSizingMethods.Absolute
                oGridManager.RowDefinitions(0).Value = oADP.Height
            End If

            ' ADPLockedStates is dereferenced here, so it must not be Nothing. Items missing from
            ' it keep the column's default lock state.
            If ADPLockedStates.ContainsKey(oADP) = True Then
                oGridManager.ColumnDefinitions(lRowADPIndex).Locked = ADPLockedStates.Item(oADP)
            End If
        Next lRowADPIndex
        ' The validity checks reject KeepSize when every definition on an axis is Absolute. An
        ' all-Absolute axis is therefore switched to GrowSize, letting the grid's size follow the
        ' sum of its definitions.
        If oGridManager.DoAllColumnsEqualSizingMethod(ADPGridManagerColumnSizingMethods.Absolute) = True Then oGridManager.ColumnSizingMethod = ADPGridSizingMethods.GrowSize
        If oGridManager.DoAllRowsEqualSizingMethod(ADPGridManagerRowSizingMethods.Absolute) = True Then oGridManager.RowSizingMethod = ADPGridSizingMethods.GrowSize
        ' The layout runs while the cells still hold the blank shapes the count setters created.
        ' The real drawings replace them next: SetCellADP clears each placeholder's parent, and
        ' SyncFromAssigned is then called on each placed drawing.
        oGridManager.Recalculate()
        For lADPIndex As Integer = 0 To rowADPs.Count - 1
            oGridManager.SetCellADP(0, lADPIndex, rowADPs.Item(lADPIndex), ResetParentADPs)
            rowADPs.Item(lADPIndex).SyncFromAssigned()
        Next lADPIndex
        Return oGridManager
    End Function

    ''' <summary>Creates a grid manager for ADPs in one column.</summary>
    ''' <param name="colADPs">The ADPs to use with the manager.</param>
    ''' <param name="ADPLockedStates">The locked state of the ADPs.</param>
    ''' <returns>The grid manager.</returns>
    Private Shared Function CreateColumnForADPs(ByVal colADPs As List(Of AAdvacnedDrawingParametric), ByVal ADPLockedStates As IDictionary(Of AAdvacnedDrawingParametric, Boolean), ByVal ResetParentADPs As Boolean) As AADPGridManager
        ' Column counterpart of CreateRowForADPs. It expects a non-empty run sorted top to bottom
        ' with touching edges, takes the first item's width, spans to the last item's EndY, and
        ' starts the single column as Percentage 1.
        Dim oGridManager As New GenericADPGridManager
        oGridManager.Shape = ExtendedShapes.Rectangle
        oGridManager.StartX = colADPs.Item(0).StartX
        oGridManager.StartY = colADPs.Item(0).StartY
        oGridManager.Width = colADPs.Item(0).Width
        oGridManager.Height = colADPs.Item(colADPs.Count - 1).EndY - colADPs.Item(0).StartY
        oGridManager.SizingMethod = ADPGridSizingMethods.KeepSize
        oGridManager.RowCount = colADPs.Count
        oGridManager.ColumnCount = 1
        oGridManager.ColumnDefinitions(0).SizingMethod = ADPGridManagerColumnSizingMethods.Percentage
        oGridManager.ColumnDefinitions(0).Value = 1
        For lColADPIndex As Integer = 0 To colADPs.Count - 1
            Dim oADP As AAdvacnedDrawingParametric = colADPs.Item(lColADPIndex)
            Dim oWidthMeasureInfo As IMeasurementInfo = oADP.GetMeasurementInfo(ExtendedMeasurementTypes.Width)
            Dim oHeightMeasureInfo As IMeasurementInfo = oADP.GetMeasurementInfo(ExtendedMeasurementTypes.Height)

            ' Row sizing mirrors the column rules of CreateRowForADPs: Fixed height gives
            ' Absolute, Proportional gives FixedPercentage of the grid height, and Standard gives
            ' Percentage 1.
            Select Case oHeightMeasureInfo.SizingMethod
                Case MeasurementSizingMethods.Fixed
                    oGridManager.RowDefinitions(lColADPIndex).SizingMethod = ADPGridManagerRowSizingMethods.Absolute
                    oGridManager.RowDefinitions(lColADPIndex).Value = oADP.Height
                Case MeasurementSizingMethods.Proportional
                    oGridManager.RowDefinitions(lColADPIndex).SizingMethod = ADPGridManagerRowSizingMethods.FixedPercentage
                    oGridManager.RowDefinitions(lColADPIndex).Value = oADP.Height / oGridManager.Height
                Case MeasurementSizingMethods.Standard
                    oGridManager.RowDefinitions(lColADPIndex).SizingMethod = ADPGridManagerRowSizingMethods.Percentage
                    oGridManager.RowDefinitions(lColADPIndex).Value = 1
            End Select

            ' The single column becomes Absolute at the width of the first item whose width is
            ' Fixed.
            If oWidthMeasureInfo.SizingMethod = MeasurementSizingMethods.Fixed AndAlso oGridManager.ColumnDefinitions(0).SizingMethod <> ADPGridManagerColumnSizingMethods.Absolute Then
                oGridManager.ColumnDefinitions(0).SizingMethod = ADPGridManagerColumnSizingMethods.Absolute
                oGridManager.ColumnDefinitions(0).Value = oADP.Width
            End If

            ' Lock states here apply to the rows, one per stacked drawing; the dictionary must not
            ' be Nothing.
            If ADPLockedStates.ContainsKey(oADP) = True Then
                oGridManager.RowDefinitions(lColADPIndex).Locked = ADPLockedStates.Item(oADP)
            End If
        Next lColADPIndex
        ' Same rule as in the row builder: an axis whose definitions are all Absolute is moved to
        ' GrowSize.
        If oGridManager.DoAllColumnsEqualSizingMethod(ADPGridManagerColumnSizingMethods.Absolute) = True Then oGridManager.ColumnSizingMethod = ADPGridSizingMethods.GrowSize
        If oGridManager.DoAllRowsEqualSizingMethod(ADPGridManagerRowSizingMethods.Absolute) = True Then oGridManager.RowSizingMethod = ADPGridSizingMethods.GrowSize
        oGridManager.Recalculate()
        For lADPIndex As Integer = 0 To colADPs.Count - 1
            oGridManager.SetCellADP(lADPIndex, 0, colADPs.Item(lADPIndex), ResetParentADPs)
            colADPs.Item(lADPIndex).SyncFromAssigned()
        Next lADPIndex
        Return oGridManager
    End Function

    ''' <summary>Updates all of the grid managers within an AADPGridManager to have the right sizing methods to handle manual resizing.</summary>
    ''' <param name="SourceADP">The ADP to be updated.</param>
    ''' <param name="ExceptionADPs">ADPs to ignore if they are found.</param>
    Private Shared Sub UpdateGeneratedGridSizing(ByVal SourceADP As AADPGridManager, ByVal ExceptionADPs As IEnumerable(Of AAdvacnedDrawingParametric))
        ' Makes stacked cells follow the grid's own sizing. In a single-column grid, each cell's
        ' width sizing method is set to the grid's width method; in a single-row grid, each cell's
        ' height method is set to the grid's height method. The update then recurses into child
        ' grids, and a 1x1 grid goes through both steps.
        Dim oSizeWidthMI As IMeasurementInfo = SourceADP.GetMeasurementInfo(ExtendedMeasurementTypes.Width)
        Dim oSizeHeightMI As IMeasurementInfo = SourceADP.GetMeasurementInfo(ExtendedMeasurementTypes.Height)

        If SourceADP.ColumnCount = 1 Then
            For lRowIndex As Integer = 0 To SourceADP.RowCount - 1
                Dim oADP As AAdvacnedDrawingParametric = SourceADP.GetCellADP(lRowIndex, 0)
                If oADP IsNot Nothing Then
                    Dim oADPMeasureInfo As IMeasurementInfo = oADP.GetMeasurementInfo(ExtendedMeasurementTypes.Width)
                    ' Measurement info is replaced only when the method differs, with a new
                    ' instance from AMeasurementInfo.GetMeasurementInfo.
                    If oSizeWidthMI.SizingMethod <> oADPMeasureInfo.SizingMethod Then
                        oADP.SetMeasurementInfo(ExtendedMeasurementTypes.Width, AMeasurementInfo.GetMeasurementInfo(oSizeWidthMI.SizingMethod, False))
                    End If
                End If
            Next lRowIndex
        End If

        If SourceADP.RowCount = 1 Then
            For lColIndex As Integer = 0 To SourceADP.ColumnCount - 1
                Dim oADP As AAdvacnedDrawingParametric = SourceADP.GetCellADP(0, lColIndex)
                If oADP IsNot Nothing Then
                    Dim oADPMeasureInfo As IMeasurementInfo = oADP.GetMeasurementInfo(ExtendedMeasurementTypes.Height)
                    If oSizeHeightMI.SizingMethod <> oADPMeasureInfo.SizingMethod Then
                        oADP.SetMeasurementInfo(ExtendedMeasurementTypes.Height, AMeasurementInfo.GetMeasurementInfo(oSizeHeightMI.SizingMethod, False))
                    End If
                End If
            Next lColIndex
        End If

        ' Every cell is visited, but recursion happens only into grid managers that are not in
        ' ExceptionADPs. The exception list is scanned by reference for each such grid.
        For lRowIndex As Integer = 0 To SourceADP.RowCount - 1
            For lColIndex As Integer = 0 To SourceADP.ColumnCount - 1
                Dim oADP As AAdvacnedDrawingParametric = SourceADP.GetCellADP(lRowIndex, lColIndex)
                If oADP IsNot Nothing Then
                    If oADP.ADPManagerType = ADPManagerTypes.GridManager Then
                        Dim bIsException As Boolean = False
                        For Each oExceptionADP As AAdvacnedDrawingParametric In ExceptionADPs
                            If oADP Is oExceptionADP Then
                                bIsException = True
                                Exit For
                            End If
                        Next oExceptionADP
                        If bIsException = False Then
                            ' A child grid is passed where an AADPGridManager is expected; its
                            ' ADPManagerType was checked before the call.
                            UpdateGeneratedGridSizing(oADP, ExceptionADPs)
                        End If
                    End If
                End If
            Next lColIndex
        Next lRowIndex
    End Sub

    ''' <summary>Sets the ADP located in the requested cell.</summary>
    ''' <param name="RowIndex">The row of the cell to change (starts at 0).</param>
    ''' <param name="ColumnIndex">The column of the cell to change (starts at 0).</param>
    ''' <param name="SourceADP">The ADP to add to the cell.</param>
    ''' <returns>A boolean indicating if the ADP was set successfully.</returns>
    Public Function SetCellADP(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer, ByVal SourceADP As AAdvacnedDrawingParametric) As Boolean
        ' Shortcut that also resets the parent of the placed drawing.
        Return Me.SetCellADP(RowIndex, ColumnIndex, SourceADP, True)
    End Function

    ''' <summary>Sets the ADP located in the requested cell.</summary>
    ''' <param name="RowIndex">The row of the cell to change (starts at 0).</param>
    ''' <param name="ColumnIndex">The column of the cell to change (starts at 0).</param>
    ''' <param name="SourceADP">The ADP to add to the cell.</param>
    ''' <param name="ResetParentADPs">Indicates if the parent ADPs should be reset after it is added.</param>
    ''' <returns>A boolean indicating if the ADP was set successfully.</returns>
    Public Function SetCellADP(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer, ByVal SourceADP As AAdvacnedDrawingParametric, ByVal ResetParentADPs As Boolean) As Boolean
        ' Cells placed through this overload get a new ADPCellOptions built with
        ' ADPCellFillOptions.Absolute.
        Return Me.SetCellADP(RowIndex, ColumnIndex, SourceADP, New ADPCellOptions(ADPCellFillOptions.Absolute), ResetParentADPs)
    End Function

    ''' <summary>Sets the ADP located in the requested cell.</summary>
    ''' <param name="RowIndex">The row of the cell to change (starts at 0).</param>
    ''' <param name="ColumnIndex">The column of the cell to change (starts at 0).</param>
    ''' <param name="SourceADP">The ADP to add to the cell.</param>
    ''' <param name="Options">The options to apply to the cell.</param>
    ''' <param name="ResetParentADPs">Indicates if the parent ADPs should be reset after it is added.</param>
    ''' <returns>A boolean indicating if the ADP was set successfully.</returns>
    Public Function SetCellADP(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer, ByVal SourceADP As AAdvacnedDrawingParametric, ByVal Options As ADPCellOptions, ByVal ResetParentADPs As Boolean) As Boolean
        ' Indexes outside the Cells bounds return False without touching anything. Cells must
        ' already be allocated, which setting RowCount and ColumnCount does. Inside the bounds,
        ' all four parallel arrays are written at the same index.
        If RowIndex >= Me.Cells.GetLowerBound(0) And RowIndex <= Me.Cells.GetUpperBound(0) _
                AndAlso ColumnIndex >= Me.Cells.GetLowerBound(1) And ColumnIndex <= Me.Cells.GetUpperBound(1) Then
            If Me.Cells(RowIndex, ColumnIndex) Is Nothing = False Then
                ' The previous occupant loses its parent whether or not ResetParentADPs is set, so
                ' a drawing moved out of the cell no longer points at this grid.
                Me.Cells(RowIndex, ColumnIndex).ParentADP = Nothing
            End If
            Me.Cells(RowIndex, ColumnIndex) = SourceADP
            Me.CellOptions(RowIndex, ColumnIndex) = Options
            ' A delta of 1 means the child exactly fills its slot; the next layout pass overwrites
            ' it with the measured ratio.
            Me.CellWidthDeltas(RowIndex, ColumnIndex) = 1
            Me.CellHeightDeltas(RowIndex, ColumnIndex) = 1
            ' With ResetParentADPs False, the new drawing keeps whatever parent it had. Passing
            ' Nothing as SourceADP empties the cell and still returns True.
            If ResetParentADPs = True AndAlso Me.Cells(RowIndex, ColumnIndex) Is Nothing = False Then
                Me.Cells(RowIndex, ColumnIndex).ParentADP = Me
            End If
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>Gets the ADP located in the requested cell.</summary>
    ''' <param name="RowIndex">The row of the cell to change (starts at 0).</param>
    ''' <param name="ColumnIndex">The column of the cell to change (starts at 0).</param>
    ''' <returns>The ADP in the requested cell and Nothing if the indexes were out of bounds or no ADP is in the cell.</returns>
    Public Function GetCellADP(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As AAdvacnedDrawingParametric
        ' Out-of-range indexes, including negative ones, give Nothing instead of an exception,
        ' which callers cannot tell apart from an empty cell.
        If RowIndex >= Me.Cells.GetLowerBound(0) And RowIndex <= Me.Cells.GetUpperBound(0) _
                AndAlso ColumnIndex >= Me.Cells.GetLowerBound(1) And ColumnIndex <= Me.Cells.GetUpperBound(1) Then
            Return Me.Cells(RowIndex, ColumnIndex)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>Finds the position of an ADP in the grid.</summary>
    ''' <param name="TargetADP">The ADP to find.</param>
    ''' <returns>The found grid position, use ADPGridPosition.Empty to check for failure.</returns>
    Public Function GetADPPosition(ByVal TargetADP As AAdvacnedDrawingParametric) As ADPGridPosition
        ' Scans row by row by reference and returns the first hit, so a drawing placed in two
        ' cells is reported at the lower row, then the lower column. ADPGridPosition.Empty means
        ' not found.
        For lRowIndex As Integer = 0 To Me.Cells.GetUpperBound(0)
            For lColIndex As Integer = 0 To Me.Cells.GetUpperBound(1)
                If Me.Cells(lRowIndex, lColIndex) Is TargetADP Then
                    Return New ADPGridPosition(lRowIndex, lColIndex)
                End If
            Next lColIndex
        Next lRowIndex
        Return ADPGridPosition.Empty
    End Function

    ''' <summary>Returns the total percentage that the ADPGridManagerColumn definitions take up of the width if they are absolute.</summary>
    Public Function GetAbsoluteWidthPercentage() As Double
        ' Sums Absolute column widths as fractions of Width, ignoring other columns. Example:
        ' Width 200 with Absolute columns of 50 and 30 gives 0.4. A zero Width makes each term
        ' infinite under Double division.
        Dim dTotalPercentage As Double = 0

        For Each oColumnDefinition As ADPGridManagerColumn In Me.ColumnDefinitions
            If oColumnDefinition.SizingMethod = ADPGridManagerColumnSizingMethods.Absolute Then
                dTotalPercentage += oColumnDefinition.Value / Me.Width
            End If
        Next oColumnDefinition

        Return dTotalPercentage
    End Function

    ''' <summary>Returns the total percentage that the ADPGridManagerRow definitions take up of the height if they are absolute.</summary>
    Public Function GetAbsoluteHeightPercentage() As Double
        ' Row counterpart: Absolute row heights over Height, so Absolute rows of 20 and 30 in a
        ' height of 100 give 0.5.
        Dim dTotalPercentage As Double = 0

        For Each oRowDefinition As ADPGridManagerRow In Me.RowDefinitions
            If oRowDefinition.SizingMethod = ADPGridManagerRowSizingMethods.Absolute Then
                dTotalPercentage += oRowDefinition.Value / Me.Height
            End If
        Next oRowDefinition

        Return dTotalPercentage
    End Function

    ''' <summary>Gets the width that is not fixed due to fixed values in the column definitions.</summary>
    Public Function GetUnfixedWidth() As Double
        ' Width left for Percentage columns after subtracting Absolute and FixedPercentage
        ' columns. Example: Width 200 with one Absolute column of 50 and one FixedPercentage
        ' column of 0.25 (50) leaves 100. The result goes negative when the fixed parts exceed
        ' Width.
        Dim dTotalWidth As Double = Me.Width
        For Each oColumnDefinition As ADPGridManagerColumn In Me.ColumnDefinitions
            Select Case oColumnDefinition.SizingMethod
                Case ADPGridManagerColumnSizingMethods.Absolute, ADPGridManagerColumnSizingMethods.FixedPercentage
                    dTotalWidth -= Me.GetColumnCalculatedWidth(oColumnDefinition)
            End Select
        Next oColumnDefinition
        Return dTotalWidth
    End Function

    ''' <summary>Gets the height that is not fixed due to fixed values in the row definitions.</summary>
    Public Function GetUnfixedHeight() As Double
        ' Height left for Percentage rows after subtracting Absolute and FixedPercentage rows,
        ' computed the same way as GetUnfixedWidth.
        Dim dTotalHeight As Double = Me.Height
        For Each oRowDeinition As ADPGridManagerRow In Me.RowDefinitions
            Select Case oRowDeinition.SizingMethod
                Case ADPGridManagerRowSizingMethods.Absolute, ADPGridManagerRowSizingMethods.FixedPercentage
                    dTotalHeight -= Me.GetRowCalculatedHeight(oRowDeinition)
            End Select
        Next oRowDeinition
        Return dTotalHeight
    End Function

    ''' <summary>Gets the number of rows that have a Percentage sizing method.</summary>
    ''' <returns>The number of percentage sized rows.</returns>
    Public Function GetUnfixedRowCount() As Integer
        ' Only Percentage rows count as unfixed; this is the divisor GetRowCalculatedHeight uses
        ' to share the unfixed height.
        Dim lTotalRowCount As Integer = 0
        For Each oRowDefinition As ADPGridManagerRow In Me.RowDefinitions
            If oRowDefinition.SizingMethod = ADPGridManagerRowSizingMethods.Percentage Then lTotalRowCount += 1
        Next oRowDefinition
        Return lTotalRowCount
    End Function

    ''' <summary>Gets the number of columns that have a Percentage sizing method.</summary>
    ''' <returns>The number of percentage sized columns.</returns>
    Public Function GetUnfixedColumnCount() As Integer
        ' Divisor for the equal share of unfixed width in GetColumnCalculatedWidth.
        Dim lTotalColumnCount As Integer = 0
        For Each oColumnDefinition As ADPGridManagerColumn In Me.ColumnDefinitions
            If oColumnDefinition.SizingMethod = ADPGridManagerColumnSizingMethods.Percentage Then lTotalColumnCount += 1
        Next oColumnDefinition
        Return lTotalColumnCount
    End Function

    ''' <summary>Gets the number of rows that have a FixedPercentage sizing method.</summary>
    ''' <returns>The number of percentage sized rows.</returns>
    Public Function GetFixedPercentageRowCount() As Integer
        ' Used to spread a change in the Absolute share evenly over FixedPercentage rows, and to
        ' detect a grid whose rows are all fixed in some way.
        Dim lTotalRowCount As Integer = 0
        For Each oRowDefinition As ADPGridManagerRow In Me.RowDefinitions
            If oRowDefinition.SizingMethod = ADPGridManagerRowSizingMethods.FixedPercentage Then lTotalRowCount += 1
        Next oRowDefinition
        Return lTotalRowCount
    End Function

    ''' <summary>Gets the number of columns that have a FixedPercentage sizing method.</summary>
    ''' <returns>The number of percentage sized columns.</returns>
    Public Function GetFixedPercentageColumnCount() As Integer
        Dim lTotalColumnCount As Integer = 0
        For Each oColumnDefinition As ADPGridManagerColumn In Me.ColumnDefinitions
            If oColumnDefinition.SizingMethod = ADPGridManagerColumnSizingMethods.FixedPercentage Then lTotalColumnCount += 1
        Next oColumnDefinition
        Return lTotalColumnCount
    End Function

    ''' <summary>Gets what the width should be if the column is at a certain percentage.</summary>
    ''' <param name="Percentage">The percentage of unfixed space to use.</param>
    ''' <returns>The calculated width.</returns>
    Public Function GetUnfixedPercentageWidth(ByVal Percentage As Double) As Double
        ' Example: an unfixed width of 100 at Percentage 0.3 gives 30.
        Return Me.GetUnfixedWidth * Percentage
    End Function

    ''' <summary>Gets what the height should be if the row is at a certain percentage.</summary>
    ''' <param name="Percentage">The percentage of unfixed space to use.</param>
    ''' <returns>The calculated height.</returns>
    Public Function GetUnfixedPercentageHeight(ByVal Percentage As Double) As Double
        Return Me.GetUnfixedHeight * Percentage
    End Function

    ''' <summary>Gets the total FixedPercentage used by all of the rows.</summary>
    Public Function GetTotalRowFixedPercentage() As Double
        ' Sum of the FixedPercentage row values, each a fraction of the whole Height. The
        ' recalculation divides by it to find each row's proportion among the FixedPercentage
        ' rows.
        Dim dTotalPercentage As Double = 0
        For Each oRowDefinition As ADPGridManagerRow In Me.RowDefinitions
            If oRowDefinition.SizingMethod = ADPGridManagerRowSizingMethods.FixedPercentage Then _
                        dTotalPercentage += oRowDefinition.Value
        Next oRowDefinition
        Return dTotalPercentage
    End Function

    ''' <summary>Gets the total FixedPercentage used by all of the columns.</summary>
    Public Function GetTotalColumnFixedPercentage() As Double
        ' Column counterpart, summed over FixedPercentage columns only.
        Dim dTotalPercentage As Double = 0
        For Each oColumnDefinition As ADPGridManagerColumn In Me.ColumnDefinitions
            If oColumnDefinition.SizingMethod = ADPGridManagerColumnSizingMethods.FixedPercentage Then _
                        dTotalPercentage += oColumnDefinition.Value
        Next oColumnDefinition
        Return dTotalPercentage
    End Function

    ''' <summary>Calculates the width of a column based on the defined sizing method.</summary>
    ''' <param name="SourceColumn">The column to query.</param>
    ''' <returns>The calculated width.</returns>
    Public Function GetColumnCalculatedWidth(ByVal SourceColumn As ADPGridManagerColumn) As Double
        ' Absolute returns its Value as a length, and FixedPercentage multiplies the grid Width by
        ' its Value. Percentage gives an equal share of the unfixed width regardless of its own
        ' Value: an unfixed width of 100 with two Percentage columns gives 50 each. Any other
        ' method falls through, and the function returns 0.
        Select Case SourceColumn.SizingMethod
            Case ADPGridManagerColumnSizingMethods.Absolute
                Return SourceColumn.Value
            Case ADPGridManagerColumnSizingMethods.FixedPercentage
                Return Me.Width * SourceColumn.Value
            Case ADPGridManagerColumnSizingMethods.Percentage
                ' GetUnfixedColumnCount is at least 1 here because this column itself is
                ' Percentage, so the division is never by zero.
                Return Me.GetUnfixedWidth * (1 / Me.GetUnfixedColumnCount)
        End Select
    End Function

    ''' <summary>Calculates the height of a row based on the defined sizing method.</summary>
    ''' <param name="SourceRow">The row to query.</param>
    ''' <returns>The calculated height.</returns>
    Public Function GetRowCalculatedHeight(ByVal SourceRow As ADPGridManagerRow) As Double
        ' Same three rules for rows, measured against Height. Example: Height 100 with rows
        ' Absolute 20, FixedPercentage 0.3 and two Percentage rows gives 20, 30, 25 and 25.
        Select Case SourceRow.SizingMethod
            Case ADPGridManagerRowSizingMethods.Absolute
                Return SourceRow.Value
            Case ADPGridManagerRowSizingMethods.FixedPercentage
                Return Me.Height * SourceRow.Value
            Case ADPGridManagerRowSizingMethods.Percentage
                Return Me.GetUnfixedHeight * (1 / Me.GetUnfixedRowCount)
        End Select
    End Function

    ''' <summary>Calculates the total width that the columns will take.</summary>
    ''' <returns>The calculated width.</returns>
    Public Function GetTotalCalculatedWidth() As Double
        ' With at least one Percentage column the total equals Width, since the Percentage columns
        ' share exactly what the others leave. With none, it is just the sum of the fixed widths,
        ' which the KeepSize check compares to Width.
        Dim dTotalWidth As Double = 0
        For Each oColumnDefinition As ADPGridManagerColumn In Me.ColumnDefinitions
            dTotalWidth += Me.GetColumnCalculatedWidth(oColumnDefinition)
        Next oColumnDefinition
        Return dTotalWidth
    End Function

    ''' <summary>Calculates the total height that the rows will take.</summary>
    ''' <returns>The calculated height.</returns>
    Public Function GetTotalCalculatedHeight() As Double
        ' Same for rows: the total equals Height whenever some row is Percentage.
        Dim dTotalHeight As Double = 0
        For Each oRowDefinition As ADPGridManagerRow In Me.RowDefinitions
            dTotalHeight += Me.GetRowCalculatedHeight(oRowDefinition)
        Next oRowDefinition
        Return dTotalHeight
    End Function

    ''' <summary>Checks if all rows have a specific sizing method.</summary>
    ''' <param name="SizingMethod">The sizing method to check for.</param>
    ''' <returns>Indicates if all rows have the specific sizing method.</returns>
    Public Function DoAllRowsEqualSizingMethod(ByVal SizingMethod As ADPGridManagerRowSizingMethods) As Boolean
        ' Returns True for an empty definition array, since no row can disagree.
        For Each oRowDefinition As ADPGridManagerRow In Me.RowDefinitions
            If oRowDefinition.SizingMethod <> SizingMethod Then Return False
        Next oRowDefinition
        Return True
    End Function

    ''' <summary>Checks if all columns have a specific sizing method.</summary>
    ''' <param name="SizingMethod">The sizing method to check for.</param>
    ''' <returns>Indicates if all columns have the specific sizing method.</returns>
    Public Function DoAllColumnsEqualSizingMethod(ByVal SizingMethod As ADPGridManagerColumnSizingMethods) As Boolean
        ' As with rows, having no columns gives True.
        For Each oColumnDefinition As ADPGridManagerColumn In Me.ColumnDefinitions
            If oColumnDefinition.SizingMethod <> SizingMethod Then Return False
        Next oColumnDefinition
        Return True
    End Function

    ''' <summary>Checks if the rows are locked.</summary>
    Public Function AreAllRowsLocked() As Boolean
        ' Reads IsLocked on each row, and returns True when there are no rows.
        For Each oRowDefinition As ADPGridManagerRow In Me.RowDefinitions
            If oRowDefinition.IsLocked = False Then Return False
        Next oRowDefinition
        Return True
    End Function

    ''' <summary>Checks if the columns are locked.</summary>
    Public Function AreAllColumnsLocked() As Boolean
        For Each oColumnDefinition As ADPGridManagerColumn In Me.ColumnDefinitions
            If oColumnDefinition.IsLocked = False Then Return False
        Next oColumnDefinition
        Return True
    End Function

    ''' <summary>Tests if the sizing method is valid.</summary>
    Protected Function IsSizingMethodValid() As Boolean
        ' Checks SizingMethod against both axes. Under KeepSize, an axis with a Percentage
        ' definition passes, an axis with none must total the grid size within 0.001, and an
        ' all-Absolute axis fails. Under GrowSize, every definition on both axes must be Absolute.
        ' Example: KeepSize with Width 100 and columns Absolute 40 and FixedPercentage 0.5 totals
        ' 90 and fails. Other sizing-method values pass.
        Dim bNoRowsPercentage As Boolean = True
        Dim bNoColumnsPercentage As Boolean = True
        Dim bNoRowsAbsolute As Boolean = True
        Dim bNoColumnsAbsolute As Boolean = True
        For Each oRowDefinition As ADPGridManagerRow In Me.RowDefinitions
            ' The "no absolute" flag stays True only while every row seen is Absolute; one
            ' non-Absolute row clears it.
            If oRowDefinition.SizingMethod <> ADPGridManagerRowSizingMethods.Absolute Then bNoRowsAbsolute = False
            Select Case oRowDefinition.SizingMethod
                Case ADPGridManagerRowSizingMethods.Percentage : bNoRowsPercentage = False
            End Select
        Next oRowDefinition
        For Each oColumnDefinition As ADPGridManagerColumn In Me.ColumnDefinitions
            If oColumnDefinition.SizingMethod <> ADPGridManagerColumnSizingMethods.Absolute Then bNoColumnsAbsolute = False
            Select Case oColumnDefinition.SizingMethod
                Case ADPGridManagerColumnSizingMethods.Percentage : bNoColumnsPercentage = False
            End Select
        Next oColumnDefinition

        Select Case Me.SizingMethod
            Case ADPGridSizingMethods.KeepSize
                If bNoRowsPercentage = True Then
                    If bNoRowsAbsolute = False Then
                        If Math.Abs(Me.GetTotalCalculatedHeight - Me.Height) > 0.001 Then
                            Return False
                        End If
                    Else
                        Return False
                    End If
                End If
                If bNoColumnsPercentage = True Then
                    If bNoColumnsAbsolute = False Then
                        If Math.Abs(Me.GetTotalCalculatedWidth - Me.Width) > 0.001 Then
                            Return False
                        End If
                    Else
                        Return False
                    End If
                End If
            Case ADPGridSizingMethods.GrowSize
                If bNoRowsAbsolute = False Or bNoColumnsAbsolute = False Then
                    Return False
                End If
        End Select

        Return True
    End Function

    ''' <summary>Tests if the sizing method is valid for the rows.</summary>
    Protected Function IsRowSizingMethodValid() As Boolean
        ' Applies the per-axis rules to RowSizingMethod, the mode the recalculation enforces for
        ' rows.
        Return IsSizingMethodValidForRows(Me.RowSizingMethod)
    End Function

    ''' <summary>Tests if the sizing method is valid for the columns.</summary>
    Protected Function IsColumnSizingMethodValid() As Boolean
        Return IsSizingMethodValidForColumns(Me.ColumnSizingMethod)
    End Function

    ''' <summary>Tests if a sizing method is valid for the rows.</summary>
    ''' <param name="SizingMethod">The sizing method to test.</param>
    Public Function IsSizingMethodValidForRows(ByVal SizingMethod As ADPGridSizingMethods) As Boolean
        ' Public, so a caller can test a mode before assigning it. KeepSize passes if some row is
        ' Percentage, fails if all rows are Absolute or there are none, and otherwise needs the
        ' calculated rows to total Height within 0.001. GrowSize passes only when no row is
        ' anything but Absolute.
        Dim bNoRowsPercentage As Boolean = True
        Dim bNoRowsAbsolute As Boolean = True
        For Each oRowDefinition As ADPGridManagerRow In Me.RowDefinitions
            If oRowDefinition.SizingMethod <> ADPGridManagerRowSizingMethods.Absolute Then bNoRowsAbsolute = False
            Select Case oRowDefinition.SizingMethod
                Case ADPGridManagerRowSizingMethods.Percentage : bNoRowsPercentage = False
            End Select
        Next oRowDefinition

        Select Case SizingMethod
            Case ADPGridSizingMethods.KeepSize
                If bNoRowsPercentage = True Then
                    If bNoRowsAbsolute = False Then
                        ' Example: under KeepSize with Height 100, rows Absolute 30 and
                        ' FixedPercentage 0.7 total 100 and pass; with FixedPercentage 0.6 they
                        ' total 90 and fail.
                        If Math.Abs(Me.GetTotalCalculatedHeight - Me.Height) > 0.001 Then
                            Return False
                        End If
                    Else
                        Return False
                    End If
                End If
            Case ADPGridSizingMethods.GrowSize
                If bNoRowsAbsolute = False Then
                    Return False
                End If
        End Select

        Return True
    End Function

    ''' <summary>Tests if a sizing method is valid for the columns.</summary>
    ''' <param name="SizingMethod">The sizing method to test.</param>
    Public Function IsSizingMethodValidForColumns(ByVal SizingMethod As ADPGridSizingMethods) As Boolean
        ' Column rules match the row rules, measured against Width.
        Dim bNoColumnsPercentage As Boolean = True
        Dim bNoColumnsAbsolute As Boolean = True
        For Each oColumnDefinition As ADPGridManagerColumn In Me.ColumnDefinitions
            If oColumnDefinition.SizingMethod <> ADPGridManagerColumnSizingMethods.Absolute Then bNoColumnsAbsolute = False
            Select Case oColumnDefinition.SizingMethod
                Case ADPGridManagerColumnSizingMethods.Percentage : bNoColumnsPercentage = False
            End Select
        Next oColumnDefinition

        Select Case SizingMethod
            Case ADPGridSizingMethods.KeepSize
                If bNoColumnsPercentage = True Then
                    If bNoColumnsAbsolute = False Then
                        If Math.Abs(Me.GetTotalCalculatedWidth - Me.Width) > 0.001 Then
                            Return False
                        End If
                    Else
                        Return False
                    End If
                End If
            Case ADPGridSizingMethods.GrowSize
                If bNoColumnsAbsolute = False Then
                    Return False
                End If
        End Select

        Return True
    End Function

    Public Overrides ReadOnly Property ADPManagerType() As ADPManagerTypes
        Get
            ' UpdateGeneratedGridSizing and MatchToADP recognise grid managers through this value.
            Return ADPManagerTypes.GridManager
        End Get
    End Property

    ''' <summary>
    ''' Copies one axis of definitions from another grid that lines up with this one. If the left
    ''' and right edges match within 0.001 and the column counts agree, differing column definitions
    ''' take the target's sizing method and value. Otherwise, if the top and bottom match and the
    ''' row counts agree, rows are copied the same way. Only one axis is handled per call, columns
    ''' first, and the result tells whether anything changed.
    ''' </summary>
    Public Overrides Function MatchToADP(ByVal TargetADP As AAdvacnedDrawingParametric) As Boolean
        Dim bHasChanged As Boolean = False
        If TargetADP.ADPManagerType = ADPManagerTypes.GridManager Then
            ' The conversion to AADPGridManager relies on the ADPManagerType test above.
            Dim oTargetGridManager As AADPGridManager = TargetADP
            Dim dStartX As Double = Me.StartX
            Dim dStartY As Double = Me.StartY
            Dim dEndX As Double = Me.StartX + Me.Width
            Dim dEndY As Double = Me.StartY + Me.Height
            If Math.Abs(dStartX - oTargetGridManager.StartX) < 0.001 And Math.Abs(dEndX - (oTargetGridManager.StartX + oTargetGridManager.Width)) < 0.001 Then
                If Me.ColumnCount = oTargetGridManager.ColumnCount Then
                    For lColumnIndex As Integer = 0 To Me.ColumnDefinitions.Length - 1
                        ' Definitions are compared with the type's <> operator and only differing
                        ' ones are overwritten, so bHasChanged stays False when the grids already
                        ' agree.
                        If Me.ColumnDefinitions(lColumnIndex) <> oTargetGridManager.ColumnDefinitions(lColumnIndex) Then
                            Me.ColumnDefinitions(lColumnIndex).SizingMethod = oTargetGridManager.ColumnDefinitions(lColumnIndex).SizingMethod
                            Me.ColumnDefinitions(lColumnIndex).Value = oTargetGridManager.ColumnDefinitions(lColumnIndex).Value
                            bHasChanged = True
                        End If
                    Next lColumnIndex
                End If
            ElseIf Math.Abs(dStartY - oTargetGridManager.StartY) < 0.001 And Math.Abs(dEndY - (oTargetGridManager.StartY + oTargetGridManager.Height)) < 0.001 Then
                If Me.RowCount = oTargetGridManager.RowCount Then
                    For lRowIndex As Integer = 0 To Me.RowDefinitions.Length - 1
                        If Me.RowDefinitions(lRowIndex) <> oTargetGridManager.RowDefinitions(lRowIndex) Then
                            Me.RowDefinitions(lRowIndex).SizingMethod = oTargetGridManager.RowDefinitions(lRowIndex).SizingMethod
                            Me.RowDefinitions(lRowIndex).Value = oTargetGridManager.RowDefinitions(lRowIndex).Value
                            bHasChanged = True
                        End If
                    Next lRowIndex
                End If
            End If
        End If

        Return bHasChanged
    End Function

    ''' <summary>
    ''' Runs in this order. When a child changed, adopt its measurement sizing into its column and
    ''' row, then treat any size difference as a manual resize. Enforce the row and column modes,
    ''' grow the grid if asked, and push the definition modes back down to the cells. Set the grid's
    ''' own measurement sizing, call the base recalculation and write the child's final size back.
    ''' Finally, lay out every cell and mark all definitions as applied.
    ''' </summary>
    Protected Overrides Sub EUEFManagerRecalculate(ByVal RecalculationSource As AAdvacnedDrawingParametric, ByVal LastRecalculationSource As AAdvacnedDrawingParametric, ByVal RecalculationDirection As RecalculationDirections)
        ' First step, only for changes coming up from a child that sits in this grid: the child's
        ' width sizing decides its column's method, and its height sizing decides its row's
        ' method. Each change clears SizingApplied, so the resize test further down does not also
        ' fire for the same definition.
        If RecalculationDirection = RecalculationDirections.FromChild Then
            Dim oPosition As ADPGridPosition = Me.GetADPPosition(LastRecalculationSource)
            If oPosition <> ADPGridPosition.Empty Then
                If LastRecalculationSource.IsMeasurementInfoAvailable(ExtendedMeasurementTypes.Width) Then
                    Select Case LastRecalculationSource.GetMeasurementInfo(ExtendedMeasurementTypes.Width).SizingMethod
                        Case MeasurementSizingMethods.Standard
                            ' A Standard child turns its column into Percentage 1, unless another
                            ' cell in the column is a grid manager whose width sizing is not
                            ' Standard. With a single row, that scan is skipped and the change
                            ' happens.
                            If Me.ColumnDefinitions(oPosition.Column).SizingMethod <> ADPGridManagerColumnSizingMethods.Percentage Then
                                Dim bFoundGridManager As Boolean = True
                                If Me.RowCount > 1 Then
                                    For lRowIndex As Integer = 0 To Me.RowCount - 1
                                        Dim oCell As AAdvacnedDrawingParametric = Me.GetCellADP(lRowIndex, oPosition.Column)
                                        ' The scan visits every row in the column, the child
                                        ' included; a Standard child does not block itself because
                                        ' its own width sizing is Standard.
                                        If oCell.IsMeasurementInfoAvailable(ExtendedMeasurementTypes.Width) AndAlso _
                                                oCell.GetMeasurementInfo(ExtendedMeasurementTypes.Width).SizingMethod <> MeasurementSizingMethods.Standard AndAlso _
                                                TypeOf (oCell) Is AADPGridManager Then
                                            bFoundGridManager = False
                                        End If
                                    Next lRowIndex
                                End If
                                If bFoundGridManager = True Then
                                    Me.ColumnDefinitions(oPosition.Column).Value = 1
                                    Me.ColumnDefinitions(oPosition.Column).SizingMethod = ADPGridManagerColumnSizingMethods.Percentage
                                    Me.ColumnDefinitions(oPosition.Column).SizingApplied = False
                                End If
                            End If
                        ' A Fixed child makes its column Absolute at the child's current width,
                        ' with no scan of the other rows.
                        Case MeasurementSizingMethods.Fixed
                            If Me.ColumnDefinitions(oPosition.Column).SizingMethod <> ADPGridManagerColumnSizingMethods.Absolute Then
                                Me.ColumnDefinitions(oPosition.Column).Value = LastRecalculationSource.Width
                                Me.ColumnDefinitions(oPosition.Column).SizingMethod = ADPGridManagerColumnSizingMethods.Absolute
                                Me.ColumnDefinitions(oPosition.Column).SizingApplied = False
                            End If
                        ' A Proportional child makes its column FixedPercentage at child width
                        ' over grid width, so 30 of 120 gives 0.25. This is skipped if another
                        ' cell in the column is a grid manager with Fixed width. A grid width of 0
                        ' or less gives an equal share instead, such as 0.25 for four columns.
                        Case MeasurementSizingMethods.Proportional
                            If Me.ColumnDefinitions(oPosition.Column).SizingMethod <> ADPGridManagerColumnSizingMethods.FixedPercentage Then
                                Dim bFoundGridManager As Boolean = True
                                If Me.RowCount > 1 Then
                                    For lRowIndex As Integer = 0 To Me.RowCount - 1
                                        Dim oCell As AAdvacnedDrawingParametric = Me.GetCellADP(lRowIndex, oPosition.Column)
                                        If oCell.IsMeasurementInfoAvailable(ExtendedMeasurementTypes.Width) AndAlso _
                                                oCell.GetMeasurementInfo(ExtendedMeasurementTypes.Width).SizingMethod = MeasurementSizingMethods.Fixed AndAlso _
                                                TypeOf (oCell) Is AADPGridManager Then
                                            bFoundGridManager = False
                                        End If
                                    Next lRowIndex
                                End If
                                If bFoundGridManager = True Then
                                    If Me.Width > 0 Then
                                        Me.ColumnDefinitions(oPosition.Column).Value = LastRecalculationSource.Width / Me.Width
                                    Else
                                        Me.ColumnDefinitions(oPosition.Column).Value = 1 / Me.ColumnCount
                                    End If
                                    Me.ColumnDefinitions(oPosition.Column).SizingMethod = ADPGridManagerColumnSizingMethods.FixedPercentage
                                    Me.ColumnDefinitions(oPosition.Column).SizingApplied = False
                                End If
                            End If
                        Case Else
                            'Do nothing
                    End Select
                End If
                ' Height is handled the same way for the child's row: Standard gives Percentage 1,
                ' Fixed gives Absolute at the child's height, and Proportional gives
                ' FixedPercentage of the grid height, with the same scans across the row's other
                ' cells.
                If LastRecalculationSource.IsMeasurementInfoAvailable(ExtendedMeasurementTypes.Height) Then
                    Select Case LastRecalculationSource.GetMeasurementInfo(ExtendedMeasurementTypes.Height).SizingMethod
                        Case MeasurementSizingMethods.Standard
                            If Me.RowDefinitions(oPosition.Row).SizingMethod <> ADPGridManagerRowSizingMethods.Percentage Then
                                Dim bFoundGridManager As Boolean = True
                                If Me.ColumnCount > 1 Then
                                    For lColIndex As Integer = 0 To Me.ColumnCount - 1
                                        Dim oCell As AAdvacnedDrawingParametric = Me.GetCellADP(oPosition.Row, lColIndex)
                                        If oCell.IsMeasurementInfoAvailable(ExtendedMeasurementTypes.Height) AndAlso _
                                                oCell.GetMeasurementInfo(ExtendedMeasurementTypes.Height).SizingMethod <> MeasurementSizingMethods.Standard AndAlso _
                                                TypeOf (oCell) Is AADPGridManager Then
                                            bFoundGridManager = False
                                        End If
                                    Next lColIndex
                                End If
                                If bFoundGridManager = True Then
                                    Me.RowDefinitions(oPosition.Row).Value = 1
                                    Me.RowDefinitions(oPosition.Row).SizingMethod = ADPGridManagerRowSizingMethods.Percentage
                                    Me.RowDefinitions(oPosition.Row).SizingApplied = False
                                End If
                            End If
                        Case MeasurementSizingMethods.Fixed
                            If Me.RowDefinitions(oPosition.Row).SizingMethod <> ADPGridManagerRowSizingMethods.Absolute Then
                                Me.RowDefinitions(oPosition.Row).Value = LastRecalculationSource.Height
                                Me.RowDefinitions(oPosition.Row).SizingMethod = ADPGridManagerRowSizingMethods.Absolute
                                Me.RowDefinitions(oPosition.Row).SizingApplied = False
                            End If
                        Case MeasurementSizingMethods.Proportional
                            If Me.RowDefinitions(oPosition.Row).SizingMethod <> ADPGridManagerRowSizingMethods.FixedPercentage Then
                                Dim bFoundGridManager As Boolean = True
                                If Me.ColumnCount > 1 Then
                                    For lColIndex As Integer = 0 To Me.ColumnCount - 1
                                        Dim oCell As AAdvacnedDrawingParametric = Me.GetCellADP(oPosition.Row, lColIndex)
                                        If oCell.IsMeasurementInfoAvailable(ExtendedMeasurementTypes.Height) AndAlso _
                                                oCell.GetMeasurementInfo(ExtendedMeasurementTypes.Height).SizingMethod = MeasurementSizingMethods.Fixed AndAlso _
                                                TypeOf (oCell) Is AADPGridManager Then
                                            bFoundGridManager = False
                                        End If
                                    Next lColIndex
                                End If
                                If bFoundGridManager = True Then
                                    If Me.Height > 0 Then
                                        Me.RowDefinitions(oPosition.Row).Value = LastRecalculationSource.Height / Me.Height
                                    Else
                                        Me.RowDefinitions(oPosition.Row).Value = 1 / Me.RowCount
                                    End If
                                    Me.RowDefinitions(oPosition.Row).SizingMethod = ADPGridManagerRowSizingMethods.FixedPercentage
                                    Me.RowDefinitions(oPosition.Row).SizingApplied = False
                                End If
                            End If
                        Case Else
                            'Do nothing
                    End Select
                End If
            End If
        End If

        Select Case RecalculationDirection
            Case RecalculationDirections.FromChild
                ' Second step for a child change: the row and column slot sizes are computed
                ' before anything is edited, so the child's size can be compared with what the
                ' grid last gave it.
                Dim oPosition As ADPGridPosition = Me.GetADPPosition(LastRecalculationSource)
                If oPosition <> ADPGridPosition.Empty Then
                    Dim oRowDefinition As ADPGridManagerRow = Me.RowDefinitions(oPosition.Row)
                    Dim oColumnDefinition As ADPGridManagerColumn = Me.ColumnDefinitions(oPosition.Column)
                    Dim dCurrentRowCalcHeight As Double = Me.GetRowCalculatedHeight(oRowDefinition)
                    Dim dCurrentColumnCalcWidth As Double = Me.GetColumnCalculatedWidth(oColumnDefinition)
                    ' Both divisors are 1, so the comparisons and new values below use the child's
                    ' size unchanged.
                    Dim dPercentOfWidth As Double = 1
                    Dim dPercentOfHeight As Double = 1
                    ' A row whose sizing was applied in an earlier layout, and whose slot differs
                    ' from the child's height by more than 0.001, is taken as directly resized: it
                    ' becomes Absolute at the child's height and is locked. Example: a row laid
                    ' out at 40 whose child is now 55 becomes Absolute 55.
                    If oRowDefinition.SizingApplied = True AndAlso Math.Abs(LastRecalculationSource.Height / dPercentOfHeight - dCurrentRowCalcHeight) > 0.001 Then
                        oRowDefinition.Value = LastRecalculationSource.Height / dPercentOfHeight
                        oRowDefinition.SizingMethod = ADPGridManagerRowSizingMethods.Absolute
                        oRowDefinition.Locked = True

                        'set any FixedPercentage rows to be relative to this height change
                        If Me.GetFixedPercentageRowCount > 0 And Me.GetUnfixedRowCount = 0 Then
                            ' If some rows are FixedPercentage and none are Percentage, the grid
                            ' height is reset to the new total and each FixedPercentage row is
                            ' rescaled to keep its length. Example: Height 100 with rows Absolute
                            ' 55 (was 40) and FixedPercentage 0.3 and 0.3 gives a total of 115.
                            ' Each FixedPercentage row becomes (1 − 55/115) × 0.5 ≈ 0.261, still
                            ' about 30 of 115.
                            Me.Height = Me.GetTotalCalculatedHeight
                            Dim dFixedPercentage As Double = Me.GetTotalRowFixedPercentage
                            For Each oRowDef As ADPGridManagerRow In Me.RowDefinitions
                                If oRowDef.SizingMethod = ADPGridManagerRowSizingMethods.FixedPercentage Then
                                    Dim dTakenPercentage As Double = 0
                                    For Each oOtherRowDef As ADPGridManagerRow In Me.RowDefinitions
                                        ' Reads as (SizingMethod = FixedPercentage) = False, so
                                        ' the taken share sums every non-FixedPercentage row.
                                        ' dFixedPercentage keeps its value from before any row in
                                        ' this loop was rescaled.
                                        If oOtherRowDef.SizingMethod = ADPGridManagerRowSizingMethods.FixedPercentage = False _
                                                AndAlso oOtherRowDef Is oRowDef = False Then
                                            dTakenPercentage += Me.GetRowCalculatedHeight(oOtherRowDef) / Me.Height
                                        End If
                                    Next oOtherRowDef
                                    Dim dPercentOfFPHeight As Double = oRowDef.Value / dFixedPercentage
                                    oRowDef.Value = (1 - dTakenPercentage) * dPercentOfFPHeight
                                End If
                            Next oRowDef
                        End If
                    End If

                    ' Column counterpart: a column whose child's width differs by more than 0.001
                    ' from its laid-out slot becomes Absolute at that width and is locked.
                    If oColumnDefinition.SizingApplied = True AndAlso Math.Abs(LastRecalculationSource.Width / dPercentOfWidth - dCurrentColumnCalcWidth) > 0.001 Then
                        oColumnDefinition.Value = LastRecalculationSource.Width / dPercentOfWidth
                        oColumnDefinition.SizingMethod = ADPGridManagerColumnSizingMethods.Absolute
                        oColumnDefinition.Locked = True

                        'set any FixedPercentage columns to be relative to this width change
                        If Me.GetFixedPercentageColumnCount > 0 And Me.GetUnfixedColumnCount = 0 Then
                            ' Same rescaling for columns. When only FixedPercentage and fixed
                            ' columns remain, Width becomes the new total, and each
                            ' FixedPercentage column is scaled to keep its former proportion among
                            ' the FixedPercentage columns.
                            Me.Width = Me.GetTotalCalculatedWidth
                            Dim dFixedPercentage As Double = Me.GetTotalColumnFixedPercentage
                            For Each oColDef As ADPGridManagerColumn In Me.ColumnDefinitions
                                If oColDef.SizingMethod = ADPGridManagerColumnSizingMethods.FixedPercentage Then
                                    Dim dTakenPercentage As Double = 0
                                    For Each oOtherColDef As ADPGridManagerColumn In Me.ColumnDefinitions
                                        If oOtherColDef.SizingMethod = ADPGridManagerColumnSizingMethods.FixedPercentage = False _
                                                AndAlso oOtherColDef Is oColDef = False Then
                                            dTakenPercentage += Me.GetColumnCalculatedWidth(oOtherColDef) / Me.Width
                                        End If
                                    Next oOtherColDef
                                    Dim dPercentOfFPWidth As Double = oColDef.Value / dFixedPercentage
                                    oColDef.Value = (1 - dTakenPercentage) * dPercentOfFPWidth
                                End If
                            Next oColDef
                        End If
                    End If
                End If

                ' After a child change, an invalid row mode is flipped from KeepSize to GrowSize
                ' or back and a validation message is raised. The row definitions stay as the
                ' child set them.
                If Me.IsRowSizingMethodValid() = False Then
                    Select Case Me.RowSizingMethod
                        Case ADPGridSizingMethods.KeepSize
                            Me.RowSizingMethod = ADPGridSizingMethods.GrowSize
                            Me.OnValidationErrorOccured("Row sizing was reverted to ""Grow Size"" due to conflicts with the element hold values.")
                        Case ADPGridSizingMethods.GrowSize
                            Me.RowSizingMethod = ADPGridSizingMethods.KeepSize
                            Me.OnValidationErrorOccured("Row sizing was reverted to ""Keep Size"" due to conflicts with the element hold values.")
                    End Select
                End If
                ' Columns follow the same flip rule.
                If Me.IsColumnSizingMethodValid() = False Then
                    Select Case Me.ColumnSizingMethod
                        Case ADPGridSizingMethods.KeepSize
                            Me.ColumnSizingMethod = ADPGridSizingMethods.GrowSize
                            Me.OnValidationErrorOccured("Column sizing was reverted to ""Grow Size"" due to conflicts with the element hold values.")
                        Case ADPGridSizingMethods.GrowSize
                            Me.ColumnSizingMethod = ADPGridSizingMethods.KeepSize
                            Me.OnValidationErrorOccured("Column sizing was reverted to ""Keep Size"" due to conflicts with the element hold values.")
                    End Select
                End If
            ' Any other direction, such as a resize from the parent. FixedPercentage definitions
            ' first absorb the change in the Absolute share since the last recalculation. Invalid
            ' modes are then repaired by rewriting unlocked definitions before the mode itself is
            ' flipped.
            Case Else
                If RecalculationDirection <> RecalculationDirections.FromChild Then
                    For Each oRowDefinition As ADPGridManagerRow In Me.RowDefinitions
                        If oRowDefinition.SizingMethod = ADPGridManagerRowSizingMethods.FixedPercentage Then
                            ' The drop or rise in the Absolute rows' share is split evenly over
                            ' the FixedPercentage rows. Example: Absolute rows took 0.4 of the
                            ' height last time and 0.3 now, so each of two FixedPercentage rows
                            ' gains 0.05. With no FixedPercentage rows the body never runs, so the
                            ' count is never a zero divisor.
                            oRowDefinition.Value += (Me.LastAbsoluteHeightPercentage - Me.GetAbsoluteHeightPercentage) / Me.GetFixedPercentageRowCount
                        End If
                    Next
                    For Each oColumnDefinition As ADPGridManagerColumn In Me.ColumnDefinitions
                        If oColumnDefinition.SizingMethod = ADPGridManagerColumnSizingMethods.FixedPercentage Then
                            oColumnDefinition.Value += (Me.LastAbsoluteWidthPercentage - Me.GetAbsoluteWidthPercentage) / Me.GetFixedPercentageColumnCount
                        End If
                    Next
                End If

                ' To keep the size, unlocked rows are reset to Percentage 1 so they absorb
                ' whatever height is left. Only if the rows are still invalid, for instance
                ' because all are locked Absolute, does the mode flip to GrowSize with a message.
                If Me.IsRowSizingMethodValid() = False Then
                    Select Case Me.RowSizingMethod
                        Case ADPGridSizingMethods.KeepSize
                            For Each oRowDefinition As ADPGridManagerRow In Me.RowDefinitions
                                If oRowDefinition.IsLocked = False Then
                                    oRowDefinition.Value = 1
                                    oRowDefinition.SizingMethod = ADPGridManagerRowSizingMethods.Percentage
                                End If
                            Next oRowDefinition
                            If Me.IsRowSizingMethodValid = False Then
                                Me.RowSizingMethod = ADPGridSizingMethods.GrowSize
                                Me.OnValidationErrorOccured("Row sizing was reverted to ""Grow Size"" due to conflicts with the element hold values.")
                            End If
                        ' To grow, unlocked rows are frozen as Absolute at their current height.
                        ' Example: two Percentage rows in a height of 100 become Absolute 50 and
                        ' then 50, since once the first is Absolute the second gets all 50 unfixed
                        ' units. If a locked row is still not Absolute, the mode flips to
                        ' KeepSize.
                        Case ADPGridSizingMethods.GrowSize
                            For Each oRowDefinition As ADPGridManagerRow In Me.RowDefinitions
                                If oRowDefinition.IsLocked = False Then
                                    oRowDefinition.Value = Me.GetRowCalculatedHeight(oRowDefinition)
                                    oRowDefinition.SizingMethod = ADPGridManagerRowSizingMethods.Absolute
                                End If
                            Next oRowDefinition
                            If Me.IsRowSizingMethodValid() = False Then
                                Me.RowSizingMethod = ADPGridSizingMethods.KeepSize
                                Me.OnValidationErrorOccured("Row sizing was reverted to ""Keep Size"" due to conflicts with the element hold values.")
                            End If
                    End Select
                End If

                ' Columns are repaired with the same two strategies: Percentage 1 for KeepSize,
                ' and frozen Absolute widths for GrowSize.
                If Me.IsColumnSizingMethodValid = False Then
                    Select Case Me.ColumnSizingMethod
                        Case ADPGridSizingMethods.KeepSize
                            For Each oColumnDefinition As ADPGridManagerColumn In Me.ColumnDefinitions
                                If oColumnDefinition.IsLocked = False Then
                                    oColumnDefinition.Value = 1
                                    oColumnDefinition.SizingMethod = ADPGridManagerColumnSizingMethods.Percentage
                                End If
                            Next oColumnDefinition
                            If Me.IsColumnSizingMethodValid = False Then
                                Me.ColumnSizingMethod = ADPGridSizingMethods.GrowSize
                                Me.OnValidationErrorOccured("Column sizing was reverted to ""Grow Size"" due to conflicts with the element hold values.")
                            End If
                        Case ADPGridSizingMethods.GrowSize
                            For Each oColumnDefinition As ADPGridManagerColumn In Me.ColumnDefinitions
                                If oColumnDefinition.IsLocked = False Then
                                    oColumnDefinition.Value = Me.GetColumnCalculatedWidth(oColumnDefinition)
                                    oColumnDefinition.SizingMethod = ADPGridManagerColumnSizingMethods.Absolute
                                End If
                            Next oColumnDefinition
                            If Me.IsColumnSizingMethodValid() = False Then
                                Me.ColumnSizingMethod = ADPGridSizingMethods.KeepSize
                                Me.OnValidationErrorOccured("Column sizing was reverted to ""Keep Size"" due to conflicts with the element hold values.")
                            End If
                    End Select
                End If
        End Select

        ' Under GrowSize the height is derived from the rows, so Absolute rows of 30 and 45 make
        ' Height 75; FilterAssignedDimension locks the depth dimension while this mode is set.
        If Me.RowSizingMethod = ADPGridSizingMethods.GrowSize Then
            Dim dTotalHeight As Double = 0
            For Each oRowDefinition As ADPGridManagerRow In Me.RowDefinitions
                dTotalHeight += Me.GetRowCalculatedHeight(oRowDefinition)
            Next oRowDefinition
            Me.Height = dTotalHeight
        End If

        ' Width likewise becomes the sum of the column widths under GrowSize.
        If Me.ColumnSizingMethod = ADPGridSizingMethods.GrowSize Then
            Dim dTotalWidth As Double = 0
            For Each oColumnDefinition As ADPGridManagerColumn In Me.ColumnDefinitions
                dTotalWidth += Me.GetColumnCalculatedWidth(oColumnDefinition)
            Next oColumnDefinition
            Me.Width = dTotalWidth
        End If

        'Syncing Sizing Methods to match grid sizes
        For lRowIndex As Integer = 0 To Me.RowCount - 1
            ' Pushes each definition's method down to the cells in its column and row: Percentage
            ' maps to Standard, Absolute to Fixed and FixedPercentage to Proportional, the reverse
            ' of the mapping used when adopting a child's sizing. Measurement info is replaced
            ' only on a mismatch, and only where the cell has that measurement.
            For lColumnIndex As Integer = 0 To Me.ColumnCount - 1
                Dim oCellADP As AAdvacnedDrawingParametric = Me.GetCellADP(lRowIndex, lColumnIndex)
                If oCellADP IsNot Nothing Then
                    If oCellADP.IsMeasurementInfoAvailable(ExtendedMeasurementTypes.Width) Then
                        Dim oCellMeasureInfo As IMeasurementInfo = oCellADP.GetMeasurementInfo(ExtendedMeasurementTypes.Width)
                        Select Case Me.ColumnDefinitions(lColumnIndex).SizingMethod
                            Case ADPGridManagerColumnSizingMethods.Percentage
                                If oCellMeasureInfo.SizingMethod <> MeasurementSizingMethods.Standard Then _
                                    oCellADP.SetMeasurementInfo(ExtendedMeasurementTypes.Width, AMeasurementInfo.GetMeasurementInfo(MeasurementSizingMethods.Standard, False))
                            Case ADPGridManagerColumnSizingMethods.Absolute
                                If oCellMeasureInfo.SizingMethod <> MeasurementSizingMethods.Fixed Then _
                                    oCellADP.SetMeasurementInfo(ExtendedMeasurementTypes.Width, AMeasurementInfo.GetMeasurementInfo(MeasurementSizingMethods.Fixed, False))
                            Case ADPGridManagerColumnSizingMethods.FixedPercentage
                                If oCellMeasureInfo.SizingMethod <> MeasurementSizingMethods.Proportional Then _
                                    oCellADP.SetMeasurementInfo(ExtendedMeasurementTypes.Width, AMeasurementInfo.GetMeasurementInfo(MeasurementSizingMethods.Proportional, False))
                        End Select
                    End If
                    If oCellADP.IsMeasurementInfoAvailable(ExtendedMeasurementTypes.Height) Then
                        Dim oCellMeasureInfo As IMeasurementInfo = oCellADP.GetMeasurementInfo(ExtendedMeasurementTypes.Height)
                        Select Case Me.RowDefinitions(lRowIndex).SizingMethod
                            Case ADPGridManagerRowSizingMethods.Percentage
                                If oCellMeasureInfo.SizingMethod <> MeasurementSizingMethods.Standard Then _
                                    oCellADP.SetMeasurementInfo(ExtendedMeasurementTypes.Height, AMeasurementInfo.GetMeasurementInfo(MeasurementSizingMethods.Standard, False))
                            Case ADPGridManagerRowSizingMethods.Absolute
                                If oCellMeasureInfo.SizingMethod <> MeasurementSizingMethods.Fixed Then _
                                    oCellADP.SetMeasurementInfo(ExtendedMeasurementTypes.Height, AMeasurementInfo.GetMeasurementInfo(MeasurementSizingMethods.Fixed, False))
                            Case ADPGridManagerRowSizingMethods.FixedPercentage
                                If oCellMeasureInfo.SizingMethod <> MeasurementSizingMethods.Proportional Then _
                                    oCellADP.SetMeasurementInfo(ExtendedMeasurementTypes.Height, AMeasurementInfo.GetMeasurementInfo(MeasurementSizingMethods.Proportional, False))
                        End Select
                    End If
                End If
            Next lColumnIndex
        Next lRowIndex

        ' The grid's own height sizing becomes Fixed when all rows are Absolute. Otherwise a
        ' single-row grid becomes Standard, and a taller grid drops from Fixed to Standard only
        ' when that Fixed was not set by the user.
        If Me.DoAllRowsEqualSizingMethod(ADPGridManagerRowSizingMethods.Absolute) Then
            Me.SetMeasurementSizingMethod(ExtendedMeasurementTypes.Height, MeasurementSizingMethods.Fixed, False)
        Else
            If Me.RowCount = 1 Then
                Me.SetMeasurementSizingMethod(ExtendedMeasurementTypes.Height, MeasurementSizingMethods.Standard, False)
            Else
                Dim oMeasureInfo As IMeasurementInfo = Me.GetMeasurementInfo(ExtendedMeasurementTypes.Height)
                If oMeasureInfo.SizingMethod = MeasurementSizingMethods.Fixed And oMeasureInfo.SizingMethodSetByUser = False Then _
                    Me.SetMeasurementSizingMethod(ExtendedMeasurementTypes.Height, MeasurementSizingMethods.Standard, False)
            End If
        End If
        ' Same decision for the grid's width sizing, based on its columns.
        If Me.DoAllColumnsEqualSizingMethod(ADPGridManagerColumnSizingMethods.Absolute) Then
            Me.SetMeasurementSizingMethod(ExtendedMeasurementTypes.Width, MeasurementSizingMethods.Fixed, False)
        Else
            If Me.ColumnCount = 1 Then
                Me.SetMeasurementSizingMethod(ExtendedMeasurementTypes.Width, MeasurementSizingMethods.Standard, False)
            Else
                Dim oMeasureInfo As IMeasurementInfo = Me.GetMeasurementInfo(ExtendedMeasurementTypes.Width)
                If oMeasureInfo.SizingMethod = MeasurementSizingMethods.Fixed And oMeasureInfo.SizingMethodSetByUser = False Then _
                    Me.SetMeasurementSizingMethod(ExtendedMeasurementTypes.Width, MeasurementSizingMethods.Standard, False)
            End If
        End If

        ' The base class's recalculation runs only after the definitions, sizing modes and grid
        ' size have settled.
        MyBase.EUEFManagerRecalculate(RecalculationSource, LastRecalculationSource, RecalculationDirection)

        ' After the base step, the changed child's current size is written back into its
        ' definitions. An Absolute row takes the child's height, and a FixedPercentage row takes
        ' its height over the grid height, so 30 of 120 gives 0.25. Columns are handled likewise
        ' with widths, and Percentage definitions are left as they are.
        If RecalculationDirection = RecalculationDirections.FromChild Then
            Dim oPosition As ADPGridPosition = Me.GetADPPosition(LastRecalculationSource)
            If oPosition <> ADPGridPosition.Empty Then
                Dim oRowDefinition As ADPGridManagerRow = Me.RowDefinitions(oPosition.Row)
                Dim oColumnDefinition As ADPGridManagerColumn = Me.ColumnDefinitions(oPosition.Column)

                Select Case oRowDefinition.SizingMethod
                    Case ADPGridManagerRowSizingMethods.Absolute : oRowDefinition.Value = LastRecalculationSource.Height
                    Case ADPGridManagerRowSizingMethods.FixedPercentage : oRowDefinition.Value = LastRecalculationSource.Height / Me.Height
                End Select

                Select Case oColumnDefinition.SizingMethod
                    Case ADPGridManagerColumnSizingMethods.Absolute : oColumnDefinition.Value = LastRecalculationSource.Width
                    Case ADPGridManagerColumnSizingMethods.FixedPercentage : oColumnDefinition.Value = LastRecalculationSource.Width / Me.Width
                End Select
            End If
        End If
        ' Recorded for the next recalculation that does not come from a child, which compares them
        ' to move FixedPercentage definitions.
        Me.LastAbsoluteWidthPercentage = Me.GetAbsoluteWidthPercentage
        Me.LastAbsoluteHeightPercentage = Me.GetAbsoluteHeightPercentage

        ' Rows run downward from StartY and columns rightward from StartX, each sized by its
        ' calculated height or width. A row of 0.001 or less is skipped, but Y still advances by
        ' its height; a column of 0.001 or less places nothing and does not move X. Example: rows
        ' 40 and 60 and columns 50 and 50 from (0, 0) put cell (1, 1) at x 50, y 40, 50 by 60.
        Dim dCurrentY As Double = Me.StartY
        For lCurrentRowIndex As Integer = 0 To Me.RowCount - 1
            Dim dCurrentX As Double = Me.StartX
            Dim dCurrentRowCalcHeight As Double = Me.GetRowCalculatedHeight(Me.RowDefinitions(lCurrentRowIndex))
            If dCurrentRowCalcHeight > 0.001 Then
                For lCurrentColumnIndex As Integer = 0 To Me.ColumnCount - 1
                    Dim dCurrentColumnCalcWidth As Double = Me.GetColumnCalculatedWidth(Me.ColumnDefinitions(lCurrentColumnIndex))
                    If Me.Cells(lCurrentRowIndex, lCurrentColumnIndex) IsNot Nothing Then
                        ' The probe rectangle for the slot is intersected with the grid's own
                        ' outline. A result with components gives the cell that shape; otherwise
                        ' the cell takes the probe rectangle but keeps its previous shape kind,
                        ' unless that was NURB.
                        Dim oADPSearcher As New GeneralShapeParametric()
                        If dCurrentColumnCalcWidth > 0.001 Then
                            oADPSearcher.Shape = ExtendedShapes.Rectangle
                            oADPSearcher.StartX = dCurrentX
                            oADPSearcher.StartY = dCurrentY
                            oADPSearcher.Width = dCurrentColumnCalcWidth
                            oADPSearcher.Height = dCurrentRowCalcHeight
                            oADPSearcher.Recalculate()
                            Dim oResultADP As AAdvacnedDrawingParametric = Me.GetIntersectionObject(oADPSearcher)
                            If oResultADP IsNot Nothing AndAlso oResultADP.Components.Count > 0 Then
                                Me.Cells(lCurrentRowIndex, lCurrentColumnIndex).SimpleCopyFromExisting(oResultADP)
                            Else
                                Dim dCurrentShape As ExtendedShapes = Me.Cells(lCurrentRowIndex, lCurrentColumnIndex).Shape
                                Me.Cells(lCurrentRowIndex, lCurrentColumnIndex).SimpleCopyFromExisting(oADPSearcher)
                                If dCurrentShape <> ExtendedShapes.NURB Then
                                    Me.Cells(lCurrentRowIndex, lCurrentColumnIndex).Shape = dCurrentShape
                                End If
                            End If
                            ' The child is then recalculated from the parent with this grid as the
                            ' last source, so it can adapt inside its new bounds before its size
                            ' is measured.
                            Me.Cells(lCurrentRowIndex, lCurrentColumnIndex).Recalculate(RecalculationSource, Me, RecalculationDirections.FromParent)
                            ' The deltas record how much of its slot the child fills after its own
                            ' recalculation, so a child 45 wide in a 50-wide column gives 0.9. A
                            ' NaN ratio is replaced by 1, the value SetCellADP writes.
                            Me.CellWidthDeltas(lCurrentRowIndex, lCurrentColumnIndex) = Me.Cells(lCurrentRowIndex, lCurrentColumnIndex).Width / dCurrentColumnCalcWidth
                            Me.CellHeightDeltas(lCurrentRowIndex, lCurrentColumnIndex) = Me.Cells(lCurrentRowIndex, lCurrentColumnIndex).Height / dCurrentRowCalcHeight
                            If Double.IsNaN(Me.CellWidthDeltas(lCurrentRowIndex, lCurrentColumnIndex)) Then Me.CellWidthDeltas(lCurrentRowIndex, lCurrentColumnIndex) = 1
                            If Double.IsNaN(Me.CellHeightDeltas(lCurrentRowIndex, lCurrentColumnIndex)) Then Me.CellHeightDeltas(lCurrentRowIndex, lCurrentColumnIndex) = 1
                        End If
                    End If
                    ' X moves past a column only when the column is wider than 0.001,
                    ' whether or not the cell is set.
                    If dCurrentColumnCalcWidth > 0.001 Then dCurrentX += dCurrentColumnCalcWidth
                Next lCurrentColumnIndex
            End If
            dCurrentY += dCurrentRowCalcHeight
        Next lCurrentRowIndex
        ' Marking every definition as applied arms the resize test for the next child-driven
        ' recalculation, and the temporary locks last only for this one pass.
        For Each oRow As ADPGridManagerRow In Me.RowDefinitions
            oRow.SizingApplied = True
            oRow.TempLocked = False
        Next oRow
        For Each oColumn As ADPGridManagerColumn In Me.ColumnDefinitions
            oColumn.SizingApplied = True
            oColumn.TempLocked = False
        Next oColumn
        ' Listeners hear of the recalculation only after the layout is complete; the window sync
        ' follows only when syncing is enabled.
        Me.OnRecalculated(RecalculationSource, LastRecalculationSource, RecalculationDirection)
        If Me.SyncingEnabled Then Me.OnSyncToWindowRequestedFromRecalculation(RecalculationSource, LastRecalculationSource, RecalculationDirection)
    End Sub

    ''' <summary>Draws the ADP layers.</summary>
    ''' <param name="oALLayers">[in/out] All the drawing layers for the window.</param>
    ''' <returns>An array list containing drawing commands required to draw component.</returns>
    Public Overrides Function DrawMeLayers(Optional ByRef oALLayers As System.Collections.ArrayList = Nothing) As System.Collections.ArrayList
        ' Returns a new ArrayList holding the base class's drawing commands; the grid adds none of
        ' its own.
        Return New ArrayList(MyBase.DrawMeLayers(oALLayers))
    End Function

    ''' <summary>Called when the row count is changed.</summary>
    Protected Overridable Sub OnRowCountChanged()
        ' Snapshots the four cell arrays, reallocates them at the new size and copies back the
        ' overlapping entries. It then resizes the row definitions and fills every empty slot with
        ' a blank shape. Example: going from 2x3 to 3x3 keeps the six existing cells and adds
        ' three blank ones in the new row; shrinking drops cells past the new last row.
        Dim oOldCells(,) As AAdvacnedDrawingParametric = Nothing
        Dim oOldCellOptions(,) As ADPCellOptions = Nothing
        Dim oOldCellWidthDeltas(,) As Double = Nothing
        Dim oOldCellHeightDeltas(,) As Double = Nothing

        ' The copies are needed because the ReDim below, without Preserve, replaces each array
        ' through its property setter with a fresh empty one.
        If Me.Cells IsNot Nothing AndAlso Me.Cells.Length > 0 Then
            ReDim oOldCells(Me.Cells.GetUpperBound(0), Me.Cells.GetUpperBound(1))
            For lRowIndex As Integer = 0 To Me.Cells.GetUpperBound(0)
                For lColIndex As Integer = 0 To Me.Cells.GetUpperBound(1)
                    oOldCells(lRowIndex, lColIndex) = Me.Cells(lRowIndex, lColIndex)
                Next lColIndex
            Next lRowIndex
        End If

        If Me.CellOptions IsNot Nothing AndAlso Me.CellOptions.Length > 0 Then
            ReDim oOldCellOptions(Me.CellOptions.GetUpperBound(0), Me.CellOptions.GetUpperBound(1))
            For lRowIndex As Integer = 0 To Me.CellOptions.GetUpperBound(0)
                For lColIndex As Integer = 0 To Me.CellOptions.GetUpperBound(1)
                    oOldCellOptions(lRowIndex, lColIndex) = Me.CellOptions(lRowIndex, lColIndex)
                Next lColIndex
            Next lRowIndex
        End If

        If Me.CellWidthDeltas IsNot Nothing AndAlso Me.CellWidthDeltas.Length > 0 Then
            ReDim oOldCellWidthDeltas(Me.CellWidthDeltas.GetUpperBound(0), Me.CellWidthDeltas.GetUpperBound(1))
            For lRowIndex As Integer = 0 To Me.CellWidthDeltas.GetUpperBound(0)
                For lColIndex As Integer = 0 To Me.CellWidthDeltas.GetUpperBound(1)
                    oOldCellWidthDeltas(lRowIndex, lColIndex) = Me.CellWidthDeltas(lRowIndex, lColIndex)
                Next lColIndex
            Next lRowIndex
        End If

        If Me.CellHeightDeltas IsNot Nothing AndAlso Me.CellHeightDeltas.Length > 0 Then
            ReDim oOldCellHeightDeltas(Me.CellHeightDeltas.GetUpperBound(0), Me.CellHeightDeltas.GetUpperBound(1))
            For lRowIndex As Integer = 0 To Me.CellHeightDeltas.GetUpperBound(0)
                For lColIndex As Integer = 0 To Me.CellHeightDeltas.GetUpperBound(1)
                    oOldCellHeightDeltas(lRowIndex, lColIndex) = Me.CellHeightDeltas(lRowIndex, lColIndex)
                Next lColIndex
            Next lRowIndex
        End If

        ' With RowCount or ColumnCount at 0 the upper bound is -1 and the arrays come out empty.
        ' Setting RowCount while ColumnCount is still 0, as the generators do, yields zero cells
        ' until the column count is set.
        ReDim Me.Cells(Me.RowCount - 1, Me.ColumnCount - 1)
        ReDim Me.CellOptions(Me.RowCount - 1, Me.ColumnCount - 1)
        ReDim Me.CellWidthDeltas(Me.RowCount - 1, Me.ColumnCount - 1)
        ReDim Me.CellHeightDeltas(Me.RowCount - 1, Me.ColumnCount - 1)

        If oOldCells IsNot Nothing Then
            For lRowIndex As Integer = 0 To Me.Cells.GetUpperBound(0)
                For lColIndex As Integer = 0 To Me.Cells.GetUpperBound(1)
                    ' Only indexes present in both the old and the new shape are copied. New slots
                    ' stay Nothing, or 0 for the deltas, until filled below.
                    If lRowIndex <= oOldCells.GetUpperBound(0) And lColIndex <= oOldCells.GetUpperBound(1) Then
                        Me.Cells(lRowIndex, lColIndex) = oOldCells(lRowIndex, lColIndex)
                    End If
                Next lColIndex
            Next lRowIndex
        End If

        If oOldCellOptions IsNot Nothing Then
            For lRowIndex As Integer = 0 To Me.CellOptions.GetUpperBound(0)
                For lColIndex As Integer = 0 To Me.CellOptions.GetUpperBound(1)
                    If lRowIndex <= oOldCellOptions.GetUpperBound(0) And lColIndex <= oOldCellOptions.GetUpperBound(1) Then
                        Me.CellOptions(lRowIndex, lColIndex) = oOldCellOptions(lRowIndex, lColIndex)
                    End If
                Next lColIndex
            Next lRowIndex
        End If

        If oOldCellWidthDeltas IsNot Nothing Then
            For lRowIndex As Integer = 0 To Me.CellWidthDeltas.GetUpperBound(0)
                For lColIndex As Integer = 0 To Me.CellWidthDeltas.GetUpperBound(1)
                    If lRowIndex <= oOldCellWidthDeltas.GetUpperBound(0) And lColIndex <= oOldCellWidthDeltas.GetUpperBound(1) Then
                        Me.CellWidthDeltas(lRowIndex, lColIndex) = oOldCellWidthDeltas(lRowIndex, lColIndex)
                    End If
                Next lColIndex
            Next lRowIndex
        End If

        If oOldCellHeightDeltas IsNot Nothing Then
            For lRowIndex As Integer = 0 To Me.CellHeightDeltas.GetUpperBound(0)
                For lColIndex As Integer = 0 To Me.CellHeightDeltas.GetUpperBound(1)
                    If lRowIndex <= oOldCellHeightDeltas.GetUpperBound(0) And lColIndex <= oOldCellHeightDeltas.GetUpperBound(1) Then
                        Me.CellHeightDeltas(lRowIndex, lColIndex) = oOldCellHeightDeltas(lRowIndex, lColIndex)
                    End If
                Next lColIndex
            Next lRowIndex
        End If

        ' Preserve keeps existing row definitions at their indexes. Growing adds Nothing entries,
        ' which are replaced with new definitions and announced through the overridable OnRowAdded
        ' hook.
        ReDim Preserve Me.RowDefinitions(Me.RowCount - 1)
        For lRowIndex As Integer = 0 To Me.RowDefinitions.GetUpperBound(0)
            If Me.RowDefinitions(lRowIndex) Is Nothing Then
                Me.RowDefinitions(lRowIndex) = New ADPGridManagerRow
                Me.OnRowAdded(lRowIndex)
            End If
        Next lRowIndex

        ' Each empty slot receives a new GeneralShapeParametric through SetCellADP, which parents
        ' it to this grid and sets its deltas to 1. After a count change, no cell in range is
        ' Nothing.
        For lRowIndex As Integer = 0 To Me.RowCount - 1
            For lColIndex As Integer = 0 To Me.ColumnCount - 1
                If Me.Cells(lRowIndex, lColIndex) Is Nothing Then
                    Me.SetCellADP(lRowIndex, lColIndex, New GeneralShapeParametric())
                End If
            Next lColIndex
        Next lRowIndex

        ' Raised last, when the arrays, definitions and placeholders are all consistent.
        RaiseEvent RowCountChanged(Me, New EventArgs)
    End Sub

    ''' <summary>Called when the column count is changed.</summary>
    Protected Overridable Sub OnColumnCountChanged()
        ' Mirror of OnRowCountChanged for columns: snapshot, reallocate at RowCount by
        ' ColumnCount, copy the overlap, resize the column definitions and fill empty slots with
        ' blank shapes.
        Dim oOldCells(,) As AAdvacnedDrawingParametric = Nothing
        Dim oOldCellOptions(,) As ADPCellOptions = Nothing
        Dim oOldCellWidthDeltas(,) As Double = Nothing
        Dim oOldCellHeightDeltas(,) As Double = Nothing
        If Me.Cells IsNot Nothing AndAlso Me.Cells.Length > 0 Then
            ReDim oOldCells(Me.Cells.GetUpperBound(0), Me.Cells.GetUpperBound(1))
            For lRowIndex As Integer = 0 To Me.Cells.GetUpperBound(0)
                For lColIndex As Integer = 0 To Me.Cells.GetUpperBound(1)
                    oOldCells(lRowIndex, lColIndex) = Me.Cells(lRowIndex, lColIndex)
                Next lColIndex
            Next lRowIndex
        End If

        If Me.CellOptions IsNot Nothing AndAlso Me.CellOptions.Length > 0 Then
            ReDim oOldCellOptions(Me.CellOptions.GetUpperBound(0), Me.CellOptions.GetUpperBound(1))
            For lRowIndex As Integer = 0 To Me.CellOptions.GetUpperBound(0)
                For lColIndex As Integer = 0 To Me.CellOptions.GetUpperBound(1)
                    oOldCellOptions(lRowIndex, lColIndex) = Me.CellOptions(lRowIndex, lColIndex)
                Next lColIndex
            Next lRowIndex
        End If

        If Me.CellWidthDeltas IsNot Nothing AndAlso Me.CellWidthDeltas.Length > 0 Then
            ReDim oOldCellWidthDeltas(Me.CellWidthDeltas.GetUpperBound(0), Me.CellWidthDeltas.GetUpperBound(1))
            For lRowIndex As Integer = 0 To Me.CellWidthDeltas.GetUpperBound(0)
                For lColIndex As Integer = 0 To Me.CellWidthDeltas.GetUpperBound(1)
                    oOldCellWidthDeltas(lRowIndex, lColIndex) = Me.CellWidthDeltas(lRowIndex, lColIndex)
                Next lColIndex
            Next lRowIndex
        End If

        If Me.CellHeightDeltas IsNot Nothing AndAlso Me.CellHeightDeltas.Length > 0 Then
            ReDim oOldCellHeightDeltas(Me.CellHeightDeltas.GetUpperBound(0), Me.CellHeightDeltas.GetUpperBound(1))
            For lRowIndex As Integer = 0 To Me.CellHeightDeltas.GetUpperBound(0)
                For lColIndex As Integer = 0 To Me.CellHeightDeltas.GetUpperBound(1)
                    oOldCellHeightDeltas(lRowIndex, lColIndex) = Me.CellHeightDeltas(lRowIndex, lColIndex)
                Next lColIndex
            Next lRowIndex
        End If

        ReDim Me.Cells(Me.RowCount - 1, Me.ColumnCount - 1)
        ReDim Me.CellOptions(Me.RowCount - 1, Me.ColumnCount - 1)
        ReDim Me.CellWidthDeltas(Me.RowCount - 1, Me.ColumnCount - 1)
        ReDim Me.CellHeightDeltas(Me.RowCount - 1, Me.ColumnCount - 1)

        If oOldCells IsNot Nothing Then
            For lRowIndex As Integer = 0 To Me.Cells.GetUpperBound(0)
                For lColIndex As Integer = 0 To Me.Cells.GetUpperBound(1)
                    If lRowIndex <= oOldCells.GetUpperBound(0) And lColIndex <= oOldCells.GetUpperBound(1) Then
                        Me.Cells(lRowIndex, lColIndex) = oOldCells(lRowIndex, lColIndex)
                    End If
                Next lColIndex
            Next lRowIndex
        End If

        If oOldCellOptions IsNot Nothing Then
            For lRowIndex As Integer = 0 To Me.CellOptions.GetUpperBound(0)
                For lColIndex As Integer = 0 To Me.CellOptions.GetUpperBound(1)
                    If lRowIndex <= oOldCellOptions.GetUpperBound(0) And lColIndex <= oOldCellOptions.GetUpperBound(1) Then
                        Me.CellOptions(lRowIndex, lColIndex) = oOldCellOptions(lRowIndex, lColIndex)
                    End If
                Next lColIndex
            Next lRowIndex
        End If

        If oOldCellWidthDeltas IsNot Nothing Then
            For lRowIndex As Integer = 0 To Me.CellWidthDeltas.GetUpperBound(0)
                For lColIndex As Integer = 0 To Me.CellWidthDeltas.GetUpperBound(1)
                    If lRowIndex <= oOldCellWidthDeltas.GetUpperBound(0) And lColIndex <= oOldCellWidthDeltas.GetUpperBound(1) Then
                        Me.CellWidthDeltas(lRowIndex, lColIndex) = oOldCellWidthDeltas(lRowIndex, lColIndex)
                    End If
                Next lColIndex
            Next lRowIndex
        End If

        If oOldCellHeightDeltas IsNot Nothing Then
            For lRowIndex As Integer = 0 To Me.CellHeightDeltas.GetUpperBound(0)
                For lColIndex As Integer = 0 To Me.CellHeightDeltas.GetUpperBound(1)
                    If lRowIndex <= oOldCellHeightDeltas.GetUpperBound(0) And lColIndex <= oOldCellHeightDeltas.GetUpperBound(1) Then
                        Me.CellHeightDeltas(lRowIndex, lColIndex) = oOldCellHeightDeltas(lRowIndex, lColIndex)
                    End If
                Next lColIndex
            Next lRowIndex
        End If

        ' Existing column definitions keep their indexes; new ones are created and passed to the
        ' OnColumnAdded hook.
        ReDim Preserve Me.ColumnDefinitions(Me.ColumnCount - 1)
        For lColIndex As Integer = 0 To Me.ColumnDefinitions.GetUpperBound(0)
            If Me.ColumnDefinitions(lColIndex) Is Nothing Then
                Me.ColumnDefinitions(lColIndex) = New ADPGridManagerColumn
                Me.OnColumnAdded(lColIndex)
            End If
        Next lColIndex

        For lRowIndex As Integer = 0 To Me.RowCount - 1
            For lColIndex As Integer = 0 To Me.ColumnCount - 1
                If Me.Cells(lRowIndex, lColIndex) Is Nothing Then
                    ' The placeholders here also cover rows that had no cells while the column
                    ' count was 0.
                    Me.SetCellADP(lRowIndex, lColIndex, New GeneralShapeParametric())
                End If
            Next lColIndex
        Next lRowIndex

        ' Raised after the cells and column definitions match the new count.
        RaiseEvent ColumnCountChanged(Me, New EventArgs)
    End Sub

    ''' <summary>Called when a row definition is added to the list.</summary>
    ''' <param name="NewRowIndex">The index of the new row.</param>
    Protected Overridable Sub OnRowAdded(ByVal NewRowIndex As Integer)
        'Do nothing
    End Sub

    ''' <summary>Called when a column definition is added to the list.</summary>
    ''' <param name="NewColumnIndex">The index of the new column.</param>
    Protected Overridable Sub OnColumnAdded(ByVal NewColumnIndex As Integer)
        'Do nothing
    End Sub

    ''' <summary>Called when the sizing method is changed.</summary>
    Protected Overridable Sub OnSizingMethodChanged()
        ' Raised only from the SizingMethod setter, after the value has changed.
        RaiseEvent SizingMethodChanged(Me, New EventArgs)
    End Sub

    ''' <summary>
    ''' Under GrowSize the matching side of the grid is computed from its definitions. A Depth
    ''' dimension is therefore locked while rows grow, and a Length dimension while columns grow.
    ''' </summary>
    Protected Overrides Sub FilterAssignedDimension(ByVal SourceDimension As Dimension)
        MyBase.FilterAssignedDimension(SourceDimension)
        If SourceDimension.MeasurementKind = MeasurementTypes.Depth Then
            If Me.RowSizingMethod = ADPGridSizingMethods.GrowSize Then
                SourceDimension.Locked = True
            End If
        End If
        If SourceDimension.MeasurementKind = MeasurementTypes.Length Then
            If Me.ColumnSizingMethod = ADPGridSizingMethods.GrowSize Then
                SourceDimension.Locked = True
            End If
        End If
        Select Case SourceDimension.BackendName
            Case "Sizing Method"
        End Select
    End Sub

    Protected Overrides Sub ResetPropertyBindings()
        MyBase.ResetPropertyBindings()
        Dim eType As ADPAssignedItemTypes = AssignedType
    End Sub

    ''' <summary>
    ''' Selects as current the first answer whose FloatValue equals the count and stops. If none
    ''' matches, the current answer is left unchanged.
    ''' </summary>
    Protected Overrides Sub SyncToAssignedDimension(ByVal PropertyName As String, ByVal TargetDimension As Dimension)
        MyBase.SyncToAssignedDimension(PropertyName, TargetDimension)
        Select Case PropertyName
            Case "RowCount"
                For Each oAnswer As Answer In TargetDimension.Answers
                    If oAnswer.FloatValue = Me.RowCount Then
                        TargetDimension.CurrentAnswer = oAnswer
                        Exit Sub
                    End If
                Next oAnswer
            Case "ColumnCount"
                For Each oAnswer As Answer In TargetDimension.Answers
                    If oAnswer.FloatValue = Me.ColumnCount Then
                        TargetDimension.CurrentAnswer = oAnswer
                        Exit Sub
                    End If
                Next oAnswer
        End Select
    End Sub

    ''' <summary>
    ''' The answer's FloatValue is converted to Integer implicitly, which rounds half to even (2.5
    ''' gives 2). Assigning the count runs the resize handlers.
    ''' </summary>
    Protected Overrides Sub SyncFromAssignedDimension(ByVal PropertyName As String, ByVal TargetDimension As Dimension)
        MyBase.SyncFromAssignedDimension(PropertyName, TargetDimension)
        Select Case PropertyName
            Case "RowCount"
                If TargetDimension.CurrentAnswer Is Nothing = False Then
                    Me.RowCount = TargetDimension.CurrentAnswer.FloatValue
                End If
            Case "ColumnCount"
                If TargetDimension.CurrentAnswer Is Nothing = False Then
                    Me.ColumnCount = TargetDimension.CurrentAnswer.FloatValue
                End If
        End Select
    End Sub

    ''' <summary>
    ''' A count dimension needs syncing when it has no current answer or its answer differs from the
    ''' count; anything the base class flags is reported first.
    ''' </summary>
    Protected Overrides Function IsSyncRequiredForDimension(ByVal PropertyName As String, ByVal TargetDimension As Dimension) As Boolean
        If MyBase.IsSyncRequiredForDimension(PropertyName, TargetDimension) Then Return True
        Select Case PropertyName
            Case "RowCount"
                If TargetDimension.CurrentAnswer IsNot Nothing Then
                    If TargetDimension.CurrentAnswer.FloatValue <> Me.RowCount Then
                        Return True
                    End If
                Else
                    Return True
                End If
            Case "ColumnCount"
                If TargetDimension.CurrentAnswer IsNot Nothing Then
                    If TargetDimension.CurrentAnswer.FloatValue <> Me.ColumnCount Then
                        Return True
                    End If
                Else
                    Return True
                End If
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Base children come first, then the cells row by row, each followed by its own descendants
    ''' when searching recursively.
    ''' </summary>
    Public Overrides Function GetChildADPs(ByVal SearchRecursively As Boolean) As AAdvacnedDrawingParametric()
        Dim oChildren As New List(Of AAdvacnedDrawingParametric)(MyBase.GetChildADPs(SearchRecursively))

        For lRowIndex As Integer = 0 To Me.RowCount - 1
            For lColumnIndex As Integer = 0 To Me.ColumnCount - 1
                Dim oADP As AAdvacnedDrawingParametric = Me.GetCellADP(lRowIndex, lColumnIndex)
                If oADP IsNot Nothing Then
                    oChildren.Add(oADP)
                    If SearchRecursively = True Then
                        oChildren.AddRange(oADP.GetChildADPs(SearchRecursively))
                    End If
                End If
            Next lColumnIndex
        Next lRowIndex

        Return oChildren.ToArray()
    End Function

    ''' <summary>
    ''' Counts are written before the cell data because loading reallocates the cell arrays from the
    ''' current RowCount and ColumnCount when it meets each array element.
    ''' </summary>
    Public Overrides Sub AppendCustomSerialization(ByVal Writer As System.Xml.XmlWriter, ByVal ForStandard As Boolean, ByVal ForHashCode As Boolean)
        MyBase.AppendCustomSerialization(Writer, ForStandard, ForHashCode)

        Writer.WriteStartElement("RowCount")
        Writer.WriteAttributeString("Value", Me.RowCount.ToString)
        Writer.WriteEndElement()

        Writer.WriteStartElement("ColumnCount")
        Writer.WriteAttributeString("Value", Me.ColumnCount.ToString)
        Writer.WriteEndElement()

        If Me.RowDefinitions IsNot Nothing Then
            Writer.WriteStartElement("RowDefinitions")
            For Each oRowDefinition As ADPGridManagerRow In Me.RowDefinitions
                Writer.WriteStartElement("RowDefinition")
                ' Definitions and cell drawings are embedded as raw XML produced by their own
                ' GetSerialization.
                Writer.WriteRaw(oRowDefinition.GetSerialization(ForStandard, ForHashCode))
                Writer.WriteEndElement()
            Next oRowDefinition
            Writer.WriteEndElement()
        End If

        If Me.ColumnDefinitions IsNot Nothing Then
            Writer.WriteStartElement("ColumnDefinitions")
            For Each oColumnDefinition As ADPGridManagerColumn In Me.ColumnDefinitions
                Writer.WriteStartElement("ColumnDefinition")
                Writer.WriteRaw(oColumnDefinition.GetSerialization(ForStandard, ForHashCode))
                Writer.WriteEndElement()
            Next oColumnDefinition
            Writer.WriteEndElement()
        End If

        If Me.Cells IsNot Nothing Then
            Writer.WriteStartElement("Cells")
            ' For Each over the two-dimensional array visits cells row by row and skips empty
            ' ones. The position written is the one GetADPPosition finds, the first cell holding
            ' that drawing.
            For Each oADP As AAdvacnedDrawingParametric In Me.Cells
                If oADP Is Nothing Then Continue For
                Dim oGridPosition As ADPGridPosition = Me.GetADPPosition(oADP)
                Writer.WriteStartElement("Cell")
                Writer.WriteAttributeString("Row", oGridPosition.Row)
                Writer.WriteAttributeString("Column", oGridPosition.Column)
                Writer.WriteStartElement("ADP")
                Writer.WriteRaw(oADP.GetSerialization(ForStandard, ForHashCode))
                Writer.WriteEndElement()
                Writer.WriteEndElement()
            Next oADP
            Writer.WriteEndElement()
        End If

        ' Options are written for every index in RowCount by ColumnCount, with explicit Row and
        ' Column attributes.
        If Me.CellOptions IsNot Nothing Then
            Writer.WriteStartElement("CellOptions")
            For lRowIndex As Integer = 0 To Me.RowCount - 1
                For lColIndex As Integer = 0 To Me.ColumnCount - 1
                    Writer.WriteStartElement("CellOption")
                    Writer.WriteAttributeString("Row", lRowIndex.ToString)
                    Writer.WriteAttributeString("Column", lColIndex.ToString)
                    Writer.WriteStartElement("Option")
                    Writer.WriteRaw(Me.CellOptions(lRowIndex, lColIndex).GetSerialization(ForStandard, ForHashCode))
                    Writer.WriteEndElement()
                    Writer.WriteEndElement()
                Next lColIndex
            Next lRowIndex
            Writer.WriteEndElement()
        End If

        If Me.CellWidthDeltas IsNot Nothing Then
            Writer.WriteStartElement("CellWidthDeltas")
            For lRowIndex As Integer = 0 To Me.RowCount - 1
                For lColIndex As Integer = 0 To Me.ColumnCount - 1
                    Writer.WriteStartElement("CellWidthDelta")
                    Writer.WriteAttributeString("Row", lRowIndex.ToString)
                    Writer.WriteAttributeString("Column", lColIndex.ToString)
                    ' InvariantCulture fixes the decimal separator, matching the InvariantCulture
                    ' parse in LoadCustomSerialization.
                    Writer.WriteAttributeString("Delta", CellWidthDeltas(lRowIndex, lColIndex).ToString(InvariantCulture))
                    Writer.WriteEndElement()
                Next lColIndex
            Next lRowIndex
            Writer.WriteEndElement()
        End If

        If Me.CellHeightDeltas IsNot Nothing Then
            Writer.WriteStartElement("CellHeightDeltas")
            For lRowIndex As Integer = 0 To Me.RowCount - 1
                For lColIndex As Integer = 0 To Me.ColumnCount - 1
                    Writer.WriteStartElement("CellHeightDelta")
                    Writer.WriteAttributeString("Row", lRowIndex.ToString)
                    Writer.WriteAttributeString("Column", lColIndex.ToString)
                    Writer.WriteAttributeString("Delta", CellHeightDeltas(lRowIndex, lColIndex).ToString(InvariantCulture))
                    Writer.WriteEndElement()
                Next lColIndex
            Next lRowIndex
            Writer.WriteEndElement()
        End If

        Writer.WriteStartElement("LastAbsoluteWidthPercentage")
        Writer.WriteAttributeString("Value", Me.LastAbsoluteWidthPercentage.ToString(InvariantCulture))
        Writer.WriteEndElement()

        Writer.WriteStartElement("LastAbsoluteHeightPercentage")
        Writer.WriteAttributeString("Value", Me.LastAbsoluteHeightPercentage.ToString(InvariantCulture))
        Writer.WriteEndElement()

        Writer.WriteStartElement("SizingMethod")
        ' Sizing modes are stored as their integer enum values and read back the same way.
        Writer.WriteAttributeString("Value", CInt(Me.SizingMethod).ToString)
        Writer.WriteEndElement()

        Writer.WriteStartElement("RowSizingMethod")
        Writer.WriteAttributeString("Value", CInt(Me.RowSizingMethod).ToString)
        Writer.WriteEndElement()

        Writer.WriteStartElement("ColumnSizingMethod")
        Writer.WriteAttributeString("Value", CInt(Me.ColumnSizingMethod).ToString)
        Writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Handles one child element per call. Scalar elements are read from FoundStandardValue and
    ''' array elements from their own children. Any other name goes to the base class, whose
    ''' returned text is passed back to the caller.
    ''' </summary>
    Public Overrides Function LoadCustomSerialization(ByVal SourceNode As System.Xml.XmlNode, ByVal FoundStandardValue As String, ByVal CheckPKUpdate As Boolean) As String
        Dim sBadChildren As String = ""

        Select Case SourceNode.Name
            Case "RowCount"
                ' Assigning the counts runs the resize handlers, which allocate arrays, create
                ' definitions and fill cells with placeholders that later elements can replace.
                Me.RowCount = Integer.Parse(FoundStandardValue)
            Case "ColumnCount"
                Me.ColumnCount = Integer.Parse(FoundStandardValue)
            Case "RowDefinitions"
                Dim oRowDefinitions As New List(Of ADPGridManagerRow)
                For Each oNode As System.Xml.XmlNode In SourceNode.ChildNodes
                    Select Case oNode.Name
                        Case "RowDefinition"
                            oRowDefinitions.Add(ADPGridManagerRow.GetFromSerialization(oNode.FirstChild, CheckPKUpdate))
                    End Select
                Next oNode
                ' The loaded definitions replace the whole array, including any created by the
                ' count handlers.
                Me.RowDefinitions = oRowDefinitions.ToArray
            Case "ColumnDefinitions"
                Dim oColumnDefinitions As New List(Of ADPGridManagerColumn)
                For Each oNode As System.Xml.XmlNode In SourceNode.ChildNodes
                    Select Case oNode.Name
                        Case "ColumnDefinition"
                            oColumnDefinitions.Add(ADPGridManagerColumn.GetFromSerialization(oNode.FirstChild, CheckPKUpdate))
                    End Select
                Next oNode
                Me.ColumnDefinitions = oColumnDefinitions.ToArray
            Case "Cells"
                ' Cells are reallocated empty at the current counts. Each loaded drawing goes to
                ' the cell named by its Row and Column attributes (0 when missing) and is parented
                ' to this grid. Slots with no Cell element stay Nothing.
                ReDim Me.Cells(Me.RowCount - 1, Me.ColumnCount - 1)
                For Each oCellNode As System.Xml.XmlNode In SourceNode.ChildNodes
                    Dim lRowIndex As Integer = 0
                    Dim lColIndex As Integer = 0
                    Dim oADP As AAdvacnedDrawingParametric = Nothing
                    For Each oAttribute As System.Xml.XmlAttribute In oCellNode.Attributes
                        Select Case oAttribute.Name
                            Case "Row" : lRowIndex = Integer.Parse(oAttribute.Value)
                            Case "Column" : lColIndex = Integer.Parse(oAttribute.Value)
                        End Select
                    Next

                    Dim oADPNode As System.Xml.XmlNode = oCellNode.SelectSingleNode("ADP")
                    If oADPNode IsNot Nothing Then
                        oADP = GetADPFromSerialization(oADPNode.FirstChild, CheckPKUpdate)
                        oADP.ParentADP = Me
                    End If

                    If lRowIndex >= 0 And lColIndex >= 0 And oADP IsNot Nothing Then
                        Me.Cells(lRowIndex, lColIndex) = oADP
                    End If
                Next oCellNode
            Case "CellOptions"
                ReDim Me.CellOptions(Me.RowCount, Me.ColumnCount)
                For Each oCellNode As System.Xml.XmlNode In SourceNode.ChildNodes
                    Dim lRowIndex As Integer = 0
                    Dim lColIndex As Integer = 0
                    Dim oOption As New ADPCellOptions
                    If oCellNode.Attributes IsNot Nothing Then
                        For Each oAttribute As System.Xml.XmlAttribute In oCellNode.Attributes
                            Select Case oAttribute.Name
                                Case "Row" : lRowIndex = Integer.Parse(oAttribute.Value)
                                Case "Column" : lColIndex = Integer.Parse(oAttribute.Value)
                            End Select
                        Next
                    End If

                    Dim oOptionNode As System.Xml.XmlNode = oCellNode.SelectSingleNode("Option")
                    If oOptionNode IsNot Nothing Then
                        ' A cell without an Option child keeps a new default ADPCellOptions.
                        oOption = ADPCellOptions.GetFromSerialization(oOptionNode.FirstChild, CheckPKUpdate)
                    End If

                    If lRowIndex >= 0 And lColIndex >= 0 Then
                        Me.CellOptions(lRowIndex, lColIndex) = oOption
                    End If
                Next oCellNode
            Case "CellWidthDeltas"
                ReDim Me.CellWidthDeltas(Me.RowCount, Me.ColumnCount)
                For Each oCellNode As System.Xml.XmlNode In SourceNode.ChildNodes
                    Dim lRowIndex As Integer = 0
                    Dim lColIndex As Integer = 0
                    ' Starting at NaN means a node without a Delta attribute leaves its slot at
                    ' the freshly allocated value of 0.
                    Dim dDelta As Double = Double.NaN
                    For Each oAttribute As System.Xml.XmlAttribute In oCellNode.Attributes
                        Select Case oAttribute.Name
                            Case "Row" : lRowIndex = Integer.Parse(oAttribute.Value)
                            Case "Column" : lColIndex = Integer.Parse(oAttribute.Value)
                            Case "Delta" : dDelta = Double.Parse(oAttribute.Value, InvariantCulture)
                        End Select
                    Next
                    ' Only nodes with a Delta value and non-negative indexes are stored.
                    If lRowIndex >= 0 And lColIndex >= 0 And Double.IsNaN(dDelta) = False Then
                        Me.CellWidthDeltas(lRowIndex, lColIndex) = dDelta
                    End If
                Next oCellNode
            Case "CellHeightDeltas"
                ' Height deltas are loaded the same way as width deltas.
                ReDim Me.CellHeightDeltas(Me.RowCount, Me.ColumnCount)
                For Each oCellNode As System.Xml.XmlNode In SourceNode.ChildNodes
                    Dim lRowIndex As Integer = 0
                    Dim lColIndex As Integer = 0
                    Dim dDelta As Double = Double.NaN
                    For Each oAttribute As System.Xml.XmlAttribute In oCellNode.Attributes
                        Select Case oAttribute.Name
                            Case "Row" : lRowIndex = Integer.Parse(oAttribute.Value)
                            Case "Column" : lColIndex = Integer.Parse(oAttribute.Value)
                            Case "Delta" : dDelta = Double.Parse(oAttribute.Value, InvariantCulture)
                        End Select
                    Next
                    If lRowIndex >= 0 And lColIndex >= 0 And Double.IsNaN(dDelta) = False Then
                        Me.CellHeightDeltas(lRowIndex, lColIndex) = dDelta
                    End If
                Next oCellNode
            Case "LastAbsoluteWidthPercentage"
                Me.LastAbsoluteWidthPercentage = Double.Parse(FoundStandardValue, InvariantCulture)
            Case "LastAbsoluteHeightPercentage"
                Me.LastAbsoluteHeightPercentage = Double.Parse(FoundStandardValue, InvariantCulture)
            ' The integer text is converted implicitly to the enum; the SizingMethod setter raises
            ' its event if the value differs.
            Case "SizingMethod" : Me.SizingMethod = CInt(FoundStandardValue)
            Case "RowSizingMethod" : Me.RowSizingMethod = CInt(FoundStandardValue)
            Case "ColumnSizingMethod" : Me.ColumnSizingMethod = CInt(FoundStandardValue)
            Case Else
                sBadChildren &= MyBase.LoadCustomSerialization(SourceNode, FoundStandardValue, CheckPKUpdate)
        End Select

        Return sBadChildren
    End Function

#End Region

End Class
