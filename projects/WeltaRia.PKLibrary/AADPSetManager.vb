''' <summary>
''' Lays out a set number of child parametrics, called cells, side by side in a row or stacked in a
''' column, giving each the geometry of one strip of this manager. Count sizes the Cells array and
''' the LastWidths and LastHeights arrays together. SetCellADP links a child to this manager.
''' EUEFManagerRecalculate divides Width or Height into strips, copies each strip's geometry into
''' its cell and recalculates that cell. When ChildSizingMethod is ResizeOverall, the recorded last
''' sizes let a change made by a child grow or shrink the manager itself, and cells and sizes
''' round-trip through XML.
''' </summary>
Public MustInherit Class AADPSetManager
    Inherits AEUEFParametric
    ''' <summary>
    ''' Orientation picks the axis that EUEFManagerRecalculate divides: Horizontal splits Width into
    ''' side-by-side strips of full Height, and Vertical splits Height into stacked strips of full
    ''' Width.
    ''' </summary>
    Public Enum CollectionOrientations
        Horizontal = 0
        Vertical = 1
    End Enum
    ''' <summary>
    ''' Under ResizeSiblings the manager keeps its size and the unlocked cells share whatever the
    ''' held cells leave. Under ResizeOverall, a recalculation coming from a child adds that child's
    ''' size change to the manager, and every cell is laid out at its current size.
    ''' </summary>
    Public Enum ChildSizingMethods
        ResizeSiblings = 0
        ResizeOverall = 1
    End Enum
    ''' <summary>
    ''' Raised from OnCellCountChanged after all three arrays have been resized, so handlers can
    ''' already index the new slots.
    ''' </summary>
    Public Event CellCountChanged(sender As Object, e As EventArgs)
    ''' <summary>
    ''' Number of slots; OnCellCountChanged keeps Cells, LastWidths and LastHeights at this length.
    ''' </summary>
    Private iCount As Integer = 0
    ''' <summary>
    ''' A Nothing entry is an empty slot, and layout, drawing and child enumeration all skip it. The
    ''' array itself starts as Nothing rather than empty, so Count must be set to a nonzero value
    ''' before calling members that loop over it.
    ''' </summary>
    Private oCells() As AAdvacnedDrawingParametric = Nothing
    Public Sub New()
        DrawingSettings.LayerName = "Set Testing"
    End Sub
    Property Count() As Integer
        Get
            Return iCount
        End Get
        Set(ByVal value As Integer)
            ' Only a real change resizes the arrays, and the resize happens before PropertyChanged
            ' fires for Count. Setting the current value, including 0 on a fresh instance, leaves
            ' the arrays as they are.
            If iCount <> value Then
                iCount = value
                OnCellCountChanged()
                OnPropertyChanged("Count")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Replacing this array does not touch Count or the size arrays; layout and loading assume it
    ''' has Count slots.
    ''' </summary>
    Protected Property Cells() As AAdvacnedDrawingParametric()
        Get
            Return oCells
        End Get
        Set(ByVal value() As AAdvacnedDrawingParametric)
            If oCells IsNot value Then
                oCells = value
                OnPropertyChanged("Cells")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Each cell's width as it stood after its last layout pass, indexed like Cells. The
    ''' ResizeOverall path compares a child's current width against this value to find how much the
    ''' child grew or shrank.
    ''' </summary>
    Private oLastWidths() As Double = Nothing
    Protected Property LastWidths() As Double()
        Get
            Return oLastWidths
        End Get
        Set(ByVal value() As Double)
            If oLastWidths IsNot value Then
                oLastWidths = value
                OnPropertyChanged("LastWidths")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Height counterpart of oLastWidths, written in the same layout step.
    ''' </summary>
    Private oLastHeights() As Double = Nothing
    Protected Property LastHeights() As Double()
        Get
            Return oLastHeights
        End Get
        Set(ByVal value() As Double)
            If oLastHeights IsNot value Then
                oLastHeights = value
                OnPropertyChanged("LastHeights")
            End If
        End Set
    End Property
    Private oOrientation As CollectionOrientations = CollectionOrientations.Horizontal
    Public Property Orientation() As CollectionOrientations
        Get
            Return oOrientation
        End Get
        Set(ByVal value As CollectionOrientations)
            If oOrientation <> value Then
                oOrientation = value
                OnPropertyChanged("Orientation")
            End If
        End Set
    End Property
    Private oChildSizingMethod As ChildSizingMethods = ChildSizingMethods.ResizeSiblings
    Public Property ChildSizingMethod() As ChildSizingMethods   'when this manager is being resized, define what to change
        Get
            Return oChildSizingMethod
        End Get
        Set(ByVal value As ChildSizingMethods)
            If oChildSizingMethod <> value Then
                oChildSizingMethod = value
                OnPropertyChanged("ChildSizingMethod")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Position must lie between 0 and Count - 1, or the array access throws. The old occupant goes
    ''' back to Standard recalculation before the new one is stored. The new occupant is switched to
    ''' FromParent and linked to this manager. Passing Nothing simply empties the slot.
    ''' </summary>
    Public Overridable Sub SetCellADP(ByVal Position As Integer, ByVal SourceADP As AAdvacnedDrawingParametric)
        If Cells(Position) IsNot Nothing Then
            'disassociates old cells
            Cells(Position).ParentADP = Nothing
        End If
        If Cells(Position) IsNot Nothing Then
            Cells(Position).RecalculationMethod = RecalculationMethods.Standard
        End If
        Cells(Position) = SourceADP
        If Cells(Position) IsNot Nothing Then
            Cells(Position).RecalculationMethod = RecalculationMethods.FromParent
        End If
        If Cells(Position) IsNot Nothing Then
            Cells(Position).ParentADP = Me
        End If
    End Sub
    ''' <summary>
    ''' Returns Nothing for an empty slot; the index range is the same as for SetCellADP.
    ''' </summary>
    Public Overridable Function GetCellADP(ByVal Position As Integer) As AAdvacnedDrawingParametric
        Return Cells(Position)
    End Function
    ''' <summary>
    ''' Matches by reference and returns the first hit, or -1 when the object is in no slot. A
    ''' Nothing target matches the first empty slot.
    ''' </summary>
    Public Function GetADPPosition(ByVal TargetADP As AAdvacnedDrawingParametric) As Integer
        Dim iIndex As Integer
        For iIndex = 0 To Cells.GetUpperBound(0)
            If Cells(iIndex) Is TargetADP Then
                Return iIndex
            End If
        Next iIndex
        Return -1
    End Function
    Public Overrides ReadOnly Property ParentType As ParentADPTypes
        Get
            Return ParentADPTypes.FullManagement
        End Get
    End Property
    Public Overrides ReadOnly Property ADPManagerType As ADPManagerTypes
        Get
            Return ADPManagerTypes.SetManager
        End Get
    End Property
    ''' <summary>
    ''' ReDim Preserve keeps entries up to the smaller of the old and new lengths. Growing adds
    ''' empty cells and zero sizes, while shrinking drops the tail. For example, going from 3 to 5
    ''' keeps slots 0 to 2 and adds empty slots 3 and 4. Each ReDim assigns a new array through its
    ''' property setter, which raises that property's change notice.
    ''' </summary>
    Protected Overridable Sub OnCellCountChanged()
        ReDim Preserve Cells(Count - 1)
        ReDim Preserve LastWidths(Count - 1)
        ReDim Preserve LastHeights(Count - 1)
        RaiseEvent CellCountChanged(Me, New EventArgs)
    End Sub
    ''' <summary>
    ''' The base class's children come first, then each filled slot in index order. When searching
    ''' recursively, each cell is followed at once by its own descendants, and empty slots
    ''' contribute nothing.
    ''' </summary>
    Public Overrides Function GetChildADPs(ByVal SearchRecursively As Boolean) As AAdvacnedDrawingParametric()
        Dim oValues As New List(Of AAdvacnedDrawingParametric)(MyBase.GetChildADPs(SearchRecursively))
        For Each oADP In Cells
            If oADP IsNot Nothing Then
                oValues.Add(oADP)
                If SearchRecursively Then
                    oValues.AddRange(oADP.GetChildADPs(SearchRecursively))
                End If
            End If
        Next
        Return oValues.ToArray
    End Function
    ''' <summary>
    ''' The steps run in this order: child-driven size correction, base recalculation, the unlock
    ''' check, strip layout along Orientation, then OnRecalculated and an optional window sync. The
    ''' correction comes first so that the base call and the layout both read the updated Width and
    ''' Height.
    ''' </summary>
    Protected Overrides Sub EUEFManagerRecalculate(ByVal RecalculationSource As AAdvacnedDrawingParametric, ByVal LastRecalculationSource As AAdvacnedDrawingParametric, ByVal RecalculationDirection As RecalculationDirections)
        Dim dBaseX As Double
        Dim dBaseY As Double
        Dim bAllLocked As Boolean
        Dim iIterationVar As Integer

        ' When a child started this pass under ResizeOverall, that child's change since its last
        ' layout is added to the manager. For example, a cell laid out at width 40 that now
        ' reports 55 adds 15 to Width. Both axes are checked, whatever the Orientation.
        If ChildSizingMethod = ChildSizingMethods.ResizeOverall AndAlso
           RecalculationDirection = RecalculationDirections.FromChild Then
            ' A source that sits in none of the slots gives -1, and then no correction is made.
            Dim iPosition As Integer = GetADPPosition(LastRecalculationSource)
            If iPosition >= 0 Then
                If Cells(iPosition).Width <> LastWidths(iPosition) Then
                    'just add the difference
                    Width += (Cells(iPosition).Width - LastWidths(iPosition))
                End If
                If Cells(iPosition).Height <> LastHeights(iPosition) Then
                    'just add the difference
                    Height += (Cells(iPosition).Height - LastHeights(iPosition))
                End If
            End If
        End If

        MyBase.EUEFManagerRecalculate(RecalculationSource, LastRecalculationSource, RecalculationDirection)

        ' These mark where the first strip starts. Only the coordinate along Orientation advances,
        ' so the other one stays at the manager's start.
        dBaseX = StartX
        dBaseY = StartY
        'get a quick check on whether all the children should be released from locking before calculating
        'check if they are all currently locked
        bAllLocked = True
        For iIterationVar = 0 To Cells.GetUpperBound(0)
            If Cells(iIterationVar) IsNot Nothing AndAlso Cells(iIterationVar).HoldSize = False Then
                bAllLocked = False
                Exit For
            End If
        Next iIterationVar
        If bAllLocked Then
            'Set All to Unlocked
            For Each oADP In Cells
                If oADP IsNot Nothing Then oADP.HoldSize = False
            Next
        End If
        Select Case Orientation
            Case CollectionOrientations.Horizontal
                ' The first pass subtracts the width of each fixed cell and removes that cell from
                ' the divisor, so the flexible cells split what remains. A cell is fixed when it
                ' holds its size, and every cell is fixed in a child-driven ResizeOverall pass.
                ' For example, with Width 300, three filled slots and cell 0 held at 60, 240
                ' remains over 2, so cells 1 and 2 get 120 each. While Cells has Count slots, the
                ' divisor is at least 1 whenever a flexible cell uses it.
                Dim dWidthAvailable As Double = Width
                Dim iCount As Integer = Count
                For iIterationVar = 0 To Cells.GetUpperBound(0)
                    If Cells(iIterationVar) IsNot Nothing AndAlso _
                        (Cells(iIterationVar).HoldSize Or _
                        (ChildSizingMethod = AADPSetManager.ChildSizingMethods.ResizeOverall And RecalculationDirection = RecalculationDirections.FromChild)) Then
                        'the child is locked, or else we are resizing overall 
                        dWidthAvailable = dWidthAvailable - Cells(iIterationVar).Width
                        iCount -= 1
                    End If
                Next iIterationVar
                ' For each filled slot, a rectangle is built starting at the current X. Its width
                ' is the cell's fixed width or an even share, its height is the full Height, and
                ' it is recalculated before being passed to GetIntersectionObject. In the example
                ' above, the strips start at StartX, StartX + 60 and StartX + 180.
                For iIterationVar = 0 To Cells.GetUpperBound(0)
                    If Cells(iIterationVar) IsNot Nothing Then
                        Dim oSlicer As New GeneralShapeParametric
                        oSlicer.Shape = ExtendedShapes.Rectangle
                        oSlicer.StartX = dBaseX
                        oSlicer.StartY = dBaseY
                        If (Cells(iIterationVar).HoldSize Or _
                            (ChildSizingMethod = AADPSetManager.ChildSizingMethods.ResizeOverall And RecalculationDirection = RecalculationDirections.FromChild)) Then
                            'match size constraints on the child
                            oSlicer.Width = Cells(iIterationVar).Width
                        Else
                            'otherwise, allocate available space evenly and adjust the size of the child
                            oSlicer.Width = (dWidthAvailable / iCount)
                        End If
                        oSlicer.Height = Height
                        oSlicer.Recalculate()
                        Dim oIntersectionADP As AAdvacnedDrawingParametric = GetIntersectionObject(oSlicer)
                        ' Offset settings are applied to the intersection result, not to the
                        ' strip. Only a cell whose settings differ from EmptyOffsetSettings gets
                        ' the offset shape in place of the raw intersection.
                        If oIntersectionADP IsNot Nothing _
                               And Cells(iIterationVar).AssignedOffsetSettings <> OffsetSettings.EmptyOffsetSettings Then
                            'if it has offset settings we will have to offset the intersection object first and then proceed
                            oIntersectionADP = oIntersectionADP.GenerateOffsetShape(Cells(iIterationVar).AssignedOffsetSettings)
                        End If
                        ' When the intersection is missing or has no components, the plain strip
                        ' rectangle is used instead, so every filled cell still receives geometry.
                        If oIntersectionADP IsNot Nothing _
                               AndAlso oIntersectionADP.Components.Count > 0 Then
                            Cells(iIterationVar).SimpleCopyFromExisting(oIntersectionADP)
                        Else
                            Cells(iIterationVar).SimpleCopyFromExisting(oSlicer)
                        End If

                        Cells(iIterationVar).Recalculate(RecalculationSource, Me, RecalculationDirections.FromParent)
                        ' Sizes are recorded only after the child's own recalculation, so the next
                        ' child-driven pass measures changes against the size the child has after
                        ' layout.
                        LastWidths(iIterationVar) = Cells(iIterationVar).Width
                        LastHeights(iIterationVar) = Cells(iIterationVar).Height
                        ' The position advances by the strip width rather than the child's
                        ' resulting width, so strips stay edge to edge even if a child ends up
                        ' narrower than its strip.
                        dBaseX = dBaseX + oSlicer.Width
                    End If
                Next iIterationVar
            Case CollectionOrientations.Vertical
                ' This runs the same two passes as the horizontal case with the axes swapped:
                ' heights are subtracted and shared, every strip spans the full Width, and Y
                ' advances.
                Dim dHeightAvailable As Double = Height
                Dim iCount As Integer = Count
                For iIterationVar = 0 To Cells.GetUpperBound(0)
                    If Cells(iIterationVar) IsNot Nothing AndAlso _
                        (Cells(iIterationVar).HoldSize Or _
                        (ChildSizingMethod = AADPSetManager.ChildSizingMethods.ResizeOverall And RecalculationDirection = RecalculationDirections.FromChild)) Then
                        'the child is locked, or else we are resizing overall 
                        dHeightAvailable = dHeightAvailable - Cells(iIterationVar).Height
                        iCount -= 1
                    End If
                Next iIterationVar
                For iIterationVar = 0 To Cells.GetUpperBound(0)
                    If Cells(iIterationVar) IsNot Nothing Then
                        Dim oSlicer As New GeneralShapeParametric
                        oSlicer.Shape = ExtendedShapes.Rectangle
                        oSlicer.StartX = dBaseX
                        oSlicer.StartY = dBaseY
                        oSlicer.Width = Width
                        If (Cells(iIterationVar).HoldSize Or _
                            (ChildSizingMethod = AADPSetManager.ChildSizingMethods.ResizeOverall And RecalculationDirection = RecalculationDirections.FromChild)) Then
                            'match size constraints on the child
                            oSlicer.Height = Cells(iIterationVar).Height
                        Else
                            'otherwise, allocate available space evenly and adjust the size of the child
                            oSlicer.Height = (dHeightAvailable / iCount)
                        End If
                        oSlicer.Recalculate()
                        Dim oIntersectionADP As AAdvacnedDrawingParametric = GetIntersectionObject(oSlicer)
                        If oIntersectionADP IsNot Nothing _
                               And Cells(iIterationVar).AssignedOffsetSettings <> OffsetSettings.EmptyOffsetSettings Then
                            'if it has offset settings we will have to offset the intersection object first and then proceed
                            oIntersectionADP = oIntersectionADP.GenerateOffsetShape(Cells(iIterationVar).AssignedOffsetSettings)
                        End If
                        If oIntersectionADP IsNot Nothing _
                               AndAlso oIntersectionADP.Components.Count > 0 Then
                            Cells(iIterationVar).SimpleCopyFromExisting(oIntersectionADP)
                        Else
                            Cells(iIterationVar).SimpleCopyFromExisting(oSlicer)
                        End If

                        Cells(iIterationVar).Recalculate(RecalculationSource, Me, RecalculationDirections.FromParent)
                        LastWidths(iIterationVar) = Cells(iIterationVar).Width
                        LastHeights(iIterationVar) = Cells(iIterationVar).Height
                        dBaseY = dBaseY + oSlicer.Height
                    End If
                Next iIterationVar
        End Select
        ' OnRecalculated runs only after every cell has been laid out. The window sync follows
        ' only when SyncingEnabled is set.
        OnRecalculated(RecalculationSource, LastRecalculationSource, RecalculationDirection)
        If SyncingEnabled Then
            OnSyncToWindowRequestedFromRecalculation(RecalculationSource, LastRecalculationSource, RecalculationDirection)
        End If
    End Sub
    ''' <summary>
    ''' Cell layers are appended after the manager's own layers, in slot order, and only when
    ''' DrawChildrenParametrics is set. The same oALLayers reference is handed down to every cell.
    ''' </summary>
    Public Overrides Function DrawMeLayers(Optional ByRef oALLayers As System.Collections.ArrayList = Nothing) As System.Collections.ArrayList
        Dim oALReturnLayers As New ArrayList(MyBase.DrawMeLayers(oALLayers))

        If DrawChildrenParametrics Then
            For Position As Integer = 0 To Cells.GetUpperBound(0)
                If Cells(Position) IsNot Nothing Then oALReturnLayers.AddRange(Cells(Position).DrawMeLayers(oALLayers))
            Next Position
        End If
        Return oALReturnLayers
    End Function
    ''' <summary>
    ''' Count, Orientation and ChildSizingMethod are compared with a freshly built
    ''' GenericADPSetManager and written only when they differ, so the defaults (0, Horizontal,
    ''' ResizeSiblings) are left out. The loader accepts the cell and size lists only when the
    ''' arrays already have one slot per entry, so Count has to be applied first.
    ''' </summary>
    Public Overrides Sub AppendCustomSerialization(Writer As System.Xml.XmlWriter, ForStandard As Boolean, ByVal ForHashCode As Boolean)
        MyBase.AppendCustomSerialization(Writer, ForStandard, ForHashCode)

        'Create a clean object to compare against
        Dim oCleanObj As New GenericADPSetManager
        'Test for each unique, saveable state variable

        If Count <> oCleanObj.Count Then
            Writer.WriteStartElement("Count")
            Writer.WriteAttributeString("Value", Count.ToString)
            Writer.WriteEndElement()
        End If
        If Orientation <> oCleanObj.Orientation Then
            Writer.WriteStartElement("Orientation")
            Writer.WriteAttributeString("Value", CInt(Orientation).ToString)
            Writer.WriteEndElement()
        End If
        If ChildSizingMethod <> oCleanObj.ChildSizingMethod Then
            Writer.WriteStartElement("ChildSizingMethod")
            Writer.WriteAttributeString("Value", CInt(ChildSizingMethod).ToString)
            Writer.WriteEndElement()
        End If

        ' One Cell element is written for each slot, left empty for an empty slot, so positions
        ' line up with indexes on load. Each cell's own serialization is inserted raw inside its
        ' element.
        If Cells IsNot Nothing Then
            Writer.WriteStartElement("Cells")
            For Each oADP In Cells
                Writer.WriteStartElement("Cell")
                If oADP IsNot Nothing Then Writer.WriteRaw(oADP.GetSerialization(ForStandard, ForHashCode))
                Writer.WriteEndElement()
            Next oADP
            Writer.WriteEndElement()
        End If
        If LastWidths IsNot Nothing Then
            Writer.WriteStartElement("LastWidths")
            For Each dWidth In LastWidths
                Writer.WriteStartElement("Size")
                ' The invariant culture fixes the decimal separator, so LoadCustomSerialization
                ' can parse the values back with the same culture.
                Writer.WriteAttributeString("Value", dWidth.ToString(System.Globalization.CultureInfo.InvariantCulture))
                Writer.WriteEndElement()
            Next
            Writer.WriteEndElement()
        End If
        If LastHeights IsNot Nothing Then
            Writer.WriteStartElement("LastHeights")
            For Each dHeight In LastHeights
                Writer.WriteStartElement("Size")
                Writer.WriteAttributeString("Value", dHeight.ToString(System.Globalization.CultureInfo.InvariantCulture))
                Writer.WriteEndElement()
            Next
            Writer.WriteEndElement()
        End If
    End Sub

    ''' <summary>
    ''' Handles this class's elements by name and passes every other element to the base class,
    ''' appending the base's error text to the returned string.
    ''' </summary>
    Public Overrides Function LoadCustomSerialization(SourceNode As System.Xml.XmlNode, FoundStandardValue As String, CheckPKUpdate As Boolean) As String
        Dim strError As String = ""

        'get element specific changes
        Select Case SourceNode.Name
            Case "Count"
                ' An empty value leaves the setting unchanged. A nonempty one goes through the
                ' Count property, so the arrays are resized right away.
                If FoundStandardValue.Length > 0 Then
                    Count = Integer.Parse(FoundStandardValue)
                End If
            Case "Orientation"
                If FoundStandardValue.Length > 0 Then
                    ' The parsed integer is converted implicitly to the enum, mirroring the CInt
                    ' written by AppendCustomSerialization.
                    Me.Orientation = Integer.Parse(FoundStandardValue)
                End If
            Case "ChildSizingMethod"
                If FoundStandardValue.Length > 0 Then
                    Me.ChildSizingMethod = Integer.Parse(FoundStandardValue)
                End If
            Case "Cells"
                ' A Cells list whose entry count differs from the current number of slots is
                ' skipped entirely.
                If Cells.Length = SourceNode.ChildNodes.Count Then
                    For Position As Integer = 0 To SourceNode.ChildNodes.Count - 1
                        ' Each Cell element wraps one serialized parametric as its first child. A
                        ' cell that fails to load, or an empty Cell written for an empty slot,
                        ' leaves its slot unchanged.
                        If SourceNode.ChildNodes(Position).FirstChild Is Nothing Then Continue For
                        Dim oADP As AAdvacnedDrawingParametric = AAdvacnedDrawingParametric.GetADPFromSerialization(SourceNode.ChildNodes(Position).FirstChild, CheckPKUpdate)
                        If oADP IsNot Nothing Then
                            oADP.ParentADP = Me
                            ' SetCellADP also detaches any cell already in that slot and switches
                            ' the loaded cell to FromParent recalculation.
                            SetCellADP(Position, oADP)
                        End If
                    Next Position
                End If
            Case "LastWidths"
                ' This follows the same length rule as Cells. Each Size element has to carry a
                ' Value attribute.
                If LastWidths.Length = SourceNode.ChildNodes.Count Then
                    For Position As Integer = 0 To SourceNode.ChildNodes.Count - 1
                        LastWidths(Position) = Double.Parse(SourceNode.ChildNodes(Position).Attributes("Value").Value, System.Globalization.CultureInfo.InvariantCulture)
                    Next Position
                End If
            Case "LastHeights"
                If LastHeights.Length = SourceNode.ChildNodes.Count Then
                    For Position As Integer = 0 To SourceNode.ChildNodes.Count - 1
                        LastHeights(Position) = Double.Parse(SourceNode.ChildNodes(Position).Attributes("Value").Value, System.Globalization.CultureInfo.InvariantCulture)
                    Next Position
                End If
            Case Else
                strError += MyBase.LoadCustomSerialization(SourceNode, FoundStandardValue, CheckPKUpdate)

        End Select

        Return strError

    End Function

End Class
