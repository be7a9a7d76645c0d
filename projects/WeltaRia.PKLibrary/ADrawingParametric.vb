' Holds option objects for several stile-and-rail and configuration calculations, drawing
' settings, sub unit creation attributes, and a base type for elements read from EDXML. The
' specification classes are bound to the AAdvacnedDrawingParametric passed to their constructors
' and report changes through the base OnPropertyChanged. Some of them create nested panel
' specifications and dispose them after the base. ADPDrawingSettings and
' ADPSubUnitCreationAttributes round-trip through XML: GetSerialization writes values as Value
' attributes on named elements, and LoadSerialization matches those elements by name.
' EDXMLCustomProperty fills its ID and default value from child elements and raises the standard
' property-changed event, which is separate from its base's custom event.
#Region " Imports "
Imports System.Xml
Imports System.Drawing
Imports TormeVex

#End Region

#Region " ADP Custom Data Objects "

#Region " Custom Data Objects "

''' <summary>
''' Adds two choices for how far continuous rails reach, on top of the stile-and-rail panel options
''' it inherits. New instances reach to the edge of the outer openings horizontally and to the
''' minimum opening bounds vertically.
''' </summary>
Public Class StileAndRailContinuousRailCalculationSpecifications
    Inherits AStileAndRailPanelCalculationSpecification

    Public Enum RailHorizontalBoundsOptions
        EdgeOfFrame
        EdgeOfOuterOpenings
    End Enum
    Public Enum RailVerticalBoundsOptions
        EdgeOfFrame
        MinimumOpeningBounds
    End Enum

    Public Sub New(ByVal NewAssignedADP As AAdvacnedDrawingParametric)
        MyBase.New(NewAssignedADP)
    End Sub
    Public Overrides Sub Dispose()
        MyBase.Dispose()
    End Sub

    Private oRailHorizontalBoundsOption As RailHorizontalBoundsOptions = RailHorizontalBoundsOptions.EdgeOfOuterOpenings
    Public Property RailHorizontalBoundsOption() As RailHorizontalBoundsOptions
        Get
            Return Me.oRailHorizontalBoundsOption
        End Get
        Set(ByVal Value As RailHorizontalBoundsOptions)
            Me.oRailHorizontalBoundsOption = Value
            Me.OnPropertyChanged("RailHorizontalBoundsOption")
        End Set
    End Property
    Private oRailVerticalBoundsOption As RailVerticalBoundsOptions = RailVerticalBoundsOptions.MinimumOpeningBounds
    Public Property RailVerticalBoundsOption() As RailVerticalBoundsOptions
        Get
            Return Me.oRailVerticalBoundsOption
        End Get
        Set(ByVal Value As RailVerticalBoundsOptions)
            Me.oRailVerticalBoundsOption = Value
            Me.OnPropertyChanged("RailVerticalBoundsOption")
        End Set
    End Property
    ''' <summary>
    ''' Runs the base copy first, then copies the two rail options only when the source is this same
    ''' type. For any other source those two values are left as they were. The fields are written
    ''' directly, so no change notification is raised for them here.
    ''' </summary>
    Public Overrides Sub CopyFromExisting(ByVal SourceObject As ACalculationSpecification)
        MyBase.CopyFromExisting(SourceObject)

        If TypeOf (SourceObject) Is StileAndRailContinuousRailCalculationSpecifications Then
            Dim oSourceSpecification As StileAndRailContinuousRailCalculationSpecifications =
            DirectCast(SourceObject, StileAndRailContinuousRailCalculationSpecifications)
            Me.oRailHorizontalBoundsOption = oSourceSpecification.oRailHorizontalBoundsOption
            Me.oRailVerticalBoundsOption = oSourceSpecification.oRailVerticalBoundsOption
        End If

    End Sub
    ''' <summary>
    ''' Shadows hides the base Clone. A call made through a reference typed as the base class still
    ''' runs the base version and does not return this type. The copy is bound to the same
    ''' AssignedADP and gets its values through CopyFromExisting.
    ''' </summary>
    Public Shadows Function Clone() As StileAndRailContinuousRailCalculationSpecifications
        Dim oNewCalculationSpecifications As New StileAndRailContinuousRailCalculationSpecifications(Me.AssignedADP)
        oNewCalculationSpecifications.CopyFromExisting(Me)
        Return oNewCalculationSpecifications
    End Function

End Class

Public Class CrossBuckConfigurationCalculationSpecifications
    Inherits ACalculationSpecification

    Public Enum CrossRailSplitOptions
        SplitTopLeftToBottomRightRail
        SplitBottomLeftToTopRightRail
    End Enum

    Public Sub New(ByVal NewAssignedADP As AAdvacnedDrawingParametric)
        MyBase.New(NewAssignedADP)
    End Sub

    Public Overrides Sub Dispose()
        MyBase.Dispose()
    End Sub

    ''' <summary>
    ''' This is a shared, writable field. The instance field below reads it when each object is
    ''' constructed, so changing it affects only objects created afterwards.
    ''' </summary>
    Public Shared DefaultCrossRailSplitOption As CrossRailSplitOptions = CrossRailSplitOptions.SplitBottomLeftToTopRightRail
    Private oCrossRailSplitOption As CrossRailSplitOptions = DefaultCrossRailSplitOption
    Public Property CrossRailSplitOption() As CrossRailSplitOptions
        Get
            Return Me.oCrossRailSplitOption
        End Get
        Set(ByVal Value As CrossRailSplitOptions)
            Me.oCrossRailSplitOption = Value
            Me.OnPropertyChanged("CrossRailSplitOption")
        End Set
    End Property

End Class

''' <summary>
''' Owns one nested glass panel specification, which it creates against the same ADP in the
''' constructor.
''' </summary>
Public Class ThreeBottomTwoTopConfigurationCalculationSpecifications
    Inherits ACalculationSpecification

    Public Sub New(ByVal NewAssignedADP As AAdvacnedDrawingParametric)
        MyBase.New(NewAssignedADP)
        Me.oInsideGlassCalculationSpecifications = New StileAndRailGlassPanelCalculationSpecifications(NewAssignedADP)
    End Sub
    ''' <summary>
    ''' The base is disposed first and the nested glass specification second. The property getter is
    ''' used here, so whatever object was last assigned is the one that gets disposed.
    ''' </summary>
    Public Overrides Sub Dispose()
        MyBase.Dispose()
        Me.InsideGlassCalculationSpecifications.Dispose()
    End Sub

    Private oInsideGlassCalculationSpecifications As StileAndRailGlassPanelCalculationSpecifications
    Public Property InsideGlassCalculationSpecifications() As StileAndRailGlassPanelCalculationSpecifications
        Get
            Return Me.oInsideGlassCalculationSpecifications
        End Get
        Set(ByVal Value As StileAndRailGlassPanelCalculationSpecifications)
            ' Only the reference is swapped. The object that was held before is not disposed here.
            Me.oInsideGlassCalculationSpecifications = Value
            Me.OnPropertyChanged("InsideGlassCalculationSpecifications")
        End Set
    End Property


End Class
''' <summary>
''' Creates and owns both a wood panel specification and an inside glass specification, each bound
''' to the same ADP as this object. Dispose releases them after the base.
''' </summary>
Public Class CircleInsetConfigurationCalculationSpecifications
    Inherits ACalculationSpecification

    Public Sub New(ByVal NewAssignedADP As AAdvacnedDrawingParametric)
        MyBase.New(NewAssignedADP)
        Me.oWoodPanelSpecifications = New StileAndRailWoodPanelCalculationSpecifications(NewAssignedADP)
        Me.oInsideGlassCalculationSpecifications = New StileAndRailGlassPanelCalculationSpecifications(NewAssignedADP)
    End Sub
    Public Overrides Sub Dispose()
        MyBase.Dispose()
        InsideGlassCalculationSpecifications.Dispose()
        WoodPanelSpecifications.Dispose()
    End Sub

    Private oWoodPanelSpecifications As StileAndRailWoodPanelCalculationSpecifications
    Public Property WoodPanelSpecifications() As StileAndRailWoodPanelCalculationSpecifications
        Get
            Return Me.oWoodPanelSpecifications
        End Get
        Set(ByVal Value As StileAndRailWoodPanelCalculationSpecifications)
            ' Unlike InsideGlassCalculationSpecifications, this setter raises no change
            ' notification.
            Me.oWoodPanelSpecifications = Value
        End Set
    End Property
    Private oInsideGlassCalculationSpecifications As StileAndRailGlassPanelCalculationSpecifications
    Public Property InsideGlassCalculationSpecifications() As StileAndRailGlassPanelCalculationSpecifications
        Get
            Return Me.oInsideGlassCalculationSpecifications
        End Get
        Set(ByVal Value As StileAndRailGlassPanelCalculationSpecifications)
            Me.oInsideGlassCalculationSpecifications = Value
            Me.OnPropertyChanged("InsideGlassCalculationSpecifications")
        End Set
    End Property


End Class

Public Class ClippedCornerConfigurationCalculationSpecifications
    Inherits ACalculationSpecification

    Public Sub New(ByVal NewAssignedADP As AAdvacnedDrawingParametric)
        MyBase.New(NewAssignedADP)
    End Sub
    Public Overrides Sub Dispose()
        MyBase.Dispose()
    End Sub

End Class
''' <summary>
''' Exposes a list that callers fill and edit in place. The property is read-only, so the list
''' reference itself can never be replaced.
''' </summary>
Public Class ADPRegisterReferencesSettings

    Private oADPs As New List(Of AAdvacnedDrawingParametric)
    Public ReadOnly Property ADPs() As List(Of AAdvacnedDrawingParametric)
        Get
            Return Me.oADPs
        End Get
    End Property

End Class

#End Region

Public Class ADPDrawingSettings

#Region " Properties "

    ''' <summary>
    ''' These are public fields rather than properties, so assigning them raises no notification.
    ''' CopyFromExisting and GetSerialization cover all nine of them.
    ''' </summary>
    Public DrawingType As ADPDrawingTypes = ADPDrawingTypes.Standard
    Public DashedStyle As Drawing2D.DashStyle = Drawing2D.DashStyle.Dash
    Public UseAssignedWindowNameForLayerName As Boolean = True
    Public LayerName As String = "Unknown"
    Public LayerDrawOrder As Integer = Integer.MaxValue
    Public SelectionOrder As Integer = Integer.MinValue
    Public PrimesColor As Color = Color.White
    Public DrawImage As Boolean = False
    Public ImagePath As String = ""

#End Region

    ''' <summary>
    ''' Copies every field one by one. Color is a structure and the strings are immutable, so the
    ''' copy shares nothing mutable with the source. A source of Nothing raises a
    ''' NullReferenceException at the first read.
    ''' </summary>
    Public Sub CopyFromExisting(ByVal SourceObject As ADPDrawingSettings)
        With Me
            .DrawingType = SourceObject.DrawingType
            .DashedStyle = SourceObject.DashedStyle
            .UseAssignedWindowNameForLayerName = SourceObject.UseAssignedWindowNameForLayerName

            .LayerName = SourceObject.LayerName
            .LayerDrawOrder = SourceObject.LayerDrawOrder
            .SelectionOrder = SourceObject.SelectionOrder
            .PrimesColor = SourceObject.PrimesColor
            .DrawImage = SourceObject.DrawImage
            .ImagePath = SourceObject.ImagePath
        End With
    End Sub
    Public Function Clone() As ADPDrawingSettings
        Dim oNewDrawingSettings As New ADPDrawingSettings
        oNewDrawingSettings.CopyFromExisting(Me)
        Return oNewDrawingSettings
    End Function
    ''' <summary>
    ''' Maps the dash style to a small index. Dash gives 1, DashDot gives 2, DashDotDot gives 3 and
    ''' Dot gives 4. Solid, Custom and any other value fall through to 0.
    ''' </summary>
    Public Function GetLineStyleIndex() As Integer
        Select Case Me.DashedStyle
            Case Drawing2D.DashStyle.Dash
                Return 1
            Case Drawing2D.DashStyle.DashDot
                Return 2
            Case Drawing2D.DashStyle.DashDotDot
                Return 3
            Case Drawing2D.DashStyle.Dot
                Return 4
            Case Else
                Return 0
        End Select
    End Function

#Region " IHasXMLSerialization Methods "

    ''' <summary>
    ''' Writes a root element with one child per field, each holding its value in a Value attribute.
    ''' Enums are written as their integer values and booleans as True or False, which is the form
    ''' LoadSerialization parses back.
    ''' </summary>
    Public Function GetSerialization(ByVal ForStandard As Boolean, ByVal ForHashCode As Boolean) As String

        Dim s As New System.Text.StringBuilder
        Dim xml As XmlWriter = XmlWriter.Create(s, XmlSettingHelper.GetSettings)

        With xml
            .WriteStartElement("ADPDrawingSettings")

            .WriteStartElement("DrawingType")
            .WriteAttributeString("Value", CInt(Me.DrawingType).ToString)
            .WriteEndElement()

            .WriteStartElement("DashedStyle")
            .WriteAttributeString("Value", CInt(Me.DashedStyle).ToString)
            .WriteEndElement()

            .WriteStartElement("UseAssignedWindowNameForLayerName")
            .WriteAttributeString("Value", Me.UseAssignedWindowNameForLayerName.ToString)
            .WriteEndElement()

            .WriteStartElement("LayerName")
            .WriteAttributeString("Value", Me.LayerName)
            .WriteEndElement()

            .WriteStartElement("LayerDrawOrder")
            .WriteAttributeString("Value", Me.LayerDrawOrder)
            .WriteEndElement()

            .WriteStartElement("SelectionOrder")
            .WriteAttributeString("Value", Me.SelectionOrder)
            .WriteEndElement()

            .WriteStartElement("PrimesColor")
            ' The KnownColor flag tells the loader how to read Value. A known color is written by
            ' name, for example White. Any other color is written as a signed ARGB integer: an
            ' opaque color with red 16, green 32 and blue 48 gives 0xFF102030, which is written as
            ' -15720400.
            .WriteAttributeString("KnownColor", PrimesColor.IsKnownColor.ToString)
            If Me.PrimesColor.IsKnownColor Then
                .WriteAttributeString("Value", Me.PrimesColor.ToKnownColor.ToString)
            Else
                .WriteAttributeString("Value", Me.PrimesColor.ToArgb.ToString)
            End If
            .WriteEndElement()

            .WriteStartElement("DrawImage")
            .WriteAttributeString("Value", Me.DrawImage.ToString)
            .WriteEndElement()

            .WriteStartElement("ImagePath")
            .WriteAttributeString("Value", Me.ImagePath)
            .WriteEndElement()

            .WriteEndElement() 'ADPDrawingSettings

            ' The writer is flushed and closed before the builder is read, so the closing tags are
            ' in the returned string.
            .Flush()
            .Close()
        End With

        Return s.ToString
    End Function
    ''' <summary>
    ''' Parses the whole string into a document and hands its root element to the node overload.
    ''' Malformed XML throws from LoadXml before any field changes.
    ''' </summary>
    Public Function LoadSerialization(ByVal ADPSerialization As String,
                                   ByVal CheckPKUpdate As Boolean) As String
        Dim oXMLFile As New XmlDocument
        oXMLFile.LoadXml(ADPSerialization)
        Return LoadSerialization(oXMLFile.DocumentElement, CheckPKUpdate)
    End Function
    ''' <summary>
    ''' Acts only when the node is named ADPDrawingSettings; for any other node nothing changes.
    ''' Child elements with unknown names are skipped. A child whose Value attribute is absent or
    ''' empty leaves its field unchanged. sErr is never assigned in this method, so the result is
    ''' always an empty string.
    ''' </summary>
    Public Function LoadSerialization(ByVal ADPNode As XmlNode,
                                   ByVal CheckPKUpdate As Boolean) As String

        Dim sErr As String = ""

        If ADPNode.Name = "ADPDrawingSettings" Then

            For Each oNode As XmlNode In ADPNode.ChildNodes

                Dim sValue As String = ""
                If Not IsNothing(oNode.Attributes("Value")) Then
                    sValue = oNode.Attributes("Value").Value
                End If

                Select Case oNode.Name
                    Case "DrawingType"
                        If sValue.Length > 0 Then
                            ' Integer.Parse and Boolean.Parse throw on text they cannot read.
                            ' Fields handled before the failing element keep their new values.
                            Me.DrawingType = CType(CInt(sValue), ADPDrawingTypes)
                        End If
                    Case "DashedStyle"
                        If sValue.Length > 0 Then
                            Me.DashedStyle = CType(CInt(sValue), Drawing2D.DashStyle)
                        End If
                    Case "UseAssignedWindowNameForLayerName"
                        If sValue.Length > 0 Then
                            Me.UseAssignedWindowNameForLayerName = Boolean.Parse(sValue)
                        End If
                    Case "LayerName"
                        If sValue.Length > 0 Then
                            Me.LayerName = sValue
                        End If
                    Case "LayerDrawOrder"
                        If sValue.Length > 0 Then
                            Me.LayerDrawOrder = Integer.Parse(sValue)
                        End If
                    Case "SelectionOrder"
                        If sValue.Length > 0 Then
                            Me.SelectionOrder = Integer.Parse(sValue)
                        End If
                    Case "PrimesColor"
                        Dim bKnownColor As Boolean = False

                        If oNode.Attributes("KnownColor") IsNot Nothing Then
                            ' When the attribute is missing or TryParse fails, bKnownColor stays
                            ' False and Value is read as an ARGB integer.
                            Boolean.TryParse(oNode.Attributes("KnownColor").Value, bKnownColor)
                        End If

                        If sValue.Length > 0 Then
                            If bKnownColor Then
                                ' Reverses the two forms that GetSerialization writes. A name such
                                ' as White goes through Color.FromName. An integer such as
                                ' -15720400 goes through Color.FromArgb and gives back alpha 255,
                                ' red 16, green 32 and blue 48.
                                Me.PrimesColor = Color.FromName(sValue)
                            Else
                                Me.PrimesColor = Color.FromArgb(Integer.Parse(sValue))
                            End If
                        End If
                    Case "DrawImage"
                        If sValue.Length > 0 Then
                            Me.DrawImage = Boolean.Parse(sValue)
                        End If
                    Case "ImagePath"
                        If sValue.Length > 0 Then
                            Me.ImagePath = sValue
                        End If
                End Select

            Next

        End If
        Return sErr
    End Function

#End Region

End Class

#End Region
''' <summary>
''' Defines what attributes to use when resolving a newly added sub unit
''' </summary>
''' <remarks></remarks>
Public Class ADPSubUnitCreationAttributes
#Region " Properties "
    ''' <summary>
    ''' Starts as the enum member with value 0, with the name empty and the grid position at row -1,
    ''' column -1.
    ''' </summary>
    Private oSubUnitType As WeltaRia.SubUnitTypes = CType(0, SubUnitTypes)
    Public Property SubUnitType() As WeltaRia.SubUnitTypes
        Get
            Return Me.oSubUnitType
        End Get
        Set(ByVal value As WeltaRia.SubUnitTypes)
            If Me.oSubUnitType <> value Then
                Me.oSubUnitType = value
            End If 'Else do nothing; no change
        End Set
    End Property
    Private sSubUnitName As String = String.Empty
    Public Property SubUnitName() As String
        Get
            Return Me.sSubUnitName
        End Get
        Set(ByVal value As String)
            If Me.sSubUnitName <> value Then
                Me.sSubUnitName = value
            End If 'Else do nothing; no change
        End Set
    End Property
    Private oGridPosition As GridPosition = New WeltaRia.GridPosition(-1, -1)
    Public Property GridPosition() As GridPosition
        Get
            Return Me.oGridPosition
        End Get
        Set(ByVal value As GridPosition)
            ' The comparison is by reference, so assigning a different GridPosition object that
            ' holds the same row and column still replaces the stored one.
            If Me.oGridPosition IsNot value Then
                Me.oGridPosition = value
            End If 'Else do nothing; no change
        End Set
    End Property

#End Region
#Region " IHasXMLSerialization Methods "

    ''' <summary>
    ''' Writes the type and the name as Value attributes. The grid position is written as a
    ''' GridPosition element that contains separate Row and Column elements, each with its own Value
    ''' attribute.
    ''' </summary>
    Public Function GetSerialization(ByVal ForStandard As Boolean,
                                     ByVal ForHashCode As Boolean) As String

        Dim s As New System.Text.StringBuilder
        Dim xml As XmlWriter = XmlWriter.Create(s, XmlSettingHelper.GetSettings)

        With xml
            .WriteStartElement("ADPSubUnitCreationAttributes")

            'Sub Unit Type
            .WriteStartElement("SubUnitType")
            .WriteAttributeString("Value", CInt(Me.SubUnitType).ToString)
            .WriteEndElement()
            'Sub Unit Name
            .WriteStartElement("SubUnitName")
            .WriteAttributeString("Value", Me.SubUnitName)
            .WriteEndElement()

            'GridPosition 
            .WriteStartElement("GridPosition")
            .WriteStartElement("Row")
            .WriteAttributeString("Value", Me.GridPosition.Row.ToString)
            .WriteEndElement()
            .WriteStartElement("Column")
            .WriteAttributeString("Value", Me.GridPosition.Column.ToString)
            .WriteEndElement()
            .WriteEndElement()

            .WriteEndElement() 'ADPSubUnitCreationAttributes

            .Flush()
            .Close()
        End With
        Return s.ToString

    End Function
    ''' <summary>
    ''' Loads the string as an XML document and passes its root element to the node overload.
    ''' Malformed text throws from LoadXml.
    ''' </summary>
    Public Function LoadSerialization(ByVal ADPSerialization As String, _
                                      ByVal CheckPKUpdate As Boolean) As String
        Dim oXMLFile As New XmlDocument
        oXMLFile.LoadXml(ADPSerialization)
        Return LoadSerialization(oXMLFile.DocumentElement, CheckPKUpdate)
    End Function
    ''' <summary>
    ''' Reads only a node named ADPSubUnitCreationAttributes and matches its children by name. An
    ''' empty or missing Value leaves the type and name as they are. The returned error text is
    ''' always empty.
    ''' </summary>
    Public Function LoadSerialization(ByVal ADPNode As XmlNode, _
                                      ByVal CheckPKUpdate As Boolean) As String

        Dim sErr As String = ""

        If ADPNode.Name = "ADPSubUnitCreationAttributes" Then
            For Each oNode As XmlNode In ADPNode.ChildNodes
                Dim sValue As String = ""
                If Not IsNothing(oNode.Attributes("Value")) Then
                    sValue = oNode.Attributes("Value").Value
                End If

                Select Case oNode.Name
                    Case "SubUnitType"
                        If sValue.Length > 0 Then
                            ' CInt turns the text into an integer before it is assigned to the
                            ' enum property. Text that is not a number throws.
                            Me.SubUnitType = CInt(sValue)
                        End If
                    Case "SubUnitName"
                        If sValue.Length > 0 Then
                            Me.SubUnitName = sValue
                        End If
                    Case "GridPosition"
                        '2011.09.14; TFS 31335; Lock in Original Value Rule has changed the serialized value of required grid positions from zero to minus to keep them invalid
                        Dim oGridPosition As New GridPosition(-1, -1)
                        ' A Row or Column element that is absent leaves that coordinate at -1. A
                        ' new GridPosition object is always assigned, which replaces the previous
                        ' reference.
                        For Each oChild As XmlNode In oNode.ChildNodes
                            Select Case oChild.Name
                                Case "Row"
                                    oGridPosition.Row = CInt(oChild.Attributes("Value").Value)
                                Case "Column"
                                    oGridPosition.Column = CInt(oChild.Attributes("Value").Value)
                            End Select
                        Next
                        Me.GridPosition = oGridPosition
                End Select
            Next
        End If
        Return sErr
    End Function

#End Region
End Class

''' <summary>
''' Base class for elements that can be filled from EDXML. It keeps a list of custom properties and
''' a flag recording whether the element was loaded from EDXML. Setting either one raises
''' EDXMLCustomPropertyChanged.
''' </summary>
Public MustInherit Class AEDXMLElement
    Implements IEDXMLElement

#Region " Properties "
    Public Event EDXMLCustomPropertyChanged As IEDXMLElement.EDXMLCustomPropertyChangedEventHandler Implements IEDXMLElement.EDXMLCustomPropertyChanged

    Private oEDXMLCustomProperties As New List(Of EDXMLCustomProperty)

    Private bLoadedFromEDXML As Boolean = False
#End Region

    ''' <summary>
    ''' By default nothing is read and False is returned. Derived classes override this to read
    ''' their own child elements.
    ''' </summary>
    Public Overridable Function LoadFromXML(ByVal oXMLNode As XmlNode) As Boolean
        Return False
    End Function

#Region " Properties "

    Public Property EDXMLCustomProperties() As List(Of EDXMLCustomProperty) Implements IEDXMLElement.EDXMLCustomProperties
        Get
            Return Me.oEDXMLCustomProperties
        End Get
        Set(ByVal value As List(Of EDXMLCustomProperty))
            ' Replacing the whole list raises the event. Adding to or removing from the existing
            ' list does not.
            Me.oEDXMLCustomProperties = value
            Me.OnCustomPropertyChanged("EDXMLCustomProperties")
        End Set
    End Property

    Public Property LoadedFromEDXML() As Boolean Implements IEDXMLElement.LoadedFromEDXML
        Get
            Return Me.bLoadedFromEDXML
        End Get
        Set(ByVal value As Boolean)
            Me.bLoadedFromEDXML = value
            Me.OnCustomPropertyChanged("LoadedFromEDXML")
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Handlers receive only the sender and empty EventArgs. PropertyName is not passed on, so a
    ''' handler cannot tell which property changed.
    ''' </summary>
    Protected Sub OnCustomPropertyChanged(ByVal PropertyName As String)
        RaiseEvent EDXMLCustomPropertyChanged(Me, New System.EventArgs)
    End Sub

End Class

''' <summary>
''' A single named custom property with a default value and a current value. Its setters raise
''' INotifyPropertyChanged.PropertyChanged, not the custom event of the base class.
''' </summary>
Public Class EDXMLCustomProperty
    Inherits AEDXMLElement
    Implements System.ComponentModel.INotifyPropertyChanged

#Region " Properties "
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Private sID As String = "" 'ID of the Property
    Private sDefaultValue As String = "" 'Default Value of the Property
    Private sValue As String = "" 'Value of the Property
#End Region

    ''' <summary>
    ''' The False returned by the base call is discarded. The text of ID and DefaultValue children
    ''' is copied through the setters, other children are ignored, and Value is not read from XML.
    ''' The method always returns True.
    ''' </summary>
    Public Overrides Function LoadFromXML(ByVal oXMLNode As System.Xml.XmlNode) As Boolean
        MyBase.LoadFromXML(oXMLNode)

        For Each oChildNode As XmlElement In oXMLNode
            Select Case oChildNode.Name
                Case "ID"
                    Me.ID = oChildNode.InnerText
                Case "DefaultValue"
                    Me.DefaultValue = oChildNode.InnerText
            End Select
        Next

        Return True
    End Function

#Region " Constructors "
    Public Sub New()
    End Sub
    ''' <summary>
    ''' The constructors chain, each one delegating to the shorter overload before setting its own
    ''' value. The setters raise PropertyChanged during construction, before any handler can have
    ''' subscribed.
    ''' </summary>
    Public Sub New(ByVal NewID As String)
        Me.New()
        Me.ID = NewID
    End Sub
    Public Sub New(ByVal NewID As String, ByVal NewDefaultValue As String)
        Me.New(NewID)
        Me.DefaultValue = NewDefaultValue
    End Sub
#End Region

#Region " Properties "

    Public Property ID() As String
        Get
            Return Me.sID
        End Get
        Set(ByVal value As String)
            Me.sID = value
            Me.OnPropertyChanged("ID")
        End Set
    End Property
    Public Property DefaultValue() As String
        Get
            Return Me.sDefaultValue
        End Get
        Set(ByVal value As String)
            Me.sDefaultValue = value
            Me.OnPropertyChanged("DefaultValue")
        End Set
    End Property
    ''' <summary>
    ''' The current value starts empty and is set only through this property, never by LoadFromXML.
    ''' </summary>
    Public Property Value() As String
        Get
            Return Me.sValue
        End Get
        Set(ByVal NewValue As String)
            Me.sValue = NewValue
            Me.OnPropertyChanged("Value")
        End Set
    End Property
#End Region
    Protected Overridable Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(PropertyName))
    End Sub

End Class
