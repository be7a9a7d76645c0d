Namespace Global.WeltaRia

    Public Class QuestionGroup

        Public Property BackendName As String

        Public ReadOnly Property Questions As New QuestionList

    End Class

End Namespace
