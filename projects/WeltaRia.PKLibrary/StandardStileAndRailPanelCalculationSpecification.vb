''' <summary>
''' Concrete stile-and-rail panel specification that adds nothing, taking the inherited prefit and
''' beading defaults unchanged.
''' </summary>
Public Class StandardStileAndRailPanelCalculationSpecification
    Inherits AStileAndRailPanelCalculationSpecification

    Public Sub New(ByVal NewAssignedADP As AAdvacnedDrawingParametric)
        MyBase.New(NewAssignedADP)

    End Sub

    Public Overrides Sub Dispose()
        MyBase.Dispose()

    End Sub

End Class
