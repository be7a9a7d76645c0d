Namespace Global.WeltaRia

    ''' <summary>An arc about (CenterX, CenterY), from StartAngle through EndAngle more.</summary>
    Public Class RadiusSegment

        Public Property Radius As Single
        Public Property CenterX As Single
        Public Property CenterY As Single
        Public Property StartAngle As Single
        Public Property EndAngle As Single

        Public Sub New(ByVal Radius As Single, ByVal CenterX As Single, ByVal CenterY As Single, ByVal StartAngle As Single, ByVal EndAngle As Single)
            Me.Radius = Radius
            Me.CenterX = CenterX
            Me.CenterY = CenterY
            Me.StartAngle = StartAngle
            Me.EndAngle = EndAngle
        End Sub

    End Class

End Namespace
