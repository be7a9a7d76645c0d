Imports System.ComponentModel

Partial Public MustInherit Class AAdvacnedDrawingParametric
    Inherits ASerializableADP
    Implements IAdvancedDrawingParametric, INotifyPropertyChanged

#Region "Properties"

#Region "Sync Properties"

    ''' <summary>
    ''' Syncs the Other object specified with the <see cref="IAdvancedDrawingParametric"/> property specified.  This method can be overridden in derived classes to implement the particular "other" mappings that the derived class supports.
    ''' </summary>
    ''' <param name="PropertyName">The name of the ADP property</param>
    ''' <param name="TargetObject">The Other object</param>
    ''' <remarks></remarks>
    Protected Overridable Sub SyncToAssignedOther(ByVal PropertyName As String, ByVal TargetObject As Object)
        Dim HandledByDerived As Boolean = False
        ' If the hook sets the flag to True, the base mapping below is skipped entirely. This is
        ' how derived classes replace or extend these cases.
        OnSyncingToAssignedOther(PropertyName, TargetObject, HandledByDerived)
        If (Not HandledByDerived) Then
            Select Case PropertyName
                Case "StartX"
                    Select Case Me.AssignedType
                        Case ADPAssignedItemTypes.Window
                            ' This assumes AssignedWindow is set whenever AssignedType is Window,
                            ' and the same holds for Windowset and Mull. Values are written to the
                            ' assigned item as Single.
                            Me.AssignedWindow.StartX = CSng(Me.StartX)
                        Case ADPAssignedItemTypes.Windowset
                            Me.AssignedWindowset.StartX = CSng(Me.StartX)
                        Case ADPAssignedItemTypes.Mull
                            Me.AssignedMull.StartX = CSng(Me.StartX)
                    End Select

                Case "StartY"
                    Select Case Me.AssignedType
                        Case ADPAssignedItemTypes.Window
                            Me.AssignedWindow.StartY = CSng(Me.StartY)
                        Case ADPAssignedItemTypes.Windowset
                            Me.AssignedWindowset.StartY = CSng(Me.StartY)
                        Case ADPAssignedItemTypes.Mull
                            Me.AssignedMull.StartY = CSng(Me.StartY)
                    End Select

                Case "Width"
                    Select Case Me.AssignedType
                        Case ADPAssignedItemTypes.Mull
                            ' A vertical mull takes the ADP width in Value and a horizontal one
                            ' takes it in Width. The Height case below uses the opposite pairing,
                            ' so the two cases must change together.
                            If Me.AssignedMull.MullOrientation = MullOrientations.Vertical Then
                                Me.AssignedMull.Value = CSng(Me.Width)
                            Else
                                Me.AssignedMull.Width = CSng(Me.Width)
                            End If
                    End Select

                Case "Height"
                    Select Case Me.AssignedType
                        Case ADPAssignedItemTypes.Mull
                            ' A horizontal mull takes the ADP height in Value and a vertical one
                            ' takes it in Height.
                            If Me.AssignedMull.MullOrientation = MullOrientations.Horizontal Then
                                Me.AssignedMull.Value = CSng(Me.Height)
                            Else
                                Me.AssignedMull.Height = CSng(Me.Height)
                            End If
                    End Select

                Case "Shape"
                    Select Case Me.AssignedType
                        Case ADPAssignedItemTypes.Window
                            Me.AssignedWindow.Shape = Me.Shape
                    End Select

                Case "Facing"
                    Select Case Me.AssignedType
                        Case ADPAssignedItemTypes.Window
                            Me.AssignedWindow.Facing = Me.Facing
                        Case ADPAssignedItemTypes.Windowset
                            Me.AssignedWindowset.Facing = Me.Facing
                    End Select

                Case "SubUnitName"
                    ' This case does not check AssignedType, so AssignedWindow and
                    ' SubUnitCreationAttributes must both be set whenever this property is synced.
                    AssignedWindow.SubUnitName = SubUnitCreationAttributes.SubUnitName
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Syncs every property for which a sync is required from the assigned object.  Child classes implement the inheritance/calculation of their supported properties in the overridable sync methods.  Only those values which are fundamental and can change as a result of an individual attribute change are synced.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SyncFromAssigned() Implements IAdvancedDrawingParametric.SyncFromAssigned
        'no need to process any extraneous Dimensions or Questions since spurious changes to these don't affect the ADP itself.
        For Each de In PropertyToDimension
            ' Only mappings that report a needed sync are applied. All other properties keep the
            ' ADP's current values.
            If (IsSyncRequiredForDimension(de.Key, de.Value)) Then
                SyncFromAssignedDimension(de.Key, de.Value)
            End If
        Next

        For Each que In PropertyToQuestion
            If (IsSyncRequiredForQuestion(que.Key, que.Value)) Then
                SyncFromAssignedQuestion(que.Key, que.Value)
            End If
        Next

        ' Others are synced last. When one property is mapped both to a dimension or question and
        ' to an other, the value from the other is what remains.
        For Each oth In PropertyToOther
            If (IsSyncRequiredForOther(oth.Key, oth.Value)) Then
                SyncFromAssignedOther(oth.Key, oth.Value)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Syncs the <see cref="IAdvancedDrawingParametric"/> property specified with the <see cref="Dimension"/> specified.
    ''' </summary>
    ''' <param name="PropertyName">The name of the ADP property</param>
    ''' <param name="TargetDimension">The name of the <see cref="Dimension"/></param>
    ''' <remarks></remarks>
    Protected Overridable Sub SyncFromAssignedDimension(ByVal PropertyName As String, ByVal TargetDimension As Dimension)
        Dim HandledByDerived As Boolean = False
        OnSyncingFromAssignedDimension(PropertyName, TargetDimension, HandledByDerived)
        If (Not HandledByDerived) Then
            Select Case PropertyName
                Case "Width"
                    Me.Width = TargetDimension.Value
                    ' This relies on a GridManager manager type always being an AADPGridManager.
                    ' CType throws InvalidCastException otherwise, whereas the mull paths below
                    ' use TryCast.
                    If (Me.ParentADP IsNot Nothing) AndAlso (Me.ParentADP.ADPManagerType = ADPManagerTypes.GridManager) Then
                        Dim gridManager As AADPGridManager = CType(Me.ParentADP, AADPGridManager)
                        If (gridManager IsNot Nothing) Then
                            Dim gridPostion As ADPGridPosition = gridManager.GetADPPosition(Me)
                            If (gridPostion <> ADPGridPosition.Empty) Then
                                ' A width that comes from a dimension pins the grid column: it
                                ' becomes Absolute, it is Locked, and it takes the dimension
                                ' value. For example, a dimension of 36 leaves the column Absolute
                                ' at 36.
                                gridManager.ColumnDefinitions(gridPostion.Column).SizingMethod = ADPGridManagerColumnSizingMethods.Absolute
                                gridManager.ColumnDefinitions(gridPostion.Column).Locked = True
                                gridManager.ColumnDefinitions(gridPostion.Column).Value = TargetDimension.Value
                            End If
                        End If
                    End If
                Case "Height"
                    Me.Height = TargetDimension.Value
                    If (Me.ParentADP IsNot Nothing) AndAlso (Me.ParentADP.ADPManagerType = ADPManagerTypes.GridManager) Then
                        Dim gridManager As AADPGridManager = CType(Me.ParentADP, AADPGridManager)
                        If (gridManager IsNot Nothing) Then
                            Dim gridPostion As ADPGridPosition = gridManager.GetADPPosition(Me)
                            If (gridPostion <> ADPGridPosition.Empty) Then
                                ' A height that comes from a dimension pins the grid row the same
                                ' way: Absolute, Locked, and sized to the dimension value.
                                gridManager.RowDefinitions(gridPostion.Row).SizingMethod = ADPGridManagerRowSizingMethods.Absolute
                                gridManager.RowDefinitions(gridPostion.Row).Locked = True
                                gridManager.RowDefinitions(gridPostion.Row).Value = TargetDimension.Value
                            End If
                        End If
                    End If
                Case "ShortSide"
                    Me.ShortSide = TargetDimension.Value
                Case "HeadLength"
                    Me.HeadLength = TargetDimension.Value
                Case "Radius"
                    Me.Radius = TargetDimension.Value
                Case "MinorRadius"
                    Me.MinorRadius = TargetDimension.Value
                Case "MajorRadius"
                    Me.MajorRadius = TargetDimension.Value
                Case "Hold Width"

                    ' This needs a selected answer and available width measurement info. Otherwise
                    ' the hold settings stay as they are.
                    If (TargetDimension.CurrentAnswer IsNot Nothing AndAlso Me.IsMeasurementInfoAvailable(ExtendedMeasurementTypes.Width)) Then
                        Dim constraints As IMeasurementInfo = Me.GetMeasurementInfo(ExtendedMeasurementTypes.Width)
                        Select Case TargetDimension.CurrentAnswer.BackendName
                            Case "Yes - Fixed"
                                ' The measurement info is replaced only when the answer asks for a
                                ' different method, so re-answering the same choice leaves the
                                ' existing info untouched. Answers other than these three
                                ' BackendNames are ignored.
                                If constraints.SizingMethod = MeasurementSizingMethods.Fixed Then Exit Select
                                Me.SetMeasurementInfo(ExtendedMeasurementTypes.Width, AMeasurementInfo.GetMeasurementInfo(MeasurementSizingMethods.Fixed, True))

                            Case "No"
                                If constraints.SizingMethod = MeasurementSizingMethods.Standard Then Exit Select
                                Me.SetMeasurementInfo(ExtendedMeasurementTypes.Width, AMeasurementInfo.GetMeasurementInfo(MeasurementSizingMethods.Standard, True))

                            Case "Yes - Proportional"
                                If constraints.SizingMethod = MeasurementSizingMethods.Proportional Then Exit Select
                                Me.SetMeasurementInfo(ExtendedMeasurementTypes.Width, AMeasurementInfo.GetMeasurementInfo(MeasurementSizingMethods.Proportional, True))


                        End Select
                    End If


                Case "Hold Height"

                    ' This follows the same rules as Hold Width but applies to the height
                    ' measurement info.
                    If (TargetDimension.CurrentAnswer IsNot Nothing AndAlso Me.IsMeasurementInfoAvailable(ExtendedMeasurementTypes.Height)) Then
                        Dim constraints As IMeasurementInfo = Me.GetMeasurementInfo(ExtendedMeasurementTypes.Height)
                        Select Case TargetDimension.CurrentAnswer.BackendName
                            Case "Yes - Fixed"
                                If constraints.SizingMethod = MeasurementSizingMethods.Fixed Then Exit Select
                                Me.SetMeasurementInfo(ExtendedMeasurementTypes.Height, AMeasurementInfo.GetMeasurementInfo(MeasurementSizingMethods.Fixed, True))

                            Case "No"
                                If constraints.SizingMethod = MeasurementSizingMethods.Standard Then Exit Select
                                Me.SetMeasurementInfo(ExtendedMeasurementTypes.Height, AMeasurementInfo.GetMeasurementInfo(MeasurementSizingMethods.Standard, True))

                            Case "Yes - Proportional"
                                If constraints.SizingMethod = MeasurementSizingMethods.Proportional Then Exit Select
                                Me.SetMeasurementInfo(ExtendedMeasurementTypes.Height, AMeasurementInfo.GetMeasurementInfo(MeasurementSizingMethods.Proportional, True))


                        End Select
                    End If

                Case "Lock Width"

                Case "Lock Height"

                Case "Shape"
                    ' Only window groups take their shape from a dimension. Every other assigned
                    ' type ignores this mapping here.
                    If (Me.AssignedType = ADPAssignedItemTypes.WindowGroup) Then
                        If TargetDimension.CurrentAnswer IsNot Nothing Then
                            Try
                                ' BackendName must match an ExtendedShapes member name, and
                                ' Enum.Parse here is case-sensitive. If the name does not parse,
                                ' the exception is discarded and Shape keeps its current value.
                                Me.Shape = CType([Enum].Parse(GetType(ExtendedShapes), TargetDimension.CurrentAnswer.BackendName), ExtendedShapes)
                            Catch ex As Exception

                            End Try
                        End If
                    End If
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Syncs the <see cref="IAdvancedDrawingParametric"/> property specified with the <see cref="Question"/> specified.
    ''' </summary>
    ''' <param name="PropertyName">The name of the ADP property</param>
    ''' <param name="TargetQuestion">The name of the <see cref="Question"/></param>
    ''' <remarks></remarks>
    Protected Overridable Sub SyncFromAssignedQuestion(ByVal PropertyName As String, ByVal TargetQuestion As Question)
        Dim HandledByDerived As Boolean = False
        OnSyncingFromAssignedQuestion(PropertyName, TargetQuestion, HandledByDerived)
        If Not HandledByDerived Then
            ' The base class maps no questions, so any question sync must come from the hook or an
            ' override.
            Select Case PropertyName

            End Select
        End If

    End Sub

    ''' <summary>
    ''' Syncs the <see cref="IAdvancedDrawingParametric"/> property specified with the Other specified.  This method should be overridden in derived classes to implement the particular "other" mappings that the derived class supports.
    ''' </summary>
    ''' <param name="PropertyName">The name of the ADP property</param>
    ''' <param name="TargetOther">The name of the Other</param>
    ''' <remarks></remarks>
    Protected Overridable Sub SyncFromAssignedOther(ByVal PropertyName As String, ByVal TargetOther As Object)
        Dim HandledByDerived As Boolean = False
        OnSyncingFromAssignedOther(PropertyName, TargetOther, HandledByDerived)
        If (Not HandledByDerived) Then
            Select Case PropertyName
                Case "StartX"
                    Select Case Me.AssignedType
                        Case ADPAssignedItemTypes.Window
                            Me.StartX = Me.AssignedWindow.StartX
                        Case ADPAssignedItemTypes.Windowset
                            Me.StartX = Me.AssignedWindowset.StartX
                        Case ADPAssignedItemTypes.Mull
                            Me.StartX = Me.AssignedMull.StartX
                    End Select

                Case "StartY"
                    Select Case Me.AssignedType
                        Case ADPAssignedItemTypes.Window
                            Me.StartY = Me.AssignedWindow.StartY
                        Case ADPAssignedItemTypes.Windowset
                            Me.StartY = Me.AssignedWindowset.StartY
                        Case ADPAssignedItemTypes.Mull
                            Me.StartY = Me.AssignedMull.StartY
                    End Select
                Case "Width"
                    Select Case Me.AssignedType

                        Case ADPAssignedItemTypes.Mull
                            Me.Width = Me.AssignedMull.Width

                            ' Reading from a vertical mull in a grid updates only the column
                            ' value. Unlike the dimension path, it leaves the column's sizing
                            ' method and lock as they are.
                            If Me.AssignedMull.MullOrientation = MullOrientations.Vertical AndAlso
                               Me.ParentADP IsNot Nothing AndAlso
                               Me.ParentADP.ADPManagerType = ADPManagerTypes.GridManager Then

                                Dim manager As AADPGridManager = TryCast(Me.ParentADP, AADPGridManager)
                                If manager IsNot Nothing Then
                                    Dim pos As ADPGridPosition = manager.GetADPPosition(Me)
                                    If pos <> ADPGridPosition.Empty Then
                                        manager.ColumnDefinitions(pos.Column).Value = Me.AssignedMull.Width
                                    End If
                                End If
                            End If
                    End Select
                Case "Height"
                    Select Case Me.AssignedType

                        Case ADPAssignedItemTypes.Mull
                            Me.Height = Me.AssignedMull.Height

                            ' A horizontal mull in a grid updates only the row value and leaves
                            ' the row's sizing method and lock unchanged.
                            If Me.AssignedMull.MullOrientation = MullOrientations.Horizontal AndAlso
                              Me.ParentADP IsNot Nothing AndAlso
                              Me.ParentADP.ADPManagerType = ADPManagerTypes.GridManager Then

                                Dim manager As AADPGridManager = TryCast(Me.ParentADP, AADPGridManager)
                                If manager IsNot Nothing Then
                                    Dim pos As ADPGridPosition = manager.GetADPPosition(Me)
                                    If pos <> ADPGridPosition.Empty Then
                                        manager.RowDefinitions(pos.Row).Value = Me.AssignedMull.Height
                                    End If
                                End If
                            End If
                    End Select

                Case "Shape"
                    Select Case Me.AssignedType
                        Case ADPAssignedItemTypes.Window
                            Me.Shape = Me.AssignedWindow.Shape
                        Case ADPAssignedItemTypes.Windowset
                            Me.Shape = Me.AssignedWindowset.Shape
                    End Select

                Case "Facing"
                    Select Case Me.AssignedType
                        Case ADPAssignedItemTypes.Window
                            Me.Facing = Me.AssignedWindow.Facing
                        Case ADPAssignedItemTypes.Windowset
                            Me.Facing = Me.AssignedWindowset.Facing
                    End Select
                Case "Hold Width"
                    Select Case Me.AssignedType

                        Case ADPAssignedItemTypes.Mull
                            ' For a vertical mull in a grid, holding width makes the column
                            ' Absolute and sizes it from the mull's Value, not its Width. The
                            ' column is not locked here.
                            If Me.AssignedMull.MullOrientation = MullOrientations.Vertical AndAlso
                                 Me.ParentADP IsNot Nothing AndAlso
                                 Me.ParentADP.ADPManagerType = ADPManagerTypes.GridManager Then
                                Dim manager As AADPGridManager = TryCast(Me.ParentADP, AADPGridManager)
                                If manager IsNot Nothing Then
                                    Dim pos As ADPGridPosition = manager.GetADPPosition(Me)
                                    If pos <> ADPGridPosition.Empty Then
                                        manager.ColumnDefinitions(pos.Column).SizingMethod = ADPGridManagerColumnSizingMethods.Absolute
                                        manager.ColumnDefinitions(pos.Column).Value = Me.AssignedMull.Value
                                    End If
                                End If
                            End If
                    End Select
                Case "Hold Height"
                    Select Case Me.AssignedType

                        Case ADPAssignedItemTypes.Mull
                            ' For a horizontal mull in a grid, holding height makes the row
                            ' Absolute and sizes it from the mull's Value. The row is not locked
                            ' here.
                            If Me.AssignedMull.MullOrientation = MullOrientations.Horizontal AndAlso
                                Me.ParentADP IsNot Nothing AndAlso
                                Me.ParentADP.ADPManagerType = ADPManagerTypes.GridManager Then
                                Dim manager As AADPGridManager = TryCast(Me.ParentADP, AADPGridManager)
                                If manager IsNot Nothing Then
                                    Dim pos As ADPGridPosition = manager.GetADPPosition(Me)
                                    If pos <> ADPGridPosition.Empty Then
                                        manager.RowDefinitions(pos.Row).SizingMethod = ADPGridManagerRowSizingMethods.Absolute
                                        manager.RowDefinitions(pos.Row).Value = Me.AssignedMull.Value
                                    End If
                                End If
                            End If
                    End Select

                Case "SubUnitName"
                    ' This case also reads AssignedWindow without checking AssignedType, so a
                    ' window must be assigned whenever SubUnitName is mapped.
                    SubUnitCreationAttributes.SubUnitName = AssignedWindow.SubUnitName
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Attempts to sync all properties relating to the <see cref="Dimension"/> whose BackendName equals that of the <see cref="Dimension"/> passed.
    ''' </summary>
    ''' <param name="ChangedDimension">The <see cref="Dimension"/> that was changed</param>
    ''' <returns><c>True</c> if the OnChanged was syncing FromAssigned for any property; otherwise, <c>false</c>.</returns>
    Public Overridable Function AttemptSyncFromAssignedOnDimensionChanged(ByVal ChangedDimension As Dimension) As Boolean

        Dim Handled As Boolean = False

        'Find the dimension associated with the one that was changed.
        For Each dim1 In PropertyToDimension
            ' Matching is by BackendName, not by reference, and every property mapped to a
            ' dimension with that name is synced when it needs a sync. The changed instance, not
            ' the mapped one, is what gets passed on.
            If dim1.Value.BackendName = ChangedDimension.BackendName AndAlso IsSyncRequiredForDimension(dim1.Key, ChangedDimension) Then
                Handled = True
                Me.SyncFromAssignedOnDimensionChanged(dim1.Key, ChangedDimension)
            End If
        Next

        ' Handled is True only when at least one property was synced above.
        Return Handled

    End Function

    ''' <summary>
    ''' This method is invoked when the OnChanged event at the adp level has fired for a Dimension assigned to this ADP when IsSyncRequired has returned true.  Target will be the Dimension that changed.  Note, it is possible more than one item in the PropertyToDimension list relates to the Dimension that changed, so more than one property may ultimately need to be synced by an individual Dimension change.
    ''' </summary>
    ''' <param name="PropertyName">Name of the property to be synced.  <seealso cref="AAdvacnedDrawingParametric.PropertyToDimension"/></param>
    ''' <param name="TargetDimension">Dimension object affected by the change.</param>
    Protected Overridable Sub SyncFromAssignedOnDimensionChanged(PropertyName As String, TargetDimension As Dimension)
        ' By default a single change is treated the same as a full sync of that property. Override
        ' this to react to change events differently.
        SyncFromAssignedDimension(PropertyName, TargetDimension)
    End Sub
    ''' <summary>
    ''' Attempts to sync all properties relating to the <see cref="Question"/> whose BackendName equals that of the <see cref="Question"/> passed.
    ''' </summary>
    ''' <param name="ChangedQuestion">The <see cref="Question"/> that was changed</param>
    ''' <returns><c>True</c> if the OnChanged was syncing FromAssigned for any property; otherwise, <c>false</c>.</returns>
    Public Overridable Function AttemptSyncFromAssignedOnQuestionChanged(ByVal ChangedQuestion As Question) As Boolean

        Dim Handled As Boolean = False

        'Find the Question associated with the one that was changed.
        For Each que1 In PropertyToQuestion
            ' The same rule applies as for dimensions: every property whose question shares the
            ' BackendName is synced when it needs a sync. The changed instance is passed on.
            If que1.Value.BackendName = ChangedQuestion.BackendName AndAlso IsSyncRequiredForQuestion(que1.Key, ChangedQuestion) Then
                Handled = True
                Me.SyncFromAssignedOnQuestionChanged(que1.Key, ChangedQuestion)
            End If
        Next

        Return Handled


    End Function


    ''' <summary>
    ''' This method is invoked when the OnChanged event at the adp level has fired for a Question assigned to this ADP when IsSyncRequired has returned true.  Target will be the Question that changed.  Note, it is possible more than one item in the PropertyToQuestion list relates to the Question that changed, so more than one property may ultimately need to be synced by an individual Question change.
    ''' </summary>
    ''' <param name="PropertyName">Name of the property to be synced.  <seealso cref="AAdvacnedDrawingParametric.PropertyToQuestion"/></param>
    ''' <param name="TargetQuestion">Question object affected by the change.</param>
    Protected Overridable Sub SyncFromAssignedOnQuestionChanged(PropertyName As String, TargetQuestion As Question)
        ' By default a question change runs the same sync as a full sync. Since the base maps no
        ' questions, this only has effect through the hook or an override.
        SyncFromAssignedQuestion(PropertyName, TargetQuestion)
    End Sub

    ''' <summary>
    ''' Attempts to sync the property relating to the Other object mapped to the property name passed.
    ''' </summary>
    ''' <param name="PropertyName">The name of the IAdvancedDrawingParameter Property</param>
    ''' <returns><c>True</c> if the OnChanged was syncing FromAssigned for any property; otherwise, <c>false</c>.</returns>
    Public Overridable Function AttemptSyncFromAssignedOnOtherChanged(ByVal PropertyName As String) As Boolean

        ' Only a key present in PropertyToOther is synced. An unknown name returns False without
        ' calling the sync or the required check.
        If (Me.PropertyToOther.ContainsKey(PropertyName) AndAlso IsSyncRequiredForOther(PropertyName, Me.PropertyToOther(PropertyName))) Then
            Me.SyncFromAssignedOnOtherChanged(PropertyName, Me.PropertyToOther(PropertyName))
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' This method is invoked when the OnChanged event at the adp level has fired for a Other assigned to this ADP when IsSyncRequired has returned true.  Target will be the Other object that changed.  Note, it is possible more than one item in the PropertyToOther list relates to the Other object that changed, so more than one property may ultimately need to be synced by an individual Other change.
    ''' </summary>
    ''' <param name="PropertyName">Name of the property to be synced.  <seealso cref="AAdvacnedDrawingParametric.PropertyToOther"/></param>
    ''' <param name="TargetObject">Object affected by the change.</param>
    Protected Overridable Sub SyncFromAssignedOnOtherChanged(PropertyName As String, TargetObject As Object)
        ' By default a change to an other object runs the same sync as a full sync of that
        ' property.
        SyncFromAssignedOther(PropertyName, TargetObject)
    End Sub

    ''' <summary>
    ''' If ANY sync is required for this ADP.  
    ''' </summary>
    ''' <returns>True if the subunit needs to sync to assigned first.</returns>
    Public Function IsSyncRequired() As Boolean
        'just need to know if any sync is required because this ADP has changed properties due to a change by the user in assigned object
        Dim rtn As Boolean = False
        ' Checks run in the order dimensions, questions, others and stop at the first one that
        ' needs a sync. Once one returns True, the later checks are never evaluated.
        rtn = IsSyncRequiredForDimensions()
        If (Not rtn) Then
            rtn = IsSyncRequiredForQuestions()
            If (Not rtn) Then
                rtn = IsSyncRequiredForOthers()
            End If
        End If
        Return rtn

    End Function

    ''' <summary>
    ''' If sync from assigned is required due to any Dimension value change.
    ''' </summary>
    ''' <returns>True if the subunit needs to sync to assigned first.</returns>
    Public Function IsSyncRequiredForDimensions() As Boolean
        'just need to know if any sync is required because this ADP has changed properties due to a change by the user in assigned object
        Dim rtn As Boolean = False

        ' This returns True at the first mapping that needs a sync. An empty map, or one where no
        ' mapping needs a sync, gives False.
        For Each de In PropertyToDimension
            If (IsSyncRequiredForDimension(de.Key, de.Value)) Then

                Return True
            End If
        Next
        Return rtn

    End Function
    ''' <summary>
    ''' If sync from assigned is required due to any Question value change.
    ''' </summary>
    ''' <returns>True if the subunit needs to sync to assigned first.</returns>
    Public Function IsSyncRequiredForQuestions() As Boolean
        'just need to know if any sync is required because this ADP has changed properties due to a change by the user in assigned object
        Dim rtn As Boolean = False

        ' This returns True at the first question mapping that needs a sync. An empty map gives
        ' False.
        For Each de In PropertyToQuestion
            If (IsSyncRequiredForQuestion(de.Key, de.Value)) Then

                Return True
            End If
        Next

        Return rtn
    End Function
    ''' <summary>
    ''' If sync from assigned is required due to any Other value change.
    ''' </summary>
    ''' <returns>True if the subunit needs to sync to assigned first.</returns>
    Public Function IsSyncRequiredForOthers() As Boolean
        'just need to know if any sync is required because this ADP has changed properties due to a change by the user in assigned object
        Dim rtn As Boolean = False

        ' This returns True at the first other mapping that needs a sync. An empty map gives
        ' False.
        For Each de In PropertyToOther
            If (IsSyncRequiredForOther(de.Key, de.Value)) Then

                Return True
            End If
        Next

        Return rtn

    End Function


#End Region

#End Region

End Class
