''' <summary>
''' Function definition registered under the ReflectedFunction type, with no extra members.
''' </summary>
Public Class ReflectedFunctionDefinition
    Inherits AFunctionDefinition

    Public Sub New()
        MyBase.New()
        SetType(FunctionDefinitionTypes.ReflectedFunction)
    End Sub


End Class
