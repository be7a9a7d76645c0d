Namespace Global.WeltaRia

    Public Class LineSegment

        Public Property StartX As Single
        Public Property StartY As Single
        Public Property EndX As Single
        Public Property EndY As Single

        Public Sub New(ByVal StartX As Single, ByVal StartY As Single, ByVal EndX As Single, ByVal EndY As Single)
            Me.StartX = StartX
            Me.StartY = StartY
            Me.EndX = EndX
            Me.EndY = EndY
        End Sub

    End Class

End Namespace
