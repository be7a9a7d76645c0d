''' <summary>
''' Boolean rule that joins two nested logic rules with And or Or, so conditions can be built into
''' trees of CompareLogicRule and other logic rules. The parameterless constructor sets AndOperator
''' and the Conjunction type, and the other constructors chain through it before assigning operands
''' and operator.
''' </summary>
Public Class ConjunctionLogicRule
    Inherits ALogicRule
    Private oLeftLogicRule As ILogicRule
    Private oRightLogicRule As ILogicRule
    Private oConjunctionOperator As ConjunctionOperators
    Sub New()
        oLeftLogicRule = Nothing
        oRightLogicRule = Nothing
        oConjunctionOperator = ConjunctionOperators.AndOperator
        SetType(LogicRuleTypes.Conjunction)
    End Sub
    Public Sub New(ByVal NewLeftLogicRule As ILogicRule, ByVal NewRightLogicRule As ILogicRule)
        Me.New()
        Me.LeftLogicRule = NewLeftLogicRule
        Me.RightLogicRule = NewRightLogicRule
    End Sub
    Public Sub New(ByVal NewLeftLogicRule As ILogicRule, ByVal NewRightLogicRule As ILogicRule, ByVal NewConjunctionOperator As ConjunctionOperators)
        Me.New(NewLeftLogicRule, NewRightLogicRule)
        Me.ConjunctionOperator = NewConjunctionOperator
    End Sub
    Public Overrides ReadOnly Property Value() As Boolean
        Get
            Dim bEvaluation As Boolean
            ' An operator outside the two cases below leaves the result at False.
            Select Case ConjunctionOperator
                ' VB And and Or on Booleans do not short-circuit, so both child rules are always
                ' evaluated; True And False gives False, True Or False gives True. Any side
                ' effects or exceptions in the right rule therefore occur even when the left rule
                ' already decides the result.
                Case ConjunctionOperators.AndOperator
                    bEvaluation = LeftLogicRule.Value And RightLogicRule.Value
                Case ConjunctionOperators.OrOperator
                    bEvaluation = LeftLogicRule.Value Or RightLogicRule.Value
            End Select
            Return bEvaluation
        End Get
    End Property
    Public Property LeftLogicRule() As ILogicRule
        Get
            Return oLeftLogicRule
        End Get
        Set(value As ILogicRule)
            oLeftLogicRule = value
            OnPropertyChanged("LeftLogicRule")
        End Set
    End Property
    Public Property RightLogicRule() As ILogicRule
        Get
            Return oRightLogicRule
        End Get
        Set(value As ILogicRule)
            oRightLogicRule = value
            OnPropertyChanged("RightLogicRule")
        End Set
    End Property
    Public Property ConjunctionOperator() As ConjunctionOperators
        Get
            Return oConjunctionOperator
        End Get
        Set(value As ConjunctionOperators)
            oConjunctionOperator = value
            OnPropertyChanged("ConjunctionOperator")
        End Set
    End Property
End Class
