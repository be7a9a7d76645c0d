' Stand-in for the quoting program's dimension model (not rebuilt): a named measure.
Namespace Global.WeltaRia

    Public Class Dimension

        Public Property BackendName As String

        Public Property DisplayName As String

        Public Property Value As Single

    End Class

End Namespace
