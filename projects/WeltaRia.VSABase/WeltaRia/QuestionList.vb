Namespace Global.WeltaRia

    Public Class QuestionList
        Inherits List(Of Question)

        ''' <summary>The question with this back-end name, or Nothing.</summary>
        Default Public Overloads ReadOnly Property Item(ByVal BackendName As String) As Question
            Get
                Return Find(Function(question) question.BackendName = BackendName)
            End Get
        End Property

    End Class

End Namespace
