' Models a stile-and-rail panel that holds glass, with two GeneralShapeParametric children: the
' glass outline and the daylight opening (DLO). Recalculate runs the base panel first, copies the
' panel outline into the glass detail, and then builds the DLO from the glass, the panel or a
' chain of beading offsets, as the calculation specifications choose. DrawMeLayers draws the two
' details and rebuilds the beading shapes on every call rather than storing them. The details are
' cloned on copy, written as nested XML elements, exported to or written into a Glass object, and
' listed as child parametrics.
Imports WeltaRia

Public Class SnRGlassPanelParametric
    Inherits AStileAndRailPanelParametric
    'class codes to make reading legacy quasi serialization easier
    Private oGlassDetail As New GeneralShapeParametric
    ''' <summary>
    ''' Daylight opening, drawn with a solid fill on its own layer; Recalculate replaces its shape
    ''' with an offset shape instead of letting it calculate its own.
    ''' </summary>
    Private oDLODetail As New GeneralShapeParametric

    Public Sub New()
        MyBase.New()

        ' The layer name and the orders are set before the details copy these settings, so both
        ' details start on the glass panel layer with draw and selection order 100; the DLO is
        ' then moved to its own layer.
        Me.DrawingSettings.LayerName = "Glass Panel"

        Me.DrawingSettings.LayerDrawOrder = 100 'do last
        Me.DrawingSettings.SelectionOrder = 100

        oGlassDetail.DrawingSettings.CopyFromExisting(Me.DrawingSettings)
        oGlassDetail.CloseShape = True
        ' AutoCalculateShape is copied only once, at construction; Recalculate later forces it off
        ' for the DLO.
        oGlassDetail.AutoCalculateShape = Me.AutoCalculateShape
        oDLODetail.DrawingSettings.CopyFromExisting(Me.DrawingSettings)
        oDLODetail.DrawingSettings.LayerName = "Daylight Opening"
        oDLODetail.CloseShape = True
        oDLODetail.FillStyle = ZALDETIA.Controls.RenderControl.Primes.PrimeFill.Solid
        oDLODetail.AutoCalculateShape = Me.AutoCalculateShape

        ' The specification gets a back reference to this panel; the shadowing
        ' CalculationSpecifications property below expects it to be this glass type.
        Me.CalculationSpecifications = New StileAndRailGlassPanelCalculationSpecifications(Me)
    End Sub

    ''' <summary>
    ''' This override and the next two identify the object as a glass panel for any code that
    ''' switches on panel, parametric or sub-unit type.
    ''' </summary>
    Public Overrides ReadOnly Property StileAndRailPanelType As AStileAndRailPanelParametric.StileAndRailPanelTypes
        Get
            Return AStileAndRailPanelParametric.StileAndRailPanelTypes.GlassPanel
        End Get
    End Property
    Public Overrides ReadOnly Property Type As AdvancedDrawingParametricTypes
        Get
            Return AdvancedDrawingParametricTypes.SnRGlassPanel
        End Get
    End Property
    Public Overrides ReadOnly Property SubUnitType As SubUnitTypes
        Get
            Return SubUnitTypes.Glass
        End Get
    End Property
    ''' <summary>
    ''' The order matters: the base runs first so the panel outline is current, the glass is copied
    ''' from that outline, and only then is the DLO derived, because it may be offset from the
    ''' glass.
    ''' </summary>
    Public Overrides Sub Recalculate(ByVal RecalculationSource As AAdvacnedDrawingParametric, ByVal LastRecalculationSource As AAdvacnedDrawingParametric, ByVal RecalculationDirection As RecalculationDirections)
        MyBase.Recalculate(RecalculationSource, LastRecalculationSource, RecalculationDirection)

        'copy from panel to glass detail
        oGlassDetail.SimpleCopyFromExisting(Me)

        'recalculate
        oGlassDetail.Recalculate(RecalculationSource, Me, RecalculationDirections.FromParent) 'recalculate me from my parent

        'new logic for recalculating the DLO Detail based on the glass type

        oDLODetail.AutoCalculateShape = False

        ' A DLOOffsettingType value not listed here leaves the DLO with its previous shape,
        ' although it is still recalculated below.
        Select Case CalculationSpecifications.DLOOffsettingType
            Case StileAndRailGlassPanelCalculationSpecifications.DLOOffsettingTypes.FromGlass
                '(up here we did not do the adjusting, the treatment of "relative/absolute" measurements is contained within the calculation spec)
                oDLODetail.SimpleCopyFromExisting(oGlassDetail.GenerateOffsetShape(CalculationSpecifications.DLOOffsets)) 'copy back to dlo
            ' The DLO offsets are applied to the panel outline, not the glass, so here the glass
            ' shape does not affect the DLO.
            Case StileAndRailGlassPanelCalculationSpecifications.DLOOffsettingTypes.FromPanel
                'first, copy from the panel to the DLO to get the basic shape, then apply the DLO offset
                oDLODetail.SimpleCopyFromExisting(Me.GenerateOffsetShape(CalculationSpecifications.DLOOffsets)) 'copy back to dlo
            ' The DLO becomes the last beading shape in position order; for example, keys 3, 1 and
            ' 2 in SequentiallyFromPanel give panel offset by [1], then that offset by [2], then
            ' that offset by [3].
            Case StileAndRailGlassPanelCalculationSpecifications.DLOOffsettingTypes.FromBeadingDetail
                'beading detail offsets are organized by position not name
                If CalculationSpecifications.BeadingDetailOffsets.Count > 0 Then
                    'first, get the order we need
                    Dim oPositions As New List(Of Integer)
                    For Each oOffsetEntry As KeyValuePair(Of Integer, OffsetSettings) In CalculationSpecifications.BeadingDetailOffsets
                        oPositions.Add(oOffsetEntry.Key)
                    Next
                    ' Dictionary enumeration order is not position order, so the keys are sorted
                    ' first; keys 3, 1 and 2 become 1, 2, 3.
                    oPositions.Sort() 'will be sorted ascending

                    'then loop
                    Dim oPreviousBeadingDetail As AAdvacnedDrawingParametric = Nothing
                    ' FromGlass offsets each entry from the glass on its own, so only the highest
                    ' position reaches the DLO; the two sequential modes differ only in the
                    ' starting shape for i = 0.
                    For i = 0 To oPositions.Count - 1
                        Dim oShape As AAdvacnedDrawingParametric = Nothing
                        Select Case CalculationSpecifications.BeadingDetailOffsettingType
                            Case AStileAndRailPanelCalculationSpecification.BeadingDetailOffsettingTypes.FromGlass
                                oShape = oGlassDetail.GenerateOffsetShape(CalculationSpecifications.BeadingDetailOffsets(oPositions.Item(i)))
                            Case AStileAndRailPanelCalculationSpecification.BeadingDetailOffsettingTypes.SequentiallyFromPanel, _
                                    AStileAndRailPanelCalculationSpecification.BeadingDetailOffsettingTypes.SequentiallyFromGlass
                                ' The first step starts from the panel or from the glass; each
                                ' later step offsets the shape built one step before.
                                If i = 0 Then
                                    Select Case CalculationSpecifications.BeadingDetailOffsettingType
                                        Case AStileAndRailPanelCalculationSpecification.BeadingDetailOffsettingTypes.SequentiallyFromPanel
                                            oShape = GenerateOffsetShape(CalculationSpecifications.BeadingDetailOffsets(oPositions.Item(i)))
                                        Case AStileAndRailPanelCalculationSpecification.BeadingDetailOffsettingTypes.SequentiallyFromGlass
                                            oShape = oGlassDetail.GenerateOffsetShape(CalculationSpecifications.BeadingDetailOffsets(oPositions.Item(i)))
                                    End Select
                                Else
                                    'must step from last beading detail
                                    oShape = oPreviousBeadingDetail.GenerateOffsetShape(CalculationSpecifications.BeadingDetailOffsets(oPositions.Item(i)))
                                End If
                            ' Every other mode offsets each entry from the panel on its own, so
                            ' the DLO equals the panel offset by the settings of the highest
                            ' position.
                            Case Else
                                oShape = GenerateOffsetShape(CalculationSpecifications.BeadingDetailOffsets(oPositions.Item(i)))
                        End Select
                        ' Set on every step, whatever the mode, so the chain can continue and its
                        ' final value can be copied into the DLO.
                        oPreviousBeadingDetail = oShape
                    Next
                    oDLODetail.SimpleCopyFromExisting(oPreviousBeadingDetail)
                Else
                    ' With no beading offsets, the panel-based DLO offsets are used, the same as
                    ' in FromPanel.
                    oDLODetail.SimpleCopyFromExisting(Me.GenerateOffsetShape(CalculationSpecifications.DLOOffsets)) 'copy back to dlo
                End If
        End Select

        'recalculate just the DLO detail
        oDLODetail.Recalculate(RecalculationSource, Me, RecalculationDirections.FromParent) 'recalculate me from my parent
        ' Raised only after both details are recalculated, so listeners see the final glass and
        ' DLO.
        Me.OnRecalculated(RecalculationSource, LastRecalculationSource, RecalculationDirection) 'indicate we have recalculated
    End Sub
    ''' <summary>
    ''' Returns the glass and DLO layers, then the beading shapes rebuilt from the current
    ''' specifications with lines linking each one to the shape drawn before it.
    ''' </summary>
    Public Overrides Function DrawMeLayers(Optional ByRef oALLayers As System.Collections.ArrayList = Nothing) As System.Collections.ArrayList
        Dim oLayers As New ArrayList

        ' Only details that are valid for drawing are added, glass before DLO, so the DLO is drawn
        ' over the glass.
        If oGlassDetail.ValidForDrawing = True Then oLayers.AddRange(oGlassDetail.DrawMeLayers(oALLayers)) 'put recursive draw me without the border of the top level item in the function
        If oDLODetail.ValidForDrawing = True Then oLayers.AddRange(oDLODetail.DrawMeLayers(oALLayers)) 'put recursive draw me without the border of the top level item in the function

        'add in the beading detail offsets


        'note that when we iterate, we want to get them in the right order (each offset goes to the position established by the offset) NOT necessarily in order of how they are added to the dictionary
        Dim oPositions As New List(Of Integer)
        For Each oOffsetEntry As KeyValuePair(Of Integer, OffsetSettings) In CalculationSpecifications.BeadingDetailOffsets
            oPositions.Add(oOffsetEntry.Key)
        Next
        oPositions.Sort() 'will be sorted ascending

        'then loop
        Dim oPreviousBeadingDetail As AAdvacnedDrawingParametric = Nothing
        ' This follows the same modes as Recalculate, but the chain only moves on past shapes that
        ' are valid for drawing, so in the sequential modes an invalid shape is skipped and the
        ' next offset is applied to the last drawn one.
        For i = 0 To oPositions.Count - 1
            Dim oShape As AAdvacnedDrawingParametric = Nothing
            Select Case CalculationSpecifications.BeadingDetailOffsettingType
                Case AStileAndRailPanelCalculationSpecification.BeadingDetailOffsettingTypes.FromGlass
                    oShape = oGlassDetail.GenerateOffsetShape(CalculationSpecifications.BeadingDetailOffsets(oPositions.Item(i)))
                Case AStileAndRailPanelCalculationSpecification.BeadingDetailOffsettingTypes.SequentiallyFromPanel, _
                        AStileAndRailPanelCalculationSpecification.BeadingDetailOffsettingTypes.SequentiallyFromGlass
                    If i = 0 Then
                        Select Case CalculationSpecifications.BeadingDetailOffsettingType
                            Case AStileAndRailPanelCalculationSpecification.BeadingDetailOffsettingTypes.SequentiallyFromPanel
                                oShape = GenerateOffsetShape(CalculationSpecifications.BeadingDetailOffsets(oPositions.Item(i)))
                            Case AStileAndRailPanelCalculationSpecification.BeadingDetailOffsettingTypes.SequentiallyFromGlass
                                oShape = oGlassDetail.GenerateOffsetShape(CalculationSpecifications.BeadingDetailOffsets(oPositions.Item(i)))
                        End Select
                    Else
                        ' If no earlier shape was drawn, oShape stays Nothing and this position
                        ' draws nothing.
                        If Not IsNothing(oPreviousBeadingDetail) Then
                            'must step from last beading detail
                            oShape = oPreviousBeadingDetail.GenerateOffsetShape(CalculationSpecifications.BeadingDetailOffsets(oPositions.Item(i)))
                        End If
                    End If
                Case Else
                    oShape = GenerateOffsetShape(CalculationSpecifications.BeadingDetailOffsets(oPositions.Item(i)))
            End Select
            ' The generated shape is moved onto the beading layer before drawing, so it does not
            ' use the settings it inherited.
            If Not IsNothing(oShape) Then
                oShape.DrawingSettings.LayerName = "Beading Detail"
                If oShape.ValidForDrawing = True Then
                    oLayers.AddRange(oShape.DrawMeLayers(oALLayers))
                    ' The first drawn shape is linked to the panel outline and each later one to
                    ' the shape drawn before it.
                    If Not IsNothing(oPreviousBeadingDetail) Then 'make this between points of the framing members
                        oLayers.Add(SharedLibrary.DrawingHelpers.GenerateGenericLayer(oShape.DrawingSettings.LayerName, SharedLibrary.DrawingHelpers.GetLinkingLines(oPreviousBeadingDetail, oShape)))
                    Else
                        oLayers.Add(SharedLibrary.DrawingHelpers.GenerateGenericLayer(oShape.DrawingSettings.LayerName, SharedLibrary.DrawingHelpers.GetLinkingLines(Me, oShape)))
                    End If
                    oPreviousBeadingDetail = oShape
                End If
            End If
        Next
        Return oLayers
    End Function
    ''' <summary>
    ''' Draws copies of the glass and DLO moved to XLocation, YLocation, so the panel's own details
    ''' are not moved; XLocation and YLocation are not changed here.
    ''' </summary>
    Public Overrides Function DrawComponentBreakout(ByRef XLocation As Double, ByRef YLocation As Double, ByVal DrawReporting As Boolean, ByVal ReportingSettings As StandardDimensionReportingLocations) As System.Collections.ArrayList

        Dim oALNewLayers As New ArrayList()

        'Create a new drawing object for each vertex
        Dim oNewGlass As New GeneralShapeParametric
        Dim oNewDLO As New GeneralShapeParametric

        If Not IsNothing(oGlassDetail) Then
            oNewGlass.CopyFromExisting(oGlassDetail)

            'Move the vertex to its new home
            oNewGlass.Translate(New PointD(oGlassDetail.StartX, oGlassDetail.StartY), New PointD(XLocation, YLocation))

            'create new vertices from the offsets provided.
            oALNewLayers.AddRange(oNewGlass.DrawMeLayers(Nothing))
        End If

        ' The DLO copy is moved by the same vector as the glass, from the glass start point, so it
        ' keeps its position inside the glass.
        If Not IsNothing(oDLODetail) Then
            oNewDLO.CopyFromExisting(oDLODetail)

            'Move the vertex to its new home
            oNewDLO.Translate(New PointD(oGlassDetail.StartX, oGlassDetail.StartY), New PointD(XLocation, YLocation))

            'create new vertices from the offsets provided.
            oALNewLayers.AddRange(oNewDLO.DrawMeLayers(Nothing))
        End If

        ' Dimension reports are generated only for the glass copy, not for the DLO.
        If DrawReporting = True Then
            'draw the dimension chains only for the vertices in the breakout
            oALNewLayers.AddRange(oNewGlass.DrawDimensionReports(ReportingSettings))
        End If

        Return oALNewLayers
    End Function
    ''' <summary>
    ''' The details are cloned, not shared, so later recalculation of either panel leaves the
    ''' other's glass and DLO alone.
    ''' </summary>
    Public Sub CopyFromExisting(ByVal SourceObject As SnRGlassPanelParametric)
        MyBase.CopyFromExisting(SourceObject)


        oGlassDetail = SourceObject.oGlassDetail.Clone
        oDLODetail = SourceObject.oDLODetail.Clone

    End Sub
    ''' <summary>
    ''' Shadows the base Clone so that callers holding this type get a typed copy that includes both
    ''' details.
    ''' </summary>
    Public Shadows Function Clone() As SnRGlassPanelParametric
        Dim oNew As New SnRGlassPanelParametric
        oNew.CopyFromExisting(Me)
        Return oNew
    End Function
    ''' <summary>
    ''' Typed view of the base specification; the getter narrows the base value, which holds because
    ''' the constructor assigns a glass panel specification.
    ''' </summary>
    Public Shadows Property CalculationSpecifications As StileAndRailGlassPanelCalculationSpecifications
        Get
            Return MyBase.CalculationSpecifications
        End Get
        Set(value As StileAndRailGlassPanelCalculationSpecifications)
            MyBase.CalculationSpecifications = value
        End Set
    End Property


    ''' <summary>
    ''' Builds a new Glass from the current details: the outline, its bounds and one segment for
    ''' each glass component, then the DLO bounds and segments in the DO fields; it does not
    ''' recalculate first.
    ''' </summary>
    Public Function GenerateZALDETIAGlass() As Glass
        Dim oNewGlass As New Glass
        oNewGlass.StartX = oGlassDetail.StartX
        oNewGlass.StartY = oGlassDetail.StartY
        oNewGlass.Width = oGlassDetail.Width
        oNewGlass.Height = oGlassDetail.Height
        oNewGlass.GlassShape = oGlassDetail.Shape
        For Each oComponent As Objects.IComponent In oGlassDetail.Components
            oNewGlass.GlassSegments.Add(oComponent.GenerateSegment)
        Next
        oNewGlass.DOStartX = oDLODetail.StartX
        oNewGlass.DOStartY = oDLODetail.StartY
        oNewGlass.DOWidth = oDLODetail.Width
        oNewGlass.DOHeight = oDLODetail.Height
        For Each oComponent As Objects.IComponent In oDLODetail.Components
            oNewGlass.DOSegments.Add(oComponent.GenerateSegment)
        Next

        Return oNewGlass
    End Function
    ''' <summary>
    ''' Writes the current details into an existing Glass in place instead of creating one; it
    ''' always returns True.
    ''' </summary>
    Public Function UpdateZALDETIAGlass(SourceGlass As Glass) As Boolean
        Me.GenerateZALDETIAGlass() 'put into geometry first
        SourceGlass.StartX = oGlassDetail.StartX
        SourceGlass.StartY = oGlassDetail.StartY
        SourceGlass.Width = oGlassDetail.Width
        SourceGlass.Height = oGlassDetail.Height
        SourceGlass.GlassShape = oGlassDetail.Shape
        ' The segment lists are cleared before refilling, so repeated updates do not append
        ' duplicate segments.
        SourceGlass.GlassSegments.Clear()
        For Each oComponent As Objects.IComponent In oGlassDetail.Components
            Dim oNewComponent As Objects.IComponent = oComponent
            ' A radius with negative sweep is replaced by the shape returned by
            ' GenerateReverseLine before the segment is made; other components are passed through
            ' unchanged.
            If oComponent.ComponentType = Objects.ComponentTypes.Radius AndAlso CType(oComponent, Objects.RadiusComponent).SweepAngle < 0 Then
                'make sure its always a positive radius
                oNewComponent = CType(oComponent, Objects.RadiusComponent).GenerateReverseLine
            End If
            SourceGlass.GlassSegments.Add(oNewComponent.GenerateSegment)
        Next
        SourceGlass.DOStartX = oDLODetail.StartX
        SourceGlass.DOStartY = oDLODetail.StartY
        SourceGlass.DOWidth = oDLODetail.Width
        SourceGlass.DOHeight = oDLODetail.Height
        SourceGlass.DOSegments.Clear()
        For Each oComponent As Objects.IComponent In oDLODetail.Components
            Dim oNewComponent As Objects.IComponent = oComponent
            If oComponent.ComponentType = Objects.ComponentTypes.Radius AndAlso CType(oComponent, Objects.RadiusComponent).SweepAngle < 0 Then
                'make sure its always a positive radius
                oNewComponent = CType(oComponent, Objects.RadiusComponent).GenerateReverseLine
            End If
            SourceGlass.DOSegments.Add(oNewComponent.GenerateSegment)
        Next
        Return True
    End Function
    ''' <summary>
    ''' The base fields are written first, then each detail's own serialization is written raw
    ''' inside a GlassDetail or DLODetail wrapper element.
    ''' </summary>
    Public Overrides Sub AppendCustomSerialization(Writer As Xml.XmlWriter, ForStandard As Boolean, ForHashCode As Boolean)
        MyBase.AppendCustomSerialization(Writer, ForStandard, ForHashCode)

        Writer.WriteStartElement("GlassDetail")

        ' WriteRaw inserts the string without escaping, so the detail's serialization must already
        ' be well-formed XML for the wrapper to load back.
        Writer.WriteRaw(oGlassDetail.GetSerialization(ForStandard, ForHashCode))

        Writer.WriteEndElement()

        Writer.WriteStartElement("DLODetail")

        Writer.WriteRaw(oDLODetail.GetSerialization(ForStandard, ForHashCode))

        Writer.WriteEndElement()


    End Sub
    ''' <summary>
    ''' Handles only the two wrapper elements written by AppendCustomSerialization; any other node
    ''' is passed to the base, and the base's message string is returned.
    ''' </summary>
    Public Overrides Function LoadCustomSerialization(SourceNode As Xml.XmlNode, FoundStandardValue As String, CheckPKUpdate As Boolean) As String
        Dim sMsg As String = ""

        Select Case SourceNode.Name
            Case "GlassDetail"
                If IsNothing(oGlassDetail) Then oGlassDetail = New GeneralShapeParametric

                ' The detail's XML is the wrapper's first child, matching the single raw block
                ' written on save.
                oGlassDetail.LoadSerialization(SourceNode.FirstChild, CheckPKUpdate)

            Case "DLODetail"
                If IsNothing(oDLODetail) Then oDLODetail = New GeneralShapeParametric

                oDLODetail.LoadSerialization(SourceNode.FirstChild, CheckPKUpdate)
            ' Messages only come from the base, because loading either detail here adds nothing to
            ' sMsg.
            Case Else
                sMsg += MyBase.LoadCustomSerialization(SourceNode, FoundStandardValue, CheckPKUpdate)
        End Select


        Return sMsg
    End Function
    ''' <summary>
    ''' Lists the base children, then the glass detail, then the DLO; when searching recursively,
    ''' each detail is followed by its own descendants.
    ''' </summary>
    Public Overrides Function GetChildADPs(SearchRecursively As Boolean) As AAdvacnedDrawingParametric()
        Dim oADPs As New List(Of AAdvacnedDrawingParametric)(MyBase.GetChildADPs(SearchRecursively))
        oADPs.Add(Me.oGlassDetail)
        If SearchRecursively = True Then oADPs.AddRange(Me.oGlassDetail.GetChildADPs(SearchRecursively))
        oADPs.Add(Me.oDLODetail)
        If SearchRecursively = True Then oADPs.AddRange(Me.oDLODetail.GetChildADPs(SearchRecursively))
        Return oADPs.ToArray
    End Function

End Class
