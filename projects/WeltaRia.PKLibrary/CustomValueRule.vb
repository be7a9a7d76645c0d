''' <remarks>
''' This class inherits from <see cref="AValueRule"></see>.  It is meant to be customized, and its value changes based on definitions within <see cref="CustomHook"></see>.
''' </remarks>
Public Class CustomValueRule
    Inherits AValueRule

    ''' <summary>
    ''' Hooks receive the rule itself as sender and its HookIdentifier, so one shared delegate
    ''' can serve several rules and tell them apart.
    ''' </summary>
    Public Delegate Function CustomHookDelegate(sender As Object, HookIdentifier As String) As Object

#Region "Constructors"
    Public Sub New()
        MyBase.New()
        SetType(ValueRuleTypes.Custom)
    End Sub
    Public Sub New(NewCustomHook As CustomHookDelegate)
        Me.New()
        CustomHook = NewCustomHook
    End Sub
    Public Sub New(NewCustomHook As CustomHookDelegate, NewHookIdentifier As String)
        Me.New()
        CustomHook = NewCustomHook
        HookIdentifier = NewHookIdentifier
    End Sub
#End Region
    ''' <value><see cref="CustomHook"></see> evaluated, returns an Object.</value>
    Public Overrides ReadOnly Property Value As Object
        Get
            ' Invoked on every read with nothing cached. A CustomHook of Nothing raises
            ' NullReferenceException here.
            Return CustomHook.Invoke(Me, HookIdentifier)
        End Get
    End Property

    ''' <summary>
    ''' The hook can be replaced at any time, and the next read of Value uses the new one.
    ''' </summary>
    Private oCustomHook As CustomHookDelegate
    ''' <value>Assign or evaluate this customized hook.</value>
    ''' <remarks>Using a delegate, populate this variable IOT return a specific value to this classes' <see cref="Value"></see>.</remarks>
    Public Property CustomHook() As CustomHookDelegate
        Get
            Return oCustomHook
        End Get
        Set(ByVal value As CustomHookDelegate)
            oCustomHook = value
            OnPropertyChanged("CustomHook")
        End Set
    End Property

    Private sHookIdentifier As String = ""
    ''' <value>The name of the custom hook parameter.</value>
    Public Property HookIdentifier() As String
        Get
            Return sHookIdentifier
        End Get
        Set(ByVal value As String)
            sHookIdentifier = value
            OnPropertyChanged("HookIdentifier")
        End Set
    End Property
End Class
