' Groups a set of drawing parametrics under one manager that then behaves as a single EUEF for the
' whole group. On recalculation, it merges the members' line and radius components into one shape
' and takes its outer perimeter. It then either builds a grid sizing manager from the members
' (when ManageSizing is on) or copies that perimeter onto itself. After that, base EUEF
' recalculation runs, and the stored matchings are pushed to members. RawADPs, ADPLockedStates,
' ADPMatchings and the AssignedADPsChanged flag are the shared state; any membership change marks
' the sizing manager for regeneration. Locked states and matchings are saved as member IDs and
' resolved against RawADPs on load, so RawADPs must already be loaded when those nodes are read.
Imports WeltaRia.PKLibrary.AAdvacnedDrawingParametric
Imports WeltaRia.DrawingManagement.Drawing
Imports System.Xml
Public MustInherit Class AADPGroupManager
    Inherits AEUEFParametric

#Region "Constructors"
    Public Sub New()
        MyBase.New()
    End Sub
#End Region

#Region "Public Properties"
    ''' <summary>
    ''' When True, recalculation drives the members through a generated grid sizing manager.
    ''' Recalculation can switch it back to False by itself, when the members form separate shapes
    ''' or the grid cannot be generated.
    ''' </summary>
    Private bManageSizing As Boolean = False
    Public Property ManageSizing() As Boolean
        Get
            Return Me.bManageSizing
        End Get
        Set(ByVal Value As Boolean)
            ' Assigning the current value exits early, so handlers only see real changes.
            If Me.bManageSizing = Value Then Exit Property
            Me.bManageSizing = Value
            Me.OnManageSizingChanged()
            Me.OnPropertyChanged("ManageSizing")
        End Set
    End Property

    ''' <summary>
    ''' Created on demand in EUEFManagerRecalculate from RawADPs, the outer perimeter and the lock
    ''' states. It is Nothing whenever sizing is not managed or generation failed.
    ''' </summary>
    Private oSizingManager As AADPGridManager = Nothing
    Public Property SizingManager() As AADPGridManager
        Get
            Return Me.oSizingManager
        End Get
        Protected Set(ByVal value As AADPGridManager)
            If Me.oSizingManager Is value Then Exit Property
            Me.oSizingManager = value
            Me.OnPropertyChanged("SizingManager")
        End Set
    End Property

    ''' <summary>
    ''' Member list of the group; AddADP rejects duplicates, and its order is the order members are
    ''' serialized in.
    ''' </summary>
    Private oRawADPs As New List(Of AAdvacnedDrawingParametric)
    Protected ReadOnly Property RawADPs() As List(Of AAdvacnedDrawingParametric)
        Get
            Return Me.oRawADPs
        End Get
    End Property

    ''' <summary>
    ''' Per-member lock flag, handed to AADPGridManager.GenerateFromRawADPs when the sizing grid is
    ''' built.
    ''' </summary>
    Private oADPLockedStates As New Dictionary(Of AAdvacnedDrawingParametric, Boolean)
    Protected ReadOnly Property ADPLockedStates() As Dictionary(Of AAdvacnedDrawingParametric, Boolean)
        Get
            Return Me.oADPLockedStates
        End Get
    End Property

    ''' <summary>
    ''' Returns a new array on each call, so iterating it is unaffected by later AddADP or RemoveADP
    ''' calls.
    ''' </summary>
    Public ReadOnly Property ADPs() As AAdvacnedDrawingParametric()
        Get
            Return Me.RawADPs.ToArray
        End Get
    End Property

    ''' <summary>
    ''' Key is a member that is matched to each member in its list. Recalculation calls
    ''' Key.MatchToADP for every listed target, and ApplyReverseMatchings walks the same lists in
    ''' the opposite direction.
    ''' </summary>
    Private oADPMatchings As New Dictionary(Of AAdvacnedDrawingParametric, List(Of AAdvacnedDrawingParametric))
    Protected ReadOnly Property ADPMatchings() As Dictionary(Of AAdvacnedDrawingParametric, List(Of AAdvacnedDrawingParametric))
        Get
            Return Me.oADPMatchings
        End Get
    End Property

    Private oSizingMethod As ADPGroupSizingMethods = ADPGroupSizingMethods.KeepSize
    Public Property SizingMethod() As ADPGroupSizingMethods
        Get
            Return Me.oSizingMethod
        End Get
        Set(ByVal Value As ADPGroupSizingMethods)
            If Me.oSizingMethod = Value Then Exit Property
            Me.oSizingMethod = Value
            Me.OnSizingMethodChanged()
            Me.OnPropertyChanged("SizingMethod")
        End Set
    End Property

    ''' <summary>
    ''' Dirty flag set whenever membership changes or members are loaded. EUEFManagerRecalculate
    ''' then resets the sizing manager and clears the flag once a new one has been attempted.
    ''' </summary>
    Private bAssignedADPsChanged As Boolean = False
    Protected Property AssignedADPsChanged() As Boolean
        Get
            Return Me.bAssignedADPsChanged
        End Get
        Set(ByVal value As Boolean)
            If Me.bAssignedADPsChanged = value Then Exit Property
            Me.bAssignedADPsChanged = value
            Me.OnPropertyChanged("AssignedADPsChanged")
        End Set
    End Property
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Returns False for a member already present and leaves its lock state untouched. Otherwise it
    ''' parents the ADP to this group, records or overwrites its lock flag, and marks membership as
    ''' changed.
    ''' </summary>
    Public Function AddADP(ByVal SourceADP As AAdvacnedDrawingParametric, ByVal Locked As Boolean) As Boolean
        If Not Me.RawADPs.Contains(SourceADP) Then
            Me.RawADPs.Add(SourceADP)
            SourceADP.ParentADP = Me
            Me.ADPLockedStates.Item(SourceADP) = Locked
            Me.AssignedADPsChanged = True
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Detaches the ADP completely: clears its parent, drops its lock flag, and removes it both as
    ''' a matching key and from every other key's target list. A key whose list becomes empty stays
    ''' in ADPMatchings.
    ''' </summary>
    Public Function RemoveADP(ByVal SourceADP As AAdvacnedDrawingParametric) As Boolean
        If Me.RawADPs.Contains(SourceADP) Then
            Me.RawADPs.Remove(SourceADP)
            SourceADP.ParentADP = Nothing
            Me.ADPLockedStates.Remove(SourceADP)
            If Me.ADPMatchings.ContainsKey(SourceADP) Then Me.ADPMatchings.Remove(SourceADP)
            ' Only the value lists are changed inside this loop, never the dictionary itself, so
            ' the enumeration stays valid.
            For Each oADPMatching As KeyValuePair(Of AAdvacnedDrawingParametric, List(Of AAdvacnedDrawingParametric)) In Me.ADPMatchings
                If oADPMatching.Value.Contains(SourceADP) Then oADPMatching.Value.Remove(SourceADP)
            Next
            Me.AssignedADPsChanged = True
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Both ADPs must already be members. Duplicate pairs are not filtered: calling this twice with
    ''' A and B leaves A mapped to [B, B], and each RemoveADPMatching call removes only one of them.
    ''' </summary>
    Public Function AddADPMatching(ByVal MatchingADP As AAdvacnedDrawingParametric, ByVal MatchToADP As AAdvacnedDrawingParametric) As Boolean
        If Me.RawADPs.Contains(MatchingADP) And Me.RawADPs.Contains(MatchToADP) Then
            If Not Me.ADPMatchings.ContainsKey(MatchingADP) Then Me.ADPMatchings.Add(MatchingADP, New List(Of AAdvacnedDrawingParametric))
            If Me.ADPMatchings.ContainsKey(MatchingADP) Then
                Me.ADPMatchings.Item(MatchingADP).Add(MatchToADP)
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Removes the first occurrence of the target only, and keeps the key even when its list
    ''' becomes empty.
    ''' </summary>
    Public Function RemoveADPMatching(ByVal MatchingADP As AAdvacnedDrawingParametric, ByVal MatchToADP As AAdvacnedDrawingParametric) As Boolean
        If Me.ADPMatchings.ContainsKey(MatchingADP) AndAlso _
            Me.ADPMatchings.Item(MatchingADP).Contains(MatchToADP) Then
            Me.ADPMatchings.Item(MatchingADP).Remove(MatchToADP)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns Nothing, not an empty array, when the ADP was never given a matching. A key whose
    ''' targets were all removed yields an empty array.
    ''' </summary>
    Public Function GetADPMatchings(ByVal MatchingADP As AAdvacnedDrawingParametric) As AAdvacnedDrawingParametric()
        If Me.ADPMatchings.ContainsKey(MatchingADP) Then
            Return Me.ADPMatchings.Item(MatchingADP).ToArray
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Discards the current sizing grid so the next recalculation regenerates it, and reassigns
    ''' every member's ParentADP back to this group. Does nothing when no grid exists.
    ''' </summary>
    Public Sub ResetSizingManager()

        If Not Me.SizingManager Is Nothing Then
            ' The handler is detached before Dispose, so the discarded grid can no longer forward
            ' validation errors to this group.
            RemoveHandler Me.SizingManager.ValidationErrorOccured, AddressOf Me.SizingManagerValidationErrorOccured

            Me.SizingManager.Dispose()
            Me.SizingManager = Nothing

            For Each oADP As AAdvacnedDrawingParametric In Me.RawADPs
                oADP.ParentADP = Me
            Next
        End If
    End Sub
#End Region

#Region "MustInherit Properties"
    ''' <summary>
    ''' Reported as a group manager. The sizing pass only descends into cells whose type is
    ''' GridManager, so a nested group is not re-sized through that path.
    ''' </summary>
    Public Overrides ReadOnly Property ADPManagerType() As ADPManagerTypes
        Get
            Return ADPManagerTypes.GroupManager
        End Get
    End Property
#End Region

#Region "Protected Methods"

    ''' <summary>
    ''' Recursively recalculates members that are matched back to SourceADP. For example, with
    ''' matchings A→[B] and B→[C], a call for A recalculates B if B.MatchToADP(A) reports a change,
    ''' then recurses with B, and recalculates C if C.MatchToADP(B) reports one. Deeper calls always
    ''' pass this group and FromParent instead of the incoming source and direction.
    ''' </summary>
    Private Sub ApplyReverseMatchings(ByVal RecalculationSource As AAdvacnedDrawingParametric, ByVal LastRecalculationSource As AAdvacnedDrawingParametric, ByVal RecalculationDirection As RecalculationDirections, ByVal SourceADP As AAdvacnedDrawingParametric)
        If Me.ADPMatchings.ContainsKey(SourceADP) Then
            For Each oADP As AAdvacnedDrawingParametric In Me.ADPMatchings.Item(SourceADP)
                Dim bContinue As Boolean = False
                If oADP.MatchToADP(SourceADP) Then bContinue = True
                If bContinue Then
                    oADP.Recalculate(RecalculationSource, Me, RecalculationDirections.FromParent)
                    Me.ApplyReverseMatchings(RecalculationSource, Me, RecalculationDirections.FromParent, oADP)
                End If
            Next
        End If
    End Sub
#End Region

#Region "Private Properties"
    Private bSuppressSizingMethodNotification As Boolean = False
#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Uses the current SizingManager as the root, so it must only be called when a grid exists, as
    ''' OnSizingMethodChanged checks.
    ''' </summary>
    Private Function ApplySizingMethodToSizingManager() As Boolean
        Return Me.ApplySizingMethodToSizingManager(Me.SizingManager)
    End Function

    ''' <summary>
    ''' Copies the row and column sizing methods of this group's SizingManager onto
    ''' SourceGridManager, then recurses depth-first into nested grid managers found in its cells.
    ''' Returns True when either method differed, so the caller knows to recalculate that grid.
    ''' Called with the SizingManager itself, nothing differs and False is returned.
    ''' </summary>
    Private Function ApplySizingMethodToSizingManager(ByVal SourceGridManager As AADPGridManager) As Boolean
        Dim bApplyRecalculation As Boolean = False

        'Safety check - since an EUEF is a grid manager, it will be the grid manager on itself so shortcut ahead to the sizing.
        'Make the grid scale row and column but not EUEFs
        If Me.SizingManager.RowSizingMethod <> SourceGridManager.RowSizingMethod Then
            ' Example: the root grid has rows set to GrowSize and a nested grid has KeepSize, so
            ' the nested grid switches to GrowSize and the result becomes True. A root value other
            ' than KeepSize or GrowSize copies nothing but still flags a recalculation.
            Select Case Me.SizingManager.RowSizingMethod
                Case ADPGridSizingMethods.KeepSize : SourceGridManager.RowSizingMethod = ADPGridSizingMethods.KeepSize
                Case ADPGridSizingMethods.GrowSize : SourceGridManager.RowSizingMethod = ADPGridSizingMethods.GrowSize
            End Select
            bApplyRecalculation = True
        End If

        If Me.SizingManager.ColumnSizingMethod <> SourceGridManager.ColumnSizingMethod Then
            Select Case Me.SizingManager.ColumnSizingMethod
                Case ADPGridSizingMethods.KeepSize : SourceGridManager.ColumnSizingMethod = ADPGridSizingMethods.KeepSize
                Case ADPGridSizingMethods.GrowSize : SourceGridManager.ColumnSizingMethod = ADPGridSizingMethods.GrowSize
            End Select
            bApplyRecalculation = True
        End If

        ' Cells are not walked when the grid passed in is itself one of the group's members.
        If Not Me.RawADPs.Contains(CType(SourceGridManager, AAdvacnedDrawingParametric)) Then
            For iRow As Integer = 0 To SourceGridManager.RowCount - 1
                For iColumn As Integer = 0 To SourceGridManager.ColumnCount - 1
                    Dim oADP As AAdvacnedDrawingParametric = SourceGridManager.GetCellADP(iRow, iColumn)
                    ' Empty grid cells are skipped.
                    If oADP Is Nothing Then Continue For

                    If oADP.ADPManagerType = ADPManagerTypes.GridManager Then
                        ' A nested grid is recalculated only when its own methods changed; grids
                        ' further down were already handled inside the recursive call.
                        If Me.ApplySizingMethodToSizingManager(CType(oADP, AADPGridManager)) Then
                            oADP.Recalculate(Me, oADP.ParentADP, RecalculationDirections.FromParent)
                        End If
                    End If
                Next
            Next
        End If

        Return bApplyRecalculation
    End Function
#End Region

#Region "Recalculation"
    Protected Overridable Sub OnManageSizingChanged()
        RaiseEvent ManageSizingChanged(Me, New EventArgs)
    End Sub

    ''' <summary>
    ''' The new method is pushed into the grid before the event is raised, so handlers see the
    ''' updated grid.
    ''' </summary>
    Protected Overridable Sub OnSizingMethodChanged()
        If Not Me.SizingManager Is Nothing Then
            Me.ApplySizingMethodToSizingManager()
        End If
        RaiseEvent SizingMethodChanged(Me, New EventArgs)
    End Sub

    ''' <summary>
    ''' Runs in a fixed order: build the outer perimeter, decide the sizing mode, then create, sync
    ''' or drop the sizing grid. Next the group's own geometry is set, base EUEF recalculation runs,
    ''' and reverse then forward matchings are applied.
    ''' </summary>
    Protected Overrides Sub EUEFManagerRecalculate(ByVal RecalculationSource As AAdvacnedDrawingParametric, ByVal LastRecalculationSource As AAdvacnedDrawingParametric, ByVal RecalculationDirection As RecalculationDirections)
        'First and foremost, get the outside perimeter of the ADPs that make up the group - this will be the outside sizing components
        Dim oOuterSizingComponents As New GeneralShapeParametric
        ' Only line and radius components of members contribute; components of any other type are
        ' left out of the combined shape and therefore out of the perimeter.
        Dim oCombinedGeneralShape As New GeneralShapeParametric
        For Each oADP As AAdvacnedDrawingParametric In Me.ADPs
            For Each oComponent As IComponent In oADP.Components
                Select Case oComponent.ComponentType
                    Case ComponentTypes.Line
                        ' Each member component is wrapped in a new LineComponent or
                        ' RadiusComponent built from it, rather than added directly.
                        oCombinedGeneralShape.Components.Add(New LineComponent(oComponent))
                    Case ComponentTypes.Radius
                        oCombinedGeneralShape.Components.Add(New RadiusComponent(oComponent))
                End Select
            Next
        Next
        ' The outer components of the merged shape become the sizing perimeter; its Shape value
        ' tells whether the members form separate pieces.
        oOuterSizingComponents = oCombinedGeneralShape.GetOuterComponentsADP

        'We know the items are separate if the outer components include all the individual components!
        If oOuterSizingComponents.Components.Count > 0 Then
            ' Members that do not form one connected outline cannot be sized as a grid, so managed
            ' sizing is turned off. This raises ManageSizingChanged during recalculation.
            If oOuterSizingComponents.Shape = ExtendedShapes.Separate AndAlso Me.ManageSizing = True Then
                Me.ManageSizing = False
            End If
        End If

        'If we are managing the sizing, take a different approach.
        If Me.ManageSizing = True Then
            ' Any membership change since the last build discards the old grid, so it is
            ' regenerated below from the current members.
            If Me.AssignedADPsChanged Then
                Me.ResetSizingManager()
            End If

            If Me.SizingManager Is Nothing Then
                ' Nothing here means the grid could not be built from these members and perimeter.
                Me.SizingManager = AADPGridManager.GenerateFromRawADPs(Me.RawADPs, oOuterSizingComponents, Me.ADPLockedStates)
                If Not Me.SizingManager Is Nothing Then
                    ' The group first takes the grid's geometry, then becomes the grid's parent,
                    ' relays its validation errors, and recalculates it with itself as the last
                    ' source.
                    Me.SimpleCopyFromExisting(Me.SizingManager)
                    Me.SizingManager.ParentADP = Me
                    AddHandler Me.SizingManager.ValidationErrorOccured, AddressOf Me.SizingManagerValidationErrorOccured
                    Me.SizingManager.Recalculate(RecalculationSource, Me, RecalculationDirections.FromParent)
                Else
                    'Must have been an error, so don't manage the sizing
                    Me.ManageSizing = False
                    ' On failure, members are re-parented directly to the group, since no grid
                    ' sits between them.
                    For Each oADP As AAdvacnedDrawingParametric In Me.RawADPs
                        oADP.ParentADP = Me
                    Next
                End If
                ' Cleared whether or not generation succeeded, so a failed build is not retried
                ' until membership changes again.
                Me.AssignedADPsChanged = False
            Else
                ' With an existing grid, a change coming up from a child is only mirrored: the
                ' group takes the grid's shape. Any other direction pushes the group's shape into
                ' the grid, recalculates it, and pulls the result back.
                Select Case RecalculationDirection
                    Case RecalculationDirections.FromChild
                        Me.SimpleCopyFromExisting(Me.SizingManager)
                        'We are going to loop because the child may need to fire whatever event made it fire to effect changes in other ADPs
                    Case Else
                        Me.SizingManager.SimpleCopyFromExisting(Me)
                        Me.SizingManager.Recalculate(RecalculationSource, Me, RecalculationDirections.FromParent)
                        Me.SimpleCopyFromExisting(SizingManager)
                End Select
            End If
        ElseIf Not Me.SizingManager Is Nothing Then
            ' Sizing is no longer managed but a grid is left over, so it is disposed and members
            ' are re-parented to the group.
            Me.SizingManager.Dispose()
            Me.SizingManager = Nothing
            For Each oADP As AAdvacnedDrawingParametric In Me.RawADPs
                oADP.ParentADP = Me
            Next
        End If

        'Do we need to use the components of the EUEF?
        'As evidenced above, this can sometimes be the case where "Manage Sizing" is false but an EUEF still needs to be built
        'This is even more vital when the ADPs are matched to the EUEF Group Manager because the matching ADPs need to react
        'Therefore, Cloning the group is not as clean.
        If Not Me.ManageSizing Then
            If Not Me.SizingManager Is Nothing Then
                Me.SizingManager = Nothing
                For Each oADP As AAdvacnedDrawingParametric In Me.RawADPs
                    oADP.ParentADP = Me
                Next
            End If
            ' When not managing sizing, the group's geometry is simply the members' outer
            ' perimeter. An empty perimeter leaves the current geometry unchanged.
            If oOuterSizingComponents.Components.Count > 0 Then 'Can occur when brand new and no ADPs have been added.
                Me.SimpleCopyFromExisting(oOuterSizingComponents)
            End If
        End If

        'Treat this group manager as an EUEF and process the rest of the recalculations
        MyBase.EUEFManagerRecalculate(RecalculationSource, LastRecalculationSource, RecalculationDirection)

        'We need to handle reverse matchings on this object manually, as it is not polymorphic with things upward such are relationships.
        If RecalculationDirection = RecalculationDirections.FromChild Then
            ' The child that triggered this recalculation is passed as SourceADP, so members
            ' matched back to that child react to its change.
            Me.ApplyReverseMatchings(RecalculationSource, LastRecalculationSource, RecalculationDirection, LastRecalculationSource)
        End If

        'Apply on assigned ADPs
        For Each oADPMatchingTargetPair As KeyValuePair(Of AAdvacnedDrawingParametric, List(Of AAdvacnedDrawingParametric)) In Me.ADPMatchings
            ' Every target's MatchToADP is called, with no early exit, and the key member is
            ' recalculated once if any of them reported a change. Example: A→[B, C] where only C
            ' reports a change, so A is recalculated exactly once.
            Dim bContinue As Boolean = False
            For Each oADP As AAdvacnedDrawingParametric In oADPMatchingTargetPair.Value
                If oADPMatchingTargetPair.Key.MatchToADP(oADP) Then bContinue = True
            Next
            If bContinue Then
                oADPMatchingTargetPair.Key.Recalculate(RecalculationSource, Me, RecalculationDirections.FromParent)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Base filtering runs first. Size dimensions are locked while sizing is not managed, because
    ''' the group's shape then follows its members. Height or width is also locked when the grid
    ''' grows along that axis. The resulting lock flags are recorded on an assigned window group.
    ''' </summary>
    Protected Overrides Sub FilterAssignedDimension(ByVal SourceDimension As Dimension)
        MyBase.FilterAssignedDimension(SourceDimension)

        Dim bColumnMeasurementsLocked As Boolean = False
        Dim bRowMeasurementsLocked As Boolean = False

        Select Case SourceDimension.MeasurementKind
            ' Example: a WidthMeasurement while ManageSizing is False becomes Locked and sets the
            ' column flag, so "TipToTip Width Locked" is written as True. Distance-and-angle and
            ' radial-area dimensions are locked without setting either flag.
            Case MeasurementTypes.HeightMeasurement, MeasurementTypes.WidthMeasurement, _
                 MeasurementTypes.DistanceAndAngleMeasurement, MeasurementTypes.RadialAreaMeasurement
                If Not Me.ManageSizing Then
                    SourceDimension.Locked = True

                    Select Case SourceDimension.MeasurementKind
                        Case MeasurementTypes.WidthMeasurement
                            bColumnMeasurementsLocked = True
                        Case MeasurementTypes.HeightMeasurement
                            bRowMeasurementsLocked = True
                    End Select
                End If

            Case Else
                'DO NOTHING
        End Select

        ' A grid whose rows grow drives the height itself, and one whose columns grow drives the
        ' width, so those dimensions cannot be edited directly.
        If Not Me.SizingManager Is Nothing Then
            If SourceDimension.MeasurementKind = MeasurementTypes.HeightMeasurement Then
                If Me.SizingManager.RowSizingMethod = ADPGridSizingMethods.GrowSize Then
                    SourceDimension.Locked = True
                    bRowMeasurementsLocked = True
                End If
            End If

            If SourceDimension.MeasurementKind = MeasurementTypes.WidthMeasurement Then
                If Me.SizingManager.ColumnSizingMethod = ADPGridSizingMethods.GrowSize Then
                    SourceDimension.Locked = True
                    bColumnMeasurementsLocked = True
                End If
            End If

            Select Case SourceDimension.BackendName
                Case "Sizing Method"

            End Select
        End If

        ' The flag is written as False when the dimension is unlocked, so the window group's
        ' custom property reflects the latest filtering either way.
        Select Case SourceDimension.MeasurementKind
            Case MeasurementTypes.WidthMeasurement
                If Me.AssignedType = ADPAssignedItemTypes.WindowGroup Then
                    SetCustomProperty(Me.AssignedWindowGroup, "TipToTip Width Locked", bColumnMeasurementsLocked)
                End If

            Case MeasurementTypes.HeightMeasurement
                If Me.AssignedType = ADPAssignedItemTypes.WindowGroup Then
                    SetCustomProperty(Me.AssignedWindowGroup, "TipToTip Height Locked", bRowMeasurementsLocked)
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Errors raised by the sizing grid are re-raised as this group's own validation errors.
    ''' </summary>
    Private Sub SizingManagerValidationErrorOccured(ByVal sender As Object, ByVal e As AAdvacnedDrawingParametric.ValidationErrorOccuredEventArgs)
        Me.OnValidationErrorOccured(e.ErrorMessage)
    End Sub
#End Region

#Region "Events"
    Public Event ManageSizingChanged As EventHandler
    Public Event SizingMethodChanged As EventHandler
#End Region

#Region "Serialization"
    ''' <summary>
    ''' Members are written inline as full serializations. Locked states and matchings are written
    ''' after them and refer to members only by ID, which matches what the loader resolves.
    ''' </summary>
    Public Overrides Sub AppendCustomSerialization(ByVal Writer As System.Xml.XmlWriter, ByVal ForStandard As Boolean, ByVal ForHashCode As Boolean)
        MyBase.AppendCustomSerialization(Writer, ForStandard, ForHashCode)

        'Manage Sizing
        Writer.WriteStartElement("ManageSizing")
        Writer.WriteAttributeString("Value", Me.ManageSizing.ToString)
        Writer.WriteEndElement()

        'Raw ADPs
        Writer.WriteStartElement("RawADPs")
        For Each oADP As AAdvacnedDrawingParametric In Me.RawADPs
            ' WriteRaw inserts each member's XML text directly as child elements of RawADPs.
            Writer.WriteRaw(oADP.GetSerialization(ForStandard, ForHashCode))
        Next
        Writer.WriteEndElement()

        'ADP locked states
        Writer.WriteStartElement("ADPLockedStates")
        For Each oState As KeyValuePair(Of AAdvacnedDrawingParametric, Boolean) In Me.ADPLockedStates
            Writer.WriteStartElement("ADPLockedState")
            Writer.WriteAttributeString("ADPKey", oState.Key.ID.ToString)
            Writer.WriteAttributeString("State", oState.Value.ToString)
            Writer.WriteEndElement()
        Next
        Writer.WriteEndElement()

        'ADP Matchings
        Writer.WriteStartElement("ADPMatchings")

        For Each oMatching As KeyValuePair(Of AAdvacnedDrawingParametric, List(Of AAdvacnedDrawingParametric)) In Me.ADPMatchings
            Writer.WriteStartElement("ADPMatching")
            Writer.WriteAttributeString("ADPKey", oMatching.Key.ID.ToString)

            Writer.WriteStartElement("MatchedADPKeys")
            For Each oADP As AAdvacnedDrawingParametric In oMatching.Value
                Writer.WriteStartElement("MatchedADPKey")
                Writer.WriteAttributeString("Value", oADP.ID.ToString)
                Writer.WriteEndElement()
            Next
            Writer.WriteEndElement()

            Writer.WriteEndElement()
        Next

        Writer.WriteEndElement()

        'Sizing Method
        Writer.WriteStartElement("SizingMethod")
        ' Stored as the enum's integer value; the loader converts the text back with CType.
        Writer.WriteAttributeString("Value", CInt(Me.SizingMethod).ToString)
        Writer.WriteEndElement()

        'Assigned ADPs Changed
        Writer.WriteStartElement("AssignedADPsChanged")
        Writer.WriteAttributeString("Value", Me.AssignedADPsChanged.ToString)
        Writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Simple flags are parsed from FoundStandardValue, and collection nodes are rebuilt from their
    ''' child nodes. Unknown node names go to the base class, and its error text is appended to the
    ''' result. Boolean.Parse throws on text other than True or False.
    ''' </summary>
    Public Overrides Function LoadCustomSerialization(ByVal SourceNode As System.Xml.XmlNode, ByVal FoundStandardValue As String, ByVal CheckPKUpdate As Boolean) As String
        Dim sErrStr As String = ""

        Select Case SourceNode.Name
            Case "ManageSizing"
                Me.ManageSizing = Boolean.Parse(FoundStandardValue)

            Case "RawADPs"
                'Load up the key ADPs
                Me.RawADPs.Clear()
                For Each oNode As XmlNode In SourceNode.ChildNodes
                    Dim oADP As AAdvacnedDrawingParametric = AAdvacnedDrawingParametric.GetADPFromSerialization(oNode, CheckPKUpdate)
                    If Not oADP Is Nothing Then
                        oADP.ParentADP = Me
                        Me.RawADPs.Add(oADP)
                    End If
                Next
                ' Freshly loaded members force the sizing grid to be regenerated on the next
                ' recalculation.
                Me.AssignedADPsChanged = True

            Case "ADPLockedStates"
                ' Entries whose ADPKey matches no loaded member are dropped. Dictionary.Add throws
                ' if two entries resolve to the same member.
                Me.ADPLockedStates.Clear()
                For Each oNode As XmlNode In SourceNode.ChildNodes
                    Dim oADP As AAdvacnedDrawingParametric = Nothing
                    Dim bState As Boolean = False

                    For Each oAtt As XmlAttribute In oNode.Attributes
                        Select Case oAtt.Name
                            Case "ADPKey"
                                ' Linear search by ID text; the first member with that ID wins.
                                For Each oTestADP As AAdvacnedDrawingParametric In Me.RawADPs
                                    If oTestADP.ID.ToString = oAtt.Value Then
                                        oADP = oTestADP
                                        Exit For
                                    End If
                                Next

                            Case "State"
                                bState = Boolean.Parse(oAtt.Value)
                        End Select
                    Next
                    If Not oADP Is Nothing Then Me.ADPLockedStates.Add(oADP, bState)
                Next

            Case "ADPMatchings"
                Me.ADPMatchings.Clear()
                For Each oNode As XmlNode In SourceNode.ChildNodes
                    ' Attributes.Item returns Nothing when the attribute is absent, in which case
                    ' the key stays unresolved.
                    Dim oAtt As XmlAttribute = oNode.Attributes.Item("ADPKey")
                    Dim oMatchingNodes As XmlNode = oNode.SelectSingleNode("MatchedADPKeys")
                    Dim oADP As AAdvacnedDrawingParametric = Nothing
                    Dim oADPs As New List(Of AAdvacnedDrawingParametric)

                    If Not oAtt Is Nothing Then
                        For Each oTestADP As AAdvacnedDrawingParametric In Me.RawADPs
                            If oTestADP.ID.ToString = oAtt.Value Then
                                oADP = oTestADP
                                Exit For
                            End If
                        Next
                    End If

                    If Not oMatchingNodes Is Nothing Then
                        For Each oADPNode As XmlNode In oMatchingNodes.ChildNodes
                            Dim oMatchingADP As AAdvacnedDrawingParametric = Nothing

                            Dim oValueAtt As XmlAttribute = oADPNode.Attributes.Item("Value")
                            If Not oValueAtt Is Nothing Then
                                For Each oTestADP As AAdvacnedDrawingParametric In Me.RawADPs
                                    If oTestADP.ID.ToString = oValueAtt.Value Then
                                        oMatchingADP = oTestADP
                                        Exit For
                                    End If
                                Next
                            End If
                            If Not oMatchingADP Is Nothing Then oADPs.Add(oMatchingADP)
                        Next

                        ' A matching is kept only if its key resolved and at least one target
                        ' resolved; target IDs that resolve to no member are silently dropped.
                        If Not oADP Is Nothing AndAlso oADPs.Count > 0 Then Me.ADPMatchings.Add(oADP, oADPs)
                    End If
                Next

            Case "SizingMethod"
                ' Going through the property setter also pushes the method into an existing grid
                ' and raises SizingMethodChanged.
                Me.SizingMethod = CType(FoundStandardValue, ADPGroupSizingMethods)

            Case "AssignedADPsChanged"
                Me.AssignedADPsChanged = Boolean.Parse(FoundStandardValue)

            Case Else
                sErrStr &= MyBase.LoadCustomSerialization(SourceNode, FoundStandardValue, CheckPKUpdate)
        End Select
        Return sErrStr
    End Function
#End Region

#Region "Child ADP access"
    ''' <summary>
    ''' Children are the base class's children followed by the group's members. With
    ''' SearchRecursively, each member's own descendants follow directly after it, and Nothing
    ''' entries are skipped.
    ''' </summary>
    Public Overrides Function GetChildADPs(ByVal SearchRecursively As Boolean) As AAdvacnedDrawingParametric()
        Dim tlADPs As New List(Of AAdvacnedDrawingParametric)(MyBase.GetChildADPs(SearchRecursively))
        For Each oADP As AAdvacnedDrawingParametric In Me.RawADPs
            If Not oADP Is Nothing Then
                tlADPs.Add(oADP)
                If SearchRecursively Then tlADPs.AddRange(oADP.GetChildADPs(SearchRecursively))
            End If
        Next
        Return tlADPs.ToArray
    End Function
#End Region

End Class
