''' <summary>
''' Models a stile-and-rail panel filled with wood, keeping one GeneralShapeParametric detail that
''' Recalculate refreshes from the panel outline after the base has run. DrawMeLayers draws that
''' detail and then builds two chains of offset shapes from the specifications on each call: beading
''' details, and then raised-panel details that link back to the last beading shape drawn. Any
''' offset applied directly to the panel has the panel prefit offsets subtracted first, while
''' chained steps use their offset as it stands. The detail is cloned on copy, written inside a
''' WoodDetail XML element, and listed as a child parametric.
''' </summary>
Public Class SnRWoodPanelParametric
    Inherits AStileAndRailPanelParametric

    'class codes to make reading legacy quasi serialization easier
    Private oWoodDetail As New GeneralShapeParametric
    Public Sub New()
        MyBase.New()

        ' Set before the detail copies the drawing settings at the end of the constructor, so the
        ' wood detail starts on the wood panel layer with draw and selection order 100.
        Me.DrawingSettings.LayerName = "Wood Panel"

        Me.DrawingSettings.LayerDrawOrder = 100 'do last
        Me.DrawingSettings.SelectionOrder = 100

        ' The specification gets a back reference to this panel; the shadowing
        ' CalculationSpecifications property relies on its being the wood type.
        Me.CalculationSpecifications = New StileAndRailWoodPanelCalculationSpecifications(Me)

        oWoodDetail.DrawingSettings.CopyFromExisting(Me.DrawingSettings)
    End Sub
    Public Overrides ReadOnly Property StileAndRailPanelType As AStileAndRailPanelParametric.StileAndRailPanelTypes
        Get
            Return AStileAndRailPanelParametric.StileAndRailPanelTypes.WoodPanel
        End Get
    End Property
    Public Overrides ReadOnly Property Type As AdvancedDrawingParametricTypes
        Get
            Return AdvancedDrawingParametricTypes.SnRWoodPanel
        End Get
    End Property
    Public Overrides ReadOnly Property SubUnitType As SubUnitTypes
        Get
            Return SubUnitTypes.Panel
        End Get
    End Property
    ''' <summary>
    ''' The base runs first so the panel outline is current before it is copied into the wood
    ''' detail; OnRecalculated is raised last, after the detail has been recalculated.
    ''' </summary>
    Public Overrides Sub Recalculate(ByVal RecalculationSource As AAdvacnedDrawingParametric, ByVal LastRecalculationSource As AAdvacnedDrawingParametric, ByVal RecalculationDirection As RecalculationDirections)

        MyBase.Recalculate(RecalculationSource, LastRecalculationSource, RecalculationDirection)

        'copy from panel to wood detail first
        oWoodDetail.SimpleCopyFromExisting(Me)

        'recalculate
        oWoodDetail.Recalculate(RecalculationSource, Me, RecalculationDirections.FromParent) 'recalculate me from my parent

        Me.OnRecalculated(RecalculationSource, LastRecalculationSource, RecalculationDirection) 'indicate we have recalculated

    End Sub
    ''' <summary>
    ''' Returns the wood detail layers, then the beading chain, then the raised chain;
    ''' oPreviousBeadingDetail is kept after the first loop so the first raised shape can link to
    ''' it.
    ''' </summary>
    Public Overrides Function DrawMeLayers(Optional ByRef oALLayers As System.Collections.ArrayList = Nothing) As System.Collections.ArrayList
        Dim oLayers As New System.Collections.ArrayList

        If oWoodDetail.ValidForDrawing = True Then oLayers.AddRange(oWoodDetail.DrawMeLayers(oALLayers)) 'put recursive draw me without the border of the top level item in the function

        'add in the beading detail offsets


        'note that when we iterate, we want to get them in the right order (each offset goes to the position established by the offset) NOT necessarily in order of how they are added to the dictionary
        Dim oPositions As New List(Of Integer)
        Dim oPreviousBeadingDetail As AAdvacnedDrawingParametric = Nothing
        Dim oPreviousRaisedDetail As AAdvacnedDrawingParametric = Nothing

        'for beading detail
        oPositions.Clear()
        For Each oOffsetEntry As KeyValuePair(Of Integer, OffsetSettings) In CalculationSpecifications.BeadingDetailOffsets
            oPositions.Add(oOffsetEntry.Key)
        Next
        ' Keys are sorted so that offsets apply in position order; keys 2 and 1 are processed as
        ' 1, then 2.
        oPositions.Sort() 'will be sorted ascending

        'then loop
        oPreviousBeadingDetail = Nothing
        ' Both sequential modes start from the panel, because this panel has no glass detail;
        ' FromGlass and any other mode fall through to Case Else.
        For i = 0 To oPositions.Count - 1
            Dim oShape As AAdvacnedDrawingParametric = Nothing
            Select Case CalculationSpecifications.BeadingDetailOffsettingType
                Case AStileAndRailPanelCalculationSpecification.BeadingDetailOffsettingTypes.SequentiallyFromPanel, _
                     AStileAndRailPanelCalculationSpecification.BeadingDetailOffsettingTypes.SequentiallyFromGlass
                    If i = 0 Then
                        ' Example: a beading offset at position 1 minus the prefit offsets is
                        ' applied to the panel, and position 2 is then offset from that shape
                        ' without subtracting the prefit again.
                        oShape = GenerateOffsetShape(CalculationSpecifications.BeadingDetailOffsets(oPositions.Item(i)) - CalculationSpecifications.PanelPrefitOffsets)
                    Else
                        ' If no earlier shape was drawn, oShape stays Nothing and this position is
                        ' skipped; the chain only moves on past shapes valid for drawing.
                        If Not IsNothing(oPreviousBeadingDetail) Then oShape = oPreviousBeadingDetail.GenerateOffsetShape(CalculationSpecifications.BeadingDetailOffsets(oPositions.Item(i))) 'must step from last beading detail

                    End If
                ' Non-sequential modes offset each entry from the panel on its own, always with
                ' the prefit subtracted.
                Case Else
                    oShape = GenerateOffsetShape(CalculationSpecifications.BeadingDetailOffsets(oPositions.Item(i)) - CalculationSpecifications.PanelPrefitOffsets)
            End Select

            If Not IsNothing(oShape) Then
                ' The generated shape is put on the beading layer before it is drawn.
                oShape.DrawingSettings.LayerName = "Beading Detail"

                If oShape.ValidForDrawing = True Then
                    oLayers.AddRange(oShape.DrawMeLayers(oALLayers))
                    ' The first drawn beading shape is linked to the panel outline and each later
                    ' one to the beading shape drawn before it.
                    If Not IsNothing(oPreviousBeadingDetail) Then
                        oLayers.Add(SharedLibrary.DrawingHelpers.GenerateGenericLayer(oShape.DrawingSettings.LayerName, SharedLibrary.DrawingHelpers.GetLinkingLines(oPreviousBeadingDetail, oShape)))
                    Else
                        oLayers.Add(SharedLibrary.DrawingHelpers.GenerateGenericLayer(oShape.DrawingSettings.LayerName, SharedLibrary.DrawingHelpers.GetLinkingLines(Me, oShape)))
                    End If
                    oPreviousBeadingDetail = oShape
                End If

            End If
        Next

        'next do raised detail
        oPositions.Clear()
        ' The raised-panel offsets are sorted by position in the same way, using the same list
        ' after clearing it.
        For Each oOffsetEntry As KeyValuePair(Of Integer, OffsetSettings) In CalculationSpecifications.RaisedPanelOffsets
            oPositions.Add(oOffsetEntry.Key)
        Next
        oPositions.Sort() 'will be sorted ascending

        'then loop
        oPreviousRaisedDetail = Nothing
        For i = 0 To oPositions.Count - 1
            Dim oShape As AAdvacnedDrawingParametric = Nothing
            ' FromPanel and FromPanelAndBeadingDetail build the same chain from the panel; they
            ' differ nowhere in this method.
            Select Case CalculationSpecifications.RaisedPanelOffsettingType
                Case StileAndRailWoodPanelCalculationSpecifications.RaisedPanelOffsettingTypes.FromPanel, _
                     StileAndRailWoodPanelCalculationSpecifications.RaisedPanelOffsettingTypes.FromPanelAndBeadingDetail
                    If i = 0 Then
                        ' As with beading, only the first step, which is applied to the panel, has
                        ' the prefit offsets subtracted.
                        oShape = GenerateOffsetShape(CalculationSpecifications.RaisedPanelOffsets(oPositions.Item(i)) - CalculationSpecifications.PanelPrefitOffsets)
                    Else
                        If Not IsNothing(oPreviousRaisedDetail) Then oShape = oPreviousRaisedDetail.GenerateOffsetShape(CalculationSpecifications.RaisedPanelOffsets(oPositions.Item(i))) 'must step from last raised detail

                    End If
                ' Other modes offset each raised entry from the panel on its own, with the prefit
                ' subtracted.
                Case Else
                    oShape = GenerateOffsetShape(CalculationSpecifications.RaisedPanelOffsets(oPositions.Item(i)) - CalculationSpecifications.PanelPrefitOffsets)
            End Select

            If Not IsNothing(oShape) Then
                oShape.DrawingSettings.LayerName = "Raised Detail"

                If oShape.ValidForDrawing = True Then
                    oLayers.AddRange(oShape.DrawMeLayers(oALLayers))
                    If Not IsNothing(oPreviousRaisedDetail) Then
                        oLayers.Add(SharedLibrary.DrawingHelpers.GenerateGenericLayer(oShape.DrawingSettings.LayerName, SharedLibrary.DrawingHelpers.GetLinkingLines(oPreviousRaisedDetail, oShape)))
                    Else
                        ' The first raised shape links to the last beading shape drawn, or to the
                        ' panel outline if no beading shape was drawn.
                        If Not IsNothing(oPreviousBeadingDetail) Then
                            oLayers.Add(SharedLibrary.DrawingHelpers.GenerateGenericLayer(oShape.DrawingSettings.LayerName, SharedLibrary.DrawingHelpers.GetLinkingLines(oPreviousBeadingDetail, oShape)))
                        Else
                            oLayers.Add(SharedLibrary.DrawingHelpers.GenerateGenericLayer(oShape.DrawingSettings.LayerName, SharedLibrary.DrawingHelpers.GetLinkingLines(Me, oShape)))
                        End If
                    End If
                    oPreviousRaisedDetail = oShape
                End If
            End If
        Next
        Return oLayers
    End Function
    ''' <summary>
    ''' Draws a copy of the wood detail moved so that its start point lands on XLocation, YLocation;
    ''' the panel's own detail is not moved, and no dimension reporting is drawn whatever
    ''' DrawReporting holds.
    ''' </summary>
    Public Overrides Function DrawComponentBreakout(ByRef XLocation As Double, ByRef YLocation As Double, ByVal DrawReporting As Boolean, ByVal ReportingSettings As StandardDimensionReportingLocations) As System.Collections.ArrayList

        Dim oALNewLayers As New ArrayList()

        ' A Nothing detail, possible after copying from a source without one, yields an empty
        ' list.
        If Not IsNothing(oWoodDetail) Then
            'Create a new drawing object for each vertex
            Dim oNewWoodDetail As New GeneralShapeParametric
            oNewWoodDetail.CopyFromExisting(oWoodDetail)

            'Move the gravity point to its new home
            oNewWoodDetail.Translate(New PointD(oNewWoodDetail.StartX, oNewWoodDetail.StartY), New PointD(XLocation, YLocation))

            'create new vertices from the offsets provided.
            oALNewLayers.AddRange(oNewWoodDetail.DrawMeLayers(Nothing))
        End If

        Return oALNewLayers
    End Function
    ''' <summary>
    ''' Clones the source detail so the two panels never share it; a Nothing source detail is copied
    ''' as Nothing.
    ''' </summary>
    Public Sub CopyFromExisting(ByVal SourceObject As SnRWoodPanelParametric)
        MyBase.CopyFromExisting(SourceObject)

        If Not IsNothing(SourceObject.oWoodDetail) Then
            oWoodDetail = SourceObject.oWoodDetail.Clone
        Else
            oWoodDetail = Nothing
        End If

    End Sub
    ''' <summary>
    ''' Shadows the base Clone so that callers holding this type get a typed copy that includes the
    ''' wood detail.
    ''' </summary>
    Public Shadows Function Clone() As SnRWoodPanelParametric
        Dim oNew As New SnRWoodPanelParametric
        oNew.CopyFromExisting(Me)
        Return oNew
    End Function
    ''' <summary>
    ''' Typed view of the base specification, which gives access to the raised-panel and prefit
    ''' offsets used in DrawMeLayers.
    ''' </summary>
    Public Shadows Property CalculationSpecifications As StileAndRailWoodPanelCalculationSpecifications
        Get
            Return MyBase.CalculationSpecifications
        End Get
        Set(value As StileAndRailWoodPanelCalculationSpecifications)
            MyBase.CalculationSpecifications = value
        End Set
    End Property


    ''' <summary>
    ''' The base fields are written first, then the wood detail's own serialization is written raw
    ''' inside a WoodDetail element.
    ''' </summary>
    Public Overrides Sub AppendCustomSerialization(Writer As Xml.XmlWriter, ForStandard As Boolean, ForHashCode As Boolean)
        MyBase.AppendCustomSerialization(Writer, ForStandard, ForHashCode)

        Writer.WriteStartElement("WoodDetail")

        Writer.WriteRaw(oWoodDetail.GetSerialization(ForStandard, ForHashCode))

        Writer.WriteEndElement()


    End Sub
    ''' <summary>
    ''' A WoodDetail node loads into the detail, creating it if it is Nothing; every other node goes
    ''' to the base, whose messages are returned.
    ''' </summary>
    Public Overrides Function LoadCustomSerialization(SourceNode As Xml.XmlNode, FoundStandardValue As String, CheckPKUpdate As Boolean) As String
        Dim sMsg As String = ""

        Select Case SourceNode.Name
            Case "WoodDetail"
                If IsNothing(oWoodDetail) Then oWoodDetail = New GeneralShapeParametric

                oWoodDetail.LoadSerialization(SourceNode.FirstChild, CheckPKUpdate)
            Case Else
                sMsg += MyBase.LoadCustomSerialization(SourceNode, FoundStandardValue, CheckPKUpdate)
        End Select


        Return sMsg
    End Function
    ''' <summary>
    ''' Lists the base children, then the wood detail, followed by its descendants when searching
    ''' recursively.
    ''' </summary>
    Public Overrides Function GetChildADPs(SearchRecursively As Boolean) As AAdvacnedDrawingParametric()
        Dim oADPs As New List(Of AAdvacnedDrawingParametric)(MyBase.GetChildADPs(SearchRecursively))
        oADPs.Add(Me.oWoodDetail)
        If SearchRecursively = True Then oADPs.AddRange(Me.oWoodDetail.GetChildADPs(SearchRecursively))
        Return oADPs.ToArray
    End Function


End Class
