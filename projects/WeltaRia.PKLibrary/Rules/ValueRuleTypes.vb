''' <summary>
''' IValueRule.Type values, numbered from 0: NotSpecified, StaticValue, Custom, FunctionLookup.
''' </summary>
Public Enum ValueRuleTypes
  NotSpecified
  StaticValue
  Custom
  FunctionLookup
End Enum
