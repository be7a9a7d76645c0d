' Derives from the library base type and adds only an empty public parameterless constructor.
Partial Public Class DrawingOverrideFunctions
    Inherits WeltaRia.VSAPKLibrary

    Public Sub New()
    End Sub

End Class
