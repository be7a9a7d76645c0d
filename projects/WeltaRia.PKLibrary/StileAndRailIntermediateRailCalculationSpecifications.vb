''' <summary>
''' Intermediate-rail specification that adds no settings of its own, using the inherited panel
''' prefit and beading defaults.
''' </summary>
Public Class StileAndRailIntermediateRailCalculationSpecifications
    Inherits AStileAndRailPanelCalculationSpecification

    Public Sub New(ByVal NewAssignedADP As AAdvacnedDrawingParametric)
        MyBase.New(NewAssignedADP)

    End Sub

    Public Overrides Sub Dispose()
        MyBase.Dispose()

    End Sub
End Class
