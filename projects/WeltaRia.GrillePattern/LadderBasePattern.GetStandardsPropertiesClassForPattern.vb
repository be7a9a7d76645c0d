' Ladder patterns answer the library's request for standards properties with ladder-specific ones
' built from the given glass.
Option Strict On
Option Explicit On
Imports WeltaRia

Partial Public MustInherit Class LadderBasePattern
    Inherits PatternLibrary
#Region "StandardsProperties"

    Public Overrides Function GetStandardsPropertiesClassForPattern(ByVal SourceGlass As WeltaRia.Glass) As _
        BasePatternLibrary.StandardsProperties
        ' Each call returns a fresh object, typed as the base StandardsProperties.
        Return New StandardsPropertiesLadder(SourceGlass)
    End Function

#End Region

End Class
