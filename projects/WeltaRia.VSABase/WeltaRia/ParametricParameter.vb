' Holds one parametric value as text and, if numeric, as Single.
Namespace Global.WeltaRia

    Public Class ParametricParameter

        Public f As Single

        Public sB As String

    End Class

End Namespace
