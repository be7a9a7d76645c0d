''' <summary>
''' Grille bar drawing that records how far the bar crosses the grille. LoadFromGrilleBar derives
''' this from the source bar's touch flags.
''' </summary>
Public MustInherit Class AGrilleBarParametric
    Inherits AEUEFParametric

#Region "Constructors"
    Public Sub New()
        ' Every grille bar starts with a forward diagonal fill, so it draws hatched unless a
        ' caller changes the fill.
        MyBase.FillStyle = Controls.RenderControl.Primes.PrimeFill.FillDiagForward
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Enumerates the possible routes this bar may take
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum GrilleBarBisectionTypes
        ''' <summary>
        ''' NotSpecified stays in place until a bar is loaded. Serialization stores the integer
        ''' value, so reordering or inserting members changes how saved files load.
        ''' </summary>
        NotSpecified
        FullBisection
        PartialBisection
        NoBisection
    End Enum

    Private oBisectionType As GrilleBarBisectionTypes = GrilleBarBisectionTypes.NotSpecified
    ''' <summary>
    ''' The type of bisection this bar performs on a grille
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property BisectionType() As GrilleBarBisectionTypes
        Get
            Return oBisectionType
        End Get
        Set(ByVal Value As GrilleBarBisectionTypes)
            ' Notifies only on a real change, so reloading a bar with the same bisection raises no
            ' event.
            If oBisectionType <> Value Then
                oBisectionType = Value
                OnPropertyChanged("BisectionType")
            End If
        End Set
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Extends the base functionality to determine the bisection type of the bar
    ''' </summary>
    ''' <param name="SourceBar">The bar to load geometry and bisection information from the parametric</param>
    ''' <returns>True if successful, false if failed</returns>
    ''' <remarks></remarks>
    Public Overridable Function LoadFromGrilleBar(ByVal SourceBar As WeltaRia.GrilleBar) As Boolean
        'remove the current components
        Components.Clear()

        'determine the bisection type
        If SourceBar.StartTouch And SourceBar.EndTouch Then
            'full bisection
            BisectionType = GrilleBarBisectionTypes.FullBisection
        ElseIf SourceBar.StartTouch Or SourceBar.EndTouch Then
            'partial bisection
            BisectionType = GrilleBarBisectionTypes.PartialBisection
        Else
            'no bisection
            BisectionType = GrilleBarBisectionTypes.NoBisection
        End If

        'load the geometry
        Dim CurSegment As WeltaRia.ISegment
        ' Each source segment becomes one component. Segment types other than Line and Radius are
        ' skipped, so they leave no geometry.
        Dim CurComp As IComponent
        For Each CurSegment In SourceBar.GrilleBarSegments
            ' Resetting on every pass stops a skipped segment from adding the previous segment's
            ' component a second time.
            CurComp = Nothing
            Select Case CurSegment.SegmentType
                Case ParadigmPlus.SegmentTypes.Line
                    CurComp = New LineComponent(DirectCast(CurSegment, LineSegment))
                Case ParadigmPlus.SegmentTypes.Radius
                    CurComp = New RadiusComponent(DirectCast(CurSegment, RadiusSegment), True)
            End Select
            If Not IsNothing(CurComp) Then Components.Add(CurComp)
        Next

        'sort the components clockwise
        SortComponentsClockwise()

        'update the properties off the components
        RecalcuatePropertiesFromComponents()

        'return
        Return True

    End Function

    ''' <summary>
    ''' Extends the base recalculate to make this drawing parametric fire the recalculated event
    ''' </summary>
    ''' <param name="RecalculationSource">The original ADP that the recalculation started with</param>
    ''' <param name="LastRecalculationSource">The ADP that parented this ADP for the recalculation</param>
    ''' <param name="RecalculationDirection">The direction state of the current recalculation</param>
    ''' <remarks></remarks>
    Protected Overrides Sub EUEFManagerRecalculate(ByVal RecalculationSource As AAdvacnedDrawingParametric, ByVal LastRecalculationSource As AAdvacnedDrawingParametric, ByVal RecalculationDirection As RecalculationDirections)
        'call the base function
        MyBase.EUEFManagerRecalculate(RecalculationSource, LastRecalculationSource, RecalculationDirection)

        'raise the recalculated event
        OnRecalculated(RecalculationSource, LastRecalculationSource, RecalculationDirection)

        'check if syncing back is enabled
        If MyBase.SyncingEnabled Then OnSyncToWindowRequestedFromRecalculation(RecalculationSource, LastRecalculationSource, RecalculationDirection)

    End Sub

#Region "Serialization"

    ''' <summary>
    ''' Extends the base functionality of the window rectangle to serialize the bisection type
    ''' </summary>
    ''' <param name="Writer">The writer to dump the content into</param>
    ''' <param name="ForStandard">Flag for if this is being used both for the standard serialization</param>
    ''' <param name="ForHashCode">Flag for if this is being used both for the hash code serialization</param>
    ''' <remarks></remarks>
    Public Overrides Sub AppendCustomSerialization(ByVal Writer As System.Xml.XmlWriter, ByVal ForStandard As Boolean, ByVal ForHashCode As Boolean)

        'add in the base functionality
        MyBase.AppendCustomSerialization(Writer, ForStandard, ForHashCode)

        'write out the bisection type
        Writer.WriteStartElement("BisectionType")
        ' Written as the enum's integer value, not its name, to match what the loader reads back.
        Writer.WriteAttributeString("Value", CInt(BisectionType).ToString)
        Writer.WriteEndElement()

    End Sub

    ''' <summary>
    ''' Extends the base functionality to handle loading the bisection type from the serialization
    ''' </summary>
    ''' <param name="SourceNode">The source node to pull the data from</param>
    ''' <param name="FoundStandardValue">The standard serialized value of the node if found. If this is not null, then the standard load was applied</param>
    ''' <param name="CheckPKUpdate">Boolean switch to flag if the window update should be called</param>
    ''' <returns>String containing any errors that should be logged</returns>
    ''' <remarks></remarks>
    Public Overrides Function LoadCustomSerialization(ByVal SourceNode As System.Xml.XmlNode, ByVal FoundStandardValue As String, ByVal CheckPKUpdate As Boolean) As String

        'declare the error string
        Dim strError As String = ""

        'determine the node name
        Select Case SourceNode.Name
            Case "BisectionType"
                ' The stored text is the integer written by AppendCustomSerialization.
                BisectionType = FoundStandardValue

            Case Else
                ' Node names not handled here go to the base, and its errors are added to this
                ' one's.
                strError &= MyBase.LoadCustomSerialization(SourceNode, FoundStandardValue, CheckPKUpdate)

        End Select

        'return the error
        Return strError

    End Function

#End Region

#End Region

End Class

''' <summary>
''' Grille bar parametric object that is reasonably shaped but cannot perform custom shape moves or adjustments
''' update directly off the grille geometry
''' </summary>
''' <remarks></remarks>
Public Class GenericGrilleBarParametric
    Inherits AGrilleBarParametric

#Region "Methods"

    ''' <summary>
    ''' Base profile geometry check functionality. This override allows the basic checking as well as allowing the standard shape checking function
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function IsValidToRecalculate() As Boolean

        'call the base function
        If Not MyBase.IsValidToRecalculate() Then Return False

        'call the shape check function
        If IsShapeValidToRecalculate() Then Return True

        ' Valid only when both the base checks and the shape check pass.
        Return False

    End Function

#End Region

End Class
