Namespace Global.WeltaRia

    Public Class Question

        Public Property BackendName As String

        Public Property CurrentAnswer As Answer

    End Class

End Namespace
