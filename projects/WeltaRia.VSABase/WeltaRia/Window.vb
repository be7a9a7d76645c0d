' Stand-in for the quoting program's window model (not rebuilt).
Namespace Global.WeltaRia

    Public Class Window

        Public Property ParentWindowset As AWindowset

        Public Property SeqID As Integer

        Public Property SeriesName As String

        Public ReadOnly Property QuestionGroups As New QuestionGroupList

    End Class

End Namespace
