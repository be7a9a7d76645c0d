''' <summary>The grille applications a pattern compares a window's grille app number (GAI) with (GP1303).</summary>
Public Class GrilleApplication
    Public Enum ApplicationType
        NarrowEdgeLadder = 1
        InteriorApplied
    End Enum
End Class
