' Stand-in for the quoting program's mull window group (not rebuilt): windows mulled together
' and the wrapping class that covers them.
Namespace Global.WeltaRia

    Public Class AMullWindowGroup

        Public Property WrappingDLL As AVSAWrapping

    End Class

End Namespace
