''' <summary>
''' Panel whose inside is drawn entirely by a replaceable special configuration object. That object
''' is not created by the constructor. It appears only when StandardSpecialPanelType is set or when
''' an InsideSpecialConfiguration node is loaded.
''' </summary>
Public Class SnRSpecialPanelParametric
    Inherits AStileAndRailPanelParametric

#Region " Sub-Properties "
    Private oInsideSpecialConfiguration As SpecialConfigurationParametric = Nothing
    Private oInsideSpecialConfigurationStandardType As SpecialConfigurationParametric.StandardSpecialTypes = SpecialConfigurationParametric.StandardSpecialTypes.Special

#End Region 'Sub-Properties

#Region " Constructors and Destructors "
    Public Sub New()
        MyBase.New()
        DrawingSettings.LayerName = "Special Panel"
        Me.CalculationSpecifications = New StileAndRailWoodPanelCalculationSpecifications(Me)
    End Sub
#End Region 'Constructors and Destructors

#Region " Properties "
    Public Overrides ReadOnly Property StileAndRailPanelType() As AStileAndRailPanelParametric.StileAndRailPanelTypes
        Get
            Return StileAndRailPanelTypes.SpecialConfigurationPanel
        End Get
    End Property

    ''' <summary>
    ''' The Special Configuration object that is shown in the inside of the door.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property InsideSpecialConfiguration() As SpecialConfigurationParametric
        Get
            Return oInsideSpecialConfiguration
        End Get
        Set(ByVal Value As SpecialConfigurationParametric)
            oInsideSpecialConfiguration = Value
            OnPropertyChanged("InsideSpecialConfiguration")
        End Set
    End Property

    ''' <summary>
    ''' The collection of custom properties that relates to the inside object that is shown.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property CustomProperties() As Dictionary(Of String, Object)
        Get
            ' Requires InsideSpecialConfiguration to be set; the dictionary belongs to that
            ' object, not to the panel.
            Return Me.InsideSpecialConfiguration.CustomProperties
        End Get
        Set(ByVal value As Dictionary(Of String, Object))
            Me.InsideSpecialConfiguration.CustomProperties = Value
            OnPropertyChanged("CustomProperties")
        End Set
    End Property

    ''' <summary>
    ''' The standard shape type of standard panels that are inside sections. This property relates to the inside configuration object.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property StandardSpecialPanelType() As SpecialConfigurationParametric.StandardSpecialTypes
        Get
            Return oInsideSpecialConfigurationStandardType
        End Get
        Set(ByVal Value As SpecialConfigurationParametric.StandardSpecialTypes)
            ' Setting the type always runs the regeneration, even when the value is unchanged.
            If Value <> oInsideSpecialConfigurationStandardType Then
                oInsideSpecialConfiguration = Nothing
            End If
            oInsideSpecialConfigurationStandardType = Value
            RegenerateInsideSpecialConfiguration()
            OnPropertyChanged("StandardSpecialPanelType")
        End Set
    End Property

#End Region 'Properties

#Region " Methods "
    ''' <summary>
    ''' Determines the type of inside configuration object to create and the checks for the existing of the property.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RegenerateInsideSpecialConfiguration()
        ' A new object is built only when none exists. Changing the type afterwards clears the
        ' existing object first, so one of the matching type is built.
        If IsNothing(Me.InsideSpecialConfiguration) Then
            Select Case Me.StandardSpecialPanelType
                Case SpecialConfigurationParametric.StandardSpecialTypes.CrossBuck
                    Me.InsideSpecialConfiguration = New CrossBuckConfigurationParametric()
                Case SpecialConfigurationParametric.StandardSpecialTypes.CircleInsert
                    Me.InsideSpecialConfiguration = New CircleInsertConfigurationParametric()
                Case SpecialConfigurationParametric.StandardSpecialTypes.ThreeBottomTwoTop
                    Me.InsideSpecialConfiguration = New ThreeBottomTwoTopConfigurationParametric()
                Case SpecialConfigurationParametric.StandardSpecialTypes.ClippedCorners
                    Me.InsideSpecialConfiguration = New ClippedCornersConfigurationParametric()
                Case Else
                    Me.InsideSpecialConfiguration = New SpecialConfigurationParametric()
            End Select
        End If

        ' Runs on every call, so an object assigned from outside also gets this panel as its
        ' parent.
        Me.InsideSpecialConfiguration.ParentParametric = Me
    End Sub

    ''' <summary>
    ''' Gets the type eqal to AdvancedDrawingParametricTypes.SnRSpecialPanel
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property Type() As AdvancedDrawingParametricTypes
        Get
            Return AdvancedDrawingParametricTypes.SnRSpecialPanel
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
        MyBase.Recalculate(RecalculationSource, LastRecalculationSource, RecalculationDirection)

        ' Pushes the panel's freshly recalculated base values into the inside object before that
        ' object recalculates. Skipped when there is no inside object.
        If Not IsNothing(Me.InsideSpecialConfiguration) Then
            Me.InsideSpecialConfiguration.CopyFromExisting(Me)
            Me.InsideSpecialConfiguration.Recalculate(RecalculationSource, LastRecalculationSource, RecalculationDirection)
        End If
    End Sub

    ''' <summary>
    ''' Gets the layers required to draw the cut list version of this object.
    ''' </summary>
    ''' <returns>Returns an ArrayList of ComponentLayer objects.</returns>
    ''' <remarks></remarks>
    Public Overrides Function DrawMeLayers(Optional ByRef oALLayers As System.Collections.ArrayList = Nothing) As System.Collections.ArrayList
        Dim oAL As New ArrayList

        ' Only the inside configuration's layers are returned; no base panel layers are added
        ' here.
        If Not IsNothing(Me.InsideSpecialConfiguration) Then
            oAL.AddRange(Me.InsideSpecialConfiguration.DrawMeLayers(oALLayers))
        End If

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
        Dim oCopySpec As SnRSpecialPanelParametric = Nothing

        ' Works on a copy so the translation does not move the real panel.
        oCopySpec = New SnRSpecialPanelParametric
        oCopySpec.CopyFromExisting(Me)
        oCopySpec.Translate(New PointD(oCopySpec.StartX, oCopySpec.StartY), New PointD(XLocation, YLocation))
        oAL.AddRange(oCopySpec.DrawMeLayers(Nothing))

        ' Places the inside object's breakout to the right of the panel with a gap of 5. For
        ' example, Width 300 starting at X 0 puts it at X 305.
        XLocation += oCopySpec.Width + 5

        If Not IsNothing(oCopySpec.InsideSpecialConfiguration) Then
            oAL.AddRange(oCopySpec.InsideSpecialConfiguration.DrawComponentBreakout(XLocation, YLocation, DrawReporting, ReportingSettings))
        End If

        ' Undoes the shift. The caller's XLocation then changes only by whatever the inner
        ' breakout added to it.
        XLocation -= oCopySpec.Width + 5

        Return oAL
    End Function


    ''' <summary>
    ''' Copies all of the member variables from an existing objects to the current object.
    ''' </summary>
    ''' <param name="SourceObject">Object to be used as a source in copy.</param>
    ''' <remarks></remarks>
    Public Overloads Sub CopyFromExisting(ByVal SourceObject As SnRSpecialPanelParametric)
        MyBase.CopyFromExisting(SourceObject)
        ' Clones rather than shares the inside object, so edits to the copy leave the source
        ' untouched. A source without an inside configuration leaves this one without one.
        If IsNothing(SourceObject.oInsideSpecialConfiguration) Then
            Me.oInsideSpecialConfiguration = Nothing
        Else
            Me.oInsideSpecialConfiguration = SourceObject.oInsideSpecialConfiguration.Clone
        End If
    End Sub

    ''' <summary>
    ''' Create a copy of this object and returns it to the calling procedure
    ''' </summary>
    ''' <returns>Returns a new object of the same type with the same property values.</returns>
    ''' <remarks></remarks>
    Public Overloads Function Clone() As SnRSpecialPanelParametric
        Dim oAL As New SnRSpecialPanelParametric
        'Copy over the values

        oAL.CopyFromExisting(Me)

        Return oAL
    End Function


    Public Overrides Sub AppendCustomSerialization(ByVal Writer As System.Xml.XmlWriter, ByVal ForStandard As Boolean, ByVal ForHashCode As Boolean)
        ' Append each of the member variables for the baseclass
        MyBase.AppendCustomSerialization(Writer, ForStandard, ForHashCode)

        ' Append Each of the Member Variables for this class
        '----------------------------------------------------------------------------------------------------
        Writer.WriteStartElement("InsideSpecialConfigurationStandardType")
        ' Written first and always, as its integer value. On load this sets the type before the
        ' InsideSpecialConfiguration node is read, so regeneration creates the right subclass.
        Writer.WriteAttributeString("Value", CInt(oInsideSpecialConfigurationStandardType).ToString)
        Writer.WriteEndElement()
        ' Omitted when there is no inside object; loading then leaves it Nothing.
        If Not IsNothing(oInsideSpecialConfiguration) Then
            Writer.WriteStartElement("InsideSpecialConfiguration")
            Writer.WriteRaw(oInsideSpecialConfiguration.GetSerialization(ForStandard, ForHashCode))
            Writer.WriteEndElement()
        End If
    End Sub

    Public Overrides Function LoadCustomSerialization(ByVal SourceNode As System.Xml.XmlNode, ByVal FoundStandardValue As String, ByVal CheckPKUpdate As Boolean) As String
        Dim oStandardLoadString As String = ""

        'Before loading check if the source node can be loaded
        Select Case SourceNode.Name
            Case "InsideSpecialConfigurationStandardType"
                If FoundStandardValue.Length > 0 Then
                    oInsideSpecialConfigurationStandardType = Integer.Parse(FoundStandardValue)
                End If

            Case "InsideSpecialConfiguration"
                If IsNothing(Me.InsideSpecialConfiguration) Then
                    Me.RegenerateInsideSpecialConfiguration()
                End If
                ' The raw serialization written by AppendCustomSerialization is this node's single
                ' child, hence FirstChild.
                Me.InsideSpecialConfiguration.LoadSerialization(SourceNode.FirstChild, CheckPKUpdate)

            Case Else
                oStandardLoadString &= MyBase.LoadCustomSerialization(SourceNode, FoundStandardValue, CheckPKUpdate)

        End Select

        Return oStandardLoadString

    End Function

    Public Overrides Function GetChildADPs(ByVal SearchRecursively As Boolean) As AAdvacnedDrawingParametric()
        'Use a List to handle the logic easier
        Dim oADPs As New List(Of AAdvacnedDrawingParametric)(MyBase.GetChildADPs(SearchRecursively))

        ' The inside object counts as a child; its own children are added only when searching
        ' recursively.
        If Not IsNothing(oInsideSpecialConfiguration) Then
            oADPs.Add(oInsideSpecialConfiguration)
            If SearchRecursively Then
                oADPs.AddRange(oInsideSpecialConfiguration.GetChildADPs(SearchRecursively))
            End If
        End If
    
        Return oADPs.ToArray

    End Function
#End Region 'Methods

End Class
