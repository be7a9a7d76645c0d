' The generic bill of materials base of the PK library's generated bill of materials scripts (GeneratedScript_BillOfMaterials), which no
' part holds: the hooks the configurator calls, each overridden by the generated script or the PK's
' own class. A custom condition or value the PK does not handle is not met and has no value.
Public MustInherit Class NonCS_BillOfMaterials
    Inherits VSAPKLibrary

    ''' <summary>Where in the BOM a custom value or condition is asked for: the unit and the parent assembly and part.</summary>
    Public Class BOMValueAttributes
        Public Property ReferenceWindow As AWindow
        Public Property ParentAssemblyID As Integer
        Public Property ParentAssemblyPartID As Integer
    End Class

    ''' <summary>What a custom BOM value is computed for.</summary>
    Public Class CustomBOMValueParam
        Public Property Attributes As New BOMValueAttributes
    End Class

    ''' <summary>What a custom BOM value condition is evaluated for.</summary>
    Public Class CustomBOMValueConditionParam
        Public Property Attributes As New BOMValueAttributes
    End Class

    ''' <summary>The window whose BOM an exclusion condition is evaluated for.</summary>
    Public Class CustomWindowBOMExclusionConditionParam
        Public Property SourceWindow As AWindow
    End Class

    ''' <summary>The wrapping (its common) whose BOM an exclusion condition is evaluated for.</summary>
    Public Class CustomWrappingBOMExclusionConditionParam
        Public Property SourceCommon As AVSACommon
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
