''' <summary>
''' Boolean rule that reads a condition rule and returns the Value of the then rule when it is True,
''' or of the else rule otherwise. Unlike AIfThenElseRule, its branches are logic rules and it
''' derives from ALogicRule, so it can itself be a condition or operand inside other rules. The
''' constructors chain so each adds one more of condition, then and else.
''' </summary>
Public Class IfThenElseRule
    Inherits ALogicRule
    Private oConditionRule As ILogicRule
    Private oThenLogicRule As ILogicRule
    Private oElseLogicRule As ILogicRule
    Sub New()
        oConditionRule = Nothing
        oThenLogicRule = Nothing
        oElseLogicRule = Nothing
        SetType(LogicRuleTypes.IfThenElse)
    End Sub
    Public Sub New(ByVal NewConditionRule As ILogicRule)
        Me.New()
        Me.ConditionRule = NewConditionRule
    End Sub
    Public Sub New(ByVal NewConditionRule As ILogicRule, ByVal NewThenLogicRule As ILogicRule)
        Me.New(NewConditionRule)
        Me.ThenLogicRule = NewThenLogicRule
    End Sub
    Public Sub New(ByVal NewConditionRule As ILogicRule, ByVal NewThenLogicRule As ILogicRule, ByVal NewElseLogicRule As ILogicRule)
        Me.New(NewConditionRule, NewThenLogicRule)
        Me.ElseLogicRule = NewElseLogicRule
    End Sub
    Public Overrides ReadOnly Property Value() As Boolean
        Get
            Dim bEvaluation As Boolean
            ' Only the chosen branch is evaluated; the other is never read.
            If ConditionRule.Value = True Then
                bEvaluation = ThenLogicRule.Value
            Else
                ' With no else rule, a False condition returns the Boolean default False, which
                ' gives the same result as Condition AndAlso Then.
                If Not IsNothing(ElseLogicRule) Then
                    bEvaluation = ElseLogicRule.Value
                End If
            End If
            Return bEvaluation
        End Get
    End Property
    Public Property ConditionRule() As ILogicRule
        Get
            Return oConditionRule
        End Get
        Set(value As ILogicRule)
            oConditionRule = value
            OnPropertyChanged("ConditionRule")
        End Set
    End Property
    Public Property ThenLogicRule() As ILogicRule
        Get
            Return oThenLogicRule
        End Get
        Set(value As ILogicRule)
            oThenLogicRule = value
            OnPropertyChanged("ThenLogicRule")
        End Set
    End Property
    Public Property ElseLogicRule() As ILogicRule
        Get
            Return oElseLogicRule
        End Get
        Set(value As ILogicRule)
            oElseLogicRule = value
            OnPropertyChanged("ElseLogicRule")
        End Set
    End Property
End Class
