''' <summary>
''' Shape wrapper used with extendable implementations that hold one shape.
''' </summary>
''' <remarks>
''' This object is exactly like the AADPShapeManager but is used as a quick way to put a shape into an extendable way.
''' </remarks>
Public Class GenericMullADP
    Inherits AMullADP

    ''' <summary>
    ''' The base recalculation completes before OnRecalculated fires.
    ''' </summary>
    Protected Overrides Sub EUEFManagerRecalculate(ByVal RecalculationSource As AAdvacnedDrawingParametric, ByVal LastRecalculationSource As AAdvacnedDrawingParametric, ByVal RecalculationDirection As RecalculationDirections)
        MyBase.EUEFManagerRecalculate(RecalculationSource, LastRecalculationSource, RecalculationDirection)


        OnRecalculated(RecalculationSource, LastRecalculationSource, RecalculationDirection)

        ' Window syncing is requested only while syncing is enabled.
        If SyncingEnabled Then
            OnSyncToWindowRequestedFromRecalculation(RecalculationSource, LastRecalculationSource, RecalculationDirection)
        End If
    End Sub

    ''' <summary>
    ''' Both the base checks and a valid shape are required; either failing blocks recalculation.
    ''' </summary>
    Public Overrides Function IsValidToRecalculate() As Boolean
        If Not MyBase.IsValidToRecalculate() Then
            Return False
        Else
            If IsShapeValidToRecalculate() Then
                Return True
            Else
                Return False
            End If
        End If
    End Function

End Class
