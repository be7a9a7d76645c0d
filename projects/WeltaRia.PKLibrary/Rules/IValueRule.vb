''' <summary>A rule that yields a value (static, custom hook, function lookup).</summary>
Public Interface IValueRule

    ReadOnly Property Type() As ValueRuleTypes

    ReadOnly Property Value() As Object

End Interface
