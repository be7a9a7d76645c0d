Namespace Global.WeltaRia

    Public Class Question

        Public Property BackendName As String

        Public Property CurrentAnswer As Answer

        Public Property Visible As Boolean

        Public Property CurrentFloatValue As Single

        Public Function Clone() As Question
            Return DirectCast(MemberwiseClone(), Question)
        End Function

    End Class

End Namespace
