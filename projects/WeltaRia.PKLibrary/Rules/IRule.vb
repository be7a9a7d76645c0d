''' <summary>A rule of the PK rule engine: its ID is -1 until a caller assigns one.</summary>
Public Interface IRule

    Property ID() As Integer

End Interface
