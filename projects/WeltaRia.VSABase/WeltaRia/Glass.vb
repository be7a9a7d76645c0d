Namespace Global.WeltaRia

    ''' <summary>
    ''' A pane: its outline (GlassSegments) and its daylight opening (DOSegments), their bounds,
    ''' and the primes drawn for it.
    ''' </summary>
    Public Class Glass

        Public oPC As New ZALDETIA.Controls.RenderControl.Primes.PrimeContainer

        Public ReadOnly Property GlassSegments As New SegmentList

        Public ReadOnly Property DOSegments As New SegmentList

        Public Property StartX As Single
        Public Property StartY As Single
        Public Property Width As Single
        Public Property Height As Single

        Public Property DOStartX As Single
        Public Property DOStartY As Single
        Public Property DOWidth As Single
        Public Property DOHeight As Single

    End Class

End Namespace
