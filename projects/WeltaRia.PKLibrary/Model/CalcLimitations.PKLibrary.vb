' The step of CalcLimitations that no project gives.
Partial Public Class CalcLimitations

    ''' <summary>
    ''' The window dimensions step: no project gives its rules, so it adds no limitation of its own;
    ''' the sizes are checked by the steps before it.
    ''' </summary>
    Private Sub CalculateLimitations_WindowDimensions(ByVal common As VSACommon, ByRef strOverrideSize As String)
    End Sub

End Class
