' The generic bill of materials base of the PK library's generated bill of materials scripts (GeneratedScript_BillOfMaterials), which no
' part holds: the hooks the configurator calls, each overridden by the generated script or the PK's
' own class. A custom condition or value the PK does not handle is not met and has no value.
Public MustInherit Class NonCS_BillOfMaterials
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Where in the BOM a generated value rule asks a custom value, condition or virtual function: the unit and the
    ''' assembly and part (the part only for a part instruction's value), as the generator constructs it. A wrapping's
    ''' or mull's unit is its common's first, as the description's reference window is.
    ''' </summary>
    Public Class BOMLookupRoutineAttributes
        Public Property ReferenceWindow As AWindow
        Public Property ParentAssemblyID As Integer
        Public Property ParentAssemblyPartID As Integer

        Public Sub New(ByVal SourceWindow As AWindow, ByVal AssemblyID As Integer, Optional ByVal PartID As Integer = 0)
            ReferenceWindow = SourceWindow
            ParentAssemblyID = AssemblyID
            ParentAssemblyPartID = PartID
        End Sub
        Public Sub New(ByVal SourceCommon As AVSACommon, ByVal AssemblyID As Integer, Optional ByVal PartID As Integer = 0)
            Me.New(If(SourceCommon.Windows.Count > 0, CType(SourceCommon.Windows(0), AWindow), Nothing), AssemblyID, PartID)
        End Sub
        Public Sub New(ByVal SourceMull As Mull, ByVal SourceCommon As AVSACommon, ByVal AssemblyID As Integer, Optional ByVal PartID As Integer = 0)
            Me.New(SourceCommon, AssemblyID, PartID)
        End Sub
    End Class

    ''' <summary>What a custom BOM value is computed for.</summary>
    Public Class CustomBOMValueParam
        Public Property Attributes As BOMLookupRoutineAttributes
        Public Sub New(ByVal oAttributes As BOMLookupRoutineAttributes)
            Attributes = oAttributes
        End Sub
    End Class

    ''' <summary>What a custom BOM value condition is evaluated for.</summary>
    Public Class CustomBOMValueConditionParam
        Public Property Attributes As BOMLookupRoutineAttributes
        Public Sub New(ByVal oAttributes As BOMLookupRoutineAttributes)
            Attributes = oAttributes
        End Sub
    End Class

    ''' <summary>The window whose BOM an exclusion condition is evaluated for.</summary>
    Public Class CustomWindowBOMExclusionConditionParam
        Public Property SourceWindow As AWindow
        Public Sub New(ByVal SourceWindow As AWindow)
            Me.SourceWindow = SourceWindow
        End Sub
    End Class

    ''' <summary>The wrapping (its common) whose BOM an exclusion condition is evaluated for.</summary>
    Public Class CustomWrappingBOMExclusionConditionParam
        Public Property SourceCommon As AVSACommon
        Public Sub New(ByVal SourceCommon As AVSACommon)
            Me.SourceCommon = SourceCommon
        End Sub
    End Class

    ''' <summary>The mull, in its common, whose BOM an exclusion condition is evaluated for.</summary>
    Public Class CustomMullBOMExclusionConditionParam
        Inherits CustomWrappingBOMExclusionConditionParam
        Public Property SourceMull As Mull
        Public Sub New(ByVal SourceMull As Mull, ByVal SourceCommon As AVSACommon)
            MyBase.New(SourceCommon)
            Me.SourceMull = SourceMull
        End Sub
    End Class

    ''' <summary>What a value rule of a standard PK 3.5.1015 and later sets when it works on a value not yet set: the rule's ID ({0}) and what it did ({1}), as the generator writes it inline for earlier PKs.</summary>
    Protected m_sError As String = "**A rule (rule ID {0}) attempted to {1} this value before the value had been set**"

    ''' <summary>Reads a value rule's text as a number, in the invariant culture as the generator's inline form for earlier PKs does; False when it is not one.</summary>
    Protected Function FormatAsSingle(ByVal Value As String, ByRef Result As Single) As Boolean
        Return Single.TryParse(Value, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, Result)
    End Function

    ''' <summary>A value rule's number as text, in the invariant culture as FormatAsSingle reads it.</summary>
    Protected Function SingleToString(ByVal Value As Single) As String
        Return Value.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>The rule a generated value rule runs for a standard PK later than 2.0.1006: its unit, targets and lookup table, as CSRuleVariableValue is handed it.</summary>
    Public Class BOMRule
        Public Property Window As AWindow
        Public Property Wrapping As AVSAWrapping
        Public Property GrilleApp As AGrilleApp
        Public Property Mull As Mull
        Public Property RuleID As Integer
        Public Property AssemblyID As Integer
        Public Property AssemblyInstructionID As Integer
        Public Property PartID As Integer
        Public Property PartInstructionID As Integer
        Public Property RoutingCodeID As Integer
        Public Property LookupID As Integer
        Public Property LookupTableID As Integer
        Public Property LookupName As String

        ''' <summary>The rule's IDs (3.5.1015 and later); the lookup of the rule before goes, as the earlier form's Clear(False) before its assignments.</summary>
        Public Sub SetMainProperties(ByVal RuleID As Integer, ByVal AssemblyID As Integer, ByVal AssemblyInstructionID As Integer, ByVal PartID As Integer, ByVal PartInstructionID As Integer, ByVal RoutingCodeID As Integer)
            Me.RuleID = RuleID
            Me.AssemblyID = AssemblyID
            Me.AssemblyInstructionID = AssemblyInstructionID
            Me.PartID = PartID
            Me.PartInstructionID = PartInstructionID
            Me.RoutingCodeID = RoutingCodeID
            SetLookupProperties(0, 0, Nothing)
        End Sub

        Public Sub SetLookupProperties(ByVal LookupID As Integer, ByVal LookupTableID As Integer, ByVal LookupName As String)
            Me.LookupID = LookupID
            Me.LookupTableID = LookupTableID
            Me.LookupName = LookupName
        End Sub
    End Class

    ''' <summary>What a BOM rule did, as its history entry tells (the numbers of the wrapping bill's copy).</summary>
    Protected Enum BomHistoryActions
        NoAction = 0
        SetValue
        Multiply
        Divide
        Add
        Subtract
        Suffix
        Prefix
        Hide
        Show
    End Enum

    ''' <summary>What a BOM rule worked on (the numbers of the wrapping bill's copy; the warehouse location last).</summary>
    Protected Enum BomHistoryTargets
        NoTarget = 0
        Assembly
        Instruction
        Part
        PartInstruction
        PartCode
        RoutingCode
        WarehouseLocation
    End Enum

    ''' <summary>The value a generated rule reads of a rule variable (a question's answer): its own, unless the PK overrides it for the rule.</summary>
    Protected Overridable Function CSRuleVariableValue(ByVal oRule As BOMRule, ByVal oVar As RuleVariable) As String
        Return oVar.Value
    End Function

    ''' <summary>
    ''' Records in the status log, in debug mode as the wrapping bill's copy records it, what a rule did: the rule, the value or
    ''' filtering it produced, its assembly, instruction, part and routing code (-1 where none), and what it took.
    ''' </summary>
    Protected Sub AddHistoryLogEntryStandardValueRule(ByVal ruleID As Integer, ByVal returnValue As String, ByVal assemblyID As String, ByVal instructionID As String, ByVal partID As String, ByVal routingCodeID As String, ByVal action As BomHistoryActions, ByVal target As BomHistoryTargets, ByVal value As String)
        AddHistoryLogEntry(ruleID, returnValue, assemblyID, instructionID, partID, routingCodeID, action, target, value)
    End Sub
    Protected Sub AddHistoryLogEntryLookupTableRule(ByVal ruleID As Integer, ByVal returnValue As String, ByVal assemblyID As String, ByVal instructionID As String, ByVal partID As String, ByVal routingCodeID As String, ByVal action As BomHistoryActions, ByVal target As BomHistoryTargets, ByVal lookupName As String)
        AddHistoryLogEntry(ruleID, returnValue, assemblyID, instructionID, partID, routingCodeID, action, target, lookupName)
    End Sub
    Protected Sub AddHistoryLogEntryCustomFunctionRule(ByVal ruleID As Integer, ByVal returnValue As String, ByVal assemblyID As String, ByVal instructionID As String, ByVal partID As String, ByVal routingCodeID As String, ByVal action As BomHistoryActions, ByVal target As BomHistoryTargets, ByVal functionName As String)
        AddHistoryLogEntry(ruleID, returnValue, assemblyID, instructionID, partID, routingCodeID, action, target, functionName)
    End Sub
    ''' <summary>The virtual function's name, then the arguments the rule hands it.</summary>
    Protected Sub AddHistoryLogEntryVirtualFunctionRule(ByVal ruleID As Integer, ByVal returnValue As String, ByVal assemblyID As String, ByVal instructionID As String, ByVal partID As String, ByVal routingCodeID As String, ByVal action As BomHistoryActions, ByVal target As BomHistoryTargets, ByVal ParamArray functionNameAndArguments() As String)
        AddHistoryLogEntry(ruleID, returnValue, assemblyID, instructionID, partID, routingCodeID, action, target, String.Join(" ", functionNameAndArguments))
    End Sub
    Protected Sub AddHistoryLogEntryFilterRule(ByVal ruleID As Integer, ByVal returnValue As String, ByVal assemblyID As String, ByVal instructionID As String, ByVal partID As String, ByVal routingCodeID As String, ByVal action As BomHistoryActions, ByVal target As BomHistoryTargets)
        AddHistoryLogEntry(ruleID, returnValue, assemblyID, instructionID, partID, routingCodeID, action, target, String.Empty)
    End Sub
    Private Sub AddHistoryLogEntry(ByVal ruleID As Integer, ByVal returnValue As String, ByVal assemblyID As String, ByVal instructionID As String, ByVal partID As String, ByVal routingCodeID As String, ByVal action As BomHistoryActions, ByVal target As BomHistoryTargets, ByVal description As String)
        If DebugMode Then StatusLogging.WriteSimpleLogMessage(String.Format("<BOMScriptHistory> Rule {0}: {1} {2} (assembly {3}, instruction {4}, part {5}, routing code {6}) {7}: {8}", ruleID, action, target, assemblyID, instructionID, partID, routingCodeID, description, returnValue))
    End Sub

    Protected Overridable Function CustomBOMValue(FunctionName As String, Params As CustomBOMValueParam) As String
        Return String.Empty
    End Function
    Protected Overridable Function CustomCondition(FunctionName As String, Params As CustomBOMValueConditionParam) As Boolean
        Return False
    End Function
    Protected Overridable Function CustomCondition(FunctionName As String, Params As CustomWindowBOMExclusionConditionParam) As Boolean
        Return False
    End Function
    Protected Overridable Function CustomCondition(FunctionName As String, Params As CustomWrappingBOMExclusionConditionParam) As Boolean
        Return False
    End Function
    Public Overridable Sub AssignValueToParts(ByVal SourceWindow As WeltaRia.AWindow)
    End Sub
    Public Overridable Sub CSAfterBOMCalculated()
    End Sub
    Public Overridable Sub CSAfterCommonBOMCalculated(ByVal common As AVSACommon)
    End Sub
    Public Overridable Sub CSAfterWindowBOMCalculated(ByVal window As WeltaRia.AWindow)
    End Sub
    Public MustOverride Function CSAssemblyFiltering(ByVal SourceWindow As WeltaRia.AWindow, ByVal AssemblyID As Integer) As Boolean
    Public MustOverride Function CSAssemblyInstructionFiltering(ByVal SourceWindow As WeltaRia.AWindow, ByVal AssemblyID As Integer, ByVal InstructionID As Integer) As Boolean
    Public MustOverride Function CSAssemblyPartFiltering(ByVal SourceWindow As WeltaRia.AWindow, ByVal AssemblyID As Integer, ByVal PartID As Integer) As Boolean
    Public MustOverride Function CSAssemblyPartInstructionFiltering(ByVal SourceWindow As WeltaRia.AWindow, ByVal AssemblyID As Integer, ByVal PartID As Integer, ByVal InstructionID As Integer) As Boolean
    Public MustOverride Function CSAssemblyRoutingCodeFiltering(ByVal SourceWindow As WeltaRia.AWindow, ByVal AssemblyID As Integer, ByVal RoutingCodeID As Integer) As Boolean
    Public MustOverride Function CSMullAssemblyFiltering(ByVal SourceMull As WeltaRia.Mull, ByVal SourceCommon As WeltaRia.AVSACommon, ByVal AssemblyID As Integer) As Boolean
    Public MustOverride Function CSMullAssemblyInstructionFiltering(ByVal SourceMull As WeltaRia.Mull, ByVal SourceCommon As WeltaRia.AVSACommon, ByVal AssemblyID As Integer, ByVal InstructionID As Integer) As Boolean
    Public MustOverride Function CSMullAssemblyPartFiltering(ByVal SourceMull As WeltaRia.Mull, ByVal SourceCommon As WeltaRia.AVSACommon, ByVal AssemblyID As Integer, ByVal PartID As Integer) As Boolean
    Public MustOverride Function CSMullAssemblyPartInstructionFiltering(ByVal SourceMull As WeltaRia.Mull, ByVal SourceCommon As WeltaRia.AVSACommon, ByVal AssemblyID As Integer, ByVal PartID As Integer, ByVal InstructionID As Integer) As Boolean
    Public MustOverride Function CSMullAssemblyRoutingCodeFiltering(ByVal SourceMull As WeltaRia.Mull, ByVal SourceCommon As WeltaRia.AVSACommon, ByVal AssemblyID As Integer, ByVal RoutingCodeID As Integer) As Boolean
    Public MustOverride Function CSWrappingAssemblyFiltering(ByVal SourceCommon As WeltaRia.AVSACommon, ByVal AssemblyID As Integer) As Boolean
    Public MustOverride Function CSWrappingAssemblyInstructionFiltering(ByVal SourceCommon As WeltaRia.AVSACommon, ByVal AssemblyID As Integer, ByVal InstructionID As Integer) As Boolean
    Public MustOverride Function CSWrappingAssemblyPartFiltering(ByVal SourceCommon As WeltaRia.AVSACommon, ByVal AssemblyID As Integer, ByVal PartID As Integer) As Boolean
    Public MustOverride Function CSWrappingAssemblyPartInstructionFiltering(ByVal SourceCommon As WeltaRia.AVSACommon, ByVal AssemblyID As Integer, ByVal PartID As Integer, ByVal InstructionID As Integer) As Boolean
    Public MustOverride Function CSWrappingAssemblyRoutingCodeFiltering(ByVal SourceCommon As WeltaRia.AVSACommon, ByVal AssemblyID As Integer, ByVal RoutingCodeID As Integer) As Boolean
    ' The script's own text of a BOM value; the base has none, and the generated scripts pass it on.
    Public Overridable Function GetInstructionValue(ByVal SourceCommon As WeltaRia.AVSACommon, ByVal AssemblyID As Integer, ByVal InstructionID As Integer) As String
        Return String.Empty
    End Function
    Public Overridable Function GetInstructionValue(ByVal SourceMull As WeltaRia.Mull, ByVal SourceCommon As WeltaRia.AVSACommon, ByVal AssemblyID As Integer, ByVal InstructionID As Integer) As String
        Return String.Empty
    End Function
    Public Overridable Function GetInstructionValue(ByVal SourceWindow As WeltaRia.AWindow, ByVal AssemblyID As Integer, ByVal InstructionID As Integer) As String
        Return String.Empty
    End Function
    Public Overridable Function GetPartIDValue(ByVal SourceCommon As WeltaRia.AVSACommon, ByVal AssemblyID As Integer, ByVal PartID As Integer) As String
        Return String.Empty
    End Function
    Public Overridable Function GetPartIDValue(ByVal SourceMull As WeltaRia.Mull, ByVal SourceCommon As WeltaRia.AVSACommon, ByVal AssemblyID As Integer, ByVal PartID As Integer) As String
        Return String.Empty
    End Function
    Public Overridable Function GetPartIDValue(ByVal SourceWindow As WeltaRia.AWindow, ByVal AssemblyID As Integer, ByVal PartID As Integer) As String
        Return String.Empty
    End Function
    Public Overridable Function GetPartInstructionValue(ByVal SourceCommon As WeltaRia.AVSACommon, ByVal AssemblyID As Integer, ByVal PartID As Integer, ByVal InstructionID As Integer) As String
        Return String.Empty
    End Function
    Public Overridable Function GetPartInstructionValue(ByVal SourceMull As WeltaRia.Mull, ByVal SourceCommon As WeltaRia.AVSACommon, ByVal AssemblyID As Integer, ByVal PartID As Integer, ByVal InstructionID As Integer) As String
        Return String.Empty
    End Function
    Public Overridable Function GetPartInstructionValue(ByVal SourceWindow As WeltaRia.AWindow, ByVal AssemblyID As Integer, ByVal PartID As Integer, ByVal InstructionID As Integer) As String
        Return String.Empty
    End Function
    Public Overridable Function GetPartValue(ByVal SourceCommon As WeltaRia.AVSACommon, ByVal AssemblyID As Integer, ByVal PartID As Integer) As String
        Return String.Empty
    End Function
    Public Overridable Function GetPartValue(ByVal SourceMull As WeltaRia.Mull, ByVal SourceCommon As WeltaRia.AVSACommon, ByVal AssemblyID As Integer, ByVal PartID As Integer) As String
        Return String.Empty
    End Function
    Public Overridable Function GetPartValue(ByVal SourceWindow As WeltaRia.AWindow, ByVal AssemblyID As Integer, ByVal PartID As Integer) As String
        Return String.Empty
    End Function
    Public Overridable Function GetPartWarehouseLocationValue(ByVal SourceCommon As WeltaRia.AVSACommon, ByVal AssemblyID As Integer, ByVal PartID As Integer) As String
        Return String.Empty
    End Function
    Public Overridable Function GetPartWarehouseLocationValue(ByVal SourceMull As WeltaRia.Mull, ByVal SourceCommon As WeltaRia.AVSACommon, ByVal AssemblyID As Integer, ByVal PartID As Integer) As String
        Return String.Empty
    End Function
    Public Overridable Function GetPartWarehouseLocationValue(ByVal SourceWindow As WeltaRia.AWindow, ByVal AssemblyID As Integer, ByVal PartID As Integer) As String
        Return String.Empty
    End Function
End Class
