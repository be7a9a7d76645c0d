''' <summary>
''' Builds a parametric garage door whose inner area is cut into stacked panels, plus an abstract
''' base for linked elements. GarageDoorParametric.GenerateFromWindow collects one
''' GarageDoorPanelParametric for each garage-door-panel sub-unit of the source window and links
''' each panel to the door and to that sub-unit. Recalculate then insets the door outline by
''' FrameToPanelOffsets and cuts it into bands sized by each panel's FillProportion. Each band is
''' copied into its panel, and the panel's own Recalculate passes it on to its assigned window.
''' DrawMeLayers appends the panel layers after the door's own layers. AELMParametric holds the
''' length, thickness, rotation and reference lines of an element linked to others through starting
''' and ending item lists, and can draw a length dimension offset perpendicular to the element.
''' </summary>
Public Class GarageDoorParametric
    Inherits AAdvacnedDrawingParametric

#Region "   Internal Variables"
    ''' <summary>
    ''' GenerateFromWindow fills this in sub-unit order, and Recalculate slices the inner area in
    ''' the same order. The first panel gets the band nearest the inner area's StartY and the last
    ''' panel gets whatever remains.
    ''' </summary>
    Private oPanels As New System.ComponentModel.BindingList(Of GarageDoorPanelParametric)

    ''' <summary>
    ''' Inset from each side of the door outline to the panel area, passed to GenerateOffsetShape on
    ''' every Recalculate.
    ''' </summary>
    Private oFrameToPanelOffsets As New OffsetSettings(0.25, 0.25, 0.25, 0.25)
    ''' <summary>
    ''' Height of the gap between neighbouring panels. Each cut is centred on the proportional
    ''' boundary, so each neighbour loses half of the gap.
    ''' </summary>
    Private dSpaceBetweenPanels As Double = 0.2

    ''' <summary>
    ''' Rebuilt at the start of every Recalculate. All cut positions and slicer sizes are measured
    ''' against its StartX, StartY, Width and Height.
    ''' </summary>
    Private oInsideFrameADP As AAdvacnedDrawingParametric = Nothing
#End Region

#Region "   Public Properties"

    Public ReadOnly Property Panels As System.ComponentModel.BindingList(Of GarageDoorPanelParametric)
        Get
            Return oPanels
        End Get
    End Property

    Public Property FrameToPanelOffsets As OffsetSettings
        Get
            Return oFrameToPanelOffsets
        End Get
        Set(value As OffsetSettings)
            If oFrameToPanelOffsets <> value Then
                oFrameToPanelOffsets = value
                OnPropertyChanged("FrameToPanelOffsets")
            End If
        End Set
    End Property


    Public Property SpaceBetweenPanels As Double
        Get
            Return dSpaceBetweenPanels
        End Get
        Set(value As Double)
            ' Raises PropertyChanged only when the value really differs, so assigning the same gap
            ' again notifies nobody.
            If dSpaceBetweenPanels <> value Then
                dSpaceBetweenPanels = value
                OnPropertyChanged("SpaceBetweenPanels")
            End If
        End Set
    End Property

    Protected Property InsideFrameADP As AAdvacnedDrawingParametric
        Get
            Return oInsideFrameADP
        End Get
        Set(value As AAdvacnedDrawingParametric)
            If oInsideFrameADP IsNot value Then
                oInsideFrameADP = value
                OnPropertyChanged("InsideFrameADP")
            End If
        End Set
    End Property

#End Region

#Region "   Public Methods"


    ''' <summary>
    ''' Rebuilds Panels from the window's garage-door-panel sub-units after the base class has read
    ''' the window. A sub-unit that already has an ADP keeps it unchanged, so its FillProportion
    ''' survives. Only sub-units without an ADP get a new panel, linked both ways to this door and
    ''' to the sub-unit.
    ''' </summary>
    Public Overrides Sub GenerateFromWindow(SourceWindow As AWindow)
        MyBase.GenerateFromWindow(SourceWindow)

        'generate the panels
        Panels.Clear()
        For Each oCurPanel As AWindow In SourceWindow.SubUnits.GetByType(SubUnitTypes.GarageDoorPanel)
            If oCurPanel.ADP Is Nothing Then
                Dim oNewADP As New GarageDoorPanelParametric
                oNewADP.ParentDoor = Me
                oCurPanel.ADP = oNewADP
                oNewADP.AssignedWindow = oCurPanel
            End If
            ' Panels is cleared before the loop, so calling this again does not duplicate entries.
            ' The order added here is the order Recalculate slices in.
            Panels.Add(oCurPanel.ADP)
        Next

    End Sub

    ''' <summary>
    ''' After the base recalculation, insets the outline, then cuts one band per panel from the top
    ''' of the remaining area. Each band's height comes from the panel's share of the total
    ''' FillProportion.
    ''' </summary>
    Public Overrides Sub Recalculate(RecalculationSource As AAdvacnedDrawingParametric, LastRecalculationSource As AAdvacnedDrawingParametric, RecalculationDirection As RecalculationDirections)
        MyBase.Recalculate(RecalculationSource, LastRecalculationSource, RecalculationDirection)

        'first offset the ADP based on the panel to frame offsets
        InsideFrameADP = GenerateOffsetShape(FrameToPanelOffsets)

        'figure out the total panel sizes
        Dim dTotalSizes As Double = 0
        ' Sum of all weights. Each panel except the last gets its FillProportion divided by this
        ' total. Example: weights 1, 1 and 2 give a total of 4, so each of the first two panels
        ' gets a quarter.
        For Each oPanel In Panels
            dTotalSizes += oPanel.FillProportion
        Next

        'loop through the panels, for every panel except the last one, clip with the slice ADP after offsetting it by the spacebetweenpanels, for the last one take whatever is left over
        'by taking the previous top slice
        Dim oCurBase As AAdvacnedDrawingParametric = InsideFrameADP
        ' Running boundary between panels in absolute Y. It starts at the inner area's StartY and
        ' advances by each panel's full proportional share, with the gap included.
        Dim dPrevLocation As Double = InsideFrameADP.StartY
        For Each oPanel In Panels
            'If this is not the last panel
            If Panels.IndexOf(oPanel) < Panels.Count - 1 Then
                'calculate the proportion of the space this one needs
                Dim dSize As Double = oPanel.FillProportion / dTotalSizes

                'Create the slicer and calculate it
                Dim oSlicerADP As New GeneralShapeParametric
                oSlicerADP.StartX = InsideFrameADP.StartX
                ' Example: inner StartY 0, Height 10, shares of 0.25 and a gap of 0.2. The first
                ' cut spans 2.4 to 2.6 and dPrevLocation becomes 2.5. The second cut spans 4.9 to
                ' 5.1, leaving 5.1 to 10 for the last panel.
                oSlicerADP.StartY = dPrevLocation + InsideFrameADP.Height * dSize - SpaceBetweenPanels / 2
                oSlicerADP.Width = InsideFrameADP.Width
                oSlicerADP.Height = SpaceBetweenPanels
                oSlicerADP.Shape = ExtendedShapes.Rectangle
                ' Recalculated after its size and shape are set, before it is used as the cutting
                ' shape.
                oSlicerADP.Recalculate()

                'Slice the ADP
                Dim oObstacles As New List(Of PointD)
                ' The cut is taken from oCurBase, the piece left beyond the previous cut, not from
                ' the whole inner area. If the cut does not give exactly two pieces, this panel
                ' keeps its old geometry and neither oCurBase nor dPrevLocation moves.
                Dim oSubdividedADPs() As AAdvacnedDrawingParametric = oCurBase.GetSubdividedADP(oSlicerADP, 0.01, oObstacles)

                'See if we have 2 ADPs as a result
                If oSubdividedADPs.Length = 2 Then
                    'If the first one is at the top (should be normally)
                    If oSubdividedADPs(0).StartY < oSubdividedADPs(1).StartY Then
                        'Use the top one as the panel and the bot one for further slicing
                        oPanel.SimpleCopyFromExisting(oSubdividedADPs(0))
                        ' The piece with the smaller StartY becomes this panel. Recalculating the
                        ' panel also updates its assigned window.
                        oPanel.Recalculate()
                        ' The piece further along becomes the base for the next cut.
                        oCurBase = oSubdividedADPs(1)
                    Else
                        'Use the top one as the panel and the bot one for further slicing
                        oPanel.SimpleCopyFromExisting(oSubdividedADPs(1))
                        oPanel.Recalculate()
                        oCurBase = oSubdividedADPs(0)
                    End If
                    'SET the start of the next panel
                    dPrevLocation = dPrevLocation + InsideFrameADP.Height * dSize
                End If

            Else
                'if this is the last we are done because we took the top over
                oPanel.SimpleCopyFromExisting(oCurBase)
                ' The last panel takes whatever is left of oCurBase. With a single panel that is
                ' the whole inner area, and with no panels this branch never runs.
                oPanel.Recalculate()
            End If
        Next

        ' Raised only after every panel has been recalculated, so listeners see the final panel
        ' layout.
        OnRecalculated(RecalculationSource, LastRecalculationSource, RecalculationDirection)
        OnSyncToWindowRequestedFromRecalculation(RecalculationSource, LastRecalculationSource, RecalculationDirection)

    End Sub

    ''' <summary>
    ''' Starts from a copy of the base layers. When DrawChildrenParametrics is set, it appends each
    ''' panel's layers in Panels order, passing the same oALLayers to every panel.
    ''' </summary>
    Public Overrides Function DrawMeLayers(Optional ByRef oALLayers As System.Collections.ArrayList = Nothing) As System.Collections.ArrayList
        Dim oMyLayers As New System.Collections.ArrayList(MyBase.DrawMeLayers(oALLayers))
        If DrawChildrenParametrics Then
            For Each oCurPanel In Panels
                oMyLayers.AddRange(oCurPanel.DrawMeLayers(oALLayers))
            Next
        End If
        Return oMyLayers
    End Function

    ''' <summary>
    ''' Copies the base data, then fills Panels with the source's own panel instances rather than
    ''' clones. Both doors then list the same panels, whose ParentDoor is left as it was.
    ''' </summary>
    Public Overloads Sub CopyFromExisting(SourceObject As GarageDoorParametric)
        MyBase.CopyFromExisting(SourceObject)


        'Copy Panels
        oPanels.Clear()
        For Each oCurPanel In SourceObject.Panels
            oPanels.Add(oCurPanel)
        Next
    End Sub

    ''' <summary>
    ''' The new door starts from the default constructor, and this class's CopyFromExisting does not
    ''' set FrameToPanelOffsets or SpaceBetweenPanels.
    ''' </summary>
    Public Function Clone() As GarageDoorParametric
        Dim oNewPolygon As New GarageDoorParametric
        oNewPolygon.CopyFromExisting(Me)
        Return oNewPolygon
    End Function


#End Region

End Class

''' <summary>
''' One band of a GarageDoorParametric. The door's Recalculate writes its geometry, and the panel
''' passes that geometry on to its AssignedWindow when it recalculates.
''' </summary>
Public Class GarageDoorPanelParametric
    Inherits AAdvacnedDrawingParametric

#Region "   Internal Variables"
    Private oParentDoor As GarageDoorParametric = Nothing
    ''' <summary>
    ''' Relative weight among the door's panels. It defaults to 1, so panels whose weights are
    ''' untouched share the inner height equally.
    ''' </summary>
    Private dFillProportion As Double = 1.0
#End Region


#Region "   Public Properties"
    ''' <summary>
    ''' Set by the door's GenerateFromWindow when it creates the panel. Raises a notification only
    ''' when a different instance is assigned.
    ''' </summary>
    Public Property ParentDoor As GarageDoorParametric
        Get
            Return oParentDoor
        End Get
        Set(value As GarageDoorParametric)
            If oParentDoor IsNot value Then
                oParentDoor = value
                OnPropertyChanged("ParentDoor")
            End If
        End Set
    End Property

    Public Property FillProportion As Double
        Get
            Return dFillProportion
        End Get
        Set(value As Double)
            If dFillProportion <> value Then
                dFillProportion = value
                OnPropertyChanged("FillProportion")
            End If
        End Set
    End Property
#End Region

#Region "   Public Methods"

    ''' <summary>
    ''' Copies only what the base class copies. FillProportion and ParentDoor are not carried over,
    ''' so a clone starts with weight 1 and no parent door.
    ''' </summary>
    Public Overloads Sub CopyFromExisting(SourceObject As GarageDoorPanelParametric)
        MyBase.CopyFromExisting(SourceObject)
    End Sub

    Public Function Clone() As GarageDoorPanelParametric
        Dim oNewPolygon As New GarageDoorPanelParametric
        oNewPolygon.CopyFromExisting(Me)
        Return oNewPolygon
    End Function

    ''' <summary>
    ''' After the base recalculation, passes AssignedWindow to UpdateWindow and then requests a
    ''' window sync. The door relies on this after copying a slice into each panel.
    ''' </summary>
    Public Overrides Sub Recalculate(RecalculationSource As AAdvacnedDrawingParametric, LastRecalculationSource As AAdvacnedDrawingParametric, RecalculationDirection As RecalculationDirections)
        MyBase.Recalculate(RecalculationSource, LastRecalculationSource, RecalculationDirection)
        UpdateWindow(AssignedWindow)
        OnSyncToWindowRequestedFromRecalculation(RecalculationSource, LastRecalculationSource, RecalculationDirection)
    End Sub

#End Region
End Class

''' <summary>
''' Abstract base for elements linked at their start and end to other elements. ELMType returns
''' NotSpecified here and decides how CopyFromExisting recreates linked items.
''' </summary>
Public MustInherit Class AELMParametric
    Inherits AAdvacnedDrawingParametric
    Implements IELMParametric

#Region " Internal Variables "
    Private dRotationAngle As Double = 0
    Private dLength As Double = 0
    Private dThickness As Double = 0
    Private dElasticityMultiplyer As Object
    ''' <summary>
    ''' Elements attached at this element's start. GetBaseStartingItems walks them recursively, and
    ''' SwapStartingEndingItems exchanges their contents with oEndingItems.
    ''' </summary>
    Private oStartingItems As New List(Of AELMParametric)
    Private oEndingItems As New List(Of AELMParametric)
    ''' <summary>
    ''' Cleared on Dispose and not copied by CopyFromExisting.
    ''' </summary>
    Private oParentELMParametric As AELMParametric = Nothing
    Private oLengthReferenceLine As New LineComponent
    Private oThicknessReferenceLine As New LineComponent
    Private oVirtualLengthReferenceLine As New LineComponent

#End Region

#Region " Constructor "
    ''' <summary>
    ''' Both constructors set AutoCalculateShape and CloseShape to False before anything else
    ''' happens.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        AutoCalculateShape = False
        CloseShape = False
        'Everything sets automatically with a good default value.
    End Sub

    ''' <summary>
    ''' Runs the default constructor first, then copies the source, including newly built copies of
    ''' its starting and ending items.
    ''' </summary>
    Public Sub New(SourceELMParametric As AELMParametric)
        Me.New()
        AutoCalculateShape = False
        CloseShape = False
        CopyFromExisting(SourceELMParametric)
    End Sub
#End Region

#Region " Interface Implementation "
    Public Overrides Sub Dispose()
        MyBase.Dispose()
        oParentELMParametric = Nothing
    End Sub

    ''' <summary>
    ''' The setters in this class store the value and raise PropertyChanged on every assignment,
    ''' even an unchanged one, unlike the change-checked setters of the garage door classes.
    ''' </summary>
    Public Overridable Property ParentELMParametric As AELMParametric
        Get
            Return oParentELMParametric
        End Get
        Set(value As AELMParametric)
            oParentELMParametric = value
            OnPropertyChanged("ParentELMParametric")
        End Set
    End Property

    Public Overridable Property RotationAngle As Double Implements IELMParametric.RotationAngle
        Get
            Return dRotationAngle
        End Get
        Set(value As Double)
            dRotationAngle = value
            OnPropertyChanged("RotationAngle")
        End Set
    End Property

    Public Overridable Property StartingItems As List(Of AELMParametric) Implements IELMParametric.StartingItems
        Get
            Return oStartingItems
        End Get
        Set(value As List(Of AELMParametric))
            oStartingItems = value
            OnPropertyChanged("StartingItems")
        End Set
    End Property

    Public Overridable Property EndingItems As List(Of AELMParametric) Implements IELMParametric.EndingItems
        Get
            Return oEndingItems
        End Get
        Set(value As List(Of AELMParametric))
            oEndingItems = value
            OnPropertyChanged("EndingItems")
        End Set
    End Property

    Public Overridable Property Length As Double Implements IELMParametric.Length
        Get
            Return dLength
        End Get
        Set(value As Double)
            dLength = value
            OnPropertyChanged("Length")
        End Set
    End Property

    Public Overridable Property Thickness As Double Implements IELMParametric.Thickness
        Get
            Return dThickness
        End Get
        Set(value As Double)
            dThickness = value
            OnPropertyChanged("Thickness")
        End Set
    End Property

    Public Overridable Property LengthReferenceLine As LineComponent Implements IELMParametric.LengthReferenceLine
        Get
            Return oLengthReferenceLine
        End Get
        Set(value As LineComponent)
            oLengthReferenceLine = value
            OnPropertyChanged("LengthReferenceLine")
        End Set
    End Property

    Public Overridable Property ThicknessReferenceLine As LineComponent Implements IELMParametric.ThicknessReferenceLine
        Get
            Return oThicknessReferenceLine
        End Get
        Set(value As LineComponent)
            oThicknessReferenceLine = value
            OnPropertyChanged("ThicknessReferenceLine")
        End Set
    End Property

    Public Overridable Property VirtualLengthReferenceLine As LineComponent Implements IELMParametric.VirtualLengthReferenceLine
        Get
            Return oVirtualLengthReferenceLine
        End Get
        Set(value As LineComponent)
            oVirtualLengthReferenceLine = value
            OnPropertyChanged("VirtualLengthReferenceLine")
        End Set
    End Property

    Public Overridable Property ElasticityMultiplyer As Object Implements IELMParametric.ElasticityMultiplyer
        Get
            Return dElasticityMultiplyer
        End Get
        Set(value As Object)
            dElasticityMultiplyer = value
            OnPropertyChanged("ElasticityMultiplyer")
        End Set
    End Property

    ''' <summary>Gets the definition type for the object</summary>
    Public Overridable ReadOnly Property ELMType As ELMParametricTypes Implements IELMParametric.ELMType
        Get
            Return ELMParametricTypes.NotSpecified
        End Get
    End Property

    ''' <summary>
    ''' Descends through StartingItems until it reaches items with no starting items of their own,
    ''' and returns those leaves in order. Example: A starts with B and C, and B starts with D, so A
    ''' returns D then C. A leaf reached by two paths appears twice, and the links must not loop
    ''' back on themselves.
    ''' </summary>
    Public Overridable Function GetBaseStartingItems() As List(Of AELMParametric) Implements IELMParametric.GetBaseStartingItems
        Dim oBaseStartingItems As New List(Of AELMParametric)
        For Each oCurSI In StartingItems
            'If this item has other starting items then add those starting items onto the base list
            If oCurSI.StartingItems.Count > 0 Then
                oBaseStartingItems.AddRange(oCurSI.GetBaseStartingItems)
            Else
                'If This item does not have other starting items then it is the base so add it to the list
                oBaseStartingItems.Add(oCurSI)
            End If
        Next

        Return oBaseStartingItems
    End Function

    ''' <summary>
    ''' The same walk over EndingItems: an ending item that has its own ending items contributes
    ''' only its leaves.
    ''' </summary>
    Public Overridable Function GetBaseEndingItems() As List(Of AELMParametric) Implements IELMParametric.GetBaseEndingItems
        Dim oBaseEndingItems As New List(Of AELMParametric)
        For Each oCurEI In EndingItems
            'If this item has other ending items then add those ending items onto the base list
            If oCurEI.EndingItems.Count > 0 Then
                oBaseEndingItems.AddRange(oCurEI.GetBaseEndingItems)
            Else
                'If This item does not have other ending items then it is the base so add it to the list
                oBaseEndingItems.Add(oCurEI)
            End If
        Next

        Return oBaseEndingItems
    End Function

    Public Overridable Function GetAllConnectionPoints() As List(Of KeyValuePair(Of String, PointD))
        Throw New Exception("Not Implemented Yet!!!")
    End Function
    Public Overridable Function GetAllUnusedConnectionPoints() As List(Of KeyValuePair(Of String, PointD))
        Throw New Exception("Not Implemented Yet!!!")
    End Function


    ''' <summary>
    ''' Pivots about the centre of the bounding box. Example: StartX 0, Width 4, StartY 2 and Height
    ''' 6 give a pivot of (2, 5).
    ''' </summary>
    Public Overloads Sub Rotate(Radians As Double)
        Rotate(New PointD(StartX + Width / 2, StartY + Height / 2), Radians)
    End Sub

    Public Overridable Overloads Sub Rotate(PivotPoint As PointD, Radians As Double) Implements IELMParametric.Rotate
        Throw New Exception("Not Implemented Yet!!!")
    End Sub

    Public Overrides Sub Translate(ReferencePoint As PointD, DestinationPoint As PointD) Implements IELMParametric.Translate
        Throw New Exception("Not Implemented Yet!!!")
    End Sub
    Public Overridable Sub FlipVertically()
        ' Uses the same bounding-box centre as Rotate and passes it to the overridable overload.
        FlipVertically(New PointD(StartX + Width / 2, StartY + Height / 2))

    End Sub

    Public Overridable Sub FlipVertically(ReferencePoint As PointD)
        Throw New Exception("Not Implemented Yet!!!")
    End Sub

    Public Overridable Sub FlipHorizontally()
        FlipHorizontally(New PointD(StartX + Width / 2, StartY + Height / 2))
    End Sub

    Public Overridable Sub FlipHorizontally(ReferencePoint As PointD)
        Throw New Exception("Not Implemented Yet!!!")
    End Sub

    ''' <summary>
    ''' The starting items are copied out first because both lists are cleared and refilled in
    ''' place. The same list instances are kept, so anyone holding StartingItems or EndingItems sees
    ''' the swapped contents.
    ''' </summary>
    Public Sub SwapStartingEndingItems()
        Dim oTemp As New List(Of AELMParametric)
        oTemp.AddRange(StartingItems)

        StartingItems.Clear()
        StartingItems.AddRange(EndingItems)

        EndingItems.Clear()
        EndingItems.AddRange(oTemp)
    End Sub

    ''' <summary>
    ''' Adds one layer named Dimension Reporting to the base reports. The layer is added even when
    ''' ELMLength is off, in which case it is empty.
    ''' </summary>
    Public Overrides Function DrawDimensionReports(ReportLocations As StandardDimensionReportingLocations) As System.Collections.ArrayList
        Dim oDimReportingALs As System.Collections.ArrayList = MyBase.DrawDimensionReports(ReportLocations)

        Dim oParadigmLayer As New ZALDETIA.Controls.RenderControl.Primes.LayerContainer("Dimension Reporting")

        If ReportLocations.ELMLength Then
            Dim offset As Double = ReportLocations.ELMReportingOffset
            ' The offset is applied at rotationAngle + π/2, perpendicular to the element.
            ' This shifts the dimension line by offset away from the element. With an
            ' angle of 0 and an offset of 5, both ends move 5 in positive Y and keep their X.
            Dim rotationAngle As Double = GetAbsoluteRotationalAngle()

            ' A non-empty override string is used as is. Otherwise the measured length is rounded
            ' to DecimalTolerance digits, so 12.3456 with a tolerance of 2 becomes "12.35".
            Dim LengthText As String
            If ReportLocations.ELMLengthTextOverride.Length > 0 Then
                LengthText = ReportLocations.ELMLengthTextOverride
            Else
                LengthText = Math.Round(LengthReferenceLine.Length, ReportLocations.DecimalTolerance).ToString
            End If

            oParadigmLayer.AddPrime(New ZALDETIA.Controls.RenderControl.Primes.DrawDimensionLine(
            LengthReferenceLine.StartPoint.X + (offset * Math.Cos(rotationAngle + (Math.PI / 2))),
            LengthReferenceLine.StartPoint.Y + (offset * Math.Sin(rotationAngle + (Math.PI / 2))),
            LengthReferenceLine.EndPoint.X + (offset * Math.Cos(rotationAngle + (Math.PI / 2))),
            LengthReferenceLine.EndPoint.Y + (offset * Math.Sin(rotationAngle + (Math.PI / 2))),
            0, LengthText, 10, System.Drawing.Color.White, "Arial", 0, 2, True))
        End If

        oDimReportingALs.Add(oParadigmLayer)

        Return oDimReportingALs
    End Function

    ''' <summary>
    ''' Returns this element's own RotationAngle. ParentELMParametric is not consulted, so a child's
    ''' angle is not combined with its parent's.
    ''' </summary>
    Public Function GetAbsoluteRotationalAngle() As Double
        Return GetAbsoluteRotationalAngle(Me)

    End Function

    Private Function GetAbsoluteRotationalAngle(ByVal SourceELM As AELMParametric) As Double
        Return SourceELM.RotationAngle
    End Function

    ''' <summary>
    ''' Rebuilds both item lists with new objects made through each type's constructor that takes
    ''' the source item. Items whose ELMType is none of Standard, Dynamic or ELMChain, such as the
    ''' default NotSpecified, are dropped from the copy.
    ''' </summary>
    Public Overloads Sub CopyFromExisting(SourceObject As AELMParametric)
        MyBase.CopyFromExisting(SourceObject)

        StartingItems.Clear()
        For Each oCurSI In SourceObject.StartingItems
            Select Case oCurSI.ELMType
                Case ELMParametricTypes.Standard
                    StartingItems.Add(New ELMParametric(oCurSI))
                Case ELMParametricTypes.Dynamic
                    StartingItems.Add(New DynamicELMParametric(oCurSI))
                Case ELMParametricTypes.ELMChain
                    StartingItems.Add(New ELMChainParametric(oCurSI))
            End Select
        Next

        EndingItems.Clear()
        For Each oCurEI In SourceObject.EndingItems
            Select Case oCurEI.ELMType
                Case ELMParametricTypes.Standard
                    EndingItems.Add(New ELMParametric(oCurEI))
                Case ELMParametricTypes.Dynamic
                    EndingItems.Add(New DynamicELMParametric(oCurEI))
                Case ELMParametricTypes.ELMChain
                    EndingItems.Add(New ELMChainParametric(oCurEI))
            End Select
        Next

        Length = SourceObject.Length
        Thickness = SourceObject.Thickness
        RotationAngle = SourceObject.RotationAngle
        ' DimensionReportingSettings is assigned directly, while the three reference lines below
        ' are each rebuilt through the LineComponent constructor that takes the source line.
        DimensionReportingSettings = SourceObject.DimensionReportingSettings

        LengthReferenceLine = New LineComponent(SourceObject.LengthReferenceLine)
        ThicknessReferenceLine = New LineComponent(SourceObject.ThicknessReferenceLine)
        VirtualLengthReferenceLine = New LineComponent(SourceObject.VirtualLengthReferenceLine)
    End Sub

#End Region

End Class
