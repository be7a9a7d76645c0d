' The advanced drawing engine's interfaces, which no given file holds: each is written from the members
' its implementing classes (in WeltaRia.PKLibrary) declare with Implements.
Imports System.Drawing.Drawing2D
Imports ZALDETIA.Controls.RenderControl.Primes

''' <summary>A drawn component of an advanced drawing parametric: a line, an arc, a text or a region.</summary>
Public Interface IComponent
    Property ID() As String
    Property KeepColorWhenSelected() As Object
    ReadOnly Property Length() As Double
    ReadOnly Property MidPoint() As PointD
    Property StartPoint() As PointD
    Property EndPoint() As PointD
    ReadOnly Property ComponentType() As ComponentTypes
    Property ComponentLocation() As ComponentLocations
    Sub Rotate(ByVal PivotPoint As PointD, ByVal Radians As Double)
    Sub Translate(ByVal ReferencePoint As PointD, ByVal DestinationPoint As PointD)
    Sub FlipVertically(ByVal ReferencePoint As PointD)
    Sub FlipHorizontally(ByVal ReferencePoint As PointD)
    Function GenerateGeneralPrimeList() As ADrawItems()
    Function GenerateSegment() As WeltaRia.ISegment
    Function GetAllPoints() As List(Of PointD)
    Function GetFacing() As FacingTypes
    Function GetIntersectionPoints(ByVal CompairComponent As IComponent) As List(Of PointD)
    Function GetIntersectionPoints(ByVal CompairComponents() As IComponent) As List(Of PointD)
    Function GetPerpendicularNormalComponent(ByVal Magnitude As Double, ByVal Offset As Double) As LineComponent
    Function GetTransformedComponent(ByVal ConversionMatrix As Matrix) As IComponent
    Function GetTransformedComponent(ByVal ConversionMatrix As Matrix, ByVal FlipMatrix As Boolean) As IComponent
    Function GetXAMLPathString() As String
    Function GetDXFPathString(ByVal LayerName As String) As String
    Function IsPointOnLine(ByVal SourcePoint As PointD) As Boolean
    Function Copy(ByVal SourceComponent As IComponent) As Boolean
    Function UpdateStartPoint(ByVal NewPoint As PointD) As Boolean
    Function UpdateEndPoint(ByVal NewPoint As PointD) As Boolean
    Function GetSerialization(ByVal ForStandard As Boolean, ByVal ForHashCode As Boolean) As String
End Interface

''' <summary>An advanced drawing parametric (ADP): a shape made of components, bound to a window, window set or mull.</summary>
Public Interface IAdvancedDrawingParametric
    Property StartX() As Double
    Property StartY() As Double
    Property Width() As Double
    Property Height() As Double
    Property HeadLength() As Double
    Property ShortSide() As Double
    Property Radius() As Double
    Property Facing() As FacingTypes
    Property Shape() As ExtendedShapes
    Property Components() As List(Of IComponent)
    Property AssignedWindowset() As AWindowset
    Function GenerateComponentsFromShape(ByVal SourceShape As ExtendedShapes) As Boolean
    Function GetMeasurementInfo(ByVal SourceMeasurementType As ExtendedMeasurementTypes) As IMeasurementInfo
    Function SetMeasurementInfo(ByVal SourceMeasurementType As ExtendedMeasurementTypes, ByVal SourceInfo As IMeasurementInfo) As Boolean
    Function IsMeasurementInfoAvailable(ByVal SourceMeasurementType As ExtendedMeasurementTypes) As Boolean
    Function GetScaledComponents(ByVal WidthScaleFactor As Double, ByVal HeightScaleFactor As Double) As IComponent()
    Function IsPointInside(ByVal SourcePoint As PointD) As Boolean
    Function IsValidToRecalculate() As Boolean
    Sub RecalcuatePropertiesFromComponents()
    Sub Recalculate(ByVal RecalculationSource As AAdvacnedDrawingParametric, ByVal LastRecalculationSource As AAdvacnedDrawingParametric, ByVal RecalculationDirection As RecalculationDirections)
    Sub RegisterReferences(ByVal Settings As ADPRegisterReferencesSettings)
    Sub SyncFromAssigned()
    Sub SyncToAssigned()
    Sub Translate(ByVal ReferencePoint As PointD, ByVal DestinationPoint As PointD)
End Interface

''' <summary>An elastic (ELM) parametric: a piece that stretches between the items at its start and end.</summary>
Public Interface IELMParametric
    Property ElasticityMultiplyer() As Object
    ReadOnly Property ELMType() As ELMParametricTypes
    Property StartingItems() As List(Of AELMParametric)
    Property EndingItems() As List(Of AELMParametric)
    Function GetBaseStartingItems() As List(Of AELMParametric)
    Function GetBaseEndingItems() As List(Of AELMParametric)
    Property Length() As Double
    Property Thickness() As Double
    Property RotationAngle() As Double
    Property LengthReferenceLine() As LineComponent
    Property ThicknessReferenceLine() As LineComponent
    Property VirtualLengthReferenceLine() As LineComponent
    Sub Rotate(ByVal PivotPoint As PointD, ByVal Radians As Double)
    Sub Translate(ByVal ReferencePoint As PointD, ByVal DestinationPoint As PointD)
End Interface

''' <summary>A dimension line drawn along a target component.</summary>
Public Interface IDimensionComponent
    Property DimensionColor() As Color
    Property FontFamily() As String
    Property FontSize() As Single
    Property FontStyle() As Integer
    Property Offset() As Double
    Property ReportType() As DimensionReportingTypes
    Property TargetComponent() As IComponent
    Property Text() As String
    Property TextOrientation() As DimensionTextOrientations
End Interface

''' <summary>How one measurement (width, height...) of an ADP is sized.</summary>
Public Interface IMeasurementInfo
    ReadOnly Property SizingMethod() As MeasurementSizingMethods
    Property SizingMethodSetByUser() As Boolean
    Function GetSerialization(ByVal ForStandard As Boolean, ByVal ForHashCode As Boolean) As String
End Interface

''' <summary>A drawing detail an ADP draws on top of its components.</summary>
Public Interface IADPDrawingDetail
    Property DrawingSettings() As ADPDrawingSettings
    Function DrawMe(ByVal TargetADP As AAdvacnedDrawingParametric) As ArrayList
    Function GenerateComponents(ByVal TargetADP As AAdvacnedDrawingParametric) As IComponent()
    Function GetSerialization(ByVal ForStandard As Boolean, ByVal ForHashCode As Boolean) As String
    Sub RegisterReferences(ByVal Settings As ADPRegisterReferencesSettings)
End Interface

''' <summary>An adorner (operation arrows and the like) an ADP carries.</summary>
Public Interface IADPAdorner
End Interface

''' <summary>A calculation specification of a stile and rail or configuration item.</summary>
Public Interface ICalculationSpecification
End Interface

''' <summary>An element loaded from, and described by, an EDXML file.</summary>
Public Interface IEDXMLElement
    Delegate Sub EDXMLCustomPropertyChangedEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    Property EDXMLCustomProperties() As List(Of EDXMLCustomProperty)
    Property LoadedFromEDXML() As Boolean
    Event EDXMLCustomPropertyChanged As EDXMLCustomPropertyChangedEventHandler
End Interface

''' <summary>A component of a dimensioning template, with how it is aligned.</summary>
Public Interface IDimensioningTemplateComponent
    Property AlignmentOption() As ComponentAlignmentOptions
    Property Component() As IComponent
End Interface

''' <summary>A constraint of a dimensioning template.</summary>
Public Interface ITemplateConstraint
End Interface

Public Interface ITemplateConstraintListBase(Of T As ITemplateConstraint)
    Function ToArray() As T()
End Interface

Public Interface ITemplateConstraintList
    Inherits ITemplateConstraintListBase(Of ITemplateConstraint)
End Interface

''' <summary>A measurement of a dimensioning template.</summary>
Public Interface ITemplateMeasurement
End Interface

Public Interface ITemplateMeasurementListBase(Of T As ITemplateMeasurement)
    Function ToArray() As T()
End Interface

Public Interface ITemplateMeasurementList
    Inherits ITemplateMeasurementListBase(Of ITemplateMeasurement)
End Interface

''' <summary>A list of template measurements (the counterpart of ATemplateConstraintListBase).</summary>
Public MustInherit Class ATemplateMeasurementListBase(Of T As ITemplateMeasurement)
    Inherits List(Of T)
    Implements ITemplateMeasurementListBase(Of T)

    Public Overloads Function ToArray() As T() Implements ITemplateMeasurementListBase(Of T).ToArray
        Return MyBase.ToArray
    End Function
End Class

''' <summary>An object that copies its state from another of its kind.</summary>
Public Interface ICopyable
    Sub Copy(ByVal SourceObject As Object)
End Interface

Namespace Global.MiCAD.EDML.Interchange

    ''' <summary>An EDML model element: its named properties, components and connection points.</summary>
    Public Interface IEDMLElement
        Property ConnectionPoints() As Dictionary(Of String, WeltaRia.PKLibrary.PointD)
        Property BaseConnectionPoints() As Dictionary(Of String, WeltaRia.PKLibrary.PointD)
        Function GetAllEDMLPropertyNames() As String()
        Function GetPropertyValue(ByVal PropertyName As String) As String
        Function SetPropertyValue(ByVal PropertyName As String, ByVal PropertyValue As Object) As Boolean
        Function GetPropertyValueType(ByVal PropertyName As String) As Type
        Function GetAllComponents(ByVal SourceMatrix As System.Drawing.Drawing2D.Matrix) As List(Of WeltaRia.PKLibrary.IComponent)
        Function GetAllAnchorPoints(ByVal SourceMatrix As System.Drawing.Drawing2D.Matrix) As List(Of KeyValuePair(Of String, WeltaRia.PKLibrary.PointD))
        Function GetAllConnectionPoints(ByVal SourceMatrix As System.Drawing.Drawing2D.Matrix) As List(Of KeyValuePair(Of String, WeltaRia.PKLibrary.PointD))
        Function GetChildModels() As List(Of IEDMLElement)
    End Interface

End Namespace
