Partial Public MustInherit Class SunburstBasePattern

    ''' <summary>
    ''' Lays the pane's spokes out (the layout calls it after the hub, before the scallops, and
    ''' reads SpokeBarList): "Number of Spokes" bars from the center of the radius bars (the middle
    ''' of the daylight opening's bottom edge when there is none) out to the glass, at the
    ''' joinery's specified angles (degrees above the horizontal) or at equal angles over the half
    ''' turn above the center.
    ''' </summary>
    Public Overridable Sub ApplySpokeBars(ByVal oGlass As Glass, ByRef applylayoutProperties As ApplyLayoutPropertiesSunburst)
        Dim joinery As JoineryInfoSunburst = GetJoineryTypeForPatternSunburst(oGlass)
        Dim centerX As Single = oGlass.DOStartX + oGlass.DOWidth / 2
        Dim centerY As Single = oGlass.DOStartY
        With applylayoutProperties
            If .RadiusBarList.Count > 0 Then
                centerX = .RadiusBarList(0).CenterX
                centerY = .RadiusBarList(0).CenterY
            End If
            .SpokeBarList.Clear()
            For i As Integer = 1 To .NumSpokes
                Dim degrees As Double = 180.0 * i / (.NumSpokes + 1)
                If joinery.SpokeAngleType = SpokeAngleType.Specified AndAlso joinery.StaticSpokeAngles IsNot Nothing _
                    AndAlso joinery.StaticSpokeAngles.Length = .NumSpokes Then
                    degrees = joinery.StaticSpokeAngles(i - 1)
                End If
                .SpokeBarList.Add(GetGrilleBarRoutines.GetLineGrilleBar(oGlass, centerX, centerY, CSng(degrees * Math.PI / 180), .BarThickness))
            Next
        End With
    End Sub

End Class
