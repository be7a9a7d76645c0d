' Abstract base for rules that act through RunRule and return an Object, carrying an ID and a
' category set by derived classes through SetType. AIfThenElseRule stores rules of the
' IMutatorRule interface this implements as its then and else branches.
Imports System.ComponentModel

Public MustInherit Class AMutatorRule
    Implements IRule
    Implements IMutatorRule
    Implements INotifyPropertyChanged
    Private iID As Integer
    Private oType As MutatorRuleTypes
    Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
    Sub New()
        ' -1 marks an unassigned ID; the category stays NotSpecified until a derived constructor
        ' calls SetType.
        iID = -1
        oType = MutatorRuleTypes.NotSpecified
    End Sub
    Protected Sub SetType(ByVal SourceType As MutatorRuleTypes)
        oType = SourceType
    End Sub
    Public Overridable Function RunRule() As Object Implements IMutatorRule.RunRule
        Throw New Exception("Not Implemented Yet!!!")
    End Function
    Public ReadOnly Property Type() As MutatorRuleTypes Implements IMutatorRule.Type
        Get
            Return oType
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
