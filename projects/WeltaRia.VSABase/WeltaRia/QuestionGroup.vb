Namespace Global.WeltaRia

    Public Class QuestionGroup

        Public Property BackendName As String

        Public ReadOnly Property Questions As New QuestionList

        ''' <summary>A copy of the group with copies of its questions.</summary>
        Public Function Clone() As QuestionGroup
            Dim copy As New QuestionGroup With {.BackendName = BackendName}
            For Each question As Question In Questions
                copy.Questions.Add(question.Clone())
            Next
            Return copy
        End Function

    End Class

End Namespace
