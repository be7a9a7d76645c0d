' Models an intermediate rail panel that can carry an inner insert (a circle, a diamond or a pair
' of scallops), built as glass panel objects kept by name in a dictionary, plus a continuous-rail
' subclass tied to a door system. Recalculate runs the base calculation, rebuilds the insert from
' RailConfigurationType and the current Shape, then recalculates the parent unless the parent
' started the pass. The inserts are added to drawing layers, child enumeration and XML output. On
' load, the inherited continuous rail is found by matching its saved ID against the continuous
' rails of the parent door system, so the link is made only when ParentConfigurationPanel is
' already set.
Imports System.Xml

Public Class SnRIntermediateRailParametric
    Inherits AStileAndRailPanelParametric

#Region " Subobjects "

#Region " Enums "
    ''' <summary>
    ''' Chooses which insert RecalculateRailConfiguration builds; NotSpecified is the default,
    ''' clears all inserts and is left out of the XML.
    ''' </summary>
    Public Enum IntermediateRailConfigurationTypes
        ''' <summary>
        ''' Intermediate rail configuration type is not specified.
        ''' </summary>
        ''' <remarks></remarks>
        NotSpecified

        ''' <summary>
        ''' A bullet configuration type.
        ''' </summary>
        ''' <remarks></remarks>
        Bullet

        ''' <summary>
        ''' A diamond bullet configuration type.
        ''' </summary>
        ''' <remarks></remarks>
        DiamondBullet

        ''' <summary>
        ''' A double scallop configuration type.
        ''' </summary>
        ''' <remarks></remarks>
        DoubleScallop

    End Enum

#End Region 'Enums

#End Region 'Subojects

#Region " Sub-Properties "
    ''' <summary>
    ''' Reset to NotSpecified by RecalculateBulletRailConfiguration when the rail shape cannot take
    ''' a bullet.
    ''' </summary>
    Private oRailConfigurationType As IntermediateRailConfigurationTypes = IntermediateRailConfigurationTypes.NotSpecified
    ''' <summary>
    ''' Keys in use are "Bullet", "Diamond Bullet", "Left Scallop" and "Right Scallop"; each builder
    ''' removes the entries of the other types, so only one type's items are present after a
    ''' rebuild.
    ''' </summary>
    Private oRailConfigurationItems As New Dictionary(Of String, AAdvacnedDrawingParametric)
    ''' <summary>
    ''' Saved only when it differs from the default False.
    ''' </summary>
    Private bIsInheritedFromContinuousRail As Boolean = False
    ''' <summary>
    ''' Saved only as its ID; LoadCustomSerialization turns the ID back into this reference.
    ''' </summary>
    Private oInheritedContinuousRail As SnRContinuousIntermediateRailParametric = Nothing
    Private oParentConfigurationPanel As SnRConfigurationPanelParametric = Nothing
#End Region 'Sub-Properties

#Region " Constructors and Destructors "
    Public Sub New()
        MyBase.New()
        ' Draw and selection order 110; the continuous subclass uses 105.
        DrawingSettings.LayerName = "Intermediate Rail"
        DrawingSettings.LayerDrawOrder = 110
        DrawingSettings.SelectionOrder = 110
        Me.ShapeLookupList = TwoDimensionalShapeMetadataLists.RailList
        Me.CalculationSpecifications = New StileAndRailIntermediateRailCalculationSpecifications(Me)
    End Sub
    ''' <summary>
    ''' Clears the links through the property setters, so each one raises a property-changed notice.
    ''' </summary>
    Public Overrides Sub Dispose()
        MyBase.Dispose()
        Me.InheritedContinuousRail = Nothing
        Me.ParentConfigurationPanel = Nothing

    End Sub
#End Region 'Constructor and Destructors

#Region " Properties "
    Public Overrides ReadOnly Property StileAndRailPanelType() As AStileAndRailPanelParametric.StileAndRailPanelTypes
        Get
            Return StileAndRailPanelTypes.IntermediateRail
        End Get
    End Property

    Public Overrides ReadOnly Property Type() As AdvancedDrawingParametricTypes
        Get
            Return AdvancedDrawingParametricTypes.SnRIntermediateRail
        End Get
    End Property

    Public Overrides ReadOnly Property SubUnitType() As WeltaRia.SubUnitTypes
        Get
            Return WeltaRia.SubUnitTypes.SnRIntermediateRail
        End Get
    End Property



    ''' <summary>
    ''' Performs necessary calculations to ensure object is ready for display
    ''' </summary>
    ''' <param name="RecalculationSource">The ADP that initiated the change.</param>
    ''' <param name="LastRecalculationSource">The last ADP to recalculate from the recalculation source.</param>
    ''' <param name="RecalculationDirection">The direction of recalculation (up or down)</param>
    ''' <remarks></remarks>
    Public Overrides Sub Recalculate(ByVal RecalculationSource As AAdvacnedDrawingParametric, _
                                     ByVal LastRecalculationSource As AAdvacnedDrawingParametric, _
                                     ByVal RecalculationDirection As RecalculationDirections)
        ' Runs first so Shape, size and position are current before the insert geometry is derived
        ' from them.
        MyBase.Recalculate(RecalculationSource, LastRecalculationSource, RecalculationDirection)

        Me.RecalculateRailConfiguration()

        ' When the parent drove this pass it is not called back, which keeps a parent-to-child
        ' pass from turning into an endless loop.
        If RecalculationDirection <> RecalculationDirections.FromParent AndAlso Not IsNothing(Me.ParentParametric) Then
            Me.ParentParametric.Recalculate()
        End If

        ' Raised only after the parent has also been recalculated.
        OnRecalculated(RecalculationSource, LastRecalculationSource, RecalculationDirection)
    End Sub


    ''' <summary>
    ''' Gets the layers required to draw the cut list version of this object.
    ''' </summary>
    ''' <returns>Returns an ArrayList of ComponentLayer objects.</returns>
    ''' <remarks></remarks>
    Public Overrides Function DrawMeLayers(Optional ByRef oALLayers As System.Collections.ArrayList = Nothing) As System.Collections.ArrayList
        ' Base layers come first, then each insert's layers in dictionary order, all sharing the
        ' same oALLayers reference.
        Dim oAL As New ArrayList(MyBase.DrawMeLayers(oALLayers))

        For Each oADP As AAdvacnedDrawingParametric In Me.RawRailConfigurationItems
            oAL.AddRange(oADP.DrawMeLayers(oALLayers))
        Next

        Return oAL
    End Function

    ''' <summary>
    ''' Gets the layers required to draw the component breakout version of this object.
    ''' </summary>
    ''' <returns>Returns an ArraList of ComponentLayer containing the layers to draw.</returns>
    ''' <remarks></remarks>
    Public Overrides Function DrawComponentBreakout(ByRef XLocation As Double, ByRef YLocation As Double, _
                                                    ByVal DrawReporting As Boolean, ByVal ReportingSettings As StandardDimensionReportingLocations) As System.Collections.ArrayList
        Dim oAL As New ArrayList
        Dim oCopySpec As SnRIntermediateRailParametric = Nothing

        ' Works on a copy so the rail itself is not moved; Translate shifts the copy's start point
        ' onto XLocation, YLocation.
        oCopySpec = New SnRIntermediateRailParametric
        oCopySpec.CopyFromExisting(Me)
        oCopySpec.Translate(New PointD(oCopySpec.StartX, oCopySpec.StartY), New PointD(XLocation, YLocation))
        oAL.AddRange(oCopySpec.DrawMeLayers(Nothing))

        ' Dimension reports are added only on request and come from the moved copy.
        If DrawReporting Then
            oAL.AddRange(oCopySpec.DrawDimensionReports(ReportingSettings))
        End If

        Return oAL
    End Function
#End Region 'Properties

#Region " Methods "

    ''' <summary>
    ''' Sets the rail shape to a standard horizontal railing shape
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides Function RecalculateShapeFromComponents() As ExtendedShapes
        Dim oShape As ExtendedShapes

        oShape = MyBase.RecalculateShapeFromComponents()

        ' Plain rectangle variants become the horizontal rectangle; any other shape, such as
        ' BulletRail, passes through unchanged.
        Select Case oShape
            Case ExtendedShapes.Rectangle, ExtendedShapes.StandardRect, ExtendedShapes.StandardVerticalRect
                oShape = ExtendedShapes.StandardHorizontalRect
        End Select

        Return oShape
    End Function

    ''' <summary>
    ''' Copies this class's values after the base values, and leaves the type-specific links as
    ''' references to the source's objects.
    ''' </summary>
    Public Overloads Sub CopyFromExisting(ByVal SourceObject As SnRIntermediateRailParametric)
        MyBase.CopyFromExisting(SourceObject)

        'Copy the new variables
        Me.RailConfigurationType = SourceObject.RailConfigurationType

        ' The entries are re-added by key, so both rails end up holding the same insert objects,
        ' not copies of them.
        Me.RailConfigurationItems.Clear()
        For Each oKeyValuePair As KeyValuePair(Of String, AAdvacnedDrawingParametric) In SourceObject.RailConfigurationItems
            Me.RailConfigurationItems.Add(oKeyValuePair.Key, oKeyValuePair.Value)
        Next

        ' Goes through the RailLocation setter, which sets StartY from the centre line using this
        ' object's Height and FaceDimension at that moment.
        Me.RailLocation = SourceObject.RailLocation

        ' Assigned to the fields directly, so no property-changed notices are raised for these
        ' three.
        Me.bIsInheritedFromContinuousRail = SourceObject.bIsInheritedFromContinuousRail
        Me.oInheritedContinuousRail = SourceObject.oInheritedContinuousRail
        Me.oParentConfigurationPanel = SourceObject.oParentConfigurationPanel
    End Sub
    ''' <summary>
    ''' Builds a new rail and fills it through CopyFromExisting, so it shares the same inserts and
    ''' links as this one.
    ''' </summary>
    Public Overloads Function Clone() As SnRIntermediateRailParametric
        Dim oRail As New SnRIntermediateRailParametric
        'Copy over the values

        oRail.CopyFromExisting(Me)

        Return oRail
    End Function


    ''' <summary>
    ''' Stores a enum value that defines the configuration of the intermediate rail
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property RailConfigurationType() As IntermediateRailConfigurationTypes
        Get
            Return Me.oRailConfigurationType
        End Get
        Set(ByVal Value As IntermediateRailConfigurationTypes)
            Me.oRailConfigurationType = Value
            OnPropertyChanged("RailConfigurationType")
        End Set
    End Property

    ''' <summary>
    ''' Stores the items that make up the configuration of the intermediate rail
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property RailConfigurationItems() As Dictionary(Of String, AAdvacnedDrawingParametric)
        Get
            Return Me.oRailConfigurationItems
        End Get
        Set(ByVal value As Dictionary(Of String, AAdvacnedDrawingParametric))
            ' Replaces the whole dictionary object; callers holding the old one keep their own
            ' reference to it.
            Me.oRailConfigurationItems = value
            OnPropertyChanged("RailConfigurationItems")
        End Set
    End Property

    ''' <summary>
    ''' Builds a fresh list of the dictionary values on each call; adding to or removing from the
    ''' list leaves the dictionary unchanged.
    ''' </summary>
    Public ReadOnly Property RawRailConfigurationItems() As List(Of AAdvacnedDrawingParametric)
        Get
            Dim oList As New List(Of AAdvacnedDrawingParametric)

            For Each oKeyValue As KeyValuePair(Of String, AAdvacnedDrawingParametric) In Me.oRailConfigurationItems
                oList.Add(oKeyValue.Value)
            Next

            Return oList
        End Get
    End Property

    ''' <summary>
    ''' Getter: StartY plus half of the larger of Height and FaceDimension.
    ''' </summary>
    Public Property RailLocation() As Double
        Get
            ' Centre line of the rail, using whichever of Height and FaceDimension is larger; e.g.
            ' StartY 10, Height 4, FaceDimension 3 gives 10 + 2 = 12.
            If Height > FaceDimension Then
                Return StartY + Height / 2
            Else
                Return StartY + FaceDimension / 2
            End If
        End Get
        Set(ByVal value As Double)
            ' Inverse of the getter: setting 12 with Height 4 and FaceDimension 3 moves StartY
            ' back to 10.
            If Height > FaceDimension Then
                StartY = value - Height / 2
            Else
                StartY = value - FaceDimension / 2
            End If

            OnPropertyChanged("RailLocation")
        End Set
    End Property

    Public Property IsInheritedFromContinuousRail() As Boolean
        Get
            Return Me.bIsInheritedFromContinuousRail
        End Get
        Set(ByVal value As Boolean)
            Me.bIsInheritedFromContinuousRail = value
            OnPropertyChanged("IsInheritedFromContinuousRail")
        End Set
    End Property

    Public Property InheritedContinuousRail() As SnRContinuousIntermediateRailParametric
        Get
            Return Me.oInheritedContinuousRail
        End Get
        Set(ByVal value As SnRContinuousIntermediateRailParametric)
            Me.oInheritedContinuousRail = value
            OnPropertyChanged("InheritedContinuousRail")
        End Set
    End Property

    Public Property ParentConfigurationPanel() As SnRConfigurationPanelParametric
        Get
            Return Me.oParentConfigurationPanel
        End Get
        Set(ByVal value As SnRConfigurationPanelParametric)
            Me.oParentConfigurationPanel = value
            OnPropertyChanged("ParentConfigurationPanel")
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing when there is no parent configuration panel; otherwise defers to that panel.
    ''' </summary>
    Public Function GetParentDoorSystem() As StileAndRailDoorSystem
        Dim oDoorSystem As StileAndRailDoorSystem = Nothing

        If Not IsNothing(ParentConfigurationPanel) Then
            oDoorSystem = ParentConfigurationPanel.GetParentDoorSystem
        End If

        Return oDoorSystem

    End Function

    Private Sub RecalculateRailConfiguration()
        ' Dispatches on the configuration type; each builder fills or updates
        ' RailConfigurationItems from the rail's current geometry.
        Select Case RailConfigurationType
            Case IntermediateRailConfigurationTypes.Bullet
                RecalculateBulletRailConfiguration()
            Case IntermediateRailConfigurationTypes.DiamondBullet
                RecalculateDiamondBulletRailConfiguration()
            Case IntermediateRailConfigurationTypes.DoubleScallop
                RecalculateDoubleScallopRailConfiguration()
            Case Else
                ' NotSpecified, and any value not handled above, leaves the rail with no inserts.
                RailConfigurationItems.Clear()
        End Select
    End Sub
    Private Sub RecalculateBulletRailConfiguration()
        Dim oBullet As AAdvacnedDrawingParametric = Nothing

        ' Reuses the stored bullet if there is one, so its identity is kept across recalculations;
        ' otherwise a new glass panel is made.
        If RailConfigurationItems.ContainsKey("Bullet") Then
            oBullet = RailConfigurationItems("Bullet")

        Else
            oBullet = New SnRGlassPanelParametric

        End If

        Select Case Shape
            Case ExtendedShapes.BulletRail
                ' Circle sized to the rail radius less half the face; e.g. Radius 10 and
                ' FaceDimension 4 give rRadius 8, a 16 by 16 circle centred on the rail's centre.
                Dim rRadius As Double = Radius - FaceDimension / 2

                oBullet.Shape = ExtendedShapes.FullCircle

                oBullet.StartX = StartX + Width / 2 - rRadius
                oBullet.StartY = StartY + Height / 2 - rRadius
                oBullet.Width = rRadius * 2
                oBullet.Height = rRadius * 2

                oBullet.Radius = rRadius

                oBullet.Recalculate()

            Case ExtendedShapes.TrueCircleRail, ExtendedShapes.ArchOutInvArchIn
                Dim rRadius As Double = 0

                ' Circle fits the smaller side; Width 30 by Height 20 gives (20 - 5) / 2 = 7.5,
                ' while Width 10 by Height 20 gives 10 / 2 = 5 with no 5 taken off.
                If Width > Height Then
                    rRadius = (Height - 5) / 2
                Else
                    rRadius = Width / 2
                End If

                oBullet.Shape = ExtendedShapes.FullCircle

                oBullet.StartX = StartX + Width / 2 - rRadius
                oBullet.StartY = StartY + Height / 2 - rRadius
                oBullet.Width = rRadius * 2
                oBullet.Height = rRadius * 2

                oBullet.Radius = rRadius

                oBullet.Recalculate()

            Case Else
                ' Switches the type through the property, so a notice is raised; existing inserts
                ' stay for this pass and are cleared on the next Recalculate by the Case Else in
                ' RecalculateRailConfiguration.
                Me.RailConfigurationType = IntermediateRailConfigurationTypes.NotSpecified
                oBullet = Nothing
        End Select

        If Not IsNothing(oBullet) Then
            If RailConfigurationItems.ContainsKey("Bullet") Then
                RailConfigurationItems("Bullet").CopyFromExisting(oBullet)

            Else
                ' A new bullet replaces all other entries, such as scallops or a diamond left from
                ' an earlier type.
                RailConfigurationItems.Clear()
                RailConfigurationItems.Add("Bullet", oBullet)

            End If
        End If
    End Sub
    Private Sub RecalculateDiamondBulletRailConfiguration()
        Dim oDiamondBullet As AAdvacnedDrawingParametric = Nothing

        ' Reuses the stored diamond if present, or makes a new glass panel.
        If RailConfigurationItems.ContainsKey("Diamond Bullet") Then
            oDiamondBullet = RailConfigurationItems("Diamond Bullet")

        Else
            oDiamondBullet = New SnRGlassPanelParametric

        End If

        ' Only Case Else is present, so every rail shape gets the diamond.
        Select Case Shape
            Case Else
                oDiamondBullet.Shape = ExtendedShapes.Diamond

                ' A square sized to the smaller side less two face widths; e.g. Width 30, Height
                ' 20, FaceDimension 3 gives a 14 by 14 diamond placed at StartX + 15 - 7 and
                ' StartY + 10 - 7.
                If Width >= Height Then
                    oDiamondBullet.Height = Height - FaceDimension * 2
                    oDiamondBullet.Width = oDiamondBullet.Height
                Else
                    oDiamondBullet.Width = Width - FaceDimension * 2
                    oDiamondBullet.Height = oDiamondBullet.Width
                End If

                oDiamondBullet.StartX = StartX + Width / 2 - oDiamondBullet.Width / 2
                oDiamondBullet.StartY = StartY + Height / 2 - oDiamondBullet.Height / 2

                oDiamondBullet.Recalculate()

        End Select


        If Not IsNothing(oDiamondBullet) Then
            If RailConfigurationItems.ContainsKey("Diamond Bullet") Then
                RailConfigurationItems("Diamond Bullet").CopyFromExisting(oDiamondBullet)

            Else
                ' Adding the diamond clears any items left by another configuration type first.
                RailConfigurationItems.Clear()
                RailConfigurationItems.Add("Diamond Bullet", oDiamondBullet)

            End If
        End If
    End Sub
    Private Sub RecalculateDoubleScallopRailConfiguration()
        Dim oLeftScallop As AAdvacnedDrawingParametric = Nothing
        Dim oRightScallop As AAdvacnedDrawingParametric = Nothing

        Dim oRadiusComponent As RadiusComponent

        ' Only Case Else is present, so both scallops are rebuilt as new glass panels on every
        ' call for any rail shape.
        Select Case Shape

            Case Else
                oLeftScallop = New SnRGlassPanelParametric
                oLeftScallop.Shape = ExtendedShapes.NotSpecified

                oRadiusComponent = New RadiusComponent(ComponentLocations.Head)
                ' Arc between the top-left and bottom-left corners using the rail's Radius; its
                ' start angle is moved back one full turn, it is reversed, and then its radius is
                ' replaced by Width / 2 - 1, e.g. 19 for Width 40.
                oRadiusComponent.CalculateFromStartPointEndPointRadius(New PointD(StartX, StartY), New PointD(StartX, StartY + Height), Radius)
                oRadiusComponent.StartAngle -= Math.PI * 2
                oRadiusComponent = oRadiusComponent.GenerateReverseLine
                oRadiusComponent.Radius = Width / 2 - 1

                ' A line from the arc's end point back to its start point closes the scallop
                ' outline together with the arc.
                oLeftScallop.Components.Add(New LineComponent(oRadiusComponent.EndPoint, oRadiusComponent.StartPoint, ComponentLocations.LeftSide, False))
                oLeftScallop.Components.Add(oRadiusComponent)

                oLeftScallop.Recalculate()

                oRightScallop = New SnRGlassPanelParametric
                oRightScallop.Shape = ExtendedShapes.NotSpecified

                oRadiusComponent = New RadiusComponent(ComponentLocations.Head)
                ' Same build on the right edge but running from the bottom-right to the top-right
                ' corner, without the full-turn angle shift.
                oRadiusComponent.CalculateFromStartPointEndPointRadius(New PointD(StartX + Width, StartY + Height), New PointD(StartX + Width, StartY), Radius)
                oRadiusComponent = oRadiusComponent.GenerateReverseLine
                oRadiusComponent.Radius = Width / 2 - 1

                oRightScallop.Components.Add(New LineComponent(oRadiusComponent.EndPoint, oRadiusComponent.StartPoint, ComponentLocations.RightSide, False))
                oRightScallop.Components.Add(oRadiusComponent)

                oRightScallop.Recalculate()

        End Select


        ' Clears only when neither scallop is stored yet, which drops any bullet or diamond items;
        ' existing scallop entries are kept and updated below.
        If Not Me.RailConfigurationItems.ContainsKey("Left Scallop") And Not Me.RailConfigurationItems.ContainsKey("Right Scallop") Then
            RailConfigurationItems.Clear()
        End If

        If Not IsNothing(oLeftScallop) Then
            If RailConfigurationItems.ContainsKey("Left Scallop") Then
                ' Copies the new geometry into the stored scallop, so objects already held by
                ' callers stay the ones in the dictionary.
                RailConfigurationItems("Left Scallop").CopyFromExisting(oLeftScallop)
            Else
                RailConfigurationItems.Add("Left Scallop", oLeftScallop)
            End If
        End If
        If Not IsNothing(oRightScallop) Then
            If RailConfigurationItems.ContainsKey("Right Scallop") Then
                RailConfigurationItems("Right Scallop").CopyFromExisting(oRightScallop)
            Else
                RailConfigurationItems.Add("Right Scallop", oRightScallop)
            End If
        End If
    End Sub


    Public Overrides Sub AppendCustomSerialization(ByVal Writer As System.Xml.XmlWriter, ByVal ForStandard As Boolean, ByVal ForHashCode As Boolean)
        ' Append each of the member variables for the baseclass
        MyBase.AppendCustomSerialization(Writer, ForStandard, ForHashCode)

        ' A fresh instance supplies the default values, so fields equal to their defaults are not
        ' written.
        Dim oDefaults As New SnRIntermediateRailParametric

        'Append Each of the Member Variables for this class
        'Skip properties equal to default
        '----------------------------------------------------------------------------------------------------
        If oRailConfigurationType <> oDefaults.oRailConfigurationType Then
            Writer.WriteStartElement("RailConfigurationType")
            Writer.WriteAttributeString("Value", CInt(oRailConfigurationType).ToString)
            Writer.WriteEndElement()
        End If

        ' The items element is always written, even when there are no items.
        Writer.WriteStartElement("RailConfigurationItems")
        For Each oKeyValue As KeyValuePair(Of String, AAdvacnedDrawingParametric) In oRailConfigurationItems
            Writer.WriteStartElement("RailConfigurationItem")

            Writer.WriteStartElement("Name")
            Writer.WriteAttributeString("Value", oKeyValue.Key)
            Writer.WriteEndElement()

            ' Each item's serialization string is inserted as raw XML without escaping.
            Writer.WriteRaw(oKeyValue.Value.GetSerialization(ForStandard, ForHashCode))

            Writer.WriteEndElement()
        Next
        Writer.WriteEndElement()

        If bIsInheritedFromContinuousRail <> oDefaults.bIsInheritedFromContinuousRail Then
            Writer.WriteStartElement("IsInheritedFromContinuousRail")
            Writer.WriteAttributeString("Value", bIsInheritedFromContinuousRail.ToString)
            Writer.WriteEndElement()
        End If

        ' Only the rail's ID is written; the object is resolved again on load.
        If Not IsNothing(oInheritedContinuousRail) Then
            Writer.WriteStartElement("InheritedContinuousRailID")
            Writer.WriteAttributeString("Value", oInheritedContinuousRail.ID.ToString)
            Writer.WriteEndElement()
        End If

    End Sub
    Public Overrides Function LoadCustomSerialization(ByVal SourceNode As System.Xml.XmlNode, ByVal FoundStandardValue As String, ByVal CheckPKUpdate As Boolean) As String
        Dim oStandardLoadString As String = ""

        'Before loading check if the source node can be loaded
        Select Case SourceNode.Name
            Case "RailConfigurationType"
                ' An empty value leaves the current field as it is; otherwise the parsed number is
                ' converted to the enum.
                If FoundStandardValue.Length > 0 Then
                    oRailConfigurationType = Integer.Parse(FoundStandardValue)
                End If

            ' Recognised but not read; the inserts are rebuilt from RailConfigurationType on the
            ' next Recalculate.
            Case "RailConfigurationItems"

            Case "IsInheritedFromContinuousRail"
                If FoundStandardValue.Length > 0 Then
                    ' Boolean.Parse accepts the "True" or "False" text written by
                    ' Boolean.ToString.
                    bIsInheritedFromContinuousRail = Boolean.Parse(FoundStandardValue)
                End If

            Case "InheritedContinuousRailID"
                If FoundStandardValue.Length > 0 Then
                    ' With no parent door system, or no rail with a matching ID,
                    ' InheritedContinuousRail keeps its current value.
                    Dim oParentDoorSystem As StileAndRailDoorSystem = Me.GetParentDoorSystem
                    If Not IsNothing(oParentDoorSystem) Then
                        For Each oContinuousRail As SnRContinuousIntermediateRailParametric In oParentDoorSystem.ContinuousRails
                            ' The ID text is parsed on each loop pass; text that is not a valid
                            ' GUID throws a FormatException.
                            If oContinuousRail.ID = New Guid(FoundStandardValue) Then
                                Me.InheritedContinuousRail = oContinuousRail
                                Exit For
                            End If
                        Next
                    End If
                End If

            Case Else
                ' Any other node name goes to the base loader, and its returned text is passed
                ' back to the caller.
                oStandardLoadString &= MyBase.LoadCustomSerialization(SourceNode, FoundStandardValue, CheckPKUpdate)

        End Select

        Return oStandardLoadString

    End Function

    ''' <summary>
    ''' Lists the base children first, then each insert followed, when searching recursively, by
    ''' that insert's own descendants.
    ''' </summary>
    Public Overrides Function GetChildADPs(ByVal SearchRecursively As Boolean) As AAdvacnedDrawingParametric()
        'Use a List to handle the logic easier
        Dim oADPs As New List(Of AAdvacnedDrawingParametric)(MyBase.GetChildADPs(SearchRecursively))

        For Each oKeyPair As KeyValuePair(Of String, AAdvacnedDrawingParametric) In oRailConfigurationItems
            oADPs.Add(oKeyPair.Value)
            If SearchRecursively Then
                oADPs.AddRange(oKeyPair.Value.GetChildADPs(SearchRecursively))
            End If
        Next

        Return oADPs.ToArray
    End Function

#End Region 'Methods

End Class


''' <summary>
''' Continuous rail linked to a door system instead of a configuration panel; intermediate rails
''' that follow it are kept in InheratingIntermediateRails.
''' </summary>
Public Class SnRContinuousIntermediateRailParametric
    Inherits SnRIntermediateRailParametric

#Region " Sub-Properties "
    Private oParentDoorSystem As StileAndRailDoorSystem = Nothing
    ''' <summary>
    ''' The read-only property hands out this same list, so callers change its contents directly.
    ''' </summary>
    Private oInheratingIntermediateRails As New List(Of SnRIntermediateRailParametric)
#End Region 'Sub-Properties

#Region " Constructors and Destructors "
    Public Sub New()
        MyBase.New()
        DrawingSettings.LayerName = "Continuous Intermediate Rail"
        DrawingSettings.LayerDrawOrder = 105
        DrawingSettings.SelectionOrder = 105
        ' Replaces the intermediate-rail calculation specifications set by the base constructor.
        Me.CalculationSpecifications = New StileAndRailContinuousRailCalculationSpecifications(Me)
    End Sub

    ''' <summary>
    ''' Adds the door system link on top of the base copy; the inheriting rails list is not copied,
    ''' so the copy keeps its own empty list.
    ''' </summary>
    Public Overloads Sub CopyFromExisting(ByVal SourceObject As SnRContinuousIntermediateRailParametric)
        MyBase.CopyFromExisting(SourceObject)

        Me.ParentDoorSystem = SourceObject.ParentDoorSystem
    End Sub
    Public Overloads Function Clone() As SnRContinuousIntermediateRailParametric
        Dim oRail As New SnRContinuousIntermediateRailParametric
        'Copy over the values

        oRail.CopyFromExisting(Me)

        Return oRail
    End Function

    ''' <summary>
    ''' After disposal InheratingIntermediateRails returns Nothing.
    ''' </summary>
    Public Overrides Sub Dispose()
        MyBase.Dispose()

        Me.ParentDoorSystem = Nothing
        If Not IsNothing(oInheratingIntermediateRails) Then
            Me.oInheratingIntermediateRails.Clear()
        End If
        Me.oInheratingIntermediateRails = Nothing


    End Sub
#End Region 'Constructor and Destructors

#Region " Properties "
    Public Property ParentDoorSystem() As StileAndRailDoorSystem
        Get
            Return Me.oParentDoorSystem
        End Get
        Set(ByVal value As StileAndRailDoorSystem)
            Me.oParentDoorSystem = value
            OnPropertyChanged("ParentDoorSystem")
        End Set
    End Property

    Public ReadOnly Property InheratingIntermediateRails() As List(Of SnRIntermediateRailParametric)
        Get
            Return Me.oInheratingIntermediateRails
        End Get
    End Property


    Public Overrides ReadOnly Property Type() As AdvancedDrawingParametricTypes
        Get
            Return AdvancedDrawingParametricTypes.SnRContinuousIntermediateRail
        End Get
    End Property

    Public Overrides ReadOnly Property SubUnitType() As WeltaRia.SubUnitTypes
        Get
            Return WeltaRia.SubUnitTypes.SnRContinuousIntermediateRail
        End Get
    End Property

    ''' <summary>
    ''' Performs necessary calculations to ensure object is ready for display
    ''' </summary>
    ''' <param name="RecalculationSource">The ADP that initiated the change.</param>
    ''' <param name="LastRecalculationSource">The last ADP to recalculate from the recalculation source.</param>
    ''' <param name="RecalculationDirection">The direction of recalculation (up or down)</param>
    ''' <remarks></remarks>
    Public Overrides Sub Recalculate(ByVal RecalculationSource As AAdvacnedDrawingParametric, _
                                     ByVal LastRecalculationSource As AAdvacnedDrawingParametric, _
                                     ByVal RecalculationDirection As RecalculationDirections)
        ' The base Recalculate already rebuilds the insert, recalculates ParentParametric when
        ' set, and raises OnRecalculated, so the event is raised again below.
        MyBase.Recalculate(RecalculationSource, LastRecalculationSource, RecalculationDirection)

        ' The door system is recalculated unless it started the pass.
        If RecalculationDirection <> RecalculationDirections.FromParent AndAlso Not IsNothing(Me.ParentDoorSystem) Then
            Me.ParentDoorSystem.Recalculate()
        End If

        OnRecalculated(RecalculationSource, LastRecalculationSource, RecalculationDirection)
    End Sub

    ''' <summary>
    ''' Typed view of the base specifications; the getter converts the stored base value to this
    ''' type, which the constructor sets.
    ''' </summary>
    Public Shadows Property CalculationSpecifications() As StileAndRailContinuousRailCalculationSpecifications
        Get
            Return MyBase.CalculationSpecifications
        End Get
        Set(ByVal value As StileAndRailContinuousRailCalculationSpecifications)
            MyBase.CalculationSpecifications = value
        End Set
    End Property
#End Region 'Properties
End Class
