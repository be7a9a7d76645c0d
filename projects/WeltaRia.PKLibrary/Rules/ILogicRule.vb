''' <summary>A rule that yields a Boolean (compare, conjunction, if-then-else).</summary>
Public Interface ILogicRule

    ReadOnly Property Type() As LogicRuleTypes

    ReadOnly Property Value() As Boolean

End Interface
