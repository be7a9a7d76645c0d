' Stand-in for the quoting program's mull model (not rebuilt).
Namespace Global.WeltaRia

    Public Class Mull

        Public Property MullType As MullTypes

    End Class

End Namespace
