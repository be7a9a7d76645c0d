''' <summary>
''' Specification with only the base settings. It is also the type the base GetClonedInstance
''' builds.
''' </summary>
Public Class StandardCalculationSpecifications
    Inherits ACalculationSpecification

    Public Sub New(ByVal NewAssignedADP As AAdvacnedDrawingParametric)
        MyBase.New(NewAssignedADP)

    End Sub

    Public Overrides Sub Dispose()
        MyBase.Dispose()

    End Sub

End Class
