' Stand-in for the quoting program's window set (part 112, not yet built): the window set the
' data access makes when the PK has no class for one.
Namespace Global.WeltaRia

    Public Class Windowset
        Inherits AWindowset

    End Class

End Namespace
