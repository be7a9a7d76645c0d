Namespace Global.WeltaRia

    Public Class Answer

        Public Property StringValue As String

    End Class

End Namespace
