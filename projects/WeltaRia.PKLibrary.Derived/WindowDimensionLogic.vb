' Narrows the base class's tip-to-tip dimension handling. It first hides every tip-to-tip option,
' then either shows only the RO option or clears the tip-to-tip type, before passing control to
' the base logic.
Partial Public Class WindowDimensionLogic
    Inherits NonCS_DimensionLogic

    ''' <summary>
    ''' Only forwards to the base implementation and adds no behaviour.
    ''' </summary>
    Public Overrides Sub BeforeWindowSetGrowSizeChanged(ByVal windowset As AWindowset)
        MyBase.BeforeWindowSetGrowSizeChanged(windowset)
    End Sub

    Public Overrides Sub StandardTipToTipDimensionLogic(ByVal SourceWindowset As AWindowset, ByVal CurrentTipToTipMeasurement As TipToTipTypes)

        ' Stays True unless the windowset is grow-sized, or is not the first of two or more sets
        ' in its group; a missing group or set list leaves it True.
        Dim iGroupUnitType As Boolean = True
        If SourceWindowset.GrowSize = True Then iGroupUnitType = False
        If Not SourceWindowset.ParentWindowGroup Is Nothing Then
            If Not SourceWindowset.ParentWindowGroup.WindowSets Is Nothing Then
                If SourceWindowset.ParentWindowGroup.WindowSets.Count > 1 Then
                    ' Is compares object identity, so only the very first item counts.
                    If Not SourceWindowset Is SourceWindowset.ParentWindowGroup.WindowSets.Item(0) Then iGroupUnitType = False
                End If
            End If
        End If
        ' Clearing every flag first means only the branch below can re-enable one.
        SourceWindowset.TipToTipBrickMouldVisible = False
        SourceWindowset.TipToTipGlassVisible = False
        SourceWindowset.TipToTipGrilleVisible = False
        SourceWindowset.TipToTipInsideJambVisible = False
        SourceWindowset.TipToTipLowerSashOnlyVisible = False
        SourceWindowset.TipToTipMasonryVisible = False
        SourceWindowset.TipToTipROVisible = False
        SourceWindowset.TipToTipSashOpeningVisible = False
        SourceWindowset.TipToTipScreenVisible = False
        If iGroupUnitType = False Then
            If Not CurrentTipToTipMeasurement = TipToTipTypes.Undefined Then
                ' Resetting both the stored type and the argument ensures the base call also sees
                ' Undefined.
                SourceWindowset.TipToTipType = TipToTipTypes.Undefined
                CurrentTipToTipMeasurement = TipToTipTypes.Undefined
            End If
        Else
            SourceWindowset.TipToTipROVisible = True
        End If
        MyBase.StandardTipToTipDimensionLogic(SourceWindowset, CurrentTipToTipMeasurement)
    End Sub







End Class
