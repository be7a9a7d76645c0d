' Declares a typed list of Glass objects, adding no members.
Namespace Global.WeltaRia

    Public Class GlassList
        Inherits List(Of Glass)

    End Class

End Namespace
