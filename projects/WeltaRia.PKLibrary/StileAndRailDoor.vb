' Models a door whose area is split into side-by-side slabs separated by vertical interlock
' strips, all held as child parametrics. Changing SlabCount runs RegenerateInsideItems, which
' grows or trims the slab and interlock lists and the InterlockWidths array, keeping n slabs
' paired with n-1 interlocks. Recalculate offsets the door outline into an inside container and
' spaces the interlocks evenly across the width, clipping them to that container. It then fills
' each slab into the gap between its neighbours and finally notifies the parent door system.
' Serialization and child enumeration walk the container, slabs and interlocks in that order.
Imports WeltaRia.PKLibrary.SharedLibrary
Imports System.Xml

Public Class StileAndRailDoor

    Inherits AAdvacnedDrawingParametric

#Region "Member Variable Declarations"

    ''' <summary>
    ''' Inward offset of the door outline by FrameToSlabOffsets, rebuilt on every Recalculate;
    ''' interlocks are clipped to it and slabs are filled within it.
    ''' </summary>
    Private oInsideContainer As AAdvacnedDrawingParametric

    ''' <summary>
    ''' Starts at 1, so the constructor's regeneration creates one slab and no interlock.
    ''' </summary>
    Private iSlabCount As Int32 = 1
    Private oSlabs As New System.Collections.Generic.List(Of StileAndRailSlab)
    ''' <summary>
    ''' Interlocks are created as GeneralShapeParametric both here and on load; interlock i
    ''' separates slab i from slab i+1.
    ''' </summary>
    Private oInterlocks As New System.Collections.Generic.List(Of AAdvacnedDrawingParametric)

    Private oParentDoorSystem As StileAndRailDoorSystem = Nothing

#End Region

#Region "General"

    Public Sub New()

        DrawingSettings.LayerName = "Door"
        DrawingSettings.LayerDrawOrder = 100
        DrawingSettings.SelectionOrder = 100

        ' The specifications must exist before regeneration, because RegenerateInsideItems resizes
        ' their InterlockWidths array.
        CalculationSpecifications = New StileAndRailDoorCalculationSpecifications(Me)
        RegenerateInsideItems()

    End Sub

    Public Overrides Sub Dispose()

        MyBase.Dispose()

        ' With the parent reference cleared, Recalculate no longer forwards anything upward from
        ' this door.
        Me.ParentDoorSystem = Nothing

    End Sub

#End Region

#Region "Properties"

    Public Property SlabCount() As Int32
        Get
            Return iSlabCount
        End Get
        Set(ByVal value As Int32)
            ' There is no range check here: a count of zero or less makes regeneration remove
            ' every slab and interlock.
            iSlabCount = value
            RegenerateInsideItems()
            OnPropertyChanged("SlabCount")
        End Set
    End Property

    Public Property Slabs() As System.Collections.Generic.List(Of StileAndRailSlab)
        Get
            Return oSlabs
        End Get
        Set(ByVal value As System.Collections.Generic.List(Of StileAndRailSlab))
            ' Replacing the list does not call RegenerateInsideItems, so SlabCount and Interlocks
            ' are not re-matched to the new list.
            oSlabs = value
            OnPropertyChanged("Slabs")
        End Set
    End Property

    Public Property Interlocks() As System.Collections.Generic.List(Of AAdvacnedDrawingParametric)
        Get
            Return oInterlocks
        End Get
        Set(ByVal value As System.Collections.Generic.List(Of AAdvacnedDrawingParametric))
            oInterlocks = value
            OnPropertyChanged("Interlocks")
        End Set
    End Property

    Public Property ParentDoorSystem() As StileAndRailDoorSystem
        Get
            Return oParentDoorSystem
        End Get
        Set(ByVal value As StileAndRailDoorSystem)
            oParentDoorSystem = value
            OnPropertyChanged("ParentDoorSystem")
        End Set
    End Property

    Private Property InsideContainer() As AAdvacnedDrawingParametric
        Get
            Return oInsideContainer
        End Get
        Set(ByVal value As AAdvacnedDrawingParametric)
            oInsideContainer = value
            OnPropertyChanged("InsideContainer")
        End Set
    End Property

#End Region

#Region "Methods"

    Public Overrides ReadOnly Property Type() As AdvancedDrawingParametricTypes
        Get
            Return AdvancedDrawingParametricTypes.SnRDoor
        End Get
    End Property

    Public Overloads Overrides ReadOnly Property SubUnitType() As WeltaRia.SubUnitTypes
        Get
            Return Nothing 'Does not have a sub-unit type
        End Get
    End Property

    ''' <summary>
    ''' Works incrementally: existing children keep their settings, new ones are appended and
    ''' surplus ones are taken from the end. Example: going from 2 to 4 slabs adds slabs 2 and 3,
    ''' each with an interlock, giving 4 slabs and 3 interlocks; going back to 2 removes slabs 3 and
    ''' 2 and interlocks 2 and 1.
    ''' </summary>
    Private Sub RegenerateInsideItems()
        ' The lists are extended or trimmed here so that they match SlabCount.
        If Slabs.Count <> SlabCount Then

            Dim iStart As Int32 = Slabs.Count

            ' When SlabCount is below the current count this loop runs zero times and only the
            ' removal loops act.
            For i As Int32 = iStart To SlabCount - 1

                'Add a slab
                Dim oNewSlab As New StileAndRailSlab
                ' Recalculate resets this flag on every pass from the door's current shape.
                If Shape <> ExtendedShapes.Rectangle Then oNewSlab.AutoGenerateFromShape = True
                oNewSlab.ParentDoor = Me
                Slabs.Add(oNewSlab)
                ' Each new child is reported through OnSubParametricAdded, and each removed one
                ' through OnSubParametricRemoved below.
                Me.OnSubParametricAdded(Me, oNewSlab)

                'Add an interlock, except the first time
                If i > 0 Then
                    ' The interlock created with slab i lands at index i-1, between slab i-1 and
                    ' slab i.
                    Dim oNewInterlock As New GeneralShapeParametric
                    Interlocks.Add(oNewInterlock)
                    Me.OnSubParametricAdded(Me, oNewInterlock)
                End If

            Next i

            'Remove surplus slabs and interlocks, last first, and report each one removed
            Do While Slabs.Count > Math.Max(SlabCount, 0)
                Dim oOldSlab As StileAndRailSlab = Slabs(Slabs.Count - 1)
                Slabs.RemoveAt(Slabs.Count - 1)
                Me.OnSubParametricRemoved(oOldSlab)
            Loop
            ' Math.Max keeps the target at 0 when SlabCount is 0 or less, instead of a negative
            ' count.
            Do While Interlocks.Count > Math.Max(SlabCount - 1, 0)
                Dim oOldInterlock As AAdvacnedDrawingParametric = Interlocks(Interlocks.Count - 1)
                Interlocks.RemoveAt(Interlocks.Count - 1)
                Me.OnSubParametricRemoved(oOldInterlock)
            Loop

            ' Existing widths are kept and the array is resized to the interlock count. With no
            ' interlocks the bound is -1, which gives an empty array.
            ReDim Preserve CalculationSpecifications.InterlockWidths(Interlocks.Count - 1)

        End If
    End Sub

    ''' <summary>
    ''' Returns the same reference as ParentDoorSystem, which is Nothing when the door has no parent
    ''' system.
    ''' </summary>
    Public Function GetParentDoorSystem() As StileAndRailDoorSystem

        If Not IsNothing(Me.ParentDoorSystem) Then
            Return Me.ParentDoorSystem
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Runs the base recalculation first so the door's position, size and shape are current, then
    ''' lays out interlocks before slabs, because each slab is bounded by the interlocks on either
    ''' side of it.
    ''' </summary>
    Public Overrides Sub Recalculate(ByVal RecalculationSource As AAdvacnedDrawingParametric, ByVal LastRecalculationSource As AAdvacnedDrawingParametric, ByVal RecalculationDirection As RecalculationDirections)

        MyBase.Recalculate(RecalculationSource, LastRecalculationSource, RecalculationDirection)

        ' The slab loop below reads this container, so it must be rebuilt here first.
        InsideContainer = GenerateOffsetShape(CalculationSpecifications.FrameToSlabOffsets)

        For i As Int32 = 0 To Interlocks.Count - 1

            ' Per-interlock widths are used only while the array length matches the interlock
            ' count; otherwise every interlock falls back to 0.5.
            If CalculationSpecifications.InterlockWidths.Length = Interlocks.Count Then
                Interlocks(i).Width = CalculationSpecifications.InterlockWidths(i)
            Else
                Interlocks(i).Width = 0.5
            End If
            Interlocks(i).Shape = ExtendedShapes.Rectangle

            ' The strip is made 100 taller than the door at each end, so that clipping it to the
            ' inside container below trims it to the container's edges.
            Interlocks(i).StartY = StartY - 100
            Interlocks(i).Height = Height + 200

            Dim LeftX As Double = StartX
            Dim RightX As Double = StartX + Width
            Dim Start As Int32 = -1
            Dim InterlockCount As Int32 = Interlocks.Count

            Dim iCount As Int32 = 0
            Dim iOffset As Double = 0
            Dim d As Double
            ' d is read from interlock 0 as it stands at this iteration, so on later iterations it
            ' reflects that interlock after its own clipping.
            d = Interlocks(0).Width / 2
            iCount = (InterlockCount - (Start + 1))

            ' With Start fixed at -1, iCount equals the interlock count n, and the span from
            ' LeftX-d to RightX+d is split into n+1 equal steps, with interlock i centred at step
            ' i+1. Example: StartX 0, Width 30 and two interlocks of width 0.5 give d 0.25 and a
            ' step of 30.5/3 ≈ 10.167, so StartX is 9.667 for i=0 and 19.833 for i=1.
            iOffset = ((RightX + d) - (LeftX - d)) / (iCount + 1)

            Interlocks(i).StartX = LeftX - d + iOffset * (i - Start) - Interlocks(i).Width / 2

            Interlocks(i).Recalculate(RecalculationSource, Me, RecalculationDirections.FromParent)

            Dim AvailableShape As AAdvacnedDrawingParametric = Interlocks(i).GetIntersectionObject(InsideContainer)
            If Not IsNothing(AvailableShape) Then
                ' The clipped geometry is copied back and recalculated so the interlock's
                ' components match the trimmed shape.
                Interlocks(i).SimpleCopyFromExisting(AvailableShape)
                Interlocks(i).Recalculate(RecalculationSource, Me, RecalculationDirections.FromParent)
            End If

        Next i

        For i As Int32 = 0 To Slabs.Count - 1

            If Me.Shape = ExtendedShapes.Rectangle Then
                Slabs(i).AutoGenerateFromShape = False
            Else
                Slabs(i).AutoGenerateFromShape = True
            End If

            Dim SubtractObjects As New System.Collections.Generic.List(Of IComponent)

            ' The container's reversed components are passed as fill boundaries together with the
            ' neighbouring interlocks.
            SubtractObjects.AddRange(InsideContainer.GetReversedComponents)

            Dim NewPoint As PointD

            ' A slab after the first is seeded at the previous interlock's bottom-right corner,
            ' and the first slab at the container's bottom-left corner.
            If i > 0 Then

                SubtractObjects.AddRange(Interlocks(i - 1).Components)

                NewPoint = DrawingHelpers.GetRightBottomPoint(Interlocks(i - 1).GetAllVerticies())

            Else
                NewPoint = DrawingHelpers.GetBottomLeftPoint(InsideContainer.GetAllVerticies())
            End If

            ' The nudge moves the seed off the boundary vertex itself.
            NewPoint.X += 0.001
            NewPoint.Y += 1

            ' The last slab has no interlock to its right; this indexing relies on there being at
            ' least Slabs.Count-1 interlocks, as RegenerateInsideItems keeps.
            If i < Slabs.Count - 1 Then
                SubtractObjects.AddRange(Interlocks(i).Components)
            End If

            Dim AvailableShape As AAdvacnedDrawingParametric = Slabs(i).GetFilledObject(SubtractObjects.ToArray(), New PointD(NewPoint.X, NewPoint.Y))

            If Not IsNothing(AvailableShape) Then
                Slabs(i).SimpleCopyFromExisting(AvailableShape)
                Slabs(i).Recalculate(RecalculationSource, Me, RecalculationDirections.FromParent)
            End If

        Next i

        ' A recalculation that arrived FromParent is not forwarded back up; otherwise the parent
        ' is told the change came FromChild, with this door as its last source.
        If RecalculationDirection <> RecalculationDirections.FromParent AndAlso Not IsNothing(Me.ParentDoorSystem) Then
            Me.ParentDoorSystem.Recalculate(RecalculationSource, Me, RecalculationDirections.FromChild)
        End If

    End Sub

#End Region

#Region "Drawing"

    ''' <summary>
    ''' Adds the base layers, then the inside-frame outline offset by FrameToInsideFrameOffsets,
    ''' which is built fresh on each draw and not stored. Slabs and then interlocks follow when
    ''' child drawing is enabled, skipping any that are not ValidForDrawing.
    ''' </summary>
    Public Overrides Function DrawMeLayers(Optional ByRef oALLayers As System.Collections.ArrayList = Nothing) As System.Collections.ArrayList

        Dim result As New ArrayList

        result.AddRange(MyBase.DrawMeLayers(oALLayers))

        result.AddRange(Me.GenerateOffsetShape(Me.CalculationSpecifications.FrameToInsideFrameOffsets).DrawMeLayers(oALLayers))

        If Me.DrawChildrenParametrics Then
            For Each oSlab As StileAndRailSlab In Me.Slabs
                If oSlab.ValidForDrawing Then
                    result.AddRange(oSlab.DrawMeLayers(oALLayers))
                End If
            Next

            For Each oIL As AAdvacnedDrawingParametric In Me.Interlocks
                If oIL.ValidForDrawing Then
                    result.AddRange(oIL.DrawMeLayers(oALLayers))
                End If
            Next
        End If

        Return result

    End Function

#End Region

    Public Overloads Property CalculationSpecifications() As StileAndRailDoorCalculationSpecifications
        Get
            ' CType throws InvalidCastException if the base holds specifications of another type;
            ' the constructor installs the matching type.
            Return CType(MyBase.CalculationSpecifications, StileAndRailDoorCalculationSpecifications)
        End Get
        Set(ByVal value As StileAndRailDoorCalculationSpecifications)
            MyBase.CalculationSpecifications = value
        End Set
    End Property

    ''' <summary>
    ''' Each child is embedded as the raw XML string from its own GetSerialization, inside a wrapper
    ''' element; InsideContainer is omitted when unset.
    ''' </summary>
    Public Overrides Sub AppendCustomSerialization(Writer As XmlWriter, ForStandard As Boolean, ForHashCode As Boolean)

        MyBase.AppendCustomSerialization(Writer, ForStandard, ForHashCode)

        If Not IsNothing(oInsideContainer) Then
            Writer.WriteStartElement("InsideContainer")
            Writer.WriteRaw(oInsideContainer.GetSerialization(ForStandard, ForHashCode))
            Writer.WriteEndElement()
        End If

        Writer.WriteStartElement("SlabCount")
        Writer.WriteAttributeString("Value", iSlabCount.ToString)
        Writer.WriteEndElement()

        Writer.WriteStartElement("Slabs")
        For Each oSlab As StileAndRailSlab In oSlabs
            Writer.WriteRaw(oSlab.GetSerialization(ForStandard, ForHashCode))
        Next
        Writer.WriteEndElement()

        Writer.WriteStartElement("Interlocks")
        For Each oInterlock As AAdvacnedDrawingParametric In oInterlocks
            Writer.WriteRaw(oInterlock.GetSerialization(ForStandard, ForHashCode))
        Next
        Writer.WriteEndElement()

    End Sub

    ''' <summary>
    ''' Called per element, with the returned string accumulating the messages from child loads.
    ''' </summary>
    Public Overrides Function LoadCustomSerialization(SourceNode As XmlNode, FoundStandardValue As String, CheckPKUpdate As Boolean) As String

        Dim result As String = ""

        Select Case SourceNode.Name
            Case "InsideContainer"

                'Just loads the first child
                If IsNothing(oInsideContainer) Then oInsideContainer = New GeneralShapeParametric
                oInsideContainer.LoadSerialization(SourceNode.FirstChild, CheckPKUpdate)

            Case "SlabCount"

                If FoundStandardValue.Length > 0 Then
                    ' The count is set directly without regeneration, since the slab and interlock
                    ' lists are restored from their own elements; Int32.Parse throws on a
                    ' non-numeric value.
                    iSlabCount = Int32.Parse(FoundStandardValue)
                End If

            Case "Slabs"

                ' Clearing first makes a reload replace the list rather than append to it.
                oSlabs.Clear()

                For Each oChildNode As XmlNode In SourceNode.ChildNodes
                    Dim oNew As New StileAndRailSlab
                    ' The parent door is assigned before loading, matching what regeneration does
                    ' for new slabs.
                    oNew.ParentDoor = Me
                    result &= oNew.LoadSerialization(oChildNode, CheckPKUpdate)
                    oSlabs.Add(oNew)
                Next

            Case "Interlocks"

                ' As with slabs, clearing first makes a reload replace the interlocks rather than
                ' add to them.
                oInterlocks.Clear()

                For Each oChildNode As XmlNode In SourceNode.ChildNodes
                    Dim oNew As New GeneralShapeParametric
                    result &= oNew.LoadSerialization(oChildNode, CheckPKUpdate)
                    oInterlocks.Add(oNew)
                Next

            Case Else
                result &= MyBase.LoadCustomSerialization(SourceNode, FoundStandardValue, CheckPKUpdate)

        End Select

        Return result

    End Function

    ''' <summary>
    ''' Lists base children first, then the inside container, slabs and interlocks; with
    ''' SearchRecursively each child's descendants follow it directly.
    ''' </summary>
    Public Overrides Function GetChildADPs(SearchRecursively As Boolean) As AAdvacnedDrawingParametric()
        Dim result As New List(Of AAdvacnedDrawingParametric)(MyBase.GetChildADPs(SearchRecursively))

        If Not IsNothing(Me.oInsideContainer) Then
            result.Add(oInsideContainer)
            If SearchRecursively Then result.AddRange(oInsideContainer.GetChildADPs(SearchRecursively))
        End If

        For Each oSlab As StileAndRailSlab In Me.oSlabs
            result.Add(oSlab)
            If SearchRecursively Then result.AddRange(oSlab.GetChildADPs(SearchRecursively))
        Next

        For Each oInterlock As AAdvacnedDrawingParametric In Me.oInterlocks
            result.Add(oInterlock)
            If SearchRecursively Then result.AddRange(oInterlock.GetChildADPs(SearchRecursively))
        Next

        Return result.ToArray
    End Function
End Class
