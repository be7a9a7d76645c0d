''' <summary>What a rule variable of a generated script stands for.</summary>
Public Enum RuleVariableTypes
  Question
End Enum
