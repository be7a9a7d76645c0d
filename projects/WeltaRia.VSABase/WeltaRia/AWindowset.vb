' Stand-in for the quoting program's windowset model (not rebuilt).
Namespace Global.WeltaRia

    Public Class AWindowset

        Public Property WSID As Integer

        Public ReadOnly Property Windows As New List(Of Window)

        Public ReadOnly Property ParentWrapping As New List(Of AVSAWrapping)

    End Class

End Namespace
