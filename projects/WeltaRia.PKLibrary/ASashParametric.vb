' Models a sash as a parametric outline that owns a single glass unit placed at an offset inside
' it. CreateChildADPs creates that glass on demand. Recalculation keeps the two shapes tied in
' both directions: a change from the glass rebuilds the sash outline by inverse offset, and the
' sash then re-derives the glass. The glass also joins child enumeration, drawing and XML
' serialization under a "Glass" element.
Imports System.Xml

''' <summary>
''' Abstract class that defines the Sash Parametric object type
''' </summary>
Public MustInherit Class ASashParametric
    Inherits AEUEFParametric

    ''' <summary>
    ''' Nothing until CreateChildADPs or a load supplies it.
    ''' </summary>
    Private oGlass As AGlassParametric = Nothing

    Public Sub New()
        MyBase.New()

        SubUnitCreationAttributes.SubUnitType = SubUnitTypes.Sash
        SubUnitCreationAttributes.SubUnitName = "Sash"

    End Sub

    ''' <summary>
    ''' Gets or sets the Glass Unit for this sash
    ''' </summary>
    Public Property Glass As AGlassParametric
        Get
            Return oGlass
        End Get
        Set(ByVal value As AGlassParametric)
            ' The change notification is raised only when a different glass instance is assigned.
            If oGlass IsNot value Then
                oGlass = value
                OnPropertyChanged("Glass")
            End If

        End Set
    End Property


    Public Overrides Sub CreateChildADPs()
        MyBase.CreateChildADPs()

        ' Glass is created only when none exists, so repeated calls keep a created or loaded
        ' glass; the new one takes the sash's Shape and an offset of 1 on each side before the
        ' added event is raised.
        If Glass Is Nothing Then
            Glass = New GenericGlassParametric()
            Glass.Shape = Shape
            Glass.AssignedOffsetSettings = New OffsetSettings(1, 1, 1, 1)
            OnSubParametricAdded(Me, Me.Glass)

        End If


    End Sub


    Public Overrides ReadOnly Property SubUnitType As SubUnitTypes
        Get
            Return SubUnitTypes.Sash
        End Get
    End Property

    Public Overrides Function GetChildADPs(ByVal SearchRecursively As Boolean) As AAdvacnedDrawingParametric()
        Dim ReturnADPs As New List(Of AAdvacnedDrawingParametric)(MyBase.GetChildADPs(SearchRecursively))

        ' Glass is included only once set by CreateChildADPs or a load.
        If Glass IsNot Nothing Then
            ReturnADPs.Add(Glass)
            If SearchRecursively = True Then
                ReturnADPs.AddRange(Glass.GetChildADPs(SearchRecursively))
            End If
        End If

        Return ReturnADPs.ToArray

    End Function


    Protected Overrides Sub EUEFManagerRecalculate(ByVal RecalculationSource As AAdvacnedDrawingParametric, ByVal LastRecalculationSource As AAdvacnedDrawingParametric, ByVal RecalculationDirection As RecalculationDirections)
        Dim bDidFromChildRecalc As Boolean = False

        ' From a child, the sash outline is rebuilt from the glass with its offsets inverted,
        ' before the base recalculation runs on it.
        If RecalculationDirection = RecalculationDirections.FromChild Then

            SimpleCopyFromExisting(Glass.GenerateOffsetShape(Glass.AssignedOffsetSettings.GenerateInverseOffsetSettings()))
            bDidFromChildRecalc = True

        End If

        MyBase.EUEFManagerRecalculate(RecalculationSource, LastRecalculationSource, RecalculationDirection)

        ' The glass is then re-derived from the recalculated sash outline and recalculated as a
        ' child, with this sash named as the last source.
        If Glass IsNot Nothing Then
            Glass.SimpleCopyFromExisting(GenerateOffsetShape(Glass.AssignedOffsetSettings))
            Glass.Recalculate(RecalculationSource, Me, RecalculationDirections.FromParent)
        End If

        ' Notification comes after the glass update, and the window sync request is sent only when
        ' syncing is enabled.
        OnRecalculated(RecalculationSource, LastRecalculationSource, RecalculationDirection)

        If SyncingEnabled = True Then
            OnSyncToWindowRequestedFromRecalculation(RecalculationSource, LastRecalculationSource, RecalculationDirection)
        End If


    End Sub

    Public Overrides Function DrawMeLayers(Optional ByRef oALLayers As System.Collections.ArrayList = Nothing) As ArrayList
        Dim oAL As New ArrayList(MyBase.DrawMeLayers(oALLayers))

        ' Glass layers are appended after the sash's own layers, and only when child drawing is
        ' on.
        If DrawChildrenParametrics = True Then
            If Glass IsNot Nothing Then
                oAL.AddRange(Glass.DrawMeLayers(oALLayers))
            End If
        End If

        Return oAL

    End Function

    Public Overrides Sub AppendCustomSerialization(ByVal Writer As System.Xml.XmlWriter, ByVal ForStandard As Boolean, ForHashCode As Boolean)
        MyBase.AppendCustomSerialization(Writer, ForStandard, ForHashCode)

        Dim oGSP As New GenericSashParametric()

        ' The element is written only when a glass exists, so a sash loaded without one keeps
        ' Glass as Nothing until CreateChildADPs runs.
        If Glass IsNot Nothing Then
            Writer.WriteStartElement("Glass", Nothing)
            Writer.WriteRaw(Glass.GetSerialization(ForStandard, ForHashCode))
            Writer.WriteEndElement()
        End If

    End Sub

    Public Overrides Function LoadCustomSerialization(ByVal SourceNode As System.Xml.XmlNode, ByVal FoundStandardValue As String, CheckPKUpdate As Boolean) As String
        Dim oReturnString As String = ""
        Select Case SourceNode.Name
            Case "Glass"
                ' Reads the single wrapped child and re-parents the glass to this sash; other
                ' names go to the base class.
                Glass = GetADPFromSerialization(SourceNode.FirstChild, CheckPKUpdate)
                Glass.ParentADP = Me
            Case Else
                oReturnString &= MyBase.LoadCustomSerialization(SourceNode, FoundStandardValue, CheckPKUpdate)
        End Select

        Return oReturnString
    End Function

End Class

''' <summary>
''' provides a generic object type for instantiating parametric Sash objects
''' </summary>
Public Class GenericSashParametric
    Inherits ASashParametric

    Public Sub New()
        MyBase.New()

    End Sub

    ''' <summary>
    ''' Same rule as the glass: both the base conditions and a valid shape are required.
    ''' </summary>
    Public Overrides Function IsValidToRecalculate() As Boolean
        If MyBase.IsValidToRecalculate = False Then
            Return False
        Else
            If IsShapeValidToRecalculate() = True Then
                Return True
            Else
                Return False
            End If
        End If
    End Function

End Class
