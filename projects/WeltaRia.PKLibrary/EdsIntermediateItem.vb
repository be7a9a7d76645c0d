Imports TormeVex

''' <summary>
''' Implements an Entry Door System Intermediate Item as an <see cref="aEdsAdp">aEdsAdp</see>.
''' </summary>
''' <remarks>This class is not derived from a standard component.  To use this component,
''' set the <see cref="aAdvacnedDrawingParametric.Base_Component">aAdvacnedDrawingParametric.Base_Component</see> to HLI.</remarks>
Public Class EdsIntermediateItem

    Inherits AEdsAdp

#Region "Private Members"

    ''' <summary>
    ''' Property names used as keys in PropertyToQuestion. The Select Case branches below only match
    ''' names equal to these constants.
    ''' </summary>
    Protected Structure SyncKey

        Public Const IntermediateItemWidth As String = "Eds Intermediate Item Width"

    End Structure

#End Region

#Region "Constructor"

    Public Sub New()

        MyBase.New()

        Me.HistoryEnabled = True
        Me.DrawingSettings.UseAssignedWindowNameForLayerName = False

    End Sub

#End Region

#Region "Public Properties"

    Public Overrides Property Shape() As ExtendedShapes
        Get
            Return MyBase.Shape
        End Get
        Set(ByVal value As ExtendedShapes)

            If IsShapeSupported(value) Then

                MyBase.Shape = value

            Else

                ' Only shapes listed in SupportedShapes are accepted. Any other shape throws
                ' before the base value changes.
                Throw New NotImplementedException(String.Format("Entry Door System Intermediate Item does not support the {0} shape", value))

            End If

        End Set
    End Property
    ''' <summary>
    ''' Shadows hides the base member, so a call through a base-typed reference gets the base list,
    ''' not this one.
    ''' </summary>
    Public Shared Shadows ReadOnly Property SupportedShapes() As ExtendedShapes()
        Get

            Return New ExtendedShapes() {ExtendedShapes.Rectangle}

        End Get
    End Property
    Public Shared Shadows Function IsShapeSupported(ByVal SourceShape As ExtendedShapes) As Boolean

        Return SupportedShapes.Contains(SourceShape)

    End Function

#End Region

#Region "Private Methods"

    Protected Overrides Sub ResetPropertyBindings()

        'Clear Out anyway
        PropertyToDimension.Clear()
        ' The maps are cleared before the custom hook runs, so a reset handled by the hook still
        ' starts with empty bindings.
        PropertyToQuestion.Clear()
        PropertyToOther.Clear()

        'Call Custom
        If OnResettingPropertyBindings() Then Exit Sub

        'Get Window
        Dim ExitDoorSystem = AssignedWindow

        ' With no assigned window, the bindings stay empty after the clear above.
        If ExitDoorSystem Is Nothing Then Exit Sub

        'Look For Intermediate Item Width Question.
        Dim IntermediateItemWidthQuestion As WeltaRia.Question = FindStandardQuestion(AEdsAdp.StandardQuestion.IntermediateItemWidth, True)

        ' This key must equal SyncKey.IntermediateItemWidth, or the width branches below are
        ' skipped and the base class receives the name.
        If IntermediateItemWidthQuestion IsNot Nothing Then PropertyToQuestion.Add("Eds Intermediate Item Width", IntermediateItemWidthQuestion)


    End Sub
    Protected Overrides Function IsSyncRequiredForQuestion(ByVal PropertyName As String, ByVal TargetQuestion As WeltaRia.Question) As Boolean

        Select Case PropertyName

            Case EdsIntermediateItem.SyncKey.IntermediateItemWidth

                ' A width within 0.0000125 of the question value counts as in sync, so floating
                ' point noise does not trigger a resync.
                Return Not GeneralMath.EqualWithinTolerance(Me.Width, TargetQuestion.CurrentFloatValue, 0.0000125)

        End Select

        'Let The Base handle
        Return MyBase.IsSyncRequiredForQuestion(PropertyName, TargetQuestion)

    End Function
    Protected Overrides Sub SyncFromAssignedQuestion(ByVal PropertyName As String, ByVal TargetQuestion As WeltaRia.Question)

        '***Pulls Changes from Quesiton to this object

        Select Case PropertyName

            Case EdsIntermediateItem.SyncKey.IntermediateItemWidth

                ' The old width is logged before the overwrite so the entry records both values.
                If HistoryEnabled Then AddPkLogEntry(CreatePkLogSyncEntry(Me.GetType.Name.ToString, PropertyName, Width.ToString, TargetQuestion.CurrentFloatValue.ToString, "SyncFromAssignedQuestion"))

                'Set Me
                Me.Width = TargetQuestion.CurrentFloatValue

            Case Else

                'Let the Base handle.
                MyBase.SyncFromAssignedQuestion(PropertyName, TargetQuestion)

        End Select

    End Sub

#End Region

#Region "Recalculation"

    ''' <summary>
    ''' Order matters. The base recalculates this item, the parent is told next, and only then are
    ''' results synced back to the window.
    ''' </summary>
    Public Overrides Sub Recalculate(ByVal RecalculationSource As AAdvacnedDrawingParametric, ByVal LastRecalculationSource As AAdvacnedDrawingParametric, ByVal RecalculationDirection As RecalculationDirections)

        'Trun Off The Drawing
        Me.DrawParametric = False

        'Let Base Class Do Its Thing
        MyBase.Recalculate(RecalculationSource, LastRecalculationSource, RecalculationDirection)

        'Pass this call to our parent if one exists...but only if the recalc is not comming from the parent.
        'This Prevents Circular Callback...child RI then parent.
        If Not ParentADP Is Nothing AndAlso RecalculationDirection <> RecalculationDirections.FromParent Then

            'ReTs and HLIs usualy have NO parent...they are children of the Base_Component
            'The Base Component is not an ADP...it is the advaced/design ADC...use of recalc direction is long enough
            'to ock out infinite loop.
            ParentADP.Recalculate(Me, RecalculationSource, RecalculationDirections.FromChild)

        End If

        'Sync back to window
        If SyncingEnabled Then OnSyncToWindowRequestedFromRecalculation(RecalculationSource, LastRecalculationSource, RecalculationDirection)

    End Sub

#End Region

End Class
