' Stand-in for the quoting program's limitation model (not rebuilt): one broken limit.
Namespace Global.WeltaRia

    Public Class Limitations

        Public Property Message As String

    End Class

End Namespace
