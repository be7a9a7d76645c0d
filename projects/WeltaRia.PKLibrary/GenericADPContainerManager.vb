''' <summary>
''' Concrete container that first runs the inherited recalculation and child propagation. It then
''' raises the recalculated notification and, only when syncing is enabled, requests a window sync
''' with the same arguments.
''' </summary>
Public Class GenericADPContainerManager
    Inherits AADPContainerManager

    Protected Overrides Sub EUEFManagerRecalculate(RecalculationSource As AAdvacnedDrawingParametric, LastRecalculationSource As AAdvacnedDrawingParametric, RecalculationDirection As RecalculationDirections)
        MyBase.EUEFManagerRecalculate(RecalculationSource, LastRecalculationSource, RecalculationDirection)
        OnRecalculated(RecalculationSource, LastRecalculationSource, RecalculationDirection)

        If SyncingEnabled Then
            OnSyncToWindowRequestedFromRecalculation(RecalculationSource, LastRecalculationSource, RecalculationDirection)
        End If
    End Sub
End Class
