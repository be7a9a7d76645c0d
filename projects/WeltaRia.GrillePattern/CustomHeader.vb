Namespace Global.WeltaRia

    ''' <summary>A custom header over a gothic pane: the gothic base declares one and sets none.</summary>
    Public Class CustomHeader
    End Class

End Namespace
