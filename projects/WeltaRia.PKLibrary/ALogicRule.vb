' Abstract base for rules that yield a Boolean through Value, carrying an ID and a category fixed
' by derived constructors via SetType. CompareLogicRule, ConjunctionLogicRule and IfThenElseRule
' derive from it and override Value, so any of them can be nested as the operand of another.
Imports System.ComponentModel

Public MustInherit Class ALogicRule
    Implements IRule
    Implements ILogicRule
    Implements INotifyPropertyChanged
    Private iID As Integer
    Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
    Private oType As LogicRuleTypes
    Sub New()
        iID = -1
        oType = LogicRuleTypes.NotSpecified
    End Sub
    ''' <summary>
    ''' Sets Type without notifying listeners; only ID changes raise PropertyChanged here.
    ''' </summary>
    Protected Sub SetType(ByVal SourceType As LogicRuleTypes)
        oType = SourceType
    End Sub
    Public ReadOnly Property Type() As LogicRuleTypes Implements ILogicRule.Type
        Get
            Return oType
        End Get
    End Property

    Public Overridable ReadOnly Property Value() As Boolean Implements ILogicRule.Value
        Get
            Throw New Exception("Not Implemented Yet!!!")
        End Get
    End Property
    Public Property ID() As Integer Implements IRule.ID
        Get
            Return iID
        End Get
        Set(ByVal value As Integer)
            iID = value
            OnPropertyChanged("ID")
        End Set
    End Property
    Protected Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub
End Class
