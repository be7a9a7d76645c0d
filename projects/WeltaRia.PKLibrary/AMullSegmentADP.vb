''' <summary>
''' Data holder object for segmented ADPs that stores the geometry for each segment of a segmented shape
''' </summary>
''' <remarks>
''' This will only be consumed by implementations of the ASegmentedMullADP class.
''' </remarks>
Public Class AMullSegmentADP
    Inherits AMullADP

    ''' <summary>
    ''' gBoundingADPID holds an ID loaded from XML until RegisterReferences resolves it to an
    ''' object.
    ''' </summary>
    Private oBoundingADP As AAdvacnedDrawingParametric = Nothing
    Private gBoundingADPID As System.Guid = Guid.Empty
    ''' <summary>
    ''' Gets or sets a reference to the ADP as the sectionalized shape.  Must also have assigned a reference to the ADP first.
    ''' </summary>
    Public Property BoundingADP() As AAdvacnedDrawingParametric
        Get
            Return oBoundingADP
        End Get
        Set(ByVal value As AAdvacnedDrawingParametric)
            If Not oBoundingADP Is value Then
                oBoundingADP = value
                OnPropertyChanged("BoundingADP")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets the id of the bounding ADP object
    ''' </summary>
    ''' <remarks>
    ''' This property is used in serialization of extension objects
    ''' </remarks>
    Public Property BoundingADPID() As System.Guid
        Get
            ' Once a bounding ADP is assigned, its ID takes precedence over the stored one.
            If IsNothing(BoundingADP) Then
                Return gBoundingADPID
            Else
                Return BoundingADP.ID
            End If
        End Get
        Protected Set(ByVal value As Guid)
            If gBoundingADPID <> value Then
                gBoundingADPID = value
                OnPropertyChanged("BoundingADPID")
            End If
        End Set
    End Property

    Private m_oSegmentedADP As AAdvacnedDrawingParametric = Nothing
    ''' <summary>
    ''' Specifies that ADP that this segment belongs to
    ''' </summary>
    Public Property SegmentedADP() As AAdvacnedDrawingParametric
        Get
            Return Me.m_oSegmentedADP
        End Get
        Set(ByVal Value As AAdvacnedDrawingParametric)
            If Me.m_oSegmentedADP IsNot Value Then
                Me.m_oSegmentedADP = Value
                Me.OnPropertyChanged("SegmentedADP")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Allow the intersection of the bounding ADP and the model geometry to be recalculated.
    ''' </summary>
    ''' <param name="RecalculationSource">The ADP that was the original source of the recalculation within the ADP tree</param>
    ''' <param name="LastRecalculationSource">The AAdvacnedDrawingParametric that is requested the recalculation.</param>
    Protected Overrides Sub EUEFManagerRecalculate(ByVal RecalculationSource As AAdvacnedDrawingParametric, ByVal LastRecalculationSource As AAdvacnedDrawingParametric, ByVal RecalculationDirection As RecalculationDirections)
        MyBase.EUEFManagerRecalculate(RecalculationSource, LastRecalculationSource, RecalculationDirection)

        ' Unless the recalculation is FromCurrent, it is relayed to the parent as FromChild with
        ' this segment as the last source, so the parent rebuilds its overall shape. When the
        ' parent itself drives the loop, its guard flag absorbs the call.
        If Me.m_oSegmentedADP IsNot Nothing And RecalculationDirection <> RecalculationDirections.FromCurrent Then
            'Force a recalculate when adding the mull so that all other measurements are set before any syncing occurrs
            Me.m_oSegmentedADP.Recalculate(RecalculationSource, Me, RecalculationDirections.FromChild)
        End If

        ' Notifications and window syncing happen only after the parent has been updated.
        OnRecalculated(RecalculationSource, LastRecalculationSource, RecalculationDirection)

        If Me.SyncingEnabled Then
            OnSyncToWindowRequestedFromRecalculation(RecalculationSource, LastRecalculationSource, RecalculationDirection)
        End If
    End Sub

    ''' <summary>
    ''' Explicitely prevents syncing for a pair of measurements
    ''' </summary>
    ''' <param name="PropertyName">The unique key used to denote that a property has changed</param>
    ''' <param name="TargetOther">The member variable that the property was trying to be synced to</param>
    ''' <returns>Returns True if syncing is required for the property</returns>
    ''' <remarks>
    ''' This method should not included syncing logic
    ''' </remarks>
    Protected Overrides Function IsSyncRequiredForOther(ByVal PropertyName As String, ByVal TargetOther As Object) As Boolean
        Select Case PropertyName
            ' The extent along the mull axis belongs to the parent's split, so it is never synced
            ' for that axis. The cross-axis measurements still sync through the base.
            Case Is = "Width", "StartX"
                If MullOrientation = MullOrientations.Horizontal Then Return False
            Case Is = "Height", "StartY"
                If MullOrientation = MullOrientations.Vertical Then Return False
        End Select

        Return MyBase.IsSyncRequiredForOther(PropertyName, TargetOther)
    End Function

    ''' <summary>
    ''' prevents syncing for a pair of measurements
    ''' </summary>
    ''' <param name="PropertyName">The unique key used to denote that a property has changed</param>
    ''' <param name="TargetObject">The member variable that the property was trying to be synced to</param>
    ''' <remarks>
    ''' This method should not included syncing logic
    ''' </remarks>
    Protected Overrides Sub SyncToAssignedOther(ByVal PropertyName As String, ByVal TargetObject As Object)
        Select Case PropertyName
            ' The same axis rule as IsSyncRequiredForOther applies when writing to the model.
            Case Is = "Width", "StartX"
                'This ADP should never change the start x and the width in the model
                If MullOrientation = MullOrientations.Horizontal Then Return
            Case Is = "Height", "StartY"
                'This ADP should never change the start y and the height in the model
                If MullOrientation = MullOrientations.Vertical Then Return
        End Select

        MyBase.SyncToAssignedOther(PropertyName, TargetObject)
    End Sub

    ''' <summary>
    ''' prevents syncing for a pair of measurements
    ''' </summary>
    ''' <param name="PropertyName">The unique key used to denote that a property has changed</param>
    ''' <param name="TargetOther">The member variable that the property was trying to be synced to</param>
    ''' <remarks>
    ''' This method performs all the appropriate syncing logic.
    ''' </remarks>
    Protected Overrides Sub SyncFromAssignedOther(ByVal PropertyName As String, ByVal TargetOther As Object)
        Select Case PropertyName
            ' The same axis rule applies when reading from the model, so the parent-assigned
            ' extent is not overwritten.
            Case Is = "Width", "StartX"
                'This ADP should never change the start x and the width in the model
                If MullOrientation = MullOrientations.Horizontal Then Return
            Case Is = "Height", "StartY"
                'This ADP should never change the start y and the height in the model
                If MullOrientation = MullOrientations.Vertical Then Return
        End Select

        MyBase.SyncFromAssignedOther(PropertyName, TargetOther)
    End Sub

    Public Overrides Sub AppendCustomSerialization(ByVal Writer As System.Xml.XmlWriter, ByVal ForStandard As Boolean, ByVal ForHashCode As Boolean)
        MyBase.AppendCustomSerialization(Writer, ForStandard, ForHashCode)

        ' The element is written only when a bounding ADP is set. Without it, nothing is saved,
        ' even if an ID was loaded earlier.
        If Not Me.BoundingADP Is Nothing Then
            Writer.WriteStartElement("BoundingADPID", Nothing)
            Writer.WriteAttributeString("Value", Me.BoundingADP.ID.ToString())
            Writer.WriteEndElement()
        End If
    End Sub

    Public Overrides Function LoadCustomSerialization(ByVal SourceNode As System.Xml.XmlNode, ByVal FoundStandardValue As String, ByVal CheckPKUpdate As Boolean) As String
        Dim strBuilder As String = ""
        Select Case SourceNode.Name
            Case Is = "BoundingADPID"
                ' New Guid throws on a malformed string. Only the ID is stored here; the object is
                ' linked in RegisterReferences.
                BoundingADPID = New Guid(FoundStandardValue)
            Case Else
                strBuilder &= MyBase.LoadCustomSerialization(SourceNode, FoundStandardValue, CheckPKUpdate)
        End Select

        Return strBuilder
    End Function

    Public Overrides Sub RegisterReferences(ByVal Settings As ADPRegisterReferencesSettings)
        MyBase.RegisterReferences(Settings)

        ' Resolution runs only with no live bound and a non-empty ID, and the first ADP with that
        ' ID wins. With no match, BoundingADP stays Nothing and the parent builds a default
        ' rectangle.
        If BoundingADP Is Nothing AndAlso BoundingADPID <> Guid.Empty Then
            For Each oADP As AAdvacnedDrawingParametric In Settings.ADPs
                If oADP.ID = BoundingADPID Then
                    BoundingADP = oADP
                    Exit For
                End If
            Next
        End If
    End Sub
End Class
