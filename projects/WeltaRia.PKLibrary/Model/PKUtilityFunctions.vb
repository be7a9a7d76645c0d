' The PK library's utility functions that the generated pricing script calls, which no project holds.
Public NotInheritable Class PKUtilityFunctions

    ''' <summary>A price rounded to a multiple of the tolerance in that direction (the model's AVSAPKLibrary.Round).</summary>
    Public Shared Function Round(ByVal Value As Single, ByVal Tolerance As Single, ByVal Direction As RoundingDirections) As Single
        Return CSng(AVSAPKLibrary.Round(Value, Tolerance, Direction))
    End Function

End Class
