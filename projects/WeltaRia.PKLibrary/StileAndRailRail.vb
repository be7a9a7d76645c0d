''' <summary>
''' Defines the stile and rail pieces of a stile-and-rail slab, each holding a reference to its
''' parent slab. A recalculation that did not come from the parent slab is handed up to that slab as
''' FromChild. Only a call whose last source is the parent slab makes the piece rebuild its own
''' geometry. Each piece maps rectangular shapes to its own orientation: vertical for the stile,
''' horizontal for the rail. A breakout drawing works on a moved copy, leaving the piece itself in
''' place.
''' </summary>
Public Class StileAndRailStile
    Inherits AAdvacnedDrawingParametric


#Region "Constructor"

    Public Sub New()
        MyBase.New()
        Me.DrawingSettings.LayerName = "Stile"
        Me.DrawingSettings.LayerDrawOrder = 100
        Me.DrawingSettings.SelectionOrder = 100
        Me.ShapeLookupList = TwoDimensionalShapeMetadataLists.RailList
        Me.GeneralOrientation = GeneralOrientations.Horizontal

    End Sub

#End Region

#Region "Destructor"

    Public Overrides Sub Dispose()
        MyBase.Dispose()
        ' Only the link to the slab is dropped; the slab itself is not disposed.
        oParentSlab = Nothing
    End Sub
#End Region

#Region "Private Properties"
    Private oParentSlab As StileAndRailSlab = Nothing
#End Region

#Region "Public Properties"

    Public Property ParentSlab() As StileAndRailSlab
        Get
            Return oParentSlab
        End Get
        Set(ByVal value As StileAndRailSlab)
            oParentSlab = value
            Me.OnPropertyChanged("ParentSlab")
        End Set
    End Property

#End Region

#Region "Public Methods & Functions"




    ''' <summary>
    ''' If ParentSlab and LastRecalculationSource are both Nothing, they compare equal and the stile
    ''' rebuilds itself. If there is no slab and the source is anything else, only OnRecalculated
    ''' runs.
    ''' </summary>
    Public Overrides Sub Recalculate(ByVal RecalculationSource As AAdvacnedDrawingParametric, ByVal LastRecalculationSource As AAdvacnedDrawingParametric, ByVal RecalculationDirection As RecalculationDirections)


        If LastRecalculationSource IsNot ParentSlab Then
            If Not IsNothing(ParentSlab) Then
                ' This stile is passed as the last source.
                ParentSlab.Recalculate(RecalculationSource, Me, RecalculationDirections.FromChild)
            End If
        Else
            ' Standard shapes regenerate their components from the shape. A custom shape keeps its
            ' components and refreshes its properties from them.
            If Me.Shape <> ExtendedShapes.Custom Then
                Me.GenerateComponentsFromShape()
            Else
                Me.RecalcuatePropertiesFromComponents()
            End If

        End If

        ' Raised in every branch, with the arguments as received.
        OnRecalculated(RecalculationSource, LastRecalculationSource, RecalculationDirection)
    End Sub
    ''' <summary>
    ''' The copy is translated so its start corner lands on (XLocation, YLocation). For example, a
    ''' stile starting at (5,5) moves by XLocation − 5 and YLocation − 5. XLocation and YLocation
    ''' are passed ByRef but are not changed here.
    ''' </summary>
    Public Overrides Function DrawComponentBreakout(ByRef XLocation As Double, ByRef YLocation As Double, ByVal DrawReporting As Boolean, ByVal ReportingSettings As StandardDimensionReportingLocations) As ArrayList
        Dim oBreakoutAL As New ArrayList
        Dim bobj As New StileAndRailStile
        bobj.CopyFromExisting(Me)
        bobj.Translate(New PointD(bobj.StartX, bobj.StartY), New PointD(XLocation, YLocation))
        oBreakoutAL.AddRange(bobj.DrawMeLayers(Nothing))
        If DrawReporting Then oBreakoutAL.AddRange(bobj.DrawDimensionReports(ReportingSettings))
        Return (oBreakoutAL)
    End Function

#End Region

#Region "Interface Method & Functions"

    Public Overrides ReadOnly Property Type As AdvancedDrawingParametricTypes
        Get
            Return (AdvancedDrawingParametricTypes.SnRStile)
        End Get
    End Property

    Public Overrides ReadOnly Property SubUnitType As ParadigmPlus.SubUnitTypes
        Get
            Return ParadigmPlus.SubUnitTypes.Stile
        End Get
    End Property

    Protected Overrides Function RecalculateShapeFromComponents() As ExtendedShapes

        ' Rectangle, StandardRect and StandardHorizontalRect become StandardVerticalRect. Any
        ' other shape passes through unchanged.
        Dim oShape As ExtendedShapes = MyBase.RecalculateShapeFromComponents()
        Select Case oShape
            Case ExtendedShapes.Rectangle, ExtendedShapes.StandardRect, ExtendedShapes.StandardHorizontalRect
                oShape = ExtendedShapes.StandardVerticalRect

        End Select
        Return oShape

    End Function

    Public Overloads Sub CopyFromExisting(ByVal SourceObject As StileAndRailStile)
        MyBase.CopyFromExisting(SourceObject)
        ' The parent slab is shared with the source, not copied.
        oParentSlab = SourceObject.oParentSlab
    End Sub

    Public Function Clone() As StileAndRailStile
        Dim Source As New StileAndRailStile
        Source.CopyFromExisting(Me)
        Return Source
    End Function

#End Region

End Class

Public Class StileAndRailRail
    Inherits AAdvacnedDrawingParametric
#Region "Constructor"

    ''' <summary>
    ''' Unlike the stile, the rail leaves GeneralOrientation at the base value.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        DrawingSettings.LayerName = "Rail"
        DrawingSettings.LayerDrawOrder = 100
        DrawingSettings.SelectionOrder = 100
        Me.ShapeLookupList = TwoDimensionalShapeMetadataLists.RailList
    End Sub

#End Region

#Region "Destructor"

    Public Overrides Sub Dispose()
        MyBase.Dispose()
        oParentSlab = Nothing
    End Sub
#End Region

#Region "Private Properties"

#End Region

#Region "Public Properties"
    Private oParentSlab As StileAndRailSlab = Nothing
    Public Property ParentSlab() As StileAndRailSlab
        Get
            Return oParentSlab
        End Get
        Set(ByVal value As StileAndRailSlab)
            oParentSlab = value
            Me.OnPropertyChanged("ParentSlab")
        End Set
    End Property

#End Region

#Region "Public Methods & Functions"


    ''' <summary>
    ''' Unlike the stile, the rail runs the base Recalculate first. It then applies the same rule:
    ''' hand off to the slab unless the slab is the last source.
    ''' </summary>
    Public Overrides Sub Recalculate(ByVal RecalculationSource As AAdvacnedDrawingParametric, ByVal LastRecalculationSource As AAdvacnedDrawingParametric, ByVal RecalculationDirection As RecalculationDirections)
        MyBase.Recalculate(RecalculationSource, LastRecalculationSource, RecalculationDirection)

        If LastRecalculationSource IsNot ParentSlab Then
            If Not IsNothing(ParentSlab) Then
                ParentSlab.Recalculate(RecalculationSource, Me, RecalculationDirections.FromChild)
            End If
        Else
            If Me.Shape <> ExtendedShapes.Custom Then
                Me.GenerateComponentsFromShape()
            Else
                Me.RecalcuatePropertiesFromComponents()
            End If

        End If

        OnRecalculated(RecalculationSource, LastRecalculationSource, RecalculationDirection)
    End Sub
    Public Overrides Function DrawComponentBreakout(ByRef XLocation As Double, ByRef YLocation As Double, ByVal DrawReporting As Boolean, ByVal ReportingSettings As StandardDimensionReportingLocations) As ArrayList
        Dim oBreakoutAL As New ArrayList
        Dim bobj As New StileAndRailRail
        bobj.CopyFromExisting(Me)
        bobj.Translate(New PointD(bobj.StartX, bobj.StartY), New PointD(XLocation, YLocation))
        oBreakoutAL.AddRange(bobj.DrawMeLayers(Nothing))
        If DrawReporting Then oBreakoutAL.AddRange(bobj.DrawDimensionReports(ReportingSettings))
        Return (oBreakoutAL)
    End Function

#End Region

#Region "Interface Method & Functions"

    Public Overrides ReadOnly Property Type As AdvancedDrawingParametricTypes
        Get
            Return (AdvancedDrawingParametricTypes.SnRRail)
        End Get
    End Property

    Public Overrides ReadOnly Property SubUnitType As ParadigmPlus.SubUnitTypes
        Get
            Return ParadigmPlus.SubUnitTypes.Rail
        End Get
    End Property

    Protected Overrides Function RecalculateShapeFromComponents() As ExtendedShapes

        Dim oShape As ExtendedShapes = MyBase.RecalculateShapeFromComponents()
        Select Case oShape
            ' Rectangle, StandardRect and StandardVerticalRect become StandardHorizontalRect,
            ' mirroring the stile's mapping.
            Case ExtendedShapes.Rectangle, ExtendedShapes.StandardRect, ExtendedShapes.StandardVerticalRect
                oShape = ExtendedShapes.StandardHorizontalRect


        End Select
        Return oShape

    End Function

    Public Overloads Sub CopyFromExisting(ByVal SourceObject As StileAndRailRail)
        MyBase.CopyFromExisting(SourceObject)
        ' A clone made through this overload points at the same slab as its source.
        oParentSlab = SourceObject.oParentSlab
    End Sub

    Public Function Clone() As StileAndRailRail
        Dim Source As New StileAndRailRail
        Source.CopyFromExisting(Me)
        Return Source
    End Function

#End Region

End Class
