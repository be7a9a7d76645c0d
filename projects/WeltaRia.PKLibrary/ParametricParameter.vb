''' <summary>
''' Pairs a name with a value that is either a String or a Single, and records which one in a
''' ValueType tag. The typed getters use the tag to return a fallback instead of failing when the
''' value has the wrong type.
''' </summary>
Public Class ParametricParameter

    Private sName As String
    Private oValue As Object
    Private oValueType As ValueTypes

    ''' <summary>
    ''' Default state is an empty name, no value and type Unknown; the other constructors chain here
    ''' first.
    ''' </summary>
    Public Sub New()
        sName = ""
        oValue = Nothing
        oValueType = ValueTypes.Unknown
    End Sub
    Public Sub New(ByVal NewName As String)
        Me.New()
        sName = NewName
    End Sub
    Public Sub New(ByVal NewName As String, ByVal NewValue As String)
        Me.New(NewName)
        oValue = NewValue
        oValueType = ValueTypes.StringValue
    End Sub
    Public Sub New(ByVal NewName As String, ByVal NewValue As Single)
        Me.New(NewName)
        oValue = NewValue
        oValueType = ValueTypes.FloatValue
    End Sub

    Public Property Name() As String
        Get
            Return sName
        End Get
        Set(ByVal Value As String)
            sName = Value
        End Set
    End Property

    Public Property Value() As Object
        Get
            Return oValue
        End Get
        Set(ByVal Value As Object)
            oValue = Value
            ' The runtime type must be exactly String or Single. A Double such as 2.5, or an
            ' Integer, is stored but tagged Unknown. Value must not be Nothing, because GetType is
            ' called on it.
            If Value.GetType Is GetType(String) Then
                oValueType = ValueTypes.StringValue
                Exit Property
            End If
            If Value.GetType Is GetType(Single) Then
                oValueType = ValueTypes.FloatValue
                Exit Property
            End If
            oValueType = ValueTypes.Unknown
        End Set
    End Property

    Public ReadOnly Property ValueType() As ValueTypes
        Get
            Return oValueType
        End Get
    End Property

    Public Property StringValue() As String
        Get
            ' Returns "" whenever the tag is not StringValue, even if a value is held.
            If oValueType = ValueTypes.StringValue Then
                Return CStr(oValue)
            Else
                Return ""
            End If
        End Get
        Set(ByVal Value As String)
            oValue = Value
            oValueType = ValueTypes.StringValue
        End Set
    End Property

    Public Property FloatValue() As Single
        Get
            ' A result of -1 can mean either a stored -1 or a value that is not a float; check
            ' ValueType to tell them apart.
            If oValueType = ValueTypes.FloatValue Then
                Return CSng(oValue)
            Else
                Return -1
            End If
        End Get
        Set(ByVal Value As Single)
            oValue = Value
            oValueType = ValueTypes.FloatValue
        End Set
    End Property

    Public Enum ValueTypes
        Unknown = -1
        StringValue = 0
        FloatValue = 1
    End Enum

End Class
