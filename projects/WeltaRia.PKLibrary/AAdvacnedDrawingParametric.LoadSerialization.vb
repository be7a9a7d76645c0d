' Rebuilds a drawing parametric from an XML "ADP" element, and copies and clones existing
' instances. GetADPFromSerialization reads the element's Type attribute, or its AssemblyName and
' ClassName attributes, to pick the class to create. It then calls LoadSerialization on the new
' object. That method walks the child elements by name, parses simple Value attributes, rebuilds
' nested collections and passes unknown names to LoadCustomSerialization. Clone asks
' GetClonedInstance for a fresh object and fills it through CopyFromExisting, which first runs
' SimpleCopyFromExisting for geometry and components and then copies settings, adorners, the
' property maps and the parent link.
Imports System.ComponentModel
Imports ZALDETIA.Components.Tools
Imports ZALDETIA.ComponentExchange.ClassLibrary.Classes
Imports ZALDETIA.ComponentExchange.PartsList
Imports ZALDETIA.ComponentExchange.SegmentComponents
Imports ZALDETIA.Components.EventArgs
Imports ZALDETIA.Components.Tools.Property_Grid
Imports ZALDETIA.Containers
Imports ZALDETIA.ExceptionsManager
Imports ZALDETIA.Services
Imports ZALDETIA.Views
Imports ZALDETIA.Widgets
Imports System.Xml

Partial Public MustInherit Class AAdvacnedDrawingParametric
    Inherits ASerializableADP
    Implements IAdvancedDrawingParametric
    Implements INotifyPropertyChanged

#Region " ISerializable "
    ''' <summary>
    ''' Returns the text that LoadCustomSerialization calls give back, joined together; the base
    ''' class adds only "". A node not named "ADP" is ignored and "" is returned. Properties are set
    ''' in the order their elements appear.
    ''' </summary>
    Public Overrides Function LoadSerialization(ADPNode As System.Xml.XmlNode, CheckPKUpdate As Boolean) As String
        Dim ReturnString As String = ""

        If ADPNode.Name = "ADP" Then
            'check to see if this ADP is of this type. Cannot perform this
            'check in this routine because it may contain other ADPs

            'parse data for this class type
            For Each PropertyNode As Xml.XmlNode In ADPNode.ChildNodes
                ' Reset for each child, so a node without a Value attribute leaves this empty. The
                ' Length > 0 guards below then skip it, and the property keeps its current value.
                Dim FoundStandardValue As String = ""
                Dim PropertyObjectToSet As Object = Nothing

                'assign a return value in case readSpecificNode is not used
                If Not IsNothing(PropertyNode.Attributes("Value")) Then 'assign value from simple data type 
                    FoundStandardValue = PropertyNode.Attributes("Value").Value
                End If

                Select Case PropertyNode.Name
                    Case "ID"
                        ' New Guid throws a FormatException on malformed text, and nothing here
                        ' catches it, so the exception leaves LoadSerialization.
                        If FoundStandardValue.Length > 0 Then ID = New Guid(FoundStandardValue)
                    Case "AssignedWindowID"
                        ' The assigned item IDs go straight into backing fields. Only the IDs are
                        ' restored; no window, window set or mullion object is looked up in this
                        ' method.
                        If FoundStandardValue.Length > 0 Then oAssignedWindowID = New Guid(FoundStandardValue)
                    Case "AssignedWindowsetID"
                        If FoundStandardValue.Length > 0 Then oAssignedWindowsetID = New Guid(FoundStandardValue)
                    Case "AssignedMullID"
                        If FoundStandardValue.Length > 0 Then oAssignedMullID = New Guid(FoundStandardValue)
                    Case "StartX"
                        ' Invariant culture fixes "." as the decimal separator whatever the
                        ' machine locale, so "36.5" always reads as 36.5 and never as 365.
                        If FoundStandardValue.Length > 0 Then StartX = Double.Parse(FoundStandardValue, System.Globalization.CultureInfo.InvariantCulture)
                    Case "StartY"
                        If FoundStandardValue.Length > 0 Then StartY = Double.Parse(FoundStandardValue, System.Globalization.CultureInfo.InvariantCulture)
                    Case "Width"
                        If FoundStandardValue.Length > 0 Then Width = Double.Parse(FoundStandardValue, System.Globalization.CultureInfo.InvariantCulture)
                    Case "Height"
                        If FoundStandardValue.Length > 0 Then Height = Double.Parse(FoundStandardValue, System.Globalization.CultureInfo.InvariantCulture)
                    Case "HeadLength"
                        If FoundStandardValue.Length > 0 Then HeadLength = Double.Parse(FoundStandardValue, System.Globalization.CultureInfo.InvariantCulture)
                    Case "ShortSide"
                        If FoundStandardValue.Length > 0 Then ShortSide = Double.Parse(FoundStandardValue, System.Globalization.CultureInfo.InvariantCulture)
                    Case "Radius"
                        If FoundStandardValue.Length > 0 Then Radius = Double.Parse(FoundStandardValue, System.Globalization.CultureInfo.InvariantCulture)
                    Case "MinorRadius"
                        If FoundStandardValue.Length > 0 Then MinorRadius = Double.Parse(FoundStandardValue, System.Globalization.CultureInfo.InvariantCulture)
                    Case "MajorRadius"
                        If FoundStandardValue.Length > 0 Then MajorRadius = Double.Parse(FoundStandardValue, System.Globalization.CultureInfo.InvariantCulture)
                    Case "Shape"
                        ' Enumerations are stored as their integer value, not their name. The
                        ' integer is cast without checking that it matches a defined member.
                        If FoundStandardValue.Length > 0 Then Shape = CType(CInt(FoundStandardValue), ExtendedShapes)
                    Case "Facing"
                        If FoundStandardValue.Length > 0 Then Facing = CType(CInt(FoundStandardValue), FacingTypes)
                    Case "HorizontalDistance"
                        If FoundStandardValue.Length > 0 Then HorizontalDistance = Double.Parse(FoundStandardValue, System.Globalization.CultureInfo.InvariantCulture)
                    Case "VerticalFaceDimension"
                        If FoundStandardValue.Length > 0 Then VerticalFaceDimension = Double.Parse(FoundStandardValue, System.Globalization.CultureInfo.InvariantCulture)
                    Case "HorizontalFaceDimension"
                        If FoundStandardValue.Length > 0 Then HorizontalFaceDimension = Double.Parse(FoundStandardValue, System.Globalization.CultureInfo.InvariantCulture)
                    Case "InsideFaceDimension"
                        If FoundStandardValue.Length > 0 Then InsideFaceDimension = Double.Parse(FoundStandardValue, System.Globalization.CultureInfo.InvariantCulture)
                    Case "GeneralOrientation"
                        If FoundStandardValue.Length > 0 Then GeneralOrientation = CType(CInt(FoundStandardValue), GeneralOrientations)
                    Case "AutoCalculateShape"
                        ' CBool accepts "True" or "False" text and numeric text, where any nonzero
                        ' number counts as True; other text throws an InvalidCastException.
                        If FoundStandardValue.Length > 0 Then AutoCalculateShape = CBool(FoundStandardValue)
                    Case "HoldSize"
                        If FoundStandardValue.Length > 0 Then HoldSize = CBool(FoundStandardValue)
                    Case "HoldLocation"
                        If FoundStandardValue.Length > 0 Then HoldLocation = CBool(FoundStandardValue)
                    Case "DrawParametric"
                        If FoundStandardValue.Length > 0 Then DrawParametric = CBool(FoundStandardValue)
                    Case "FillStyle"
                        If FoundStandardValue.Length > 0 Then FillStyle = CType(CInt(FoundStandardValue), ZALDETIA.Controls.RenderControl.Primes.PrimeFill)
                    Case "CloseShape"
                        If FoundStandardValue.Length > 0 Then CloseShape = CBool(FoundStandardValue)
                    Case "AutoGenerateComponents"
                        ' The element name and the property name are spelled differently, so
                        ' renaming either one breaks this match.
                        If FoundStandardValue.Length > 0 Then AutoGenerateComponenets = CBool(FoundStandardValue)
                    Case "AssignedOffsetSettings"
                        ' A new OffsetSettings replaces the existing one before it loads from the
                        ' element's first child. DrawingSettings and SubUnitCreationAttributes
                        ' below instead load into the instances already held.
                        Me.AssignedOffsetSettings = New OffsetSettings
                        AssignedOffsetSettings.LoadSerialization(PropertyNode.FirstChild, CheckPKUpdate)
                    Case "AddReportingLayers"
                        If FoundStandardValue.Length > 0 Then AddReportingLayers = CBool(FoundStandardValue)
                    Case "SyncingEnabled"
                        If FoundStandardValue.Length > 0 Then SyncingEnabled = CBool(FoundStandardValue)
                    Case "RecalculationMethod"
                        ' Unlike the integer-coded enumerations, the recalculation method is
                        ' stored by name. Enum.Parse here is case-sensitive and also accepts
                        ' numeric text.
                        If FoundStandardValue.Length > 0 Then RecalculationMethod = CType([Enum].Parse(GetType(RecalculationMethods), FoundStandardValue), RecalculationMethods)
                    Case "ShapeLookupList"
                        If FoundStandardValue.Length > 0 Then ShapeLookupList = CInt(FoundStandardValue)
                    ' Both objects must already exist before LoadSerialization runs, because their
                    ' own LoadSerialization is called on them directly.
                    Case "DrawingSettings" : oDrawingSettings.LoadSerialization(PropertyNode.FirstChild, CheckPKUpdate)
                    Case "SubUnitCreationAttributes" : SubUnitCreationAttributes.LoadSerialization(PropertyNode.FirstChild, CheckPKUpdate)
                    Case "DrawChildrenParametrics"
                        If FoundStandardValue.Length > 0 Then DrawChildrenParametrics = CBool(FoundStandardValue)
                    Case "Adorners"
                        ' The list is cleared first, so a reload replaces the adorners rather than
                        ' merging with them. Each Adorner element's Key attribute becomes the
                        ' entry's key.
                        Me.oAdorners.Clear()
                        For Each Adornernode As XmlNode In PropertyNode.ChildNodes
                            If Adornernode.Name = "Adorner" Then
                                Dim NewAdorner As AADPAdorner = Nothing
                                ' Adorners go through the same factory, so any built-in or
                                ' reflected type can appear. Me is passed as the constructor
                                ' option, but it reaches only a class created through reflection.
                                ' A Nothing result is skipped.
                                NewAdorner = GetADPFromSerialization(Adornernode.FirstChild, CheckPKUpdate, Me)
                                If Not NewAdorner Is Nothing Then Me.oAdorners.Add(Adornernode.Attributes("Key").Value, NewAdorner)
                            End If
                        Next
                    Case "DrawingDetails"
                        Me.DrawingDetails.Clear()
                        For Each DDNode As XmlNode In PropertyNode.ChildNodes
                            If DDNode.Name = "DrawingDetail" Then
                                Dim NewDD As AADPDrawingDetail = Nothing
                                ' Each detail is built by its own factory from the first child of
                                ' its DrawingDetail element.
                                NewDD = AADPDrawingDetail.GetFromSerialization(DDNode.FirstChild, CheckPKUpdate)
                                If Not NewDD Is Nothing Then Me.DrawingDetails.Add(DDNode.Attributes("Key").Value, NewDD)
                            End If
                        Next
                    Case "MeasurementsInfos"
                        Me.MeasurementsInfo.Clear()
                        For Each MINode As XmlNode In PropertyNode.ChildNodes
                            If MINode.Name = "MeasurementsInfo" Then
                                Dim NewMI As IMeasurementInfo = Nothing
                                NewMI = AMeasurementInfo.GetFromSerialization(MINode.FirstChild, CheckPKUpdate)
                                ' The MeasurementType attribute is read as an integer and cast to
                                ' ExtendedMeasurementTypes to form the dictionary key.
                                If Not NewMI Is Nothing Then Me.MeasurementsInfo.Add(CType(CInt(MINode.Attributes("MeasurementType").Value), ExtendedMeasurementTypes), NewMI)
                            End If
                        Next
                    Case "Components"
                        oComponents.Clear()
                        For Each ComponentNode As XmlNode In PropertyNode.ChildNodes
                            ' Only LineComponent and RadiusComponent elements are read; any other
                            ' element name inside Components is skipped.
                            Select Case ComponentNode.Name
                                Case "LineComponent"
                                    Dim NewLC As New LineComponent
                                    NewLC.LoadSerialization(ComponentNode, CheckPKUpdate)
                                    Me.oComponents.Add(NewLC)
                                Case "RadiusComponent"
                                    Dim NewRC As New RadiusComponent
                                    NewRC.LoadSerialization(ComponentNode, CheckPKUpdate)
                                    Me.oComponents.Add(NewRC)
                            End Select
                        Next
                    Case Else
                        ' Unknown element names go to the overridable hook along with the Value
                        ' already read, so a subclass can load extra properties without overriding
                        ' this method. Any text it returns is added to the result.
                        ReturnString &= LoadCustomSerialization(PropertyNode, FoundStandardValue, CheckPKUpdate)
                End Select
            Next
        End If

        Return ReturnString
    End Function
    Public Overridable Function LoadCustomSerialization(SourceNode As XmlNode, FoundStandardValue As String, CheckPKUpdate As Boolean) As String
        ' The base hook ignores the node and contributes nothing to the result.
        Return "" 'no custom property needs to be harvested for this ADP
    End Function
    ''' <summary>
    ''' A missing Type attribute leaves the type as NotSpecified, which falls to the reflection
    ''' branch. Anything other than an "ADP" node returns Nothing.
    ''' </summary>
    Public Overloads Shared Function GetADPFromSerialization(ADPNode As System.Xml.XmlNode, CheckPKUpdate As Boolean, ParamArray ConstructorOptions() As Object) As AAdvacnedDrawingParametric
        If ADPNode.Name = "ADP" Then
            Dim intADPType As AdvancedDrawingParametricTypes = AdvancedDrawingParametricTypes.NotSpecified
            Dim returnADP As AAdvacnedDrawingParametric = Nothing

            'get the ADP Type to determine class to create
            If Not IsNothing(ADPNode.Attributes("Type")) Then
                ' Integer.Parse throws if the Type attribute is not numeric text.
                intADPType = CType(Integer.Parse(ADPNode.Attributes("Type").Value), AdvancedDrawingParametricTypes)
            End If

            'determine the class name to invoke
            Select Case intADPType
                ' Known types are created with their parameterless constructors, so
                ' ConstructorOptions are not used for them.
                Case AdvancedDrawingParametricTypes.GeneralShape : returnADP = New GeneralShapeParametric
                Case AdvancedDrawingParametricTypes.SnRDoorSystem : returnADP = New StileAndRailDoorSystem()
                Case AdvancedDrawingParametricTypes.SnRDoor : returnADP = New StileAndRailDoor()
                Case AdvancedDrawingParametricTypes.SnRSlab : returnADP = New StileAndRailSlab()
                Case AdvancedDrawingParametricTypes.SnRRail : returnADP = New StileAndRailRail()
                Case AdvancedDrawingParametricTypes.SnRStile : returnADP = New StileAndRailStile()
                Case AdvancedDrawingParametricTypes.SnRContinuousIntermediateRail : returnADP = New SnRContinuousIntermediateRailParametric()
                Case AdvancedDrawingParametricTypes.SnRConfigurationPanel : returnADP = New SnRConfigurationPanelParametric()
                Case AdvancedDrawingParametricTypes.SnRGlassPanel : returnADP = New SnRGlassPanelParametric()
                Case AdvancedDrawingParametricTypes.SnRWoodPanel : returnADP = New SnRWoodPanelParametric()
                Case AdvancedDrawingParametricTypes.SnRSpecialPanel : returnADP = New SnRSpecialPanelParametric()
                Case AdvancedDrawingParametricTypes.SnRIntermediateRail : returnADP = New SnRIntermediateRailParametric()
                Case AdvancedDrawingParametricTypes.SnRIntermediateStile : returnADP = New SnRIntermediateStileParametric()
                Case Else
                    ' Both AssemblyName and ClassName must be present. GetType is called with
                    ' throwOnError False and a case-sensitive full name, so an unknown class
                    ' yields Nothing. Assembly.Load throws when the assembly cannot be found, and
                    ' that exception leaves this method.
                    If (ADPNode.Attributes("AssemblyName") IsNot Nothing) And (ADPNode.Attributes("ClassName") IsNot Nothing) Then
                        Dim LoadedAssembly = System.Reflection.Assembly.Load(ADPNode.Attributes("AssemblyName").Value)
                        If Not LoadedAssembly Is Nothing Then
                            Dim ADPClassType As Type = LoadedAssembly.GetType(ADPNode.Attributes("ClassName").Value, False, False)
                            ' Only classes derived from AAdvacnedDrawingParametric are created.
                            ' The class needs a constructor that accepts the given
                            ' ConstructorOptions.
                            If ADPClassType IsNot Nothing AndAlso GetType(AAdvacnedDrawingParametric).IsAssignableFrom(ADPClassType) Then
                                returnADP = Activator.CreateInstance(ADPClassType, Reflection.BindingFlags.CreateInstance, Nothing, ConstructorOptions, Nothing, Nothing)
                            End If
                        End If
                    End If
            End Select

            ' An unrecognised type, a failed reflection lookup or an unsuitable class returns
            ' Nothing without loading anything.
            If Not IsNothing(returnADP) Then
                ' The overridable LoadSerialization runs on the new instance, so a subclass
                ' override reads the same node.
                returnADP.LoadSerialization(ADPNode, CheckPKUpdate)

                'return the object
                Return returnADP
            Else : Return Nothing
            End If
        Else : Return Nothing
        End If
    End Function
#End Region

    ''' <summary>
    ''' Only the drawing details are passed the settings here.
    ''' </summary>
    Public Overridable Sub RegisterReferences(ByVal Settings As ADPRegisterReferencesSettings) Implements IAdvancedDrawingParametric.RegisterReferences
        'each class should create relationships to mimic a database 
        'relationship based on item need.  The Key of each dictionary 
        'should be the ID exported by the class instance as a GUID. 
        'Thus, when the same instance is encountered again, the routine 
        'should look up the Key in instance in a WriteToDatabase 
        'operation rather then creating a new object from the database.

        For Each adbdrw In DrawingDetails.Values
            adbdrw.RegisterReferences(Settings)
        Next

    End Sub

    Public Overridable Sub CopyFromExisting(SourceObject As AAdvacnedDrawingParametric)
        ' Geometry and components are copied first; the settings and maps below follow.
        SimpleCopyFromExisting(SourceObject)

        ' The ID is copied too, so the copy carries the same identity as the source.
        ID = SourceObject.ID
        FaceLocationReferencePoint = SourceObject.FaceLocationReferencePoint
        AutoCalculateShape = SourceObject.AutoCalculateShape
        HoldSize = SourceObject.HoldSize
        HoldLocation = SourceObject.HoldLocation
        DrawParametric = SourceObject.DrawParametric
        AutoGenerateComponenets = SourceObject.AutoGenerateComponenets
        CloseShape = SourceObject.CloseShape
        FillStyle = SourceObject.FillStyle
        AssignedOffsetSettings = SourceObject.AssignedOffsetSettings
        DimensionReportingSettings = SourceObject.DimensionReportingSettings
        ShapeLookupList = SourceObject.ShapeLookupList
        DrawChildrenParametrics = SourceObject.DrawChildrenParametrics
        GeneralOrientation = SourceObject.GeneralOrientation

        DrawOrder = SourceObject.DrawOrder

        ' Drawing settings are copied into the existing DrawingSettings object rather than
        ' replacing it.
        Me.DrawingSettings.CopyFromExisting(SourceObject.DrawingSettings)

        ' Cleared first, then each source adorner is added under its same key through its own
        ' Clone.
        Me.Adorners.Clear()
        For Each kvp In SourceObject.Adorners
            Me.Adorners.Add(kvp.Key, kvp.Value.Clone)
        Next

        ' Copied only when the source has specifications. This instance's
        ' CalculationSpecifications must already exist to receive them.
        If Not IsNothing(SourceObject.CalculationSpecifications) Then
            Me.CalculationSpecifications.CopyFromExisting(SourceObject.CalculationSpecifications)
        End If

        ' DefaultPropertyRequestedEvent is the hidden delegate behind the event. The source's
        ' handlers are taken over only when this instance has none, so existing subscribers are
        ' kept.
        If DefaultPropertyRequestedEvent Is Nothing Then
            DefaultPropertyRequestedEvent = SourceObject.DefaultPropertyRequestedEvent
        End If

        Me.SyncingEnabled = SourceObject.SyncingEnabled
        Me.RecalculationMethod = SourceObject.RecalculationMethod

        ' The three property maps are cleared and refilled entry by entry, so this instance keeps
        ' its own map objects while holding the same keys and values.
        Me.PropertyToDimension.Clear()
        For Each kvp In SourceObject.PropertyToDimension
            Me.PropertyToDimension.Add(kvp.Key, kvp.Value)
        Next

        Me.PropertyToQuestion.Clear()
        For Each kvp In SourceObject.PropertyToQuestion
            Me.PropertyToQuestion.Add(kvp.Key, kvp.Value)
        Next

        Me.PropertyToOther.Clear()
        For Each kvp In SourceObject.PropertyToOther
            Me.PropertyToOther.Add(kvp.Key, kvp.Value)
        Next

        ' The parent link is set last. The copy points at the same parent but is not added to it
        ' here.
        Me.ParentADP = SourceObject.ParentADP


    End Sub

    ''' <summary>
    ''' Copies position, size, radii, face dimensions and shape, then rebuilds the component list
    ''' from the source.
    ''' </summary>
    Public Sub SimpleCopyFromExisting(SourceObject As AAdvacnedDrawingParametric)
        StartX = SourceObject.StartX
        StartY = SourceObject.StartY
        Facing = SourceObject.Facing
        Width = SourceObject.Width
        Height = SourceObject.Height
        HeadLength = SourceObject.HeadLength
        ShortSide = SourceObject.ShortSide
        Radius = SourceObject.Radius
        MajorRadius = SourceObject.MajorRadius
        MinorRadius = SourceObject.MinorRadius
        HeadRadius = SourceObject.HeadRadius
        HeadMinorRadius = SourceObject.HeadMinorRadius
        HeadMajorRadius = SourceObject.HeadMajorRadius
        SillRadius = SourceObject.SillRadius
        SillMinorRadius = SourceObject.SillMinorRadius
        SillMajorRadius = SourceObject.SillMajorRadius

        HorizontalDistance = SourceObject.HorizontalDistance
        VerticalFaceDimension = SourceObject.VerticalFaceDimension
        HorizontalFaceDimension = SourceObject.HorizontalFaceDimension
        InsideFaceDimension = SourceObject.InsideFaceDimension

        Shape = SourceObject.Shape

        ' Each component is recreated through its type's copy constructor. Only line, radius, text
        ' and region components are copied; any other type is left out.
        Me.Components.Clear()
        For Each component In SourceObject.Components
            Select Case component.ComponentType
                Case ComponentTypes.Line : Components.Add(New LineComponent(CType(component, LineComponent)))
                Case ComponentTypes.Radius : Components.Add(New RadiusComponent(CType(component, RadiusComponent)))
                Case ComponentTypes.Text : Components.Add(New TextComponent(CType(component, TextComponent)))
                Case ComponentTypes.Region : Components.Add(New RegionComponent(CType(component, RegionComponent)))
            End Select
        Next
    End Sub

    ''' <summary>
    ''' GetClonedInstance decides the runtime type of the copy, and CopyFromExisting then fills it.
    ''' </summary>
    Public Function Clone() As AAdvacnedDrawingParametric
        Dim NewADP As AAdvacnedDrawingParametric = GetClonedInstance()
        If Not NewADP Is Nothing Then
            NewADP.CopyFromExisting(Me)
        End If

        Return NewADP
    End Function

    Protected Overridable Function GetClonedInstance() As AAdvacnedDrawingParametric
        ' The base returns a GeneralShapeParametric, so a subclass that does not override this
        ' clones as that type.
        Return New GeneralShapeParametric
    End Function

    Public Function GenerateUniformOffsetShape(Offset As Double) As GeneralShapeParametric
        ' The reference point is the centre of the bounding box. For example, StartX 10, Width 40,
        ' StartY 0 and Height 20 give (30, 10).
        Dim referencePoint As New PointD(StartX + Width / 2, StartY + Height / 2)
        Return GenerateUniformOffsetShape(Offset, referencePoint)
    End Function

End Class
