Option Explicit On
Option Strict On
Imports System.Drawing
''' <summary>
''' parametric that defines stile component used in the SnR panel
''' </summary>
''' <remarks>
''' This is a special parametric that this and the SnRGlassPanelParametric AStileAndRailPanelParametric parametrics have special relationships with each other
''' This relationship allows for all sorts of tricky sizing and moving that would be hard to implement with standard parametrics
''' It also helps streamline the drawing interface
''' 
''' THIS WAS CREATED BEFORE PANEL PARAMETRICS AS ORIGINALLY CONCIEVED
''' If I were to design this from scratch now, I would probably just implement everything here and on the glass parametric under the AStileAndRail class
''' </remarks>
Public Class SnRIntermediateStileParametric
    Inherits AStileAndRailPanelParametric

#Region "Properties"
    ''' <summary>
    ''' Get/Set The configuration panel this stile is part of
    ''' </summary>
    Public Property ParentConfigurationPanel() As SnRConfigurationPanelParametric
        Get
            Return oParentConfigurationPanel
        End Get
        Set(ByVal newValue As SnRConfigurationPanelParametric)
            oParentConfigurationPanel = newValue
            OnPropertyChanged("ParentConfigurationPanel")
        End Set
    End Property
    Private oParentConfigurationPanel As SnRConfigurationPanelParametric = Nothing

    ''' <summary>
    ''' Get/Set The starting X of the stile
    ''' </summary>
    Public Overrides Property StartX() As Double
        Get
            Return MyBase.StartX
        End Get
        Set(ByVal newValue As Double)
            MyBase.StartX = newValue
        End Set
    End Property
#End Region

#Region "Overrides/Overloads"
    ''' <summary>
    ''' Get panel type
    ''' </summary>
    Public Overrides ReadOnly Property StileAndRailPanelType() As StileAndRailPanelTypes
        Get
            Return StileAndRailPanelTypes.IntermediateStile
        End Get
    End Property

    ''' <summary>
    ''' Always know what you are
    ''' </summary>
    Public Overrides ReadOnly Property Type() As AdvancedDrawingParametricTypes
        Get
            Return AdvancedDrawingParametricTypes.SnRIntermediateStile
        End Get
    End Property

    ''' <summary>
    ''' Subunit we belong to
    ''' </summary>
    Public Overrides ReadOnly Property SubUnitType() As WeltaRia.SubUnitTypes
        Get
            Return ParadigmPlus.SubUnitTypes.SnRIntermediateStile
        End Get
    End Property

    ''' <summary>
    ''' Dispose of this ADP
    ''' </summary>
    Public Overrides Sub Dispose()
        MyBase.Dispose()
        ' The configuration panel is only released here, not disposed, so disposing a stile
        ' leaves the panel it belonged to intact.
        oParentConfigurationPanel = Nothing
    End Sub
#End Region

#Region "Contructor"
    ''' <summary>
    ''' default constructor
    ''' </summary>
    Public Sub New()
        DrawingSettings.LayerName = "Intermediate Stile"
        DrawingSettings.LayerDrawOrder = 110
        DrawingSettings.SelectionOrder = 110

        ' The stile starts with the rail shape list and a horizontal orientation.
        ' RecalculateShapeFromComponents then turns the resulting rectangle shapes into
        ' StandardVerticalRect.
        ShapeLookupList = TwoDimensionalShapeMetadataLists.RailList

        GeneralOrientation = PKLibrary.GeneralOrientations.Horizontal
    End Sub
#End Region

#Region "Drawing Support"
    ''' <summary>
    ''' The master drawing function
    ''' </summary>
    ''' <param name="RecalculationSource"></param>
    ''' <param name="LastRecalculationSource"></param>
    ''' <param name="RecalculationDirection"></param>
    Public Overrides Sub Recalculate(ByVal RecalculationSource As PKLibrary.AAdvacnedDrawingParametric, ByVal LastRecalculationSource As PKLibrary.AAdvacnedDrawingParametric, ByVal RecalculationDirection As PKLibrary.RecalculationDirections)
        MyBase.Recalculate(RecalculationSource, LastRecalculationSource, RecalculationDirection)

        ''make recalculation happen if we are not coming from the parent
        If RecalculationDirection <> PKLibrary.RecalculationDirections.FromParent Then
            If Not IsNothing(ParentParametric) Then
                ParentParametric.Recalculate()
            End If
        End If

        ' This is raised only after the parent has recalculated, so listeners see the parent's
        ' updated layout as well.
        OnRecalculated(RecalculationSource, LastRecalculationSource, RecalculationDirection)
    End Sub

    ''' <summary>
    ''' Get just the layers for reports
    ''' </summary>
    ''' <param name="XLocation"></param>
    ''' <param name="YLocation"></param>
    ''' <param name="DrawReporting"></param>
    ''' <param name="ReportingSettings"></param>
    ''' <returns></returns>
    Public Overrides Function DrawComponentBreakout(ByRef XLocation As Double, ByRef YLocation As Double, ByVal DrawReporting As Boolean, ByVal ReportingSettings As StandardDimensionReportingLocations) As System.Collections.ArrayList
        Dim oToReturn As New ArrayList
        ' The breakout draws a copy, so translating it never moves this stile.
        Dim oTempStile As New SnRIntermediateStileParametric
        oTempStile.CopyFromExisting(Me)
        ' This maps the copy's start point onto (XLocation, YLocation). For example, a start
        ' of (10, 4) with a location of (0, 0) shifts every point by (-10, -4).
        oTempStile.Translate(New Parametrics.PointD(oTempStile.StartX, oTempStile.StartY), New Parametrics.PointD(XLocation, YLocation))
        oToReturn.AddRange(oTempStile.DrawMeLayers(Nothing))

        If DrawReporting Then
            oToReturn.AddRange(oTempStile.DrawDimensionReports(ReportingSettings))
        End If

        Return oToReturn
    End Function


    ''' <summary>
    ''' All stile and rail parametrics flip the components to get shape
    ''' </summary>
    Protected Overrides Function RecalculateShapeFromComponents() As ExtendedShapes
        ' Any rectangle shape from the base becomes StandardVerticalRect. Every other result,
        ' including one that is already vertical, becomes NotSpecified.
        Dim eTemp = MyBase.RecalculateShapeFromComponents()
        Select Case eTemp
            Case ExtendedShapes.Rectangle, ExtendedShapes.StandardRect, ExtendedShapes.StandardHorizontalRect
                eTemp = ExtendedShapes.StandardVerticalRect
            Case Else
                eTemp = ExtendedShapes.NotSpecified
        End Select

        Return eTemp
    End Function
#End Region

#Region "CopyFromExisting/Clone"
    ''' <summary>
    ''' Copy Settings from existing object
    ''' </summary>
    ''' <param name="SourceObject">Object to copy properties from</param>
    Public Overloads Sub CopyFromExisting(ByVal SourceObject As SnRIntermediateStileParametric)
        'Copy base properties
        MyBase.CopyFromExisting(SourceObject)

        'Set properties
        Me.oParentConfigurationPanel = SourceObject.oParentConfigurationPanel
    End Sub

    ''' <summary>
    ''' Create a new copy of the parametric
    ''' </summary>
    ''' <returns></returns>
    Public Shadows Function Clone() As SnRIntermediateStileParametric
        Dim oToReturn As New SnRIntermediateStileParametric
        ' CopyFromExisting shares the source's configuration panel reference, so the clone
        ' belongs to the same panel as this stile.
        oToReturn.CopyFromExisting(Me)
        Return oToReturn
    End Function
#End Region


End Class
