''' <summary>
''' IMutatorRule.Type values; zero, the default, means NotSpecified, one SubRoutineMutator.
''' </summary>
Public Enum MutatorRuleTypes
  NotSpecified
  SubRoutineMutator
End Enum
