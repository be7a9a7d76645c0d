' Stand-in for the quoting program's data access, which the program hands to each window group
' it creates (not rebuilt).
Namespace Global.WeltaRia

    Public MustInherit Class AVSADataAccess

        ''' <summary>A new instance of the wrapping class of this mull window group ID.</summary>
        Public MustOverride Function GetMullWindowGroupClass(ByVal ID As Integer) As AVSAWrapping

    End Class

End Namespace
