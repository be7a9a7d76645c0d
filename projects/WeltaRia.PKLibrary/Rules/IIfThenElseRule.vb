''' <summary>A rule that runs its Then or Else mutator by the value of its condition.</summary>
Public Interface IIfThenElseRule

    Property ConditionRule() As ILogicRule

    Property ThenRule() As IMutatorRule

    Property ElseRule() As IMutatorRule

    Function RunRule() As Object

End Interface
