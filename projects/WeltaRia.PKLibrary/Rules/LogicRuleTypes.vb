''' <summary>
''' Kinds an ILogicRule's Type reports; an unset value defaults to NotSpecified.
''' </summary>
Public Enum LogicRuleTypes
  NotSpecified
  Compare
  Conjunction
  IfThenElse
End Enum
