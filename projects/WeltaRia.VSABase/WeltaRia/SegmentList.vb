Namespace Global.WeltaRia

    ''' <summary>An outline, as line and radius segments in drawing order.</summary>
    Public Class SegmentList
        Inherits ArrayList

        Public Sub AddLineSegment(ByVal StartX As Single, ByVal StartY As Single, ByVal EndX As Single, ByVal EndY As Single)
            Add(New LineSegment(StartX, StartY, EndX, EndY))
        End Sub

        Public Sub AddRadiusSegment(ByVal Radius As Single, ByVal CenterX As Single, ByVal CenterY As Single, ByVal StartAngle As Single, ByVal EndAngle As Single)
            Add(New RadiusSegment(Radius, CenterX, CenterY, StartAngle, EndAngle))
        End Sub

    End Class

End Namespace
