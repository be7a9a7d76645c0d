#Region "Imports Statements"
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports WeltaRia.PrototypeLibraryCommon
Imports WeltaRia.PKLibrary.EngineeringExtensions
Imports Microsoft.VisualBasic.Information
#End Region

#Region "Grid Containers"

''' <summary>
''' A container class that uses a flexible row/column layout for drawing
''' </summary>
''' <remarks>This container class allows a user to create a layout structure using a predefined number of rows and columns</remarks>
Public Class GridLayoutParametric
    Inherits AContainerParametric

#Region "Enumerations"

    ''' <summary>
    ''' Indicates the sizing behavior of the GridLayoutParametric
    ''' </summary>
    Public Enum SizingOptions
        ''' <summary>
        ''' Resize Overall specifies that the entire grid should resize its siblings when resized
        ''' </summary>
        ResizeOverall

        ''' <summary>
        ''' Resize Siblings specifies that only immediate siblings should resize when this grid resizes
        ''' </summary>
        ResizeSiblings
    End Enum

#End Region

#Region "Private Variables"

    Private oGridItems(,) As GridItemParametric
    Private iRowCount As Integer = 1
    Private iColumnCount As Integer = 1
    Private oRowProportions() As Double
    Private oColumnProportions() As Double
    Private oSizingOption As SizingOptions = SizingOptions.ResizeSiblings
    Private bDrawGridItems As Boolean = True

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Instantiates an instance of a GridLayoutParametric
    ''' </summary>
    Public Sub New()
        'Regenerate Grid Items to create GridItems
        RegenerateGridItems()
    End Sub

#End Region

#Region "Dispose"
    ''' <summary>
    '''Dispose of all objects in memory
    ''' </summary>
    Public Overrides Sub Dispose()
        MyBase.Dispose()

        ' The base is disposed first, then each item. Each slot is set to Nothing so that a
        ' second Dispose call skips it.
        If Not IsNothing(oGridItems) Then
            For icount1 As Integer = 0 To UBound(oGridItems, 1)
                For icount2 As Integer = 0 To UBound(oGridItems, 2)
                    If Not oGridItems(icount1, icount2) Is Nothing Then
                        oGridItems(icount1, icount2).Dispose()
                        oGridItems(icount1, icount2) = Nothing
                    End If
                Next icount2
            Next icount1
        End If
    End Sub
#End Region

#Region "Public Properties"

    ''' <summary>
    ''' IsContainerParametric returns true indicating this parametric is a Container
    ''' </summary>
    Public Overrides ReadOnly Property IsContainerParametric
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' ContainerType returns AContainerParametricTypes.GridLayout
    ''' </summary>
    Public Overrides ReadOnly Property ContainerType() As ContainerParametricTypes
        Get
            Return ContainerParametricTypes.GridLayout
        End Get
    End Property

    ''' <summary>
    ''' The number of rows to be displayed
    ''' </summary>
    Public Property RowCount() As Integer
        Get
            Return iRowCount
        End Get
        Set(ByVal value As Integer)
            ' Regeneration rebuilds the grid and resets all row and column proportions to
            ' equal shares.
            iRowCount = value
            'Regenerate Grid Items with new Numbers
            RegenerateGridItems()
            OnPropertyChanged("RowCount")
        End Set
    End Property

    ''' <summary>
    ''' The number of columns to be displayed
    ''' </summary>
    Public Property ColumnCount() As Integer
        Get
            Return iColumnCount
        End Get
        Set(ByVal value As Integer)
            ' Regeneration rebuilds the grid and resets all row and column proportions to
            ' equal shares.
            iColumnCount = value
            'Regenerate Grid Items with new Numbers
            RegenerateGridItems()
            OnPropertyChanged("ColumnCount")
        End Set
    End Property

    ''' <summary>
    ''' The sizing behavior for this GridLayoutParametric
    ''' </summary>
    Public Property SizingOption() As SizingOptions
        Get
            Return oSizingOption
        End Get
        Set(ByVal value As SizingOptions)
            oSizingOption = value
            OnPropertyChanged("SizingOption")
        End Set
    End Property

    ''' <summary>
    ''' True if the GridLayoutParametric should draw a grid
    ''' </summary>
    Public Property DrawGridItems() As Boolean
        Get
            Return bDrawGridItems
        End Get
        Set(ByVal value As Boolean)
            bDrawGridItems = value
            OnPropertyChanged("DrawGridItems")
        End Set
    End Property

    ''' <summary>
    ''' The proportions of each row in this GridLayoutParametric
    ''' </summary>
    Public ReadOnly Property RowProportions() As Double()
        Get
            ' This returns the live array, not a copy, so a write through it changes the
            ' layout proportions directly.
            Return oRowProportions
        End Get
    End Property

    ''' <summary>
    ''' The proportions of each column in this GridLayoutParametric
    ''' </summary>
    Public ReadOnly Property ColumnProportions() As Double()
        Get
            ' This returns the live array, not a copy, so a write through it changes the
            ' layout proportions directly.
            Return oColumnProportions
        End Get
    End Property

    ''' <summary>
    ''' The width of this GridLayoutParametric without fixed objects
    ''' </summary>
    Public ReadOnly Property CalculableWidth() As Double
        Get
            Dim dblAvail As Double = Width
            For Each icol As Integer In GetFixedColumnIndicies
                ' Column indices are 1-based, hence the minus 1. Example: Width 200 with
                ' column 1 held at 0.25 leaves 150.
                dblAvail -= (Width * (ColumnProportions(icol - 1)))
            Next

            Return dblAvail
        End Get
    End Property

    ''' <summary>
    ''' The height of this GridLayoutParametric without fixed objects
    ''' </summary>
    Public ReadOnly Property CalculableHeight() As Double
        Get
            Dim dblAvail As Double = Height
            For Each irow As Integer In GetFixedRowIndicies
                ' Row indices are 1-based, hence the minus 1. Example: Height 120 with row 2
                ' held at 0.5 leaves 60.
                dblAvail -= (Height * (RowProportions(irow - 1)))
            Next

            Return dblAvail
        End Get
    End Property

    ''' <summary>
    ''' The number of adjustable column proportions in this GridLayoutParametric
    ''' </summary>
    Public ReadOnly Property UnfixedColumnProportionCount() As Integer
        Get
            ' This is the number of columns that share the width not taken by held columns. It
            ' is zero when every column is held.
            Return ColumnProportions.Length - GetFixedColumnIndicies.Length
        End Get
    End Property

    ''' <summary>
    ''' The number of adjustable row proportions in this GridLayoutParametric
    ''' </summary>
    Public ReadOnly Property UnfixedRowProportionCount() As Integer
        Get
            ' This is the number of rows that share the height not taken by held rows. It is
            ' zero when every row is held.
            Return RowProportions.Length - GetFixedRowIndicies.Length
        End Get
    End Property

    ''' <summary>
    ''' The collection of GridItemParametrics that make up this GridLayoutParametric
    ''' </summary>
    Public ReadOnly Property GridItems() As GridItemParametric(,)
        Get
            Return oGridItems
        End Get
    End Property
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Returns the indexes of columns in this Grid whose dimensions have been set
    ''' </summary>
    ''' <returns>An integer array of indexes, starting from 1, of columns that can not resize</returns>
    Public Function GetFixedColumnIndicies() As Integer()
        Dim oALIndicies As New List(Of Integer)

        For icolumn As Integer = 1 To ColumnCount
            Dim bFixed As Boolean = False
            For irow As Integer = 1 To RowCount
                ' A column counts as held when any item in it has HoldWidth. It is listed
                ' once, however many of its items hold.
                If GridItems(irow - 1, icolumn - 1).HoldWidth Then bFixed = True
            Next

            If bFixed Then oALIndicies.Add(icolumn)
        Next

        Return oALIndicies.ToArray()

    End Function

    ''' <summary>
    ''' Returns the indexes of rows in this Grid whose dimensions have been set
    ''' </summary>
    ''' <returns>An integer array of indexes, starting from 1, of rows that can not resize</returns>
    Public Function GetFixedRowIndicies() As Integer()
        Dim oALIndicies As New List(Of Integer)

        For irow As Integer = 1 To RowCount
            Dim bFixed As Boolean = False
            For icolumn As Integer = 1 To ColumnCount
                ' A row counts as held when any item in it has HoldHeight. It is listed once,
                ' however many of its items hold.
                If GridItems(irow - 1, icolumn - 1).HoldHeight Then bFixed = True
            Next

            If bFixed Then oALIndicies.Add(irow)
        Next

        Return oALIndicies.ToArray()

    End Function

    ''' <summary>
    ''' Adds GridItems to match the new row/column count
    ''' </summary>
    Private Sub RegenerateGridItems()
        ' When either count is zero or less, nothing is rebuilt and the previous items and
        ' proportions stay as they were.
        If RowCount > 0 And ColumnCount > 0 Then
            'Check if we need to preserve the current GridItems
            Dim oPreviousGridItems(,) As GridItemParametric = Nothing
            If Not IsNothing(oGridItems) Then
                'Create a new GridItemParametric
                ReDim oPreviousGridItems(UBound(oGridItems, 1), UBound(oGridItems, 2))
                'Copy the old GridItemParametric to a new collection
                For iRow As Integer = 0 To UBound(oGridItems, 1)
                    For iColumn As Integer = 0 To UBound(oGridItems, 2)
                        oPreviousGridItems(iRow, iColumn) = oGridItems(iRow, iColumn)
                    Next
                Next
            End If

            'Create a new group of GridItemParametric
            ReDim oGridItems(RowCount - 1, ColumnCount - 1)
            ' Every regeneration resets all proportions to equal shares, including those set
            ' through SetRowProportion or SetColumnProportion. Hold flags stay on the items
            ' that are kept.
            ReDim oRowProportions(RowCount - 1)
            ReDim oColumnProportions(ColumnCount - 1)
            'Update the proportions
            For iICount As Integer = 0 To UBound(oRowProportions)
                oRowProportions(iICount) = 1 / RowCount
            Next
            For iICount As Integer = 0 To UBound(oColumnProportions)
                oColumnProportions(iICount) = 1 / ColumnCount
            Next
            ''Fill with new GridItemParametrics
            For irowcount As Integer = 0 To UBound(oGridItems, 1)
                For icolumncount As Integer = 0 To UBound(oGridItems, 2)
                    'Check if this is a previous GridItemParametric
                    If Not IsNothing(oPreviousGridItems) _
                    AndAlso (irowcount <= UBound(oPreviousGridItems, 1) And icolumncount <= UBound(oPreviousGridItems, 2)) Then
                        ' An item inside the old bounds is reused with its hold flags, and
                        ' PositionGridItems below sets its position and size as for a new one.
                        ' Items outside the new bounds are dropped without being disposed.
                        oGridItems(irowcount, icolumncount) = oPreviousGridItems(irowcount, icolumncount)
                    Else
                        'Create a new GridItemParamtric
                        Dim oGIP As New GridItemParametric(Me) With {
                        .Row = irowcount + 1,
                        .Column = icolumncount + 1,
                        .Shape = ExtendedShapes.Rectangle,
                        .StartX = StartX}

                        oGridItems(irowcount, icolumncount) = oGIP
                    End If
                Next
            Next
            PositionGridItems()
        End If
    End Sub

    ''' <summary>
    ''' Sets the position and size of each GridItem from the current proportions
    ''' </summary>
    Private Sub PositionGridItems()
        For irowcount As Integer = 0 To UBound(oGridItems, 1)
            For icolumncount As Integer = 0 To UBound(oGridItems, 2)
                Dim oGIP As GridItemParametric = oGridItems(irowcount, icolumncount)
                oGIP.StartX = StartX
                'Set its size
                For iICount2 As Integer = 0 To icolumncount - 1
                    ' Example: Width 200 and four columns give proportions of 0.25, so
                    ' the item in column 3 starts 200 * 0.25 * 2 = 100 right of StartX
                    ' and is 50 wide.
                    oGIP.StartX += (Width * oColumnProportions(iICount2))
                Next
                oGIP.StartY = StartY
                For iICount2 As Integer = 0 To irowcount - 1
                    oGIP.StartY += (Height * oRowProportions(iICount2))
                Next

                oGIP.Width = Width * oColumnProportions(icolumncount)
                oGIP.Height = Height * oRowProportions(irowcount)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Sets the proportion of a row and holds the height of each GridItem in that row at the new proportion
    ''' </summary>
    ''' <param name="RowIndex">The index of the row whose proportion is being changed</param>
    ''' <param name="NewProportion">The new proportion for this row</param>
    Public Sub SetRowProportion(ByVal RowIndex As Integer, ByVal NewProportion As Double)
        ' RowIndex is 1-based. NewProportion is a fraction of Height, not a length.
        RowProportions(RowIndex - 1) = NewProportion
        For Each GridItem As GridItemParametric In GridItems
            ' Holding every item in the row keeps it out of later redistribution, so its share
            ' survives RecalculateRowProportions.
            If GridItem.Row = RowIndex Then GridItem.HoldHeight = True
        Next
        RecalculateRowProportions()
    End Sub

    ''' <summary>
    ''' Sets the proportion of a column and holds the width of each GridItem in that column at the new proportion
    ''' </summary>
    ''' <param name="ColumnIndex">The index of the column whose proportion is being changed</param>
    ''' <param name="NewProportion">The new proportion for this column</param>
    Public Sub SetColumnProportion(ByVal ColumnIndex As Integer, ByVal NewProportion As Double)
        ' ColumnIndex is 1-based. NewProportion is a fraction of Width, not a length.
        ColumnProportions(ColumnIndex - 1) = NewProportion
        For Each GridItem As GridItemParametric In GridItems
            ' Holding every item in the column keeps it out of later redistribution, so its
            ' share survives RecalculateColumnProportions.
            If GridItem.Column = ColumnIndex Then GridItem.HoldWidth = True
        Next

        RecalculateColumnProportions()
    End Sub

    ''' <summary>
    ''' Recalculates the Row proportions by getting the available height from the GridLayoutParametric and dividing it by the number of unlocked rows
    ''' </summary>
    Public Sub RecalculateRowProportions()
        Dim dblAvail As Double = Me.Height
        Dim iActiveCount As Integer

        Dim oALIndicies As New List(Of Integer)
        For irow As Integer = 1 To RowCount
            Dim bFixed As Boolean = False
            For icolumn As Integer = 1 To ColumnCount
                If GridItems(irow - 1, icolumn - 1).HoldHeight Then bFixed = True
            Next

            If bFixed Then oALIndicies.Add(irow)
        Next

        For Each irow As Integer In oALIndicies

            dblAvail -= (Height * (RowProportions(irow - 1)))
        Next

        iActiveCount = RowProportions.Length - oALIndicies.Count


        For iICount As Integer = 0 To UBound(RowProportions)
            ' Rows are set and positioned in one pass because a row's StartY uses only the
            ' rows above it, which were already updated in earlier passes.
            If Not oALIndicies.Contains(iICount + 1) Then RowProportions(iICount) = (dblAvail / Height) / iActiveCount
            For iICount2 As Integer = 0 To UBound(ColumnProportions)
                Dim CurGIP As GridItemParametric = Me.GridItems(iICount, iICount2)
                CurGIP.StartY = StartY
                For iICount3 As Integer = 0 To iICount - 1
                    CurGIP.StartY += (Height * oRowProportions(iICount3))
                Next
                CurGIP.Height = Height * oRowProportions(iICount)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Recalculates the Column proportions by getting the available width from the GridLayoutParametric and dividing it by the number of unlocked columns
    ''' </summary>
    Public Sub RecalculateColumnProportions()
        Dim dblAvail As Double = Me.Width
        Dim iActiveCount As Integer
        Dim oALIndicies As New List(Of Integer)

        For icolumn As Integer = 1 To ColumnCount
            Dim bFixed As Boolean = False
            For irow As Integer = 1 To RowCount
                If GridItems(irow - 1, icolumn - 1).HoldWidth Then bFixed = True
            Next

            If bFixed Then oALIndicies.Add(icolumn)
        Next

        For Each icol As Integer In oALIndicies
            dblAvail -= (Width * (ColumnProportions(icol - 1)))
        Next
        iActiveCount = ColumnProportions.Length - oALIndicies.Count

        ' Columns are set and positioned in one pass because a column's StartX uses only the
        ' columns to its left, which were already updated in earlier passes.
        For iICount As Integer = 0 To UBound(ColumnProportions)
            ' Only columns not held share the rest. Example: Width 200, four columns, column 2
            ' held at 0.4, so 120 is left for three columns and each gets 0.2.
            If Not oALIndicies.Contains(iICount + 1) Then ColumnProportions(iICount) = (dblAvail / Width) / iActiveCount
            For iICount2 As Integer = 0 To UBound(RowProportions)
                Dim CurGIP As GridItemParametric = Me.GridItems(iICount2, iICount)
                CurGIP.StartX = StartX
                For iICount3 As Integer = 0 To iICount - 1
                    CurGIP.StartX += (Width * oColumnProportions(iICount3))
                Next
                CurGIP.Width = Width * oColumnProportions(iICount)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Draws the Grid and the containing GridItems
    ''' </summary>
    ''' <param name="oALLayers">Collection of layers already drawn</param>
    ''' <returns>Collection of layers including the ones already drawn and those drawn in this pass</returns>
    Public Overrides Function DrawMeLayers(Optional ByRef oALLayers As ArrayList = Nothing) As ArrayList
        Dim oTempLayers As New ArrayList
        ' The base layers come first, so the grid items are drawn over them.
        oTempLayers.AddRange(MyBase.DrawMeLayers(oALLayers))

        If DrawGridItems Then
            For Each GridItem As GridItemParametric In GridItems
                ' Items are given the incoming layer list, not the one being built here.
                If GridItem.ValidForDrawing = True Then oTempLayers.AddRange(GridItem.DrawMeLayers(oALLayers))
            Next
        End If

        Return oTempLayers
    End Function

    ''' <summary>
    ''' Inherited from APrototypeParmetric
    ''' </summary>
    Public Overrides Sub Recalculate()
        MyBase.Recalculate()

        'Recalculate all Childitems of GridItemParametrics.
        'If Filling parent allow it to recalculate normally, otherwise set BypassRecalculate = True to 
        'stop a recalcuation from either the parent or child.

        Dim oALKnownComponents As New List(Of IComponent)
        ' Components of filled children are left out, because those children are rebuilt from
        ' this set below.
        oALKnownComponents.AddRange(Me.Components)
        For Each oComp As GridItemParametric In Me.GridItems
            If Not IsNothing(oComp.ChildItem) AndAlso Not oComp.FillChild Then
                oALKnownComponents.AddRange(oComp.ChildItem.Components)
            End If
        Next
        ' This runs after the first loop so that each filled child sees the full set of known
        ' components: the grid's own and those of every child that is not filled.
        For Each oComp As GridItemParametric In Me.GridItems
            If oComp.FillChild AndAlso Not IsNothing(oComp.ChildItem) Then
                oComp.ChildItem.CopyFromExisting(oComp.GetFilledObject(oALKnownComponents.ToArray))
            End If
        Next

    End Sub

    ''' <summary>
    ''' Copy From Existing
    ''' </summary>
    ''' <param name="SourceObject">Source instance to copy from</param>
    ''' <remarks></remarks>
    Public Overloads Sub CopyFromExisting(ByVal SourceObject As GridLayoutParametric)
        MyBase.CopyFromExisting(SourceObject)

        ' Each of the source's items is copied into a new item of this instance, so the two
        ' layouts share no GridItemParametric objects.
        ReDim oGridItems(UBound(SourceObject.oGridItems, 1), UBound(SourceObject.oGridItems, 2))
        For iRow As Integer = 0 To UBound(oGridItems, 1)
            For iColumn As Integer = 0 To UBound(oGridItems, 2)
                Dim oSourceItem As GridItemParametric = SourceObject.oGridItems(iRow, iColumn)
                oGridItems(iRow, iColumn) = New GridItemParametric(Me) With {
                .Row = oSourceItem.Row,
                .Column = oSourceItem.Column,
                .HoldWidth = oSourceItem.HoldWidth,
                .HoldHeight = oSourceItem.HoldHeight,
                .FillChild = oSourceItem.FillChild}
                oGridItems(iRow, iColumn).CopyFromExisting(oSourceItem)
            Next
        Next

        ' Setting RowCount and ColumnCount calls RegenerateGridItems, which replaces the
        ' proportion arrays with equal shares and keeps the copied items.
        RowCount = SourceObject.RowCount
        ColumnCount = SourceObject.ColumnCount

        oRowProportions = CType(SourceObject.oRowProportions.Clone(), Double())
        oColumnProportions = CType(SourceObject.oColumnProportions.Clone(), Double())
        PositionGridItems()

        SizingOption = SourceObject.SizingOption
        DrawGridItems = SourceObject.DrawGridItems
    End Sub

#End Region

End Class

#End Region

#Region "EUEF Template"

''' <summary>
''' An abstract class for Flexible Parametric with EUEF properties (Dirty Flags, BypassRecalc etc)
''' </summary>
Public MustInherit Class AEUEFParametric
    Inherits AAdvacnedDrawingParametric

    ''' <summary>
    ''' AEUEFParametric Constructor
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Recalculates the Rectangular Extended Upper EUEF Parametric
    ''' </summary>
    ''' <param name="RecalculationSource">The APrototypeParametric or Component that initiated the Recalculation Event</param>
    ''' <param name="LastRecalculationSource">The last APrototypeParametric or Component to initiate a Recalculation Event</param>
    ''' <param name="RecalculationDirection">The direction of recalculation</param>
    ''' <remarks>Removes Parent->Child Traversal</remarks>
    Protected Overridable Sub EUEFManagerRecalculate( _
      ByVal RecalculationSource As AAdvacnedDrawingParametric, _
      ByVal LastRecalculationSource As AAdvacnedDrawingParametric, _
      ByVal RecalculationDirection As RecalculationDirections)

        If Shape = ExtendedShapes.Rectangle Then
            Dim dblOldWidth As Double = Width
            Dim dblOldHeight As Double = Height
            Dim CMCArray() As IComponent = Nothing

            ' The size is recorded before the base recalculation, so any change it makes can
            ' be measured.
            MyBase.Recalculate(RecalculationSource, LastRecalculationSource, RecalculationDirection)

            ' A change of 0.001 or less counts as no change, so rounding noise does not
            ' rescale the components.
            If Math.Abs(Width - dblOldWidth) > 0.001 And Math.Abs(Height - dblOldHeight) > 0.001 Then
                ' The factors are old size over new size. Example: a width going from 200 to
                ' 100 gives a width factor of 2.
                CMCArray = Me.GetScaledComponents(dblOldWidth / Width, dblOldHeight / Height)
            ElseIf Math.Abs(Width - dblOldWidth) > 0.001 Then
                CMCArray = Me.GetScaledComponents(dblOldWidth / Width, 1)
            ElseIf Math.Abs(Height - dblOldHeight) > 0.001 Then
                CMCArray = Me.GetScaledComponents(1, dblOldHeight / Height)
            End If

            ' The components are replaced with the scaled set. The shape is then recalculated
            ' a second time so that it reflects them.
            If CMCArray IsNot Nothing Then
                Components.Clear()
                For Each CMC As IComponent In CMCArray
                    Components.Add(CMC)
                Next

                MyBase.Recalculate(RecalculationSource, LastRecalculationSource, RecalculationDirection)
            End If
        Else
            ' Only rectangles rescale their components. Other shapes recalculate once.
            MyBase.Recalculate(RecalculationSource, LastRecalculationSource, RecalculationDirection)
        End If
    End Sub

    ''' <summary>
    ''' Holds Scaling Values when Recalculating from parent
    ''' </summary>
    ''' <param name="RecalculationSource">The APrototypeParametric or Component that initiated the Recalculation Event</param>
    ''' <param name="LastRecalculationSource">The last APrototypeParametric or Component to initiate a Recalculation Event</param>
    ''' <param name="RecalculationDirection">The direction of recalculation</param>
    ''' <remarks>Removes Parent->Child Traversal</remarks>
    Protected Overridable Sub EUEFManagedFromParentPreRecalculate( _
      ByVal RecalculationSource As AAdvacnedDrawingParametric, _
      ByVal LastRecalculationSource As AAdvacnedDrawingParametric, _
      ByVal RecalculationDirection As RecalculationDirections)

        ' Size is held only when the recalculation starts here or comes from a child. A call
        ' from the parent leaves HoldSize as it is.
        Select Case RecalculationDirection
            Case RecalculationDirections.FromParent
                'Do Nothing
            Case RecalculationDirections.FromCurrent, RecalculationDirections.FromChild
                HoldSize = True
        End Select
    End Sub

    ''' <summary>
    ''' Recalculates the Rectangular Extended Upper APrototypeParametric
    ''' </summary>
    ''' <param name="RecalculationSource">The APrototypeParametric or Component that initiated the Recalculation Event</param>
    ''' <param name="LastRecalculationSource">The last APrototypeParametric or Component to initiate a Recalculation Event</param>
    ''' <param name="RecalculationDirection">The direction of recalculation</param>
    ''' <remarks>Removes Parent->Child Traversal</remarks>
    Public Overrides Sub Recalculate( _
        ByVal RecalculationSource As AAdvacnedDrawingParametric, _
        ByVal LastRecalculationSource As AAdvacnedDrawingParametric, _
        ByVal RecalculationDirection As RecalculationDirections)

        Select Case RecalculationMethod
            Case RecalculationMethods.Standard
                EUEFManagerRecalculate(RecalculationSource, LastRecalculationSource, RecalculationDirection)

                ' A call that came from the parent is not sent back up to it. Every other
                ' direction is passed to the parent as FromChild.
                If RecalculationDirection <> RecalculationDirections.FromParent AndAlso Not IsNothing(ParentADP) Then ParentADP.Recalculate(RecalculationSource, (Me), RecalculationDirections.FromChild)

            Case RecalculationMethods.FromParent
                ' In this mode the shape recalculates only when the call comes from its
                ' parent. Otherwise it passes the request up, if the parent is valid to
                ' recalculate, and does not recalculate itself here.
                If RecalculationDirection = RecalculationDirections.FromParent Then
                    EUEFManagerRecalculate(RecalculationSource, LastRecalculationSource, RecalculationDirection)
                ElseIf Not IsNothing(ParentADP) AndAlso ParentADP.IsValidToRecalculate() Then
                    ParentADP.Recalculate(RecalculationSource, (Me), RecalculationDirections.FromChild)
                End If

            ' In this mode every recalculation request is ignored.
            Case RecalculationMethods.FromChild
                'Do nothing

        End Select
    End Sub

End Class

#End Region

#Region "Enhanced Flexible Parametric"

''' <summary>
''' An enhanced flexible parametric class that defaults to a Rectangle and contains the EUEF Environment
''' </summary>
Public Class GenericEUEFParametric
    Inherits AEUEFParametric

#Region "Constructor, Destructor, and Disposer"

    ''' <summary>
    ''' Constructor sets up the defaults for this instance.
    ''' </summary>
    Public Sub New()
        MyBase.New()

    End Sub

#End Region

End Class

#End Region
