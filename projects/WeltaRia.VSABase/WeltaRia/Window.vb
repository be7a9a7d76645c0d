' Stand-in for the quoting program's window model (not rebuilt).
Namespace Global.WeltaRia

    Public Class Window
        Inherits AWindow

        Public Property SeqID As Integer

        ''' <summary>The program's own grille logic is not here.</summary>
        Public Overrides Sub GrilleAppChange()
        End Sub

        ''' <summary>The program's own grille logic is not here.</summary>
        Public Overrides Sub GrillePatternChange()
        End Sub

    End Class

End Namespace
