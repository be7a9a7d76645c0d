' Stand-in for the quoting program's list of limitations (not rebuilt).
Namespace Global.WeltaRia

    Public Class LimitationList
        Inherits List(Of Limitations)

    End Class

End Namespace
