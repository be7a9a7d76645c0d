''' <summary>A rule that changes something when it runs (a sub-routine call).</summary>
Public Interface IMutatorRule

    ReadOnly Property Type() As MutatorRuleTypes

    Function RunRule() As Object

End Interface
