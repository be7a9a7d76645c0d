' The hardware lists the hardware bill runs and no given file holds, written from their callers: the
' casement list (also run by name from the bill of materials, PK 1025), the exterior door list and
' the Teutonic 4500 series list. No given file gives their parts: in their plainest form they add none.
Partial Public Class BillOfMaterials_Hardware_Misc

    Public Sub Hardware_Casement(ByVal SourceWindow As Window, ByVal oMLB As MultilevelBom)
    End Sub

    Private Sub Hardware_ExteriorDoor(ByVal SourceWindow As Window, ByVal oMLB As MultilevelBom)
    End Sub

    Private Sub AddHardwareParts_Vinyl_4500Series(ByVal SourceWindow As Window, ByVal oMLB As MultilevelBom)
    End Sub

End Class
