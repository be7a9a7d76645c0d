''' <summary>A named function whose Value a function-lookup value rule or a mutator reads.</summary>
Public Interface IFunctionDefinition

    Property ID() As Integer

    ReadOnly Property Type() As FunctionDefinitionTypes

    Property Name() As String

    ReadOnly Property Value() As Object

End Interface
