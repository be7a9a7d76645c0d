' Declares a partial class that derives from VSAPKLibrary, with a parameterless constructor.
Imports WeltaRia.VSAPKLibrary
Partial Public Class WrappingQuestionFiltering_Casing
    Inherits WeltaRia.VSAPKLibrary

    ''' <summary>
    ''' The empty body still implicitly calls the base class's parameterless constructor.
    ''' </summary>
    Public Sub New()
    End Sub
End Class
