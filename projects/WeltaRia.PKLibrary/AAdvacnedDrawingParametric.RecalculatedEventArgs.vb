' Holds the event-argument classes, delegates, enums and small structures that parametric drawing
' objects use in three ways: to report recalculations, validation errors and dimension changes,
' and to sync a named property with an assigned question, dimension or arbitrary object. The three
' sync kinds follow one pattern. An abstract base supplies a Handled flag, each kind adds a
' property name and a target, and a Determining variant adds a SyncRequired flag that a handler
' can switch on. Apart from Handled and SyncRequired, the argument properties shown have protected
' setters, and every setter skips the assignment when the value is already held.
Partial Public MustInherit Class AAdvacnedDrawingParametric
    Inherits WeltaRia.ASerializableADP

#Region " Events and Sub Classes "

    Partial Public Class RecalculatedEventArgs
        Inherits System.EventArgs

        ''' <summary>
        ''' All three setters here are protected, so a handler receives these values read-only; only
        ''' this class or a derived class can assign them.
        ''' </summary>
        Public Property RecalculationSource() As AAdvacnedDrawingParametric
            Get
                Return oRecalculationSource
            End Get
            Protected Set(ByVal value As AAdvacnedDrawingParametric)
                If oRecalculationSource IsNot value Then
                    oRecalculationSource = value
                End If
            End Set
        End Property
        Public Property LastRecalculationSource() As AAdvacnedDrawingParametric
            Get
                Return oLastRecalculationSource
            End Get
            Protected Set(ByVal value As AAdvacnedDrawingParametric)
                If oLastRecalculationSource IsNot value Then
                    oLastRecalculationSource = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' The direction is compared by value with &lt;&gt; because RecalculationDirections is an
        ''' enum, whereas the two source properties compare references with IsNot.
        ''' </summary>
        Public Property RecalculationDirection() As RecalculationDirections
            Get
                Return oRecalculationDirection
            End Get
            Protected Set(ByVal value As RecalculationDirections)
                If oRecalculationDirection <> value Then
                    oRecalculationDirection = value
                End If
            End Set
        End Property

    End Class

    ''' <summary>
    ''' The sender is typed Object, so handlers must cast it to reach parametric members.
    ''' </summary>
    Public Delegate Sub RecalculatedEventHandler(ByVal sender As Object, ByVal e As RecalculatedEventArgs)

    ''' <summary>
    ''' Carries the same three values as RecalculatedEventArgs, but as public writable fields, so it
    ''' can be built and altered freely.
    ''' </summary>
    Public Structure RecalculatedRequestReasonDetails

        ''' <summary>
        ''' The structure's implicit default constructor leaves both references Nothing and the
        ''' direction at the enum's zero value; this one fills all three.
        ''' </summary>
        Public Sub New(ByVal NewRecalculationSource As AAdvacnedDrawingParametric, ByVal NewLastRecalculationSource As AAdvacnedDrawingParametric, ByVal NewRecalculationDirection As RecalculationDirections)
            Me.RecalculationSource = NewRecalculationSource
            Me.LastRecalculationSource = NewLastRecalculationSource
            Me.RecalculationDirection = NewRecalculationDirection
        End Sub

        Public RecalculationSource As AAdvacnedDrawingParametric
        Public LastRecalculationSource As AAdvacnedDrawingParametric
        Public RecalculationDirection As RecalculationDirections
    End Structure

    ''' <summary>
    ''' NotSpecified is the first member, so it is the value any uninitialised field of this enum
    ''' type holds.
    ''' </summary>
    Public Enum SyncToWindowRequestReasons
        NotSpecified
        Recalculated
    End Enum
    Public Delegate Sub SyncToWindowRequestedEventHandler(ByVal sender As Object, ByVal e As SyncToWindowRequestedEventArgs)

    ''' <summary>
    ''' There are three handler signatures per target kind: syncing from the target, syncing to it,
    ''' and asking whether a sync is needed. The question, dimension and other groups below mirror
    ''' each other.
    ''' </summary>
    Public Delegate Sub SyncingFromAssignedQuestionEventHandler(ByVal sender As Object, ByVal e As QuestionSyncEventArgs)
    Public Delegate Sub SyncingToAssignedQuestionEventHandler(ByVal sender As Object, ByVal e As QuestionSyncEventArgs)
    Public Delegate Sub DeterminingSyncingRequiredForQuestionEventHandler(ByVal sender As Object, ByVal e As DeterminingQuestionSyncRequiredEventArgs)

    Public Delegate Sub SyncingFromAssignedDimensionEventHandler(ByVal sender As Object, ByVal e As DimensionSyncEventArgs)
    Public Delegate Sub SyncingToAssignedDimensionEventHandler(ByVal sender As Object, ByVal e As DimensionSyncEventArgs)
    Public Delegate Sub DeterminingSyncingRequiredForDimensionEventHandler(ByVal sender As Object, ByVal e As DeterminingDimensionSyncRequiredEventArgs)

    Public Delegate Sub SyncingFromAssignedOtherEventHandler(ByVal sender As Object, ByVal e As OtherSyncEventArgs)
    Public Delegate Sub SyncingToAssignedOtherEventHandler(ByVal sender As Object, ByVal e As OtherSyncEventArgs)
    Public Delegate Sub DeterminingSyncingRequiredForOtherEventHandler(ByVal sender As Object, ByVal e As DeterminingOtherSyncRequiredEventArgs)

    Public Delegate Sub ResettingPropertyBindingsEventHandler(ByVal sender As Object, ByVal e As ResettingSyncEventArgs)

    Public Class ValidationErrorOccuredEventArgs
        Inherits System.EventArgs

        ''' <summary>
        ''' This goes through the protected setter. Because VB string comparison treats Nothing as
        ''' equal to an empty string, passing Nothing leaves ErrorMessage as String.Empty rather
        ''' than Nothing.
        ''' </summary>
        Public Sub New(ByVal NewErrorMessage As String)
            Me.ErrorMessage = NewErrorMessage
        End Sub

        Private sErrorMessage As String = String.Empty
        Public Property ErrorMessage() As String
            Get
                Return sErrorMessage
            End Get
            Protected Set(ByVal value As String)
                If sErrorMessage <> value Then
                    sErrorMessage = value
                End If
            End Set
        End Property

    End Class
    Public Delegate Sub ValidationErrorOccuredEventHandler(ByVal sender As Object, ByVal e As ValidationErrorOccuredEventArgs)

    Public Delegate Sub DimensionChangedEventHandler(ByVal sender As Object, ByVal e As DimensionChangedEventArgs)

    ''' <summary>
    ''' These four assignment-change signatures take plain EventArgs, so a handler learns only which
    ''' object raised them, through sender.
    ''' </summary>
    Public Delegate Sub AssignedMullChangedEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Delegate Sub AssignedWindowsetChangedEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Delegate Sub AssignedWindowGroupChangedEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Delegate Sub AssignedWindowChangedEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)

    Public Delegate Sub DefaultPropertyRequestedEventHandler(ByVal sender As Object, ByVal e As DefaultPropertyRequestedEventArgs)

    Public Delegate Sub SubParametricAddedEventHandler(ByVal sender As Object, ByVal e As SubParametricAddedEventArgs)
    Public Delegate Sub SubParametricRemovedEventHandler(ByVal sender As Object, ByVal e As SubParametricAddedEventArgs)

    ''' <summary>
    ''' This is the abstract base for every sync argument. It contributes only Handled, which has a
    ''' public setter so any handler can change it.
    ''' </summary>
    Public MustInherit Class SyncEventArgs
        Inherits System.EventArgs

        Private bHandled As Boolean = False
        ''' <summary>
        ''' No access modifier is given, so the property is Public by default; it starts False.
        ''' </summary>
        Property Handled() As Boolean
            Get
                Return bHandled
            End Get
            Set(ByVal value As Boolean)
                If bHandled <> value Then
                    bHandled = value
                End If
            End Set
        End Property

    End Class

    ''' <summary>
    ''' The constructor only calls the base, so a reset notification carries nothing but the
    ''' inherited Handled flag.
    ''' </summary>
    Public Class ResettingSyncEventArgs
        Inherits SyncEventArgs

        Public Sub New()
            MyBase.new()
        End Sub

    End Class

    ''' <summary>
    ''' The property name and target dimension are fixed at construction. As with ErrorMessage, a
    ''' Nothing name is kept as String.Empty.
    ''' </summary>
    Public Class DimensionSyncEventArgs
        Inherits SyncEventArgs

        Public Sub New(ByVal NewPropertyName As String,
                       ByVal NewTargetDimension As Dimension)

            Me.PropertyName = NewPropertyName
            Me.TargetDimension = NewTargetDimension

        End Sub

        Private sPropertyName As String = String.Empty
        Public Property PropertyName() As String
            Get
                Return sPropertyName
            End Get
            Protected Set(ByVal value As String)
                If sPropertyName <> value Then
                    sPropertyName = value
                End If
            End Set
        End Property
        ''' <summary>
        ''' This defaults to Nothing and stays so if the constructor is given Nothing, so handlers
        ''' need to check it before use.
        ''' </summary>
        Private oTargetDimension As Dimension = Nothing
        Public Property TargetDimension() As Dimension
            Get
                Return oTargetDimension
            End Get
            Protected Set(ByVal value As Dimension)
                If oTargetDimension IsNot value Then
                    oTargetDimension = value
                End If
            End Set
        End Property

    End Class

    ''' <summary>
    ''' This has the same shape as DimensionSyncEventArgs, with a Question as the target.
    ''' </summary>
    Public Class QuestionSyncEventArgs
        Inherits SyncEventArgs

        Public Sub New(ByVal NewPropertyName As String,
                       ByVal NewTargetQuestion As Question)

            Me.PropertyName = NewPropertyName
            Me.TargetQuestion = NewTargetQuestion

        End Sub

        Private sPropertyName As String = String.Empty
        Public Property PropertyName() As String
            Get
                Return sPropertyName
            End Get
            Protected Set(ByVal value As String)
                If sPropertyName <> value Then
                    sPropertyName = value
                End If
            End Set
        End Property
        Private oTargetQuestion As Question = Nothing
        Public Property TargetQuestion() As Question
            Get
                Return oTargetQuestion
            End Get
            Protected Set(ByVal value As Question)
                If oTargetQuestion IsNot value Then
                    oTargetQuestion = value
                End If
            End Set
        End Property

    End Class

    ''' <summary>
    ''' The target is typed Object, so handlers must cast it to whatever kind they expect.
    ''' </summary>
    Public Class OtherSyncEventArgs
        Inherits SyncEventArgs

        Public Sub New(ByVal NewPropertyName As String,
                       ByVal NewTargetObject As Object)

            Me.PropertyName = NewPropertyName
            Me.TargetObject = NewTargetObject

        End Sub

        Private sPropertyName As String = String.Empty
        Public Property PropertyName() As String
            Get
                Return sPropertyName
            End Get
            Protected Set(ByVal value As String)
                If sPropertyName <> value Then
                    sPropertyName = value
                End If
            End Set
        End Property
        Private oTargetObject As Object = Nothing
        Public Property TargetObject() As Object
            Get
                Return oTargetObject
            End Get
            Protected Set(ByVal value As Object)
                If oTargetObject IsNot value Then
                    oTargetObject = value
                End If
            End Set
        End Property

    End Class

    ''' <summary>
    ''' This adds SyncRequired to the dimension sync arguments. The flag starts False and keeps that
    ''' value unless a handler sets it, so when no handler is attached the answer reads as False.
    ''' </summary>
    Public Class DeterminingDimensionSyncRequiredEventArgs
        Inherits DimensionSyncEventArgs

        Public Sub New(ByVal NewPropertyName As String,
                       ByVal NewTargetDimension As Dimension)

            MyBase.new(NewPropertyName, NewTargetDimension)

        End Sub

        Private bSyncRequired As Boolean = False
        Public Property SyncRequired() As Boolean
            Get
                Return bSyncRequired
            End Get
            Set(ByVal value As Boolean)
                If bSyncRequired <> value Then
                    bSyncRequired = value
                End If
            End Set
        End Property

    End Class

    ''' <summary>
    ''' This is the question counterpart of the dimension version, with the same False default for
    ''' SyncRequired.
    ''' </summary>
    Public Class DeterminingQuestionSyncRequiredEventArgs
        Inherits QuestionSyncEventArgs

        Public Sub New(ByVal NewPropertyName As String,
                       ByVal NewTargetQuestion As Question)

            MyBase.new(NewPropertyName, NewTargetQuestion)

        End Sub

        Private bSyncRequired As Boolean = False
        Public Property SyncRequired() As Boolean
            Get
                Return bSyncRequired
            End Get
            Set(ByVal value As Boolean)
                If bSyncRequired <> value Then
                    bSyncRequired = value
                End If
            End Set
        End Property

    End Class

    ''' <summary>
    ''' This is the counterpart for other objects; SyncRequired again starts False and only a
    ''' handler can raise it.
    ''' </summary>
    Public Class DeterminingOtherSyncRequiredEventArgs
        Inherits OtherSyncEventArgs

        Public Sub New(ByVal NewPropertyName As String,
                       ByVal NewTargetObject As Object)

            MyBase.new(NewPropertyName, NewTargetObject)

        End Sub

        Private bSyncRequired As Boolean = False
        Public Property SyncRequired() As Boolean
            Get
                Return bSyncRequired
            End Get
            Set(ByVal value As Boolean)
                If bSyncRequired <> value Then
                    bSyncRequired = value
                End If
            End Set
        End Property

    End Class

#End Region

    ''' <summary>
    ''' Both fields are public and writable and there is no constructor, so each starts at its
    ''' type's default until assigned.
    ''' </summary>
    Public Structure LoadedSerializationDetails
        Public ReturnErrors As String
        Public AssignedWindowID As Guid
    End Structure

End Class
