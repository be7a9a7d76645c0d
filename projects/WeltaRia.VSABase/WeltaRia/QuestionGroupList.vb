Namespace Global.WeltaRia

    Public Class QuestionGroupList
        Inherits List(Of QuestionGroup)

        ''' <summary>The group with this back-end name, or Nothing.</summary>
        Default Public Overloads ReadOnly Property Item(ByVal BackendName As String) As QuestionGroup
            Get
                Return Find(Function(group) group.BackendName = BackendName)
            End Get
        End Property

        ''' <summary>Copies of the groups, so that a calculation on them leaves these unchanged.</summary>
        Public Function Clone() As QuestionGroupList
            Dim copy As New QuestionGroupList
            For Each group As QuestionGroup In Me
                copy.Add(group.Clone())
            Next
            Return copy
        End Function

    End Class

End Namespace
