Namespace Global.WeltaRia

    Public Class Answer

        Public Property StringValue As String

        Public Property Visible As Boolean

        Public Overrides Function ToString() As String
            Return StringValue
        End Function

    End Class

End Namespace
