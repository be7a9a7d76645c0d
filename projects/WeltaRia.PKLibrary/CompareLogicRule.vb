''' <summary>
''' Boolean rule that compares the Value of a left and a right value rule with a chosen operator.
''' The parameterless constructor defaults to DoesEqual and marks the type as Compare; the other
''' constructors chain to it, so those defaults hold before operands or operator are assigned. Each
''' read of Value fetches both operands again, so nested or changing value rules are evaluated live.
''' </summary>
Public Class CompareLogicRule
    Inherits ALogicRule
    Private oLeftValueRule As IValueRule
    Private oRightValueRule As IValueRule
    Private oCompairOperator As CompairOperators
    Sub New()
        oLeftValueRule = Nothing
        oRightValueRule = Nothing
        ' DoesEqual is the operator kept when the two-operand constructor is used.
        oCompairOperator = CompairOperators.DoesEqual
        SetType(LogicRuleTypes.Compare)
    End Sub
    Public Sub New(ByVal NewLeftValueRule As IValueRule, ByVal NewRightValueRule As IValueRule)
        Me.New()
        Me.LeftValueRule = NewLeftValueRule
        Me.RightValueRule = NewRightValueRule
    End Sub
    Public Sub New(ByVal NewLeftValueRule As IValueRule, ByVal NewRightValueRule As IValueRule, ByVal NewCompairOperator As CompairOperators)
        Me.New(NewLeftValueRule, NewRightValueRule)
        Me.CompairOperator = NewCompairOperator
    End Sub
    Public Overrides ReadOnly Property Value() As Boolean
        Get
            Dim bEvaluation As Boolean
            ' Operands are Object, so each comparison is resolved at run time from their actual
            ' types; for example StaticValueRule(3) on the left and StaticValueRule(5) on the
            ' right give True under LessThan and False under GreaterThanOrEqual. An operator with
            ' no Case here leaves bEvaluation at its default False.
            Select Case CompairOperator
                Case CompairOperators.DoesEqual
                    bEvaluation = LeftValueRule.Value = RightValueRule.Value
                Case CompairOperators.DoesNotEqual
                    bEvaluation = LeftValueRule.Value <> RightValueRule.Value
                Case CompairOperators.LessThan
                    bEvaluation = LeftValueRule.Value < RightValueRule.Value
                Case CompairOperators.LessThanOrEquals
                    bEvaluation = LeftValueRule.Value <= RightValueRule.Value
                Case CompairOperators.GreaterThan
                    bEvaluation = LeftValueRule.Value > RightValueRule.Value
                Case CompairOperators.GreaterThanOrEqual
                    bEvaluation = LeftValueRule.Value >= RightValueRule.Value
            End Select
            Return bEvaluation
        End Get
    End Property
    Public Property LeftValueRule() As IValueRule
        Get
            Return oLeftValueRule
        End Get
        Set(value As IValueRule)
            oLeftValueRule = value
            OnPropertyChanged("LeftValueRule")
        End Set
    End Property
    Public Property RightValueRule() As IValueRule
        Get
            Return oRightValueRule
        End Get
        Set(value As IValueRule)
            oRightValueRule = value
            OnPropertyChanged("RightValueRule")
        End Set
    End Property
    Public Property CompairOperator() As CompairOperators
        Get
            Return oCompairOperator
        End Get
        Set(value As CompairOperators)
            oCompairOperator = value
            OnPropertyChanged("CompairOperator")
        End Set
    End Property
End Class
