''' <summary>The section of a generated rule that reads a rule variable.</summary>
Public Enum RuleSections
  Condition
  Value
End Enum
