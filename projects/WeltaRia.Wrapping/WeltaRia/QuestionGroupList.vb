Namespace Global.WeltaRia

    Public Class QuestionGroupList
        Inherits List(Of QuestionGroup)

        ''' <summary>The group with this back-end name, or Nothing.</summary>
        Default Public Overloads ReadOnly Property Item(ByVal BackendName As String) As QuestionGroup
            Get
                Return Find(Function(group) group.BackendName = BackendName)
            End Get
        End Property

    End Class

End Namespace
