' Abstract base for rules that supply an operand Object through Value, with an ID and a category
' fixed by derived classes via SetType. CompareLogicRule reads the Value of two such rules and
' compares them; StaticValueRule derives from it and returns a stored object.
Imports System.ComponentModel

Public MustInherit Class AValueRule
    Implements IRule
    Implements IValueRule
    Implements INotifyPropertyChanged
    Private iID As Integer
    Private oType As ValueRuleTypes
    Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
    Sub New()
        iID = -1
        oType = ValueRuleTypes.NotSpecified
    End Sub
    ''' <summary>
    ''' Type is read-only publicly, so this is the only way to set it, and it raises no
    ''' PropertyChanged.
    ''' </summary>
    Protected Sub SetType(ByVal SourceType As ValueRuleTypes)
        oType = SourceType
    End Sub
    Public Property ID() As Integer Implements IRule.ID
        Get
            Return iID
        End Get
        Set(ByVal value As Integer)
            iID = value
            OnPropertyChanged("ID")
        End Set
    End Property
    Public ReadOnly Property Type() As ValueRuleTypes Implements IValueRule.Type
        Get
            Return oType
        End Get
    End Property
    Public Overridable ReadOnly Property Value() As Object Implements IValueRule.Value
        Get
            Throw New Exception("Not Implemented Yet!!!")
        End Get
    End Property
    Protected Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub
End Class
