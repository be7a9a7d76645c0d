' The glass costing routine, which the glass bill and the shared functions run by name (PK 1027)
' for a bill's glass rows and for a glass's thickness, cost and weight, chosen by its one part's
' description. No part gives its rules: in its plainest form it costs nothing (0).
Partial Public Class BillOfMaterials_Glass

    Public Function GlassInstructionsCosting(ByVal oWindow As AWindow, ByVal oBOM As TormeVex.MultilevelBom) As Single
        Return 0
    End Function

End Class
