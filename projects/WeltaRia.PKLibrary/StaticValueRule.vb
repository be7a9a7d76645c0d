''' <summary>
''' Value rule that returns a fixed object supplied at construction or through StaticValue, for use
''' as a constant operand, for example in CompareLogicRule.
''' </summary>
Public Class StaticValueRule
    Inherits AValueRule
    Private oStaticValue As Object
    Sub New()
        ' Value is Nothing until StaticValue is set.
        oStaticValue = Nothing
        SetType(ValueRuleTypes.StaticValue)
    End Sub
    Public Sub New(ByVal NewValue As Object)
        Me.New()
        Me.StaticValue = NewValue
    End Sub
    Public Overrides ReadOnly Property Value() As Object
        Get
            Return StaticValue
        End Get
    End Property
    Public Property StaticValue() As Object
        Get
            Return oStaticValue
        End Get
        Set(value As Object)
            oStaticValue = value
            OnPropertyChanged("StaticValue")
        End Set
    End Property
End Class
