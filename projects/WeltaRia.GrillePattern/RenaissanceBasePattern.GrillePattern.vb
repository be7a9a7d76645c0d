Partial Public MustInherit Class RenaissanceBasePattern

    ''' <summary>
    ''' Lays the renaissance bars out over a pane: the layout properties of the pane, then its
    ''' horizontal, vertical, inside radius, spoke, flanker spoke, hub and radius bars.
    ''' </summary>
    Private Sub ApplyRenaissancePattern(ByVal oGlass As Glass)
        Dim ApplyLayoutProperties As ApplyLayoutPropertiesRenaissance = CalculateApplyLayoutProperties(oGlass)
        ApplyHorizontalBars(oGlass, ApplyLayoutProperties)
        ApplyVerticalBars(oGlass, ApplyLayoutProperties)
        ApplyInsideVerticalRadiusBars(oGlass, ApplyLayoutProperties)
        ApplyInsideSpokesBars(oGlass, ApplyLayoutProperties)
        ApplyFlankerSpokeBars(oGlass, ApplyLayoutProperties)
        ApplyHubBars(oGlass, ApplyLayoutProperties)
        ApplyRadiusBars(oGlass, ApplyLayoutProperties)
    End Sub

End Class
