' The shared question helper the grille rating script calls and no project holds.
Partial Public Class SharedLibrary

    Partial Public Class QnAHelpers

        ''' <summary>A question's value as a number, as the rating helpers read it (RatingHelperRoutines.GetQuestionFloatValue).</summary>
        Public Shared Function GetQuestionFloatValue(ByVal SourceWindow As AWindow, ByVal QuestionGroupName As String, ByVal QuestionName As String) As Single
            Return RatingHelperRoutines.GetQuestionFloatValue(SourceWindow, QuestionGroupName, QuestionName)
        End Function

    End Class

End Class
