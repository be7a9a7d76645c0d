' Abstract base for a rule holding a condition logic rule plus a then and an else mutator rule,
' each settable and announced through PropertyChanged under its own property name. All three start
' as Nothing and the ID as -1. This base only stores the three rules and never reads them, leaving
' the choice between branches to an override of RunRule.
Imports System.ComponentModel

Public MustInherit Class AIfThenElseRule
    Implements IRule
    Implements IIfThenElseRule
    Implements INotifyPropertyChanged
    Private iID As Integer
    Private oConditionRule As ILogicRule
    Private oThenRule As IMutatorRule
    Private oElseRule As IMutatorRule
    Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
    Sub New()
        ' -1 stands for an ID that has not been assigned yet.
        iID = -1
        oConditionRule = Nothing
        oThenRule = Nothing
        oElseRule = Nothing
    End Sub
    Public Overridable Function RunRule() As Object Implements IIfThenElseRule.RunRule
        Throw New Exception("Not Implemented Yet!!!")
    End Function
    Public Property ID() As Integer Implements IRule.ID
        Get
            Return iID
        End Get
        Set(ByVal value As Integer)
            iID = value
            OnPropertyChanged("ID")
        End Set
    End Property
    Public Property ConditionRule() As ILogicRule Implements IIfThenElseRule.ConditionRule
        Get
            Return oConditionRule
        End Get
        Set(value As ILogicRule)
            oConditionRule = value
            OnPropertyChanged("ConditionRule")
        End Set
    End Property
    Public Property ElseRule() As IMutatorRule Implements IIfThenElseRule.ElseRule
        Get
            Return oElseRule
        End Get
        Set(value As IMutatorRule)
            oElseRule = value
            OnPropertyChanged("ElseRule")
        End Set
    End Property
    Public Property ThenRule() As IMutatorRule Implements IIfThenElseRule.ThenRule
        Get
            Return oThenRule
        End Get
        Set(value As IMutatorRule)
            oThenRule = value
            OnPropertyChanged("ThenRule")
        End Set
    End Property
    ''' <summary>
    ''' Setters call this on every assignment, whether or not the value differs from the stored one.
    ''' </summary>
    Protected Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub
End Class
