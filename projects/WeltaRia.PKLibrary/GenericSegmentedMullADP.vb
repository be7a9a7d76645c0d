''' <summary>
''' Segmented shape based placeholder that can hold multiple stand alone ADP modeling shapes for each segment
''' </summary>
Public Class GenericSegmentedMullADP
    Inherits ASegmentedMullADP

    ''' <summary>
    ''' Relays the recalculation to all of the base level ADPs
    ''' </summary>
    ''' <param name="RecalculationSource">The ADP that was the original source of the recalculation within the ADP tree</param>
    ''' <param name="LastRecalculationSource">The AAdvacnedDrawingParametric that is requested the recalculation.</param>
    Protected Overrides Sub EUEFManagerRecalculate(ByVal RecalculationSource As AAdvacnedDrawingParametric, ByVal LastRecalculationSource As AAdvacnedDrawingParametric, ByVal RecalculationDirection As RecalculationDirections)

        ' The base does the segment split and is a no-op while segments are being recalculated.
        ' OnRecalculated below still fires in that case.
        MyBase.EUEFManagerRecalculate(RecalculationSource, LastRecalculationSource, RecalculationDirection)

        OnRecalculated(RecalculationSource, LastRecalculationSource, RecalculationDirection)

        ' Window syncing follows the notification and runs only while syncing is enabled.
        If SyncingEnabled Then
            OnSyncToWindowRequestedFromRecalculation(RecalculationSource, LastRecalculationSource, RecalculationDirection)
        End If
    End Sub

End Class
