' Gives this partial class, derived from VSAPKLibrary, a public parameterless constructor.
Option Explicit On

Partial Public Class WindowQuestionFiltering_Species_Finish_Color
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Empty body; the base constructor still runs first through an implicit MyBase.New().
    ''' </summary>
    Public Sub New()
    End Sub

End Class
