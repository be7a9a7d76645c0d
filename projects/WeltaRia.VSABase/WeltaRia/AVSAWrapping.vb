' Stand-in for the quoting program's wrapping model (not rebuilt): the windows and windowsets a
' wrapping covers, and its question groups.
Namespace Global.WeltaRia

    Public MustInherit Class AVSAWrapping

        Public Property QuestionGroups As New QuestionGroupList

        Public ReadOnly Property Windows As New List(Of Window)

        Public ReadOnly Property WindowSets As New List(Of AWindowset)

    End Class

End Namespace
